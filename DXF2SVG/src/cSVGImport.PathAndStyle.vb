Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Imports System.Text


Partial Friend Class cSVGImport


    '******************************************************************************************
    '*** Import SVG path **********************************************************************
    Private Function ImportPathToAvax(ByVal sPath As String, ByRef FillRGB As Integer, ByRef StrokeRGB As Integer, ByRef StrokeWidth As Double, ByVal iStyle As Short, ByRef mat2d(,) As Double) As Integer()
        Dim iPoint As Integer
        Dim CountElement As Integer
        Dim pNumerElement As Integer
        Dim sToken() As String
        Dim rx, ry, cx, cy, tmpX, tmpY, radius As Double
        Dim cpX As Double, cpY As Double
        Dim V() As Byte
        Dim SegmentPath(,) As Integer
        Dim iCount As Integer
        Dim s As String
        Dim sLeft As String
        Dim Px() As Double, Py() As Double
        Dim k As Integer
        Dim iSectors As Integer
        Dim h() As Integer

        Dim ArX() As Double
        Dim ArY() As Double
        Dim ArZ() As Double
        Dim ArcSegment As Integer
        Dim pxV() As Double, pyV() As Double
        Dim sCmd As String, np As Integer, ox, oy As Double

        Dim ln As Integer
        ' Slot 0 of h stays unused, and shape handles start at index 1. An empty path returns
        ' Nothing.
        ReDim h(0)
        On Error GoTo err_
        If Len(sPath) = 0 Then Exit Function

        iSectors = c_CircleSectors
        ReDim Px(1000)
        ReDim Py(1000)
        s = " "
        V = System.Text.Encoding.Default.GetBytes(sPath)
        ReDim SegmentPath(1, Len(sPath))


        For ln = 0 To UBound(V)
            Select Case V(ln)
                ' These are the ASCII codes of the path command letters A C H L M Q S T V Z and
                ' their lowercase forms. Every other byte belongs to a command's arguments.
                Case 65, 67, 72, 76, 77, 81, 83, 84, 86, 90, 97, 99, 104, 108, 109, 113, 115, 116, 118, 122

                    iCount += 1
                    ' Row 0 holds the 1-based position of the command letter in sPath (V is
                    ' 0-based, Mid is 1-based), and row 1 holds its ASCII code. Slot 0 is unused.
                    SegmentPath(0, iCount) = ln + 1
                    SegmentPath(1, iCount) = V(ln)

                Case Else
            End Select

        Next

        ReDim Preserve SegmentPath(1, iCount)
        For ln = 1 To iCount

            If ln <> iCount Then
                ' Takes the text between this command letter and the next one. For "M10 20L30 40",
                ' M is at 1 and L at 7, so Mid(sPath, 2, 5) gives "10 20".
                sLeft = Trim(Mid$(sPath, SegmentPath(0, ln) + 1, SegmentPath(0, ln + 1) - SegmentPath(0, ln) - 1))
            Else
                sLeft = Trim(Mid$(sPath, SegmentPath(0, ln) + 1, Len(sPath) - SegmentPath(0, ln)))
            End If
            ' ------------------------------
            ' Replace all commas with spaces.
            Replacement(sLeft, ",", s)
            ' Tabs, line breaks and runs of spaces become one space, so GetToken gives no empty tokens.
            sLeft = RegularExpressions.Regex.Replace(sLeft, "\s+", s)
            ' Splits signs off numbers so "10-20" becomes two tokens; "10,-20" first turns into
            ' "10  -20" and the next line collapses it back to one space.
            Replacement(sLeft, "-", s & "-")
            Replacement(sLeft, "  -", s & "-")
            ' Undoes the split for exponents, so "1e-5", which became "1e -5" above, is read as
            ' one number again.
            Replacement(sLeft, "e ", "e")
            Replacement(sLeft, "E ", "E")

            sLeft = Trim(sLeft)

            Select Case SegmentPath(1, ln)
                Case 76, 77
                    'L -lineto
                    'Draws a line from the current point to the given (x,y) coordinate, which becomes the new current point.
                    'A second moveto in the middle of a path is implicitly a lineto command. Implicit lineto commands are also created when the coordinate list for a moveto command contains more than one coordinate.
                    CountElement = GetToken(sLeft, sToken, s)
                    ' A moveto while points are pending ends the current subpath, which is stored
                    ' as a separate shape before the new subpath starts.
                    If SegmentPath(1, ln) = 77 Then GS_Lab_AddPath(iPoint, Px, Py, h, FillRGB, StrokeRGB, StrokeWidth, iStyle, mat2d)

                    ' With an odd number of values, only the first pair is kept, or nothing if
                    ' there is a single value. For example, 5 values keep 1 pair and 1 value keeps
                    ' none.
                    If CountElement Mod 2 <> 0 Then
                        If CountElement > 2 Then
                            CountElement = 2
                        Else
                            CountElement = 0
                        End If
                    End If

                    For pNumerElement = 1 To CountElement Step 2
                        tmpX = SVGValX(sToken(pNumerElement))
                        tmpY = SVGValY(sToken(pNumerElement + 1))
                        iPoint = iPoint + 1

                        If iPoint > 1000 Then ReDim Preserve Px(iPoint), Py(iPoint)

                        Px(iPoint) = tmpX
                        Py(iPoint) = tmpY
                    Next

                Case 108, 109
                    'l lineto
                    'Draws a line from the current point to the given (x,y) coordinate, which becomes the new current point.
                    'A second moveto in the middle of a path is implicitly a lineto command. Implicit lineto commands are also created when the coordinate list for a moveto command contains more than one coordinate.
                    CountElement = GetToken(sLeft, sToken, s)
                    If SegmentPath(1, ln) = 109 Then GS_Lab_AddPath(iPoint, Px, Py, h, FillRGB, StrokeRGB, StrokeWidth, iStyle, mat2d)

                    If CountElement Mod 2 <> 0 Then
                        If CountElement > 2 Then
                            CountElement = 2
                        Else
                            CountElement = 0
                        End If
                    End If

                    For pNumerElement = 1 To CountElement Step 2
                        ' Relative commands add to tmpX/tmpY, the current point in SVG units. It
                        ' carries across commands and subpaths and starts at 0.
                        tmpX = tmpX + SVGValX(sToken(pNumerElement))
                        tmpY = tmpY + SVGValY(sToken(pNumerElement + 1))
                        iPoint = iPoint + 1

                        If iPoint > 1000 Then ReDim Preserve Px(iPoint), Py(iPoint)

                        Px(iPoint) = tmpX
                        Py(iPoint) = tmpY
                    Next

                Case 72, 104
                    'H - horizontial lineto
                    'Draws a horizontal line from the current point (cpx, cpy) to (x, cpy). Multiple x values can be provided (although usually this doesn't make sense). As with L, relative H moves the point by x.
                    CountElement = GetToken(sLeft, sToken, s)

                    For pNumerElement = 1 To CountElement

                        ' H changes only x and V changes only y. The other coordinate is kept from
                        ' the current point.
                        If SegmentPath(1, ln) = 72 Then
                            tmpX = SVGValX(sToken(pNumerElement))
                        Else
                            tmpX = tmpX + SVGValX(sToken(pNumerElement))
                        End If

                        iPoint = iPoint + 1

                        If iPoint > 1000 Then ReDim Preserve Px(iPoint), Py(iPoint)

                        Px(iPoint) = tmpX
                        Py(iPoint) = tmpY
                    Next

                Case 86, 118
                    'V - vertical lineto
                    'Draws a vertical line from the current point (cpx, cpy) to (cpx, y). Multiple y values can be provided. As with L, relative V moves the point by y.
                    CountElement = GetToken(sLeft, sToken, s)

                    For pNumerElement = 1 To CountElement

                        If SegmentPath(1, ln) = 86 Then
                            tmpY = SVGValY(sToken(pNumerElement))
                        Else
                            tmpY = tmpY + SVGValY(sToken(pNumerElement))
                        End If

                        iPoint = iPoint + 1

                        If iPoint > 1000 Then ReDim Preserve Px(iPoint), Py(iPoint)

                        Px(iPoint) = tmpX
                        Py(iPoint) = tmpY
                    Next

                Case 65, 97
                    'A - elliptical arc
                    'Draws an elliptical arc from the current point to (x, y). The size and orientation of the ellipse are defined by two radii (rx, ry) and an x-axis-rotation, which indicates how the ellipse as a whole is rotated relative to the current coordinate system. The center (cx, cy) of the ellipse is calculated automatically to satisfy the constraints imposed by the other parameters. large-arc-flag and sweep-flag contribute to the automatic calculations and help determine how the arc is drawn.
                    CountElement = GetToken(sLeft, sToken, s)

                    ' An arc needs 7 values: rx ry rotation large-arc sweep x y. With a count that
                    ' is not a multiple of 7, only the first 7 are used, or none if there are
                    ' fewer.
                    If CountElement Mod 7 <> 0 Then
                        If CountElement > 7 Then
                            CountElement = 7
                        Else
                            CountElement = 0
                        End If
                    End If

                    For pNumerElement = 1 To CountElement Step 7
                        cpX = tmpX
                        cpY = tmpY

                        'X and y coordinates to define the endpoint of the path segment.
                        If SegmentPath(1, ln) = 65 Then
                            tmpX = SVGValX(sToken(pNumerElement + 5))
                            tmpY = SVGValY(sToken(pNumerElement + 6))
                        Else
                            tmpX = tmpX + SVGValX(sToken(pNumerElement + 5))
                            tmpY = tmpY + SVGValY(sToken(pNumerElement + 6))
                        End If

                        ' Only arcs with equal, nonzero radii and zero rotation are approximated
                        ' by points. Any other arc appends its end point alone.
                        If Val(sToken(pNumerElement)) = Val(sToken(pNumerElement + 1)) And Val(sToken(pNumerElement)) <> 0 And Val(sToken(pNumerElement + 2)) = 0 Then
                            'building a circle
                            radius = SVGValX(sToken(pNumerElement))
                            ' (cx, cy) is half the chord. The centre (rx, ry) lies on the chord's
                            ' perpendicular bisector, on the side the large-arc and sweep flags select
                            ' (the SVG rule); a radius shorter than half the chord grows to it.
                            cx = (tmpX - cpX) / 2
                            cy = (tmpY - cpY) / 2
                            rx = Math.Sqrt(Math.Max(0, radius ^ 2 / (cx ^ 2 + cy ^ 2) - 1))
                            If Val(sToken(pNumerElement + 3)) = Val(sToken(pNumerElement + 4)) Then rx = -rx
                            ry = cpY + cy + rx * cx
                            rx = cpX + cx - rx * cy
                            Dim LenArc As Double
                            If ArcSegmentsLength <> 0 Then
                                LenArc = 2 * Math.PI * radius
                                ' Sector count is the circle length divided by ArcSegmentsLength,
                                ' clamped to the min/max. Radius 10 with segment length 2 gives
                                ' about 62.8 / 2, so 31 sectors. When ArcSegmentsLength is 0, the
                                ' default c_CircleSectors is kept.
                                iSectors = Int(LenArc / ArcSegmentsLength)
                                If iSectors < c_MinCircleSectors Then iSectors = c_MinCircleSectors
                                If iSectors > c_MaxCircleSectors Then iSectors = c_MaxCircleSectors
                            End If


                            ' GetArcVertices runs counter-clockwise (by rising angle) from its first
                            ' point to its second, which in SVG's y-down axes is the sweep-flag 1
                            ' direction. For flag 0 it runs from the end to the start and is read
                            ' backwards. The start point, stored already, is skipped.
                            k = Val(sToken(pNumerElement + 4))
                            If oMath1.GetArcVertices(IIf(k, cpX, tmpX), IIf(k, cpY, tmpY), IIf(k, tmpX, cpX), IIf(k, tmpY, cpY), rx, ry, iSectors, ArX, ArY, ArZ, False) Then
                                For ArcSegment = IIf(k, 2, UBound(ArX) - 1) To IIf(k, UBound(ArX), 1) Step 2 * k - 1
                                    iPoint = iPoint + 1
                                    If iPoint > 1000 Then ReDim Preserve Px(iPoint), Py(iPoint)
                                    Px(iPoint) = ArX(ArcSegment)
                                    Py(iPoint) = ArY(ArcSegment)


                                Next
                            End If

                        Else
                            iPoint = iPoint + 1

                            If iPoint > 1000 Then ReDim Preserve Px(iPoint), Py(iPoint)

                            Px(iPoint) = tmpX
                            Py(iPoint) = tmpY
                        End If


                    Next pNumerElement
                Case 67, 99, 81, 113, 84, 116, 83, 115
                    'C - curve command
                    'Draws a cubic Bezier curve from the current point to (x,y) using (x1,y1) as the control point at the beginning of the curve and (x2,y2) as the control point at the end of the curve.
                    'Q - quadratic curve command
                    'Draws a quadratic Bezier curve from the current point to (x,y) using (x1,y1) as the control point.
                    'T - smooth quadratic curve command
                    'Draws a quadratic Bezier curve from the current point to (x,y). The control point is assumed to be the reflection of the control point on the previous command relative to the current point. (If there is no previous command or if the previous command was not a Q, q, T or t, assume the control point is coincident with the current point.)
                    'S - smooth curve command
                    'Draws a cubic Bezier curve from the current point to (x,y). The first control point is assumed to be the reflection of the second control point on the previous command relative to the current point. (If there is no previous command or if the previous command was not an C, c, S or s, assume the first control point is coincident with the current point.) (x2,y2) is the second control point (i.e., the control point at the end of the curve).
                    'Lowercase letters are relative.
                    CountElement = GetToken(sLeft, sToken, s)
                    sCmd = UCase(Chr(SegmentPath(1, ln)))
                    ' Values per segment: C 6, S and Q 4, T 2.
                    np = IIf(sCmd = "C", 6, IIf(sCmd = "T", 2, 4))
                    ' (cpX, cpY) is the control point S and T reflect; after a command of another
                    ' kind it is the current point.
                    If InStr(IIf(sCmd = "S", "CS", "QT"), UCase(Chr(SegmentPath(1, ln - 1)))) = 0 Then cpX = tmpX : cpY = tmpY

                    ' pxV/pyV get the current point, then per segment the two control points of a
                    ' cubic curve and the end point, which becomes the current point.
                    ReDim pxV(3 * (CountElement \ np) + 1)
                    ReDim pyV(UBound(pxV))
                    pxV(1) = tmpX
                    pyV(1) = tmpY
                    k = 1
                    For pNumerElement = 1 To CountElement - np + 1 Step np
                        ' Lowercase (relative) values add the segment's start point.
                        If SegmentPath(1, ln) > 96 Then ox = tmpX : oy = tmpY Else ox = 0 : oy = 0
                        If sCmd = "C" Then
                            pxV(k + 1) = ox + SVGValX(sToken(pNumerElement))
                            pyV(k + 1) = oy + SVGValY(sToken(pNumerElement + 1))
                        Else
                            pxV(k + 1) = 2 * tmpX - cpX
                            pyV(k + 1) = 2 * tmpY - cpY
                        End If
                        If np > 2 Then
                            cpX = ox + SVGValX(sToken(pNumerElement + np - 4))
                            cpY = oy + SVGValY(sToken(pNumerElement + np - 3))
                        Else
                            cpX = pxV(k + 1)
                            cpY = pyV(k + 1)
                        End If
                        pxV(k + 2) = cpX
                        pyV(k + 2) = cpY
                        pxV(k + 3) = ox + SVGValX(sToken(pNumerElement + np - 2))
                        pyV(k + 3) = oy + SVGValY(sToken(pNumerElement + np - 1))
                        If sCmd = "Q" Or sCmd = "T" Then
                            ' A quadratic curve is the cubic one with the control points
                            ' P0 + 2/3(P1 - P0) and P2 + 2/3(P1 - P2).
                            pxV(k + 1) = tmpX + 2 / 3 * (cpX - tmpX)
                            pyV(k + 1) = tmpY + 2 / 3 * (cpY - tmpY)
                            pxV(k + 2) = pxV(k + 3) + 2 / 3 * (cpX - pxV(k + 3))
                            pyV(k + 2) = pyV(k + 3) + 2 / 3 * (cpY - pyV(k + 3))
                        End If
                        k = k + 3
                        tmpX = pxV(k)
                        tmpY = pyV(k)
                    Next
                    If CubicBezierVertices(AvaxPolylineType.Bezier_pt, pxV, pyV, ArX, ArY, ArZ, avIndex) = True Then

                        ' The first vertex is the current point, stored already.
                        For pNumerElement = 2 To UBound(ArX)

                            iPoint = iPoint + 1

                            If iPoint > 1000 Then
                                ReDim Preserve Px(iPoint)
                                ReDim Preserve Py(iPoint)
                            End If
                            Px(iPoint) = ArX(pNumerElement)
                            Py(iPoint) = ArY(pNumerElement)

                        Next
                    End If

                Case 90, 122
                    'Z and z - closepath command
                    'Connects the current point with the initial point of the current subpath, closing the current subpath
                    If iPoint > 0 Then
                        ' After closing, the current point returns to the subpath start, so a
                        ' relative command that follows measures from there. Px(1) is still in SVG
                        ' units at this point.
                        tmpX = Px(1)
                        tmpY = Py(1)

                        iPoint = iPoint + 1
                        If iPoint > 1000 Then ReDim Preserve Px(iPoint), Py(iPoint)
                        Px(iPoint) = tmpX
                        Py(iPoint) = tmpY
                        ' Appends the start point to close the ring, then stores the subpath as a
                        ' shape and resets iPoint and Px/Py.
                        GS_Lab_AddPath(iPoint, Px, Py, h, FillRGB, StrokeRGB, StrokeWidth, iStyle, mat2d)
                    End If
                Case Else
            End Select
        Next ln


        ' Flushes points left after the last Z or M. It does nothing when none remain.
        GS_Lab_AddPath(iPoint, Px, Py, h, FillRGB, StrokeRGB, StrokeWidth, iStyle, mat2d)
        ImportPathToAvax = VB6.CopyArray(h)
        Exit Function
