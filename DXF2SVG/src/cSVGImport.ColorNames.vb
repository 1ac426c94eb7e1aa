' Converts an SVG or CSS colour string into the packed Integer that VB's RGB function produces,
' for use by cSVGImport. The single function trims and lowercases the text and looks it up in a
' table of named colours. Failing a name, it tries the functional "rgb(r,g,b)" form and then the
' "#rgb" or "#rrggbb" hex forms. "none" maps to -1, while unmatched or malformed input leaves 0.
' Runtime errors are passed over by resuming at the next statement, so the caller gets a number
' back instead of an exception.
Option Strict Off
Option Explicit On
Partial Friend Class cSVGImport
    ''' <summary>
    ''' Returns the colour as red + green*256 + blue*65536, the RGB packing. For example, "red"
    ''' gives 255 and "blue" gives 16711680. It returns -1 for "none" and 0 when nothing matches,
    ''' which is the same value as black.
    ''' </summary>
    Private Function lColorByName(ByVal sColorName As String) As Integer
        ' lRet starts at 0 and is only assigned when a case or parse succeeds, so every failed
        ' path falls through to 0.
        Dim lRet As Integer
        Dim lPos As Integer
        Dim lClosePos As Integer
        Dim sVals() As String

        ' Any runtime error jumps to the handler, which resumes at the following statement, so a
        ' failing step just leaves lRet as it was.
        On Error GoTo lColorByName_Error

        ' Normalising first lets "  Red " or "RED" match the lowercase Case labels and the "rgb("
        ' and "#" tests below.
        sColorName = Trim(LCase(sColorName))
        ' Gray and grey spellings are both listed and map to the same value, as do aqua/cyan and
        ' fuchsia/magenta.
        Select Case sColorName
            Case "aliceblue" : lRet = RGB(240, 248, 255)
            Case "antiquewhite" : lRet = RGB(250, 235, 215)
            Case "aqua" : lRet = RGB(0, 255, 255)
            Case "aquamarine" : lRet = RGB(127, 255, 212)
            Case "azure" : lRet = RGB(240, 255, 255)
            Case "beige" : lRet = RGB(245, 245, 220)
            Case "bisque" : lRet = RGB(255, 228, 196)
            Case "black" : lRet = RGB(0, 0, 0)
            Case "blanchedalmond" : lRet = RGB(255, 235, 205)
            Case "blue" : lRet = RGB(0, 0, 255)
            Case "blueviolet" : lRet = RGB(138, 43, 226)
            Case "brown" : lRet = RGB(165, 42, 42)
            Case "burlywood" : lRet = RGB(222, 184, 135)
            Case "cadetblue" : lRet = RGB(95, 158, 160)
            Case "chartreuse" : lRet = RGB(127, 255, 0)
            Case "chocolate" : lRet = RGB(210, 105, 30)
            Case "coral" : lRet = RGB(255, 127, 80)
            Case "cornflowerblue" : lRet = RGB(100, 149, 237)
            Case "cornsilk" : lRet = RGB(255, 248, 220)
            Case "crimson" : lRet = RGB(220, 20, 60)
            Case "cyan" : lRet = RGB(0, 255, 255)
            Case "darkblue" : lRet = RGB(0, 0, 139)
            Case "darkcyan" : lRet = RGB(0, 139, 139)
            Case "darkgoldenrod" : lRet = RGB(184, 134, 11)
            Case "darkgray" : lRet = RGB(169, 169, 169)
            Case "darkgreen" : lRet = RGB(0, 100, 0)
            Case "darkgrey" : lRet = RGB(169, 169, 169)
            Case "darkkhaki" : lRet = RGB(189, 183, 107)
            Case "darkmagenta" : lRet = RGB(139, 0, 139)
            Case "darkolivegreen" : lRet = RGB(85, 107, 47)
            Case "darkorange" : lRet = RGB(255, 140, 0)
            Case "darkorchid" : lRet = RGB(153, 50, 204)
            Case "darkred" : lRet = RGB(139, 0, 0)
            Case "darksalmon" : lRet = RGB(233, 150, 122)
            Case "darkseagreen" : lRet = RGB(143, 188, 143)
            Case "darkslateblue" : lRet = RGB(72, 61, 139)
            Case "darkslategray" : lRet = RGB(47, 79, 79)
            Case "darkslategrey" : lRet = RGB(47, 79, 79)
            Case "darkturquoise" : lRet = RGB(0, 206, 209)
            Case "darkviolet" : lRet = RGB(148, 0, 211)
            Case "deeppink" : lRet = RGB(255, 20, 147)
            Case "deepskyblue" : lRet = RGB(0, 191, 255)
            Case "dimgray" : lRet = RGB(105, 105, 105)
            Case "dimgrey" : lRet = RGB(105, 105, 105)
            Case "dodgerblue" : lRet = RGB(30, 144, 255)
            Case "firebrick" : lRet = RGB(178, 34, 34)
            Case "floralwhite" : lRet = RGB(255, 250, 240)
            Case "forestgreen" : lRet = RGB(34, 139, 34)
            Case "fuchsia" : lRet = RGB(255, 0, 255)
            Case "gainsboro" : lRet = RGB(220, 220, 220)
            Case "ghostwhite" : lRet = RGB(248, 248, 255)
            Case "gold" : lRet = RGB(255, 215, 0)
            Case "goldenrod" : lRet = RGB(218, 165, 32)
            Case "gray" : lRet = RGB(128, 128, 128)
            Case "grey" : lRet = RGB(128, 128, 128)
            Case "green" : lRet = RGB(0, 128, 0)
            Case "greenyellow" : lRet = RGB(173, 255, 47)
            Case "honeydew" : lRet = RGB(240, 255, 240)
            Case "hotpink" : lRet = RGB(255, 105, 180)
            Case "indianred" : lRet = RGB(205, 92, 92)
            Case "indigo" : lRet = RGB(75, 0, 130)
            Case "ivory" : lRet = RGB(255, 255, 240)
            Case "khaki" : lRet = RGB(240, 230, 140)
            Case "lavender" : lRet = RGB(230, 230, 250)
            Case "lavenderblush" : lRet = RGB(255, 240, 245)
            Case "lawngreen" : lRet = RGB(124, 252, 0)
            Case "lemonchiffon" : lRet = RGB(255, 250, 205)
            Case "lightblue" : lRet = RGB(173, 216, 230)
            Case "lightcoral" : lRet = RGB(240, 128, 128)
            Case "lightcyan" : lRet = RGB(224, 255, 255)
            Case "lightgoldenrodyellow" : lRet = RGB(250, 250, 210)
            Case "lightgray" : lRet = RGB(211, 211, 211)
            Case "lightgreen" : lRet = RGB(144, 238, 144)
            Case "lightgrey" : lRet = RGB(211, 211, 211)
            Case "lightpink" : lRet = RGB(255, 182, 193)
            Case "lightsalmon" : lRet = RGB(255, 160, 122)
            Case "lightseagreen" : lRet = RGB(32, 178, 170)
            Case "lightskyblue" : lRet = RGB(135, 206, 250)
            Case "lightslategray" : lRet = RGB(119, 136, 153)
            Case "lightslategrey" : lRet = RGB(119, 136, 153)
            Case "lightsteelblue" : lRet = RGB(176, 196, 222)
            Case "lightyellow" : lRet = RGB(255, 255, 224)
            Case "lime" : lRet = RGB(0, 255, 0)
            Case "limegreen" : lRet = RGB(50, 205, 50)
            Case "linen" : lRet = RGB(250, 240, 230)
            Case "magenta" : lRet = RGB(255, 0, 255)
            Case "maroon" : lRet = RGB(128, 0, 0)
            Case "mediumaquamarine" : lRet = RGB(102, 205, 170)
            Case "mediumblue" : lRet = RGB(0, 0, 205)
            Case "mediumorchid" : lRet = RGB(186, 85, 211)
            Case "mediumpurple" : lRet = RGB(147, 112, 219)
            Case "mediumseagreen" : lRet = RGB(60, 179, 113)
            Case "mediumslateblue" : lRet = RGB(123, 104, 238)
            Case "mediumspringgreen" : lRet = RGB(0, 250, 154)
            Case "mediumturquoise" : lRet = RGB(72, 209, 204)
            Case "mediumvioletred" : lRet = RGB(199, 21, 133)
            Case "midnightblue" : lRet = RGB(25, 25, 112)
            Case "mintcream" : lRet = RGB(245, 255, 250)
            Case "mistyrose" : lRet = RGB(255, 228, 225)
            Case "moccasin" : lRet = RGB(255, 228, 181)
            Case "navajowhite" : lRet = RGB(255, 222, 173)
            Case "navy" : lRet = RGB(0, 0, 128)
            Case "oldlace" : lRet = RGB(253, 245, 230)
            Case "olive" : lRet = RGB(128, 128, 0)
            Case "olivedrab" : lRet = RGB(107, 142, 35)
            Case "orange" : lRet = RGB(255, 165, 0)
            Case "orangered" : lRet = RGB(255, 69, 0)
            Case "orchid" : lRet = RGB(218, 112, 214)
            Case "palegoldenrod" : lRet = RGB(238, 232, 170)
            Case "palegreen" : lRet = RGB(152, 251, 152)
            Case "paleturquoise" : lRet = RGB(175, 238, 238)
            Case "palevioletred" : lRet = RGB(219, 112, 147)
            Case "papayawhip" : lRet = RGB(255, 239, 213)
            Case "peachpuff" : lRet = RGB(255, 218, 185)
            Case "peru" : lRet = RGB(205, 133, 63)
            Case "pink" : lRet = RGB(255, 192, 203)
            Case "plum" : lRet = RGB(221, 160, 221)
            Case "powderblue" : lRet = RGB(176, 224, 230)
            Case "purple" : lRet = RGB(128, 0, 128)
            Case "red" : lRet = RGB(255, 0, 0)
            Case "rosybrown" : lRet = RGB(188, 143, 143)
            Case "royalblue" : lRet = RGB(65, 105, 225)
            Case "saddlebrown" : lRet = RGB(139, 69, 19)
            Case "salmon" : lRet = RGB(250, 128, 114)
            Case "sandybrown" : lRet = RGB(244, 164, 96)
            Case "seagreen" : lRet = RGB(46, 139, 87)
            Case "seashell" : lRet = RGB(255, 245, 238)
            Case "sienna" : lRet = RGB(160, 82, 45)
            Case "silver" : lRet = RGB(192, 192, 192)
            Case "skyblue" : lRet = RGB(135, 206, 235)
            Case "slateblue" : lRet = RGB(106, 90, 205)
            Case "slategray" : lRet = RGB(112, 128, 144)
            Case "slategrey" : lRet = RGB(112, 128, 144)
            Case "snow" : lRet = RGB(255, 250, 250)
            Case "springgreen" : lRet = RGB(0, 255, 127)
            Case "steelblue" : lRet = RGB(70, 130, 180)
            Case "tan" : lRet = RGB(210, 180, 140)
            Case "teal" : lRet = RGB(0, 128, 128)
            Case "thistle" : lRet = RGB(216, 191, 216)
            Case "tomato" : lRet = RGB(255, 99, 71)
            Case "turquoise" : lRet = RGB(64, 224, 208)
            Case "violet" : lRet = RGB(238, 130, 238)
            Case "wheat" : lRet = RGB(245, 222, 179)
            Case "white" : lRet = RGB(255, 255, 255)
            Case "whitesmoke" : lRet = RGB(245, 245, 245)
            Case "yellow" : lRet = RGB(255, 255, 0)
            Case "yellowgreen" : lRet = RGB(154, 205, 50)
            ' -1 cannot collide with any RGB result, because those are never negative, so callers
            ' can tell "none" apart from black (0).
            Case "none" : lRet = -1
            Case Else
                '    ... Handle unspecified css colors.
                If ModGen.InStr(sColorName, "rgb(") > 0 Then
                    ' Position 5 is the character just after an "rgb(" that starts the trimmed
                    ' string. The check above only asks whether ModGen.InStr finds "rgb(" at all.
                    lPos = 5
                    ' Searches for the closing parenthesis from position 5 onward, so text after
                    ' it is ignored.
                    lClosePos = ModGen.InStr(lPos, sColorName, ")")
                    ' The closing parenthesis must sit at position 7 or later, leaving at least
                    ' two characters between the parentheses. For example, "rgb()" gives lClosePos
                    ' = 5 and is skipped, leaving 0.
                    If lClosePos > lPos + 1 Then
                        ' Keeps only the text between the parentheses. For "rgb(10,20,30)",
                        ' lClosePos is 13, so Mid(sColorName, 5, 8) yields "10,20,30".
                        sColorName = Mid(sColorName, lPos, lClosePos - lPos)
                        ' The colour is built only when GetToken returns 3 for the comma split.
                        ' Any other count leaves lRet at 0.
                        If GetToken(sColorName, sVals, ",") = 3 Then
                            ' The parts are read from indexes 1 to 3. Val skips spaces and stops
                            ' at the first non-numeric character, so " 20" reads as 20 and "50%"
                            ' reads as 50. "10,20,30" therefore becomes RGB(10, 20, 30) = 1971210.
                            lRet = RGB(Val(sVals(1)), Val(sVals(2)), Val(sVals(3)))
                        End If
                    End If
                Else
                    ' Check for hex specification
                    If ModGen.InStr(sColorName, "#") = 1 Then
                        ' Drops the leading "#", leaving only the hex digits.
                        sColorName = Mid(sColorName, 2, Len(sColorName) - 1)
                        ' A three-digit form doubles each digit. For example, "f0a" becomes
                        ' "ff00aa", which then goes through the six-digit branch below.
                        If Len(sColorName) = 3 Then
                            '// fix up the short version if necessary
                            sColorName = Mid(sColorName, 1, 1) & _
                              Mid(sColorName, 1, 1) & _
                              Mid(sColorName, 2, 1) & _
                              Mid(sColorName, 2, 1) & _
                              Mid(sColorName, 3, 1) & _
                              Mid(sColorName, 3, 1)
                        End If
                        ' Only exactly six digits are decoded, after any expansion; hex strings of
                        ' other lengths return 0. Each pair is read with Val and an "&H" prefix
                        ' and passed to RGB as red, green and blue. So "#ff00aa" gives RGB(255, 0,
                        ' 170) = 255 + 0*256 + 170*65536 = 11141375. That is not the plain hex
                        ' number 0xFF00AA, because RGB puts red in the low byte.
                        If Len(sColorName) = 6 Then
                            '// translate the hex to integer, getting the proper components in each byte.
                            lRet = RGB(Val("&H" & Mid(sColorName, 1, 2)), _
                              Val("&H" & Mid(sColorName, 3, 2)), _
                              Val("&H" & Mid(sColorName, 5, 2)))
                        End If
                    End If
                End If
        End Select
        ' Every path, including the one after an error, reaches this assignment, so the result is
        ' whatever lRet holds at that point.
        lColorByName = lRet
        Exit Function
lColorByName_Error:
        ' Resume Next continues at the statement after the one that failed. A failure partway
        ' through a branch therefore leaves lRet at 0 or at whatever it held before, and execution
        ' still reaches the return.
        Resume Next

    End Function
End Class
