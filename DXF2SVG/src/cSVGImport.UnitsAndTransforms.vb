' Converts SVG length strings and transform lists into drawing units and 3 x 3 matrices, and maps
' RGB colors to palette indexes. SVGValX and SVGValY read a number with its unit suffix and scale
' it by the ratio held in m_Dx/m_WidthCM or m_Dy/m_HeightCM, falling back to m_DefUnit for bare
' numbers. AnalyzeTransform walks a transform attribute keyword by keyword, converts offsets
' through SVGValX/SVGValY and then ToAvaxX/ToAvaxY, and folds each step into the caller's mat2d
' through oMath1. ArrayHasTrans then tells whether such a matrix differs from the identity.
' NearestPaletteIndexColor tries an exact palette match, then appending the color, and only then
' FindNearestPaletteColor.
Option Strict Off
Option Explicit On

Imports System.Xml.XPath
Imports System.Math
Imports DXFWriter

Partial Friend Class cSVGImport

#Region "Methods"


    ''' <summary>
    ''' Returns True only when a square matrix differs from the identity somewhere, counting from
    ''' index 1 so row and column 0 are ignored; an element matches when FnZero of it (diagonal
    ''' minus 1) returns 1. Nothing gives False. For a (3,3) array UBound is 3, so all nine entries
    ''' must match; a translation in row 3 spoils two of them, leaving 7 and giving True.
    ''' </summary>
    Private Function ArrayHasTrans(ByRef mat2d(,) As Double) As Boolean
        Dim I As Integer
        Dim nCnt As Integer
        Dim J As Integer

        If mat2d Is Nothing Then
            ArrayHasTrans = False
        Else
            ' A non-square array leaves before counting, so the function's default False is
            ' returned.
            If UBound(mat2d, 1) <> UBound(mat2d, 2) Then
                Exit Function
            End If

            For I = 1 To UBound(mat2d, 1)
                For J = 1 To UBound(mat2d, 2)

                    ' Count the elements that match the identity matrix
                    If (I = J And FnZero(mat2d(I, J) - 1) = 1) Or (I <> J And FnZero(mat2d(I, J)) = 1) Then
                        nCnt = nCnt + 1
                    End If
                Next
            Next

            ' Compare count with count of identity matrix
            If nCnt <> UBound(mat2d, 1) ^ 2 Then
                ArrayHasTrans = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Resets the caller's transform-handle list: a nonzero hTransCnt is set to 0 and hTrans is
    ''' shrunk to one element, while a zero count returns with both left as they were.
    ''' </summary>
    Private Sub GS_Lab_Trans(ByRef hTransCnt As Integer, ByRef hTrans() As Integer, ByRef mat2d(,) As Double)
        Dim sKey As String = ""

        If hTransCnt = 0 Then Exit Sub
        hTransCnt = 0
        ReDim hTrans(0)
    End Sub

    Private Function ImportImageToAvax(ByVal sFile As String, ByVal x1 As Double, ByVal y1 As Double, ByVal Width1 As Double, ByVal Height1 As Double, ByVal FillRGB As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Double) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Returns the index of RGBColor in the palette from GetPalette, whose return value is the
    ''' entry count. The order is: exact match first, then appending the color if the palette has
    ''' room and SetPalette accepts it, and only then the closest existing color.
    ''' </summary>
    Private Function NearestPaletteIndexColor(ByVal RGBColor As Integer) As Short
        Dim PalColors() As Integer = Nothing
        Dim PalCnt As Integer
        Dim I As Integer

        PalCnt = GetPalette(PalColors)

        For I = 0 To PalCnt - 1
            If PalColors(I) = RGBColor Then
                NearestPaletteIndexColor = CShort(I)
                Exit Function
            End If
        Next I

        ' The new entry goes at index PalCnt, so a 5-entry palette gives the new color index 5.
        ' When SetPalette fails, the search below covers only the first PalCnt entries, so the
        ' appended color is not a candidate.
        If PalCnt < c_MaxAvaxColors Then
            ReDim Preserve PalColors(PalCnt)
            PalColors(PalCnt) = RGBColor
            If SetPalette(PalColors) Then
                NearestPaletteIndexColor = PalCnt
            Else
                NearestPaletteIndexColor = FindNearestPaletteColor(PalColors, PalCnt, RGBColor)
            End If
        Else
            NearestPaletteIndexColor = FindNearestPaletteColor(PalColors, PalCnt, RGBColor)
        End If
    End Function

    ''' <summary>
    ''' Picks the entry with the smallest squared distance over the low, middle and third bytes of
    ''' the color value, comparing each byte with the same byte of RGBColor.
    ''' </summary>
    Private Function FindNearestPaletteColor(ByRef PalColors() As Integer, ByVal PalCnt As Integer, ByVal RGBColor As Integer) As Short
        Dim I As Integer
        Dim dbDist As Double
        Dim dbBest As Double = -1

        For I = 0 To PalCnt - 1
            ' Example: with entries &H0000FF and &HFF0000 and RGBColor &H0000F0, the first gives
            ' 15^2 = 225 and the second 240^2 + 255^2 = 122625, so index 0 wins.
            dbDist = ((PalColors(I) And &HFF) - (RGBColor And &HFF)) ^ 2 + _
                     (((PalColors(I) \ &H100) And &HFF) - ((RGBColor \ &H100) And &HFF)) ^ 2 + _
                     (((PalColors(I) \ &H10000) And &HFF) - ((RGBColor \ &H10000) And &HFF)) ^ 2
            ' dbBest starts at -1 so the first entry is always taken; the strict comparison keeps
            ' the lower index on a tie. With PalCnt 0 the loop does not run and 0 is returned.
            If dbBest < 0 Or dbDist < dbBest Then
                dbBest = dbDist
                FindNearestPaletteColor = CShort(I)
            End If
        Next I
    End Function

    Private Function IncludePictureFile(ByRef sBmpFile As String, ByRef sTmpBmpFile As String, ByRef nMapMode As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Decides only whether every character of the trimmed text belongs to the allowed set, not
    ''' whether they form a valid number; an empty or blank string returns False. SVGValX and
    ''' SVGValY use it to tell a bare number from one with a unit.
    ''' </summary>
    Private Function IsNumeric(ByRef s1 As String) As Boolean
        Dim nPos As Short
        Dim sCh As String
        Dim sVal As String

        sVal = Trim(s1)
        If Len(sVal) = 0 Then Exit Function

        For nPos = 1 To Len(sVal)
            sCh = Mid(sVal, nPos, 1)
            ' The test is case-sensitive, so "1E5" passes but "1e5" and "12px" return False and
            ' are then read as carrying a unit.
            If InStr("0123456789.+-ED", sCh) = 0 Then
                Exit Function
            End If
        Next nPos

        IsNumeric = True
    End Function

    ''' <summary>
    ''' Turns an SVG length along x into drawing units; an empty string returns 0. Val reads the
    ''' leading number and ignores the suffix, so "12mm" yields 12 before scaling.
    ''' </summary>
    Private Function SVGValX(ByVal sStr As String) As Double
        Dim dbDefUnit As Double
        Dim sUnit As String

        sStr = Trim(sStr)
        If Len(sStr) > 0 Then
            ' Bare numbers and one-character strings use m_DefUnit; otherwise the last two
            ' characters are taken as the unit, so "50%" yields "0%" and lands in Case Else.
            If IsNumeric(sStr) = True Or Len(sStr) = 1 Then
                sUnit = m_DefUnit
            Else
                sUnit = Right(sStr, 2)
            End If

            ' dbDefUnit is m_Dx per m_WidthCM, divided by 10. With m_Dx 2000 and m_WidthCM 20 it
            ' is 10, so "20mm" gives 20 / 10 * 10 = 20. A zero in either field, or the lowercase
            ' unit "px", leaves it at 1, and then "2in" gives 5.08. The test is made before LCase,
            ' so "PX" still gets the ratio.
            If (m_Dx * m_WidthCM) <> 0 And sUnit <> "px" Then
                dbDefUnit = m_Dx / m_WidthCM / 10
            Else
                dbDefUnit = 1
            End If

            ' Each unit is first changed to centimetres (pt by 2.54/72, pc by 2.54/6, in by 2.54,
            ' mm by 1/10) and then multiplied by dbDefUnit. em multiplies by m_FontSize without
            ' dbDefUnit and gives 0 while m_FontSize is 0.
            Select Case LCase(sUnit)

                Case "em"
                    If m_FontSize <> 0 Then
                        SVGValX = m_FontSize * Val(sStr)
                    End If
                Case "px"
                    SVGValX = Val(sStr) * 0.028 * dbDefUnit
                Case "pt"
                    SVGValX = Val(sStr) * 0.035277777777777776 * dbDefUnit
                Case "pc"
                    SVGValX = Val(sStr) * 0.42333333333333334 * dbDefUnit
                Case "cm"
                    SVGValX = Val(sStr) * dbDefUnit
                Case "mm"
                    SVGValX = Val(sStr) / 10 * dbDefUnit
                Case "in"
                    SVGValX = Val(sStr) * 2.54 * dbDefUnit

                Case Else
                    ' A percentage is taken of the full m_Dx, so "50%" with m_Dx 2000 gives 1000;
                    ' any other unknown unit returns the plain number.
                    If Right(sStr, 1) = "%" Then
                        SVGValX = Val(sStr) * m_Dx / 100
                    Else
                        SVGValX = Val(sStr)
                    End If

            End Select
        End If
    End Function

    ''' <summary>
    ''' Same rules as SVGValX, but it uses m_Dy and m_HeightCM for the ratio and the percentage
    ''' base.
    ''' </summary>
    Private Function SVGValY(ByVal sStr As String) As Double
        Dim dbDefUnit As Double
        Dim sUnit As String

        sStr = Trim(sStr)

        If Len(sStr) > 0 Then
            If IsNumeric(sStr) = True Or Len(sStr) = 1 Then
                sUnit = m_DefUnit
            Else
                sUnit = Right(sStr, 2)
            End If

            If (m_Dy * m_HeightCM) <> 0 And sUnit <> "px" Then
                dbDefUnit = m_Dy / m_HeightCM / 10
            Else
                dbDefUnit = 1
            End If

            Select Case LCase(sUnit)
                Case "em"
                    If m_FontSize <> 0 Then
                        SVGValY = m_FontSize * Val(sStr)
                    End If
                Case "px"
                    SVGValY = Val(sStr) * 0.028 * dbDefUnit
                Case "pt"
                    SVGValY = Val(sStr) * 0.035277777777777776 * dbDefUnit
                Case "pc"
                    SVGValY = Val(sStr) * 0.42333333333333334 * dbDefUnit
                Case "cm"
                    SVGValY = Val(sStr) * dbDefUnit
                Case "mm"
                    SVGValY = Val(sStr) / 10 * dbDefUnit
                Case "in"
                    SVGValY = Val(sStr) * 2.54 * dbDefUnit

                Case Else
                    If Right(sStr, 1) = "%" Then
                        SVGValY = Val(sStr) * m_Dy / 100
                    Else
                        SVGValY = Val(sStr)
                    End If

            End Select
        End If
    End Function

    ''' <summary>
    ''' Parses an SVG transform list and multiplies each recognised step into mat2d, returning True
    ''' if at least one step changed it. Each step is built in mat2d_1 from the identity, multiplied
    ''' with mat2d by oMath1.MATmul, and written back with MATputRes. It is then cut out of
    ''' sTransform and the scan restarts, so the steps are used in text order until none remains.
    ''' </summary>
    Private Function AnalyzeTransform(ByVal sTransform As String, ByRef mat2d(,) As Double) As Boolean

        Dim hTransInd As Integer
        Dim hStart As Integer
        Dim hEnd As Integer
        Dim sArg As String
        Dim ArgList() As String = Nothing
        ' Because of Resume Next at ErrHndl, a runtime error in any statement, such as reading
        ' ArgList(1) from an empty argument list, skips that statement and the parse goes on.
        On Error GoTo ErrHndl
        Dim sep As String
        Dim nArgs As Integer

        Dim nOffsetX As Double
        Dim nOffsetY As Double
        Dim mat2d_1(3, 3) As Double
        Dim nDone As Short
        Dim nCharPos As Integer

        Dim dbSx As Double
        Dim dbSy As Double

        Dim dbAngle As Double
        Dim dbSkewX As Double
        Dim dbSkewY As Double
        Dim x As Double
        Dim y As Double

        ' Both scale factors start at 1, so a scale call with an unusable argument count leaves
        ' the matrix unchanged.
        If dbSx = 0 Then
            dbSx = 1
        End If
        If dbSy = 0 Then
            dbSy = 1
        End If

        ' All commas are turned into this single space so GetToken splits "10,20", "10, 20" and
        ' "10 20" alike.
        sep = " "