err_:
        Resume Next
    End Function

    ''' <summary>
    ''' Fills xV/yV/zV from index 1 with points on cubic Bezier curves: pxV/pyV hold the start point
    ''' at 1, then three points (two control points and the end) per curve, each curve starting
    ''' where the one before ends. Each curve gets c_CircleSectors / 4 steps. Only Bezier_pt is
    ''' asked for.
    ''' </summary>
    Private Function CubicBezierVertices(ByRef PolylineType As AvaxPolylineType, ByRef pxV() As Double, ByRef pyV() As Double, ByRef xV() As Double, ByRef yV() As Double, ByRef zV() As Double, ByRef mIndex As Integer) As Boolean
        Dim i, j, n As Integer
        Dim t As Double
        n = c_CircleSectors \ 4
        ReDim xV(n * ((UBound(pxV) - 1) \ 3) + 1), yV(UBound(xV)), zV(UBound(xV))
        xV(1) = pxV(1)
        yV(1) = pyV(1)
        For j = 1 To UBound(pxV) - 3 Step 3
            For i = 1 To n
                t = i / n
                xV(n * (j \ 3) + i + 1) = (1 - t) ^ 3 * pxV(j) + 3 * (1 - t) ^ 2 * t * pxV(j + 1) + 3 * (1 - t) * t ^ 2 * pxV(j + 2) + t ^ 3 * pxV(j + 3)
                yV(n * (j \ 3) + i + 1) = (1 - t) ^ 3 * pyV(j) + 3 * (1 - t) ^ 2 * t * pyV(j + 1) + 3 * (1 - t) * t ^ 2 * pyV(j + 2) + t ^ 3 * pyV(j + 3)
            Next
        Next
        CubicBezierVertices = UBound(xV) > 1
    End Function

    Private Sub GS_Lab_AddPath(ByRef iPoint As Integer, ByRef Px() As Double, ByRef Py() As Double, ByRef h() As Integer, ByRef FillRGB As Integer, ByRef StrokeRGB As Integer, ByRef StrokeWidth As Double, ByVal iStyle As Short, ByRef mat2d(,) As Double)
        Dim i As Integer
        Dim OpacityPercentage As Double = 100
        Dim FillPattern As Integer

        If iPoint > 0 Then

            ' Trims the arrays to exactly iPoint points, so the shape gets no trailing unused
            ' slots. The conversion to Avax coordinates happens in place.
            ReDim Preserve Px(iPoint)
            ReDim Preserve Py(iPoint)
            For i = 1 To iPoint

                Px(i) = ToAvaxX(Px(i))
                Py(i) = ToAvaxY(Py(i))
            Next

            ReDim Preserve h(UBound(h) + 1)
            h(UBound(h)) = ImportShapeToAvax(Px, Py, FillRGB, FillPattern, StrokeRGB, StrokeWidth, iStyle, OpacityPercentage, mat2d)


            ' iPoint and the arrays are ByRef, so this resets the caller's point count and buffers
            ' for the next subpath.
            iPoint = 0

            ReDim Px(1000)
            ReDim Py(1000)
        End If
    End Sub
    Private Function GetFillPatternId(ByVal sString As String) As Integer
        Dim i, i2 As Integer
        i = InStr(sString.ToLower, "url(#")

        ' Only a value that starts with "url(#" names a pattern. The id runs up to the first ")",
        ' so "url(#p1)" gives "p1".
        If i = 1 Then
            i2 = InStr(i + 1, sString.ToLower, ")")
            If i2 Then
                GetFillPatternId = PatternExist(Mid(sString, i + Len("url(#"), i2 - (i + Len("url(#"))))

            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the 1-based position of the first matching id in sDefsIds, or 0 if none matches.
    ''' Slot 0 is never checked.
    ''' </summary>
    Private Function PatternExist(ByVal PatId As String) As Integer
        Dim j As Integer
        PatternExist = 0
        For j = 1 To UBound(sDefsIds)
            If PatId = sDefsIds(j) Then
                PatternExist = j
                Exit Function
            End If

        Next

    End Function

    Private Function GetStyle(ByVal sStyle As String, ByRef FillRGB As Integer, ByRef FillPattern As Integer, ByRef StrokeRGB As Integer, ByRef StrokeWidth As Double, ByRef FontSize As Double, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikethrough As Boolean, ByRef TextFontNumber As Short, Optional ByRef fBoldChanged As Boolean = False, Optional ByRef fItalicChanged As Boolean = False, Optional ByRef fUnderlineChanged As Boolean = False, Optional ByRef fStrikethroughChanged As Boolean = False, Optional ByRef fTextSpan As Boolean = False) As Boolean
        GetStyle = False
        ' The whole style is lowercased, and ";" is appended so the last property also finds its
        ' terminator. Only the first occurrence of each property is read.
        sStyle = Trim(LCase(sStyle))
        ' Returns False only for an empty style. Outputs then keep their incoming values.
        If Len(sStyle) = 0 Then Exit Function
        Dim s As String
        Dim i As Short

        sStyle = sStyle & ";"


        Dim sSearch As String
        Dim i2 As Short, dblVal As Double
        '*** fill
        sSearch = "fill:"
        ' With no fill, the result is -1. FillPattern is left unchanged when no fill property is
        ' present.
        FillRGB = -1
        i = InStr(sStyle, sSearch)
        If i Then
            i2 = InStr(i, sStyle, ";")
            If i2 Then
                s = Mid(sStyle, i + Len(sSearch), i2 - i - Len(sSearch))

                Replacement(s, Chr(34), vbNullString)
                Replacement(s, "'", vbNullString)
                s = Trim(s)
                FillPattern = GetFillPatternId(s)

                ' The colour is parsed only when the fill did not name a known pattern.
                If FillPattern = 0 Then FillRGB = lColorByName(s)

            End If
        End If

        '*** stroke
        sSearch = "stroke:"
        StrokeRGB = 0
        i = InStr(sStyle, sSearch)
        If i Then
            i2 = InStr(i, sStyle, ";")
            If i2 Then
                s = Mid(sStyle, i + Len(sSearch), i2 - i - Len(sSearch))
                Replacement(s, Chr(34), vbNullString)
                Replacement(s, "'", vbNullString)
                s = Trim(s)

                StrokeRGB = lColorByName(s)
            End If
        End If

        '*** stroke-width
        sSearch = "stroke-width:"
        StrokeWidth = 0
        i = InStr(sStyle, sSearch)
        If i Then
            i2 = InStr(i, sStyle, ";")
            If i2 Then
                s = Mid(sStyle, i + Len(sSearch), i2 - i - Len(sSearch))

                Replacement(s, Chr(34), vbNullString)
                Replacement(s, "'", vbNullString)
                s = Trim(s)


                ' True only when s is a plain non-negative number, because Str puts a space before
                ' it. "2" matches, while "2px", "-1" and "0.5" do not ("0.5" gives " .5"), so they
                ' go through SVGValX.
                If Str(Val(s)) = " " & s Then
                    dblVal = Val(s)
                    ' A zero width falls back to m_DefStrokeWidth.
                    If dblVal <= 0 Then dblVal = m_DefStrokeWidth
                    If fNoViewBox And m_InitUnit <> "px" Then
                        ' Without a viewBox, and with a unit other than px, a unitless width is
                        ' scaled by m_DefStrokeWidth.
                        dblVal = dblVal * m_DefStrokeWidth
                    End If

                    StrokeWidth = dblVal
                Else
                    StrokeWidth = SVGValX(s)
                End If
            End If
        End If

        '*** font-size
        sSearch = "font-size:"
        FontSize = 0
        i = InStr(sStyle, sSearch)
        If i Then
            i2 = InStr(i, sStyle, ";")
            If i2 Then
                s = Mid(sStyle, i + Len(sSearch), i2 - i - Len(sSearch))

                Replacement(s, Chr(34), vbNullString)
                Replacement(s, "'", vbNullString)
                s = Trim(s)
                If fNoViewBox Then
                    If m_InitUnit = "cm" Then
                        If IsNumeric(s) Then
                            ' A unitless size under a cm unit is converted to points, where
                            ' 72/2.54 is points per centimetre. For example, 1 becomes about
                            ' 18.43pt.
                            s = Trim(Str(Val(s) * 0.65 * (72 / 2.54))) & "pt"
                        End If
                    End If
                End If


                If InStr(s, "pt") Then
                    FontSize = pFontSize(Val(s))
                Else
                    FontSize = SVGValY(s)
                    ' Non-pt sizes are divided by 0.9, so 9 becomes 10.
                    FontSize = FontSize / SVGTextHeightFactor
                End If



            End If
        End If

        '*** font-weight
        sSearch = "font-weight:"
        fBold = False
        i = InStr(sStyle, sSearch)
        If i Then
            i2 = InStr(i, sStyle, ";")
            If i2 Then
                s = Mid(sStyle, i + Len(sSearch), i2 - i - Len(sSearch))
                Replacement(s, Chr(34), vbNullString)
                Replacement(s, "'", vbNullString)
                s = Trim(s)
                If s = "bold" Then fBold = True
                ' The changed flag is set for any font-weight, so "normal" reports a change to not
                ' bold. Font-style works the same way.
                fBoldChanged = True
            End If
        End If

        '*** font-style
        sSearch = "font-style:"
        fItalic = False
        i = InStr(sStyle, sSearch)
        If i Then
            i2 = InStr(i, sStyle, ";")
            If i2 Then
                s = Mid(sStyle, i + Len(sSearch), i2 - i - Len(sSearch))
                Replacement(s, Chr(34), vbNullString)
                Replacement(s, "'", vbNullString)
                s = Trim(s)

                If s = "italic" Then fItalic = True
                fItalicChanged = True
            End If
        End If

        '*** font-family
        sSearch = "font-family:"

        i = InStr(sStyle, sSearch)

        If i Then
            i2 = InStr(i, sStyle, ";")
            If i2 Then
                s = Mid(sStyle, i + Len(sSearch), i2 - i - Len(sSearch))

                Replacement(s, Chr(34), vbNullString)
                Replacement(s, "'", vbNullString)
                s = Trim(s)

                ' TextFontNumber is only written when a font-family is present.
                TextFontNumber = GetFontNumber(s)

            End If
        End If


        '*** text-decoration

        sSearch = "text-decoration:"
        fUnderline = False
        fStrikethrough = False
        i = InStr(sStyle, sSearch)
        If i Then
            i2 = InStr(i, sStyle, ";")
            If i2 Then
                s = Mid(sStyle, i + Len(sSearch), i2 - i - Len(sSearch))
                Replacement(s, Chr(34), vbNullString)
                Replacement(s, "'", vbNullString)
                s = Trim(s)
                ' Only "underline" and "line-through" set their changed flags. Any other value
                ' clears both flags without marking a change.
                If s = "underline" Then
                    fUnderline = True
                    fUnderlineChanged = True

                ElseIf s = "line-through" Then
                    fStrikethrough = True
                    fStrikethroughChanged = True
                End If
            End If
        End If


        GetStyle = True

        Exit Function

    End Function

    Private Function GetLineStyle(ByRef sStrokeDashArray As String) As Integer
        Dim sLineStyle() As String, sLine As String
        Dim sToken() As String
        Dim LineSvgNum As Short, i As Short
        sLine = Replace(sStrokeDashArray, " ", Nothing)
        sLine = CorrectSVGLineStyle(sLine)
        Dim iLineStyle As Short

        Dim Item As String
        Dim Count As Short


        iLineStyle = GetLineStyles(sLineStyle)


        For i = 1 To iLineStyle
            Item = sLineStyle(i)

            ' A stored entry is "name, pattern". Only the pattern is compared, with signs and
            ' spaces removed, so gap lengths stored as negatives still match.
            Item = Mid(Item, InStr(Item, ",") + 1)
            Item = Replace(Item, "-", Nothing)
            Item = Replace(Item, " ", Nothing)


            If Item = sLine Then
                GetLineStyle = i
                Exit Function

            End If

        Next
        ' At 255 styles no new style is added, and the result is 0.
        If iLineStyle = c_MaxAvaxLineStyles Then Exit Function

        For i = 1 To iLineStyle
            Item = sLineStyle(i)

            Item = Left(Item, InStr(Item, ",") - 1)
            If Left(Item, 3) = "SVG" Then
                ' The number after "SVG" is read, so "SVG12" gives 12.
                If Val(Mid(Item, 4)) > LineSvgNum Then LineSvgNum = Val(Mid(Item, 4))
            End If
        Next
        sToken = Split(sLine, ",")
        Count = ALen(sToken)
        Dim flag As Boolean

        flag = True

        For i = 0 To Count - 1

            ' Values are rounded to 2 decimals, and every second value (the gaps) gets a minus
            ' sign. For example, "5,3" is stored as "5, -3".
            sToken(i) = Trim(Str(Math.Round(Val(sToken(i)), 2)))

            flag = Not flag

            If flag Then


                sToken(i) = "-" & sToken(i)

            End If
        Next

        sLine = Nothing
        For i = 0 To Count - 1
            sLine = sLine & sToken(i) & ", "
        Next
        sLine = Left(sLine, Len(sLine) - 2)

        LineSvgNum = LineSvgNum + 1
        Item = "SVG" & (LineSvgNum) & ", " & sLine

        iLineStyle = iLineStyle + 1
        ReDim Preserve sLineStyle(iLineStyle)
        sLineStyle(iLineStyle) = Item
        ' Stores the extended table and returns the new style's 1-based index.
        SetLineStyles(sLineStyle)
        GetLineStyle = iLineStyle
    End Function

    Private Function CorrectSVGLineStyle(ByVal sLineStyle As String) As String
        Dim sToken() As String
        Dim i As Short
        sToken = Split(sLineStyle, ",")


        For i = 0 To UBound(sToken)
            ' Only a token exactly equal to "0.03" is changed to "0". Tokens are joined again with
            ' commas and no spaces.
            If sToken(i) = "0.03" Then sToken(i) = "0"
        Next

        sLineStyle = Nothing

        For i = 0 To UBound(sToken)
            sLineStyle = sLineStyle & sToken(i) & ","
        Next

        CorrectSVGLineStyle = Left(sLineStyle, Len(sLineStyle) - 1)
    End Function
End Class