ScanAgain:
        While True
            ' Each keyword is searched case-insensitively from nCharPos, and a hit counts only if
            ' it starts exactly at nCharPos, so steps are found in the order they appear.
            For nCharPos = 1 To Len(sTransform)
                hTransInd = InStr(nCharPos, UCase(sTransform), UCase("translate"))
                If hTransInd <> 0 And hTransInd = nCharPos Then
                    hStart = InStr(hTransInd + 1, sTransform, "(")
                    If hStart <> 0 Then
                        hEnd = InStr(hStart + 1, sTransform, ")")
                        If hEnd <> 0 Then
                            sArg = Trim(Mid(sTransform, hStart + 1, hEnd - hStart - 1))
                            Replacement(sArg, ", ", ",")
                            Replacement(sArg, " ,", ",")
                            Replacement(sArg, "  ", " ")
                            Replacement(sArg, ",", sep)
                            ' translate with one argument is not applied but is still cut out
                            ' below, so the function can return False for it.
                            If GetToken(sArg, ArgList, sep) = 2 Then
                                nOffsetX = ToAvaxX(SVGValX((ArgList(1))))
                                nOffsetY = ToAvaxY(SVGValY((ArgList(2))))
                                oMath1.MATidn(mat2d_1)
                                oMath1.Move2dMat(nOffsetX, nOffsetY, nDone, mat2d_1)
                                oMath1.MATmul(mat2d_1, mat2d, nDone)
                                oMath1.MATputRes(mat2d, nDone)
                                AnalyzeTransform = True
                            End If

                            ' Removes the text from the keyword through ")" and keeps the rest.
                            ' When ")" is the last character, the list is finished and the
                            ' function returns at once.
                            If hEnd < Len(sTransform) Then
                                sTransform = Left(sTransform, hTransInd - 1) & Right(sTransform, Len(sTransform) - hEnd)
                            Else
                                Exit Function
                            End If
                        Else
                            ' Without a closing ")" the keyword through "(" is dropped so the scan
                            ' cannot find it again; when no "(" follows at all, the keyword is
                            ' passed over and the scan moves on.
                            If hStart < Len(sTransform) Then
                                sTransform = Left(sTransform, hTransInd - 1) & Right(sTransform, Len(sTransform) - hStart)
                            Else
                                Exit Function
                            End If
                        End If
                        ' Restarts the For loop at position 1 on the shortened string; each pass
                        ' removes text, so the loop ends.
                        GoTo ScanAgain
                    End If
                End If

                hTransInd = InStr(nCharPos, UCase(sTransform), UCase("rotate"))
                If hTransInd <> 0 And hTransInd = nCharPos Then
                    hStart = InStr(hTransInd + 1, sTransform, "(")
                    If hStart <> 0 Then
                        hEnd = InStr(hStart + 1, sTransform, ")")
                        If hEnd <> 0 Then
                            sArg = Trim(Mid(sTransform, hStart + 1, hEnd - hStart - 1))
                            Replacement(sArg, ",", sep)
                            Replacement(sArg, "  ", " ")
                            ' The SVG angle is negated before use. rotate(a cx cy) turns about
                            ' (cx, cy), rotate(a) about the origin.
                            nArgs = GetToken(sArg, ArgList, sep)
                            dbAngle = -Val(ArgList(1))
                            x = 0
                            y = 0
                            ' With two arguments, or any count other than 3, the pivot stays at
                            ' the origin.
                            If nArgs = 3 Then x = ToAvaxX(SVGValX(ArgList(2))) : y = ToAvaxY(SVGValY(ArgList(3)))
                            oMath1.MATidn(mat2d_1)
                            oMath1.Rot2dMat(dbAngle, x, y, nDone, mat2d_1)
                            ' Like every transform here, the new matrix goes before mat2d, so the
                            ' transforms of a list apply right to left, as in SVG.
                            oMath1.MATmul(mat2d_1, mat2d, nDone)
                            oMath1.MATputRes(mat2d, nDone)
                            AnalyzeTransform = True

                            If hEnd < Len(sTransform) Then
                                sTransform = Left(sTransform, hTransInd - 1) & Right(sTransform, Len(sTransform) - hEnd)
                            Else
                                Exit Function
                            End If
                        Else
                            If hStart < Len(sTransform) Then
                                sTransform = Left(sTransform, hTransInd - 1) & Right(sTransform, Len(sTransform) - hStart)
                            Else
                                Exit Function
                            End If
                        End If
                        GoTo ScanAgain
                    End If
                End If

                hTransInd = InStr(nCharPos, UCase(sTransform), UCase("scale"))
                If hTransInd <> 0 And hTransInd = nCharPos Then
                    hStart = InStr(hTransInd + 1, sTransform, "(")
                    If hStart <> 0 Then
                        hEnd = InStr(hStart + 1, sTransform, ")")
                        If hEnd <> 0 Then
                            sArg = Trim(Mid(sTransform, hStart + 1, hEnd - hStart - 1))
                            Replacement(sArg, ", ", ",")
                            Replacement(sArg, " ,", ",")
                            Replacement(sArg, "  ", " ")
                            Replacement(sArg, ",", sep)
                            nArgs = GetToken(sArg, ArgList, sep)
                            ' One argument scales both axes equally, so scale(2) gives dbSx = dbSy
                            ' = 2.
                            If nArgs = 2 Then
                                dbSx = Val(ArgList(1))
                                dbSy = Val(ArgList(2))
                            ElseIf nArgs = 1 Then
                                dbSx = Val(ArgList(1))
                                dbSy = dbSx
                            End If

                            ' A zero factor is read as 1, so scale(0) and scale(0 3) do not
                            ' flatten the shape along that axis.
                            If dbSx = 0 Then
                                dbSx = 1
                            End If
                            If dbSy = 0 Then
                                dbSy = 1
                            End If

                            ' A scale of 1 on both axes adds no matrix and does not make the
                            ' function return True.
                            If (Not dbSx = 1) Or (Not dbSy = 1) Then
                                x = 0
                                y = 0
                                oMath1.MATidn(mat2d_1)
                                oMath1.Scale2dMat(dbSx, dbSy, x, y, nDone, mat2d_1)
                                oMath1.MATmul(mat2d_1, mat2d, nDone)
                                oMath1.MATputRes(mat2d, nDone)
                                AnalyzeTransform = True
                            End If

                            If hEnd < Len(sTransform) Then
                                sTransform = Left(sTransform, hTransInd - 1) & Right(sTransform, Len(sTransform) - hEnd)
                            Else
                                Exit Function
                            End If
                        Else
                            If hStart < Len(sTransform) Then
                                sTransform = Left(sTransform, hTransInd - 1) & Right(sTransform, Len(sTransform) - hStart)
                            Else
                                Exit Function
                            End If
                        End If
                        GoTo ScanAgain
                    End If
                End If

                hTransInd = InStr(nCharPos, UCase(sTransform), UCase("skewX"))
                If hTransInd <> 0 And hTransInd = nCharPos Then
                    hStart = InStr(hTransInd + 1, sTransform, "(")
                    If hStart <> 0 Then
                        hEnd = InStr(hStart + 1, sTransform, ")")
                        If hEnd <> 0 Then
                            sArg = Trim(Mid(sTransform, hStart + 1, hEnd - hStart - 1))
                            ' The angle is negated like rotate's, and its FnTan goes to row 2,
                            ' column 1. Since translation sits in row 3, points are row vectors,
                            ' so this adds tan times y to x.
                            dbSkewX = -Val(sArg)
                            oMath1.MATidn(mat2d_1)
                            mat2d_1(2, 1) = oMath1.FnTan(dbSkewX)
                            oMath1.MATmul(mat2d_1, mat2d, nDone)
                            oMath1.MATputRes(mat2d, nDone)
                            AnalyzeTransform = True

                            If hEnd < Len(sTransform) Then
                                sTransform = Left(sTransform, hTransInd - 1) & Right(sTransform, Len(sTransform) - hEnd)
                            Else
                                Exit Function
                            End If
                        Else
                            If hStart < Len(sTransform) Then
                                sTransform = Left(sTransform, hTransInd - 1) & Right(sTransform, Len(sTransform) - hStart)
                            Else
                                Exit Function
                            End If
                        End If
                        GoTo ScanAgain
                    End If
                End If

                ' Unlike the other keywords, skewY is searched from the start of the string; it
                ' still matches only when its first occurrence begins at nCharPos.
                hTransInd = InStr(UCase(sTransform), UCase("skewY"))
                If hTransInd <> 0 And hTransInd = nCharPos Then
                    hStart = InStr(hTransInd + 1, sTransform, "(")
                    If hStart <> 0 Then
                        hEnd = InStr(hStart + 1, sTransform, ")")
                        If hEnd <> 0 Then
                            sArg = Trim(Mid(sTransform, hStart + 1, hEnd - hStart - 1))
                            dbSkewY = -Val(sArg)
                            oMath1.MATidn(mat2d_1)
                            ' Row 1, column 2 adds tan times x to y, the mirror of skewX.
                            mat2d_1(1, 2) = oMath1.FnTan(dbSkewY)
                            oMath1.MATmul(mat2d_1, mat2d, nDone)
                            oMath1.MATputRes(mat2d, nDone)
                            AnalyzeTransform = True

                            If hEnd < Len(sTransform) Then
                                sTransform = Left(sTransform, hTransInd - 1) & Right(sTransform, Len(sTransform) - hEnd)
                            Else
                                Exit Function
                            End If
                        Else
                            If hStart < Len(sTransform) Then
                                sTransform = Left(sTransform, hTransInd - 1) & Right(sTransform, Len(sTransform) - hStart)
                            Else
                                Exit Function
                            End If
                        End If
                        GoTo ScanAgain
                    End If
                End If

                hTransInd = InStr(nCharPos, UCase(sTransform), UCase("matrix"))
                If hTransInd <> 0 And hTransInd = nCharPos Then
                    hStart = InStr(hTransInd + 1, sTransform, "(")
                    If hStart <> 0 Then
                        hEnd = InStr(hStart + 1, sTransform, ")")
                        If hEnd <> 0 Then
                            sArg = Trim(Mid(sTransform, hStart + 1, hEnd - hStart - 1))
                            Replacement(sArg, ", ", ",")
                            Replacement(sArg, " ,", ",")
                            Replacement(sArg, "  ", " ")
                            Replacement(sArg, ",", sep)
                            ' matrix(a b c d e f) needs exactly six values. a to d fill the upper
                            ' 2 x 2 block row-wise, and e and f go into row 3 as the translation.
                            ' b, c and f change sign with the y axis.
                            If GetToken(sArg, ArgList, sep) = 6 Then
                                oMath1.MATidn(mat2d_1)
                                mat2d_1(1, 1) = Val(ArgList(1))
                                mat2d_1(1, 2) = ToAvaxY(Val(ArgList(2)))
                                mat2d_1(2, 1) = ToAvaxY(Val(ArgList(3)))
                                mat2d_1(2, 2) = Val(ArgList(4))
                                mat2d_1(3, 1) = ToAvaxX(Val(ArgList(5)))
                                mat2d_1(3, 2) = ToAvaxY(Val(ArgList(6)))
                                oMath1.MATmul(mat2d_1, mat2d, nDone)
                                oMath1.MATputRes(mat2d, nDone)
                                AnalyzeTransform = True
                            End If

                            If hEnd < Len(sTransform) Then
                                sTransform = Left(sTransform, hTransInd - 1) & Right(sTransform, Len(sTransform) - hEnd)
                            Else
                                Exit Function
                            End If
                        Else
                            If hStart < Len(sTransform) Then
                                sTransform = Left(sTransform, hTransInd - 1) & Right(sTransform, Len(sTransform) - hStart)
                            Else
                                Exit Function
                            End If
                        End If
                        GoTo ScanAgain
                    End If
                End If

            Next
            ' Reached when a full pass finds no keyword at any position, which ends the parse with
            ' the matrix as built so far.
            Exit While
        End While
        Exit Function
ErrHndl:
        Resume Next
    End Function

#End Region

End Class
