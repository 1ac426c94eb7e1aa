' Geometry routines for 2D and 3D work: line equations, line and segment intersection,
' perpendicular feet, circles through three points, extending, trimming and filleting segments,
' Cohen–Sutherland clipping, polygon area, centroid and crossing tests, vertex generation for
' shapes, and homogeneous transformation matrices. Angles are in degrees throughout. Arrays are
' used 1-based with index 0 unused, so an upper bound of 0 means empty, and closed shapes repeat
' their first vertex in the last slot. Points are row vectors (x, y, 1) multiplied by 3×3
' matrices, so translation sits in row 3 and a chain of matrices applies left to right. MATmul
' leaves its product in Reslt until MATputRes copies it out.
Imports Microsoft.VisualBasic.Compatibility.VB6
Friend Class cAvMath
    Enum AvaxPolygonsComp
        In_p = 1
        Out_p = 2
        Cross_p = 3
        ExtContact_p = 4
    End Enum
    ''' <summary>
    ''' Holds the product from the last MATmul until MATputRes copies it out and sets it to Nothing,
    ''' so a second MATmul before the MATputRes loses the first product.
    ''' </summary>
    Private Reslt(,) As Double
    Private Const VertRec As Short = 8
    ''' <summary>
    ''' Used to convert degrees to radians in FnCos, FnSin, FnTan and FnArcTan, and in the circle
    ''' and ellipse formulas.
    ''' </summary>
    Private Const pi As Double = 3.14159265358979
    ''' <summary>
    ''' Rounds a positive value to akr1 decimal places by scaling by 10^akr1, rounding to an integer
    ''' with strogS and scaling back; zero and negative values are left unchanged. Example with akr1
    ''' = 5: 1.234567 becomes 123456.7, then 123457, then 1.23457.
    ''' </summary>
    Private Sub strogilS(ByRef bs As Double, ByRef akr1 As Double)
        If bs > 0 Then
            If akr1 <> 0 Then
                Dim ak As Double = 10 ^ akr1
                Dim sm As Double = bs * ak
                strogS(sm)
                bs = sm / ak
            Else
                strogS(bs)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rounds a positive value to the nearest integer: the fraction k - Int(k) is stored in a
    ''' Short, and that conversion rounds it to 0 or 1, which is then added back to the integer
    ''' part. Because the conversion rounds half to even, an exact .5 fraction becomes 0, so 2.5
    ''' gives 2 while 2.7 gives 3.
    ''' </summary>
    Private Sub strogS(ByRef k As Double)
        If k > 0 Then
            Dim t As Short
            t = k - Int(k)
            k = Int(k) + t
        End If
    End Sub
    ''' <summary>
    ''' Signed form of strogS: it multiplies by the sign to work on the magnitude, rounds the
    ''' fraction the same way, then restores the sign, so -2.7 becomes -3. Zero stays zero because
    ''' Math.Sign(0) is 0.
    ''' </summary>
    Private Sub Strog(ByRef k As Double)
        Dim pr As Double
        pr = Math.Sign(k)
        k = k * pr
        Dim t As Short
        t = k - Int(k)
        k = Int(k) + t
        k = k * pr
    End Sub
    ''' <summary>
    ''' Signed form of strogilS that rounds to akrv1 decimal places through Strog. The sign is
    ''' removed first and restored last, so -1.234567 with 5 places gives -1.23457.
    ''' </summary>
    Private Sub Strogil(ByRef bs As Double, ByRef akrv1 As Double)
        Dim pr As Double
        pr = Math.Sign(bs)
        bs = bs * pr
        If akrv1 <> 0 Then
            Dim ak As Double = 10 ^ akrv1
            Dim sm As Double = bs * ak
            Strog(sm)
            bs = sm / ak
        Else
            Strog(bs)
        End If
        bs = bs * pr
    End Sub
    ''' <summary>
    ''' Rounds a positive value up to akrv1 decimal places through StrogUp; zero and negatives are
    ''' left as they are. With 2 places, 1.231 becomes 123.1, then 124, then 1.24.
    ''' </summary>
    Private Sub StrogilUp(ByRef bs As Double, ByRef akrv1 As Double)
        If bs > 0 Then
            If akrv1 <> 0 Then
                Dim ak As Double = 10 ^ akrv1
                Dim sm As Double = bs * ak
                StrogUp(sm)
                bs = sm / ak
            Else
                StrogUp(bs)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Ceiling for positive values: 2.1 becomes 3, while 2.0 stays 2 because it is not greater than
    ''' its integer part.
    ''' </summary>
    Private Sub StrogUp(ByRef k As Double)
        If k > 0 Then
            If k > Int(k) Then k = Int(k) + 1
        End If
    End Sub
    ''' <summary>
    ''' Builds the implicit line A·x + B·y + C = 0 through the two points. C is chosen so that the
    ''' first point satisfies it, and (A, B) is normal to the segment. For (0,0)–(2,2) this gives A
    ''' = -2, B = 2, C = 0. The inputs are copied to locals first, so the result stays correct even
    ''' if a caller passes the same variable as an input and an output.
    ''' </summary>
    Private Sub LineABC(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef A As Double, ByRef B As Double, ByRef C As Double)
        Dim x11 As Double = x1
        Dim y11 As Double = y1
        Dim x22 As Double = x2
        Dim y22 As Double = y2
        A = y11 - y22
        B = x22 - x11
        C = -x11 * A - y11 * B
    End Sub
    ''' <summary>
    ''' Intersects the infinite lines through the two segments and classifies the result in ans. -1
    ''' means the lines coincide or the second segment is a single point. 0 means they are parallel.
    ''' 3 means the point lies on both segments, or 5 if it equals an endpoint exactly. 1 means it
    ''' lies on the first segment only, 2 on the second only, and 4 on neither. xin and yin receive
    ''' the point.
    ''' </summary>
    Public Sub InterSectLinesX(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef x3 As Double, ByRef y3 As Double, ByRef x4 As Double, ByRef y4 As Double, ByRef xin As Double, ByRef yin As Double, ByRef ans As Short)
        Dim okn1, okn2 As Short
        Dim A, B, C As Double
        Dim dt As Double
        Dim x22, y22 As Double
        Dim x33, y33 As Double
        LineABC(x1, y1, x2, y2, A, B, C)
        Dim A2, B2, C2 As Double
        LineABC(x3, y3, x4, y4, A2, B2, C2)
        ' Catches identical coefficient sets first. The same line built from a different point
        ' pair has coefficients scaled by some factor, and the ratio tests below cover that case.
        If Math.Abs(A - A2) < 0.01 And Math.Abs(B - B2) < 0.01 And Math.Abs(C - C2) < 0.01 Then
            ans = -1
            Exit Sub
        End If
        ' A second segment of zero length has no direction, so nothing can be intersected.
        If A2 = 0.0# And B2 = 0.0# Then
            ans = -1
            Exit Sub
        End If
        ' Two lines are the same when their coefficients are proportional, so these branches
        ' compare the coefficient ratios with a tolerance of 0.0001 and skip the ratio whose
        ' denominator is zero.
        If A2 = 0.0# Then
            If Math.Abs(B / B2 - C / C2) < 0.0001 Then
                ans = -1
                Exit Sub
            End If
        ElseIf B2 = 0.0# Then
            If Math.Abs(A / A2 - C / C2) < 0.0001 Then
                ans = -1
                Exit Sub
            End If
        ElseIf C2 = 0.0# Then
            If Math.Abs(A / A2 - B / B2) < 0.0001 Then
                ans = -1
                Exit Sub
            End If
        Else
            If Math.Abs(A / A2 - B / B2) < 0.0001 And Math.Abs(A / A2 - C / C2) < 0.0001 Then
                ans = -1
                Exit Sub
            End If
        End If
        okn1 = 0
        okn2 = 0
        ans = 0
        xin = 0.0#
        yin = 0.0#
        ' Determinant of the two line equations, which is near zero for parallel lines. For
        ' (0,0)–(2,2) against (0,2)–(2,0), A = -2, B = 2, C = 0 and A2 = 2, B2 = 2, C2 = -4, so dt
        ' = -8.
        dt = A * B2 - A2 * B
        If Math.Abs(dt) < 0.01 Then
            ans = 0
            Exit Sub
        End If
        ' Cramer's rule applied to A·x + B·y = -C. With the example values, xin = -(0·2 - (-4)·2)
        ' / -8 = 1 and yin = -((-2)(-4) - 0) / -8 = 1, giving (1,1), which lies on both segments
        ' and so returns 3.
        xin = -(C * B2 - C2 * B) / dt
        yin = -(A * C2 - A2 * C) / dt
        ' Builds the first segment's bounding box as min in x22/y22 and max in x33/y33, so the
        ' containment test works whatever the direction of the segment.
        x22 = x1
        x33 = x2
        y22 = y1
        y33 = y2
        If y22 >= y33 Then
            y33 = y1
            y22 = y2
        End If
        If x22 >= x33 Then
            x33 = x1
            x22 = x2
        End If
        ' And binds tighter than Or here, so the point passes if it lies within the range or
        ' within 0.01 of either bound, once for x and once for y.
        If xin >= x22 And xin <= x33 Or Math.Abs(xin - x22) <= 0.01 Or Math.Abs(xin - x33) <= 0.01 Then
            If yin >= y22 And yin <= y33 Or Math.Abs(yin - y22) <= 0.01 Or Math.Abs(yin - y33) < 0.01 Then okn1 = -1
        End If
        x22 = x3
        x33 = x4
        y22 = y3
        y33 = y4
        If y22 >= y33 Then
            y33 = y3
            y22 = y4
        End If
        If x22 >= x33 Then
            x33 = x3
            x22 = x4
        End If
        If xin >= x22 And xin <= x33 Or Math.Abs(xin - x22) <= 0.01 Or Math.Abs(xin - x33) < 0.01 Then
            If yin >= y22 And yin <= y33 Or Math.Abs(yin - y22) <= 0.01 Or Math.Abs(yin - y33) < 0.01 Then okn2 = -1
        End If
        ' okn1 and okn2 are each 0 or -1, so their product is non-zero only when the point lies on
        ' both segments.
        If okn1 * okn2 <> 0 Then
            ans = 3
            ' Uses exact equality, so an intersection that only comes within tolerance of an
            ' endpoint stays at 3.
            If xin = x1 And yin = y1 Or xin = x2 And yin = y2 Or xin = x3 And yin = y3 Or xin = x4 And yin = y4 Then ans = 5
        Else
            If okn1 <> 0 Then
                ans = 1
            Else
                If okn2 <> 0 Then
                    ans = 2
                Else
                    ans = 4
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Finds where a tangent from the point (x, y) touches the circle centred at (x0, y0) with
    ''' radius aR. Of the two tangent points, it returns the one nearer the incoming NewX, NewY, so
    ''' those act as a hint on entry and as the result on exit. tangDn is 1 on success. x, y, x0 and
    ''' y0 are swapped in place for vertical cases and swapped back before returning.
    ''' </summary>
    Public Sub TangentFromPointToCircle(ByRef x As Double, ByRef y As Double, ByRef x0 As Double, ByRef y0 As Double, ByRef aR As Double, ByRef bR As Double, ByRef NewX As Double, ByRef NewY As Double, ByRef tangDn As Short)
        Dim x1 As Double
        tangDn = 0
        Dim AR1, dist As Double
        Dim vert As Short
        ' FnZero returns 0 when aR and bR differ by 0.0001 or more, so ellipses are rejected and
        ' only circles go on.
        If FnZero(aR - bR) = 0 Then Exit Sub
        x1 = aR
        Distance(x, y, x0, y0, AR1)
        ' A point inside the circle has no tangent, so tangDn stays 0.
        If Not (AR1 >= x1) Then Exit Sub
        dist = AR1 - x1
        ' A point on the circle is its own tangent point.
        If FnZero(dist) Then
            NewX = x
            NewY = y
            tangDn = 1
        Else
            vert = 0
            If FnZero(x - x0) Then vert = 1
            Dim om, ox, oy As Double
            Dim xa, ya As Double
            Dim a, b, C As Double
            Dim dd1, dd As Double
            Dim ab, bq, cq As Double
            Dim xd1, yd1 As Double, xd2, yd2 As Double
            ' When the point and the centre share an x, dd below would be zero. Swapping x and y
            ' in both points turns the problem on its side, and the results are swapped back
            ' afterwards.
            If vert = 1 Then
                Swap(x, y)
                Swap(x0, y0)
            End If
            xa = x0
            ya = y0
            om = x1
            ox = x
            oy = y
            ' The tangent points lie on the polar line (xd - xa)(ox - xa) + (yd - ya)(oy - ya) =
            ' r². Solving that line for xd gives the expression used at xd1 and xd2. Substituting
            ' it into the circle equation gives the quadratic C·y² + bq·y + cq = 0, whose
            ' coefficients are built here.
            dd1 = oy - ya
            dd = ox - xa
            a = ox * xa
            b = oy * ya
            C = (dd1 / dd) ^ 2 + 1
            ab = om ^ 2 + a - xa ^ 2 + b - ya ^ 2
            bq = -2 * dd1 * ab / dd ^ 2
            bq = bq + 2 * xa * dd1 / dd - 2 * ya
            cq = (ab / dd) ^ 2 + xa ^ 2 + ya ^ 2 - om ^ 2
            cq = cq - 2 * xa * (om ^ 2 + a - xa ^ 2 + b - ya ^ 2) / dd
            ' The two roots are the y values of the two tangent points. tangDn becomes 0 if the
            ' discriminant is negative.
            SolveSystem2(C, bq, cq, yd1, yd2, tangDn)
            If tangDn = 1 Then
                xd1 = (om ^ 2 + a - xa ^ 2 - yd1 * dd1 + b - ya ^ 2) / dd
                xd2 = (om ^ 2 + a - xa ^ 2 - yd2 * dd1 + b - ya ^ 2) / dd
                If vert = 1 Then
                    Swap(xd1, yd1)
                    Swap(xd2, yd2)
                End If
                Dim xo1, xo2, yo1, yo2 As Double
                Dim ch1, ch2 As Double
                xo1 = xd1
                yo1 = yd1
                xo2 = xd2
                yo2 = yd2
                ' Distances are measured from the incoming NewX, NewY before they are overwritten,
                ' and on a tie the first root is kept.
                Distance(NewX, NewY, xo1, yo1, ch1)
                Distance(NewX, NewY, xo2, yo2, ch2)
                NewX = xo1
                NewY = yo1
                If ch2 < ch1 Then
                    NewX = xo2
                    NewY = yo2
                End If
            End If
            ' Restores the caller's point and centre, which were swapped at the start when vert
            ' was 1.
            If vert = 1 Then
                Swap(x, y)
                Swap(x0, y0)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Snaps to the nearest of the four quadrant points of a circle (left, right, below, above the
    ''' centre), measured from the incoming NewX, NewY. It proceeds only when aR equals bR within
    ''' 0.0001 and the hint point is not the centre. Since y1 is set equal to x1, the radius is
    ''' taken from aR alone.
    ''' </summary>
    Public Sub QuadrantFromPointToEllipse(ByRef x As Double, ByRef y As Double, ByRef x0 As Double, ByRef y0 As Double, ByRef aR As Double, ByRef bR As Double, ByRef NewX As Double, ByRef NewY As Double, ByRef QuadDn As Short)
        Dim x1, y1 As Double
        Dim i, jj As Short
        Dim dist2 As Double
        Dim ch As Short
        Dim dist1() As Double
        Dim XV(), YV() As Double
        QuadDn = 0
        If FnZero(aR - bR) = 0 Or FnSamePoint(NewX, NewY, x0, y0) = 1 Then Exit Sub
        x1 = aR
        y1 = x1
        ReDim dist1(4), XV(4), YV(4)
        ' Slots 1 to 4 hold the points at 180°, 0°, 270° and 90° respectively.
        XV(1) = x0 - x1
        YV(1) = y0
        XV(2) = x0 + x1
        YV(2) = y0
        XV(3) = x0
        YV(3) = y0 - y1
        XV(4) = x0
        YV(4) = y0 + y1
        For i = 1 To 4
            Call Distance(NewX, NewY, XV(i), YV(i), dist1(i))
        Next
        ch = 0
        dist2 = dist1(1)
        ' Because the scan starts from dist1(1) and uses <=, ch becomes at least 1, so QuadDn is
        ' set to 1 whenever the guard passes. On equal distances the later slot wins.
        For i = 1 To 4
            If dist1(i) <= dist2 Then
                ch = i
                dist2 = dist1(i)
            End If
        Next
        If ch Then
            QuadDn = 1
            NewX = XV(ch)
            NewY = YV(ch)
        End If
        Array.Clear(XV, 0, XV.Length) : Array.Clear(YV, 0, YV.Length) : Array.Clear(dist1, 0, dist1.Length)
    End Sub
    ''' <summary>
    ''' Computes the centre and radius of the circle through three points. It returns False for any
    ''' two coincident points, for three points on one vertical or horizontal line, and for
    ''' collinear points, where the denominator becomes zero. When x1 equals x2, points 1 and 3 are
    ''' swapped in the caller's variables so that 2·(xx1 - xx2) is non-zero, and they are swapped
    ''' back at label 333.
    ''' </summary>
    Public Function CircleFromThreePoints(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef x3 As Double, ByRef y3 As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef R As Double) As Boolean
        CircleFromThreePoints = False
        If FnSamePoint(x1, y1, x2, y2) Or FnSamePoint(x1, y1, x3, y3) Or FnSamePoint(x3, y3, x2, y2) Then Exit Function
        Dim xx1, yy1 As Double
        Dim xx2, yy2 As Double
        Dim xx3, yy3 As Double
        Dim denominator, yCentre As Double
        Dim xCentre As Double
        Dim vert1 As Short
        If FnZero(x1 - x2) = 1 And FnZero(x1 - x3) = 1 Then Exit Function
        If FnZero(y1 - y2) = 1 And FnZero(y1 - y3) = 1 Then Exit Function
        If FnZero(x1 - x2) Then
            vert1 = 1
        Else
            vert1 = 0
        End If
        If vert1 = 1 Then
            Swap(x1, x3)
            Swap(y1, y3)
        End If
        ' Example used below: for (0,0), (2,0) and (0,2) no swap happens, the centre comes out at
        ' (1,1) and R is √2.
        xx1 = x1
        yy1 = y1
        xx2 = x2
        yy2 = y2
        xx3 = x3
        yy3 = y3
        ' Subtracting the circle equation at point 2 from those at points 1 and 3 gives two linear
        ' equations. Eliminating x leaves the centre's y as yCentre over denominator, which is 8 / 8
        ' = 1 in the example.
        yCentre = (xx1 ^ 2 - xx2 ^ 2 + yy1 ^ 2 - yy2 ^ 2) * (xx3 - xx2)
        yCentre = yCentre - (xx3 ^ 2 - xx2 ^ 2 + yy3 ^ 2 - yy2 ^ 2) * (xx1 - xx2)
        denominator = 2 * ((yy1 - yy2) * (xx3 - xx2) - (yy3 - yy2) * (xx1 - xx2))
        ' A zero denominator means the three points are collinear, and no circle passes through
        ' them.
        If denominator <> 0.0# Then
            yCentre = yCentre / denominator
        Else
            GoTo 333
        End If
        ' Back-substitutes the centre's y into the equation from points 1 and 2. In the example
        ' the numerator is 0 - 4 + 0 - 0 - 0 = -4 over 2·(0 - 2) = -4, so the centre's x is 1.
        xCentre = xx1 ^ 2 - xx2 ^ 2 + yy1 ^ 2 - yy2 ^ 2 - 2 * yCentre * (yy1 - yy2)
        denominator = 2 * (xx1 - xx2)
        If denominator <> 0.0# Then
            xCentre = xCentre / denominator
        Else
            GoTo 333
        End If
        Xc = xCentre
        Yc = yCentre
        ' Point 1 here may be the original point 3 after the swap; either point lies on the
        ' circle, so the radius is the same.
        Distance(x1, y1, Xc, Yc, R)
        If Not (R = 0.0#) Then CircleFromThreePoints = True
333:
        ' Runs on success and on the GoTo paths, so the caller's point order is restored whenever
        ' the swap was made.
        If vert1 = 1 Then Swap(x1, x3) : Swap(y1, y3)
    End Function
    ''' <summary>
    ''' Finds the foot of the perpendicular from (x0, y0) to the infinite line through (x1, y1) and
    ''' (x2, y2). A zero-length line returns its point, and vertical and horizontal lines are
    ''' handled directly.
    ''' </summary>
    Public Sub VertFromPointToLine(ByRef x0 As Double, ByRef y0 As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef xp As Double, ByRef yp As Double)
        If x1 = x2 And y1 = y2 Then
            xp = x1
            yp = y1
            Exit Sub
        End If
        Dim xr1, yr1 As Double
        Dim B1, A1 As Double, C1 As Double
        Dim bb, aa, cc As Double
        Dim xr, yr As Double
        Dim Bpl, Apl As Double
        Dim cpl, bpla, apla As Double

        If FnZero(x1 - x2) Then
            xp = x1
            yp = y0
            Exit Sub
        End If
        If FnZero(y1 - y2) Then
            xp = x0
            yp = y1
            Exit Sub
        End If
        xr1 = x0
        yr1 = y0
        xr = x1
        yr = y1
        bb = x2
        aa = y2
        ' The general case uses the slope Apl and its reciprocal apla, and reuses yp as a scratch
        ' sum before its final division. For the line through (0,0) and (1,1) with the point
        ' (2,0), Apl = 1, bpla = 0 and apla = 1. This gives yp = 2 at first, xp = -2/2 + 2 = 1 and
        ' yp = 2/2 = 1, so the foot is (1,1).
        C1 = aa * xr - yr * bb
        B1 = yr - aa
        A1 = xr - bb
        Apl = B1 / A1
        cpl = C1 / A1
        bpla = C1 / B1
        apla = A1 / B1
        yp = bpla + Apl * yr1 + xr1
        xr1 = -yp / (apla ^ 2 + 1) + Apl * yr1 + xr1
        yp = yp / (apla + Apl)
        xp = xr1
    End Sub
    ''' <summary>
    ''' Midpoint of a segment; a zero-length segment returns its point.
    ''' </summary>
    Public Sub LineCenter(ByRef x1m As Double, ByRef y1m As Double, ByRef x2m As Double, ByRef y2m As Double, ByRef xb As Double, ByRef yb As Double)
        If x1m = x2m And y1m = y2m Then
            xb = x1m
            yb = y1m
            Exit Sub
        End If
        Dim x1, y1, x2, y2 As Double
        x1 = x1m
        y1 = y1m
        x2 = x2m
        y2 = y2m
        ' SwapSingle sorts x and y separately, which changes which corners are paired but not the
        ' midpoint.
        SwapSingle(x1, y1, x2, y2)
        xb = x1 + (x2 - x1) / 2
        yb = y1 + (y2 - y1) / 2
    End Sub
    ''' <summary>
    ''' Public wrapper that returns the LineABC coefficients: A = y1 - y2, B = x2 - x1, and C so
    ''' that the first point lies on the line.
    ''' </summary>
    Public Sub LineEquation(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef A As Double, ByRef B As Double, ByRef C As Double)
        Dim B2, A2 As Double
        Dim C2 As Double
        LineABC(x1, y1, x2, y2, A2, B2, C2)
        A = A2
        B = B2
        C = C2
    End Sub
    ''' <summary>
    ''' Returns True when the infinite lines cross. dne is 1 for a crossing off at least one segment
    ''' and 2 when the point lies on both segments. Because the inputs are passed ByVal, the
    ''' caller's coordinates are untouched.
    ''' </summary>
    Public Function InterSectLines(ByVal xa1 As Double, ByVal ya1 As Double, ByVal xa2 As Double, ByVal ya2 As Double, ByVal xb1 As Double, ByVal yb1 As Double, ByVal xb2 As Double, ByVal yb2 As Double, ByRef xn As Double, ByRef yn As Double, ByRef dne As Short) As Boolean
        InterSectLines = False
        InterSection(xa1, ya1, xa2, ya2, xb1, yb1, xb2, yb2, xn, yn, dne)
        If dne = 0 Then Exit Function
        Dim ika As Double
        ika = 0.0#
        ' ika counts how many segments contain the point. CheckPointOnLine can also move xn and yn
        ' onto a segment endpoint that lies within 0.00001, so the returned point may be snapped.
        CheckPointOnLine(xa1, ya1, xa2, ya2, xn, yn, ika)
        CheckPointOnLine(xb1, yb1, xb2, yb2, xn, yn, ika)
        If ika = 2 Then dne = 2
        InterSectLines = True
    End Function
    ''' <summary>
    ''' Core intersection of the two lines. dne stays 0 for a zero-length segment or parallel lines.
    ''' It is 2 when the segments share an endpoint, which is returned directly, and 1 for any other
    ''' crossing, which is not tested against the segments.
    ''' </summary>
    Private Sub InterSection(ByRef xa1 As Double, ByRef ya1 As Double, ByRef xa2 As Double, ByRef ya2 As Double, ByRef xb1 As Double, ByRef yb1 As Double, ByRef xb2 As Double, ByRef yb2 As Double, ByRef xn As Double, ByRef yn As Double, ByRef dne As Short)
        dne = 0
        Dim XP11, YP11 As Double, E11 As Double
        ' The named arguments map A to YP11 (y1 - y2), B to XP11 (x2 - x1) and C to E11, so each
        ' line reads YP·x + XP·y + E = 0.
        LineEquation(xa1, ya1, xa2, ya2, A:=YP11, B:=XP11, C:=E11)
        If Math.Abs(YP11) + Math.Abs(XP11) = 0 Then Exit Sub
        Dim XP22, yp22 As Double, E22 As Double
        LineEquation(xb1, yb1, xb2, yb2, A:=yp22, B:=XP22, C:=E22)
        If Math.Abs(yp22) + Math.Abs(XP22) = 0 Then Exit Sub
        Dim dia As Double
        Dim ban As Double
        Dim protmx, protmy As Double
        Dim antmxa, antmya As Double
        Dim oo1, ok1, yy1 As Double
        Dim Xb, yb As Double
        ' Determinant of the pair, and a tolerance of 0.00001 treats near-parallel lines as
        ' parallel.
        dia = YP11 * XP22 - XP11 * yp22
        If FnZeroS(dia) Then Exit Sub
        Dim A1eng, A2eng As Boolean
        Dim C1eng, C2eng As Boolean
        ' Both endpoints of the first segment are compared with both of the second, within
        ' 0.00001. And binds tighter than Or, so a match on either endpoint of the second segment
        ' is returned as a shared point with dne = 2.
        A1eng = FnZeroS(xa1 - xb1)
        C1eng = A1eng And FnZeroS(ya1 - yb1)
        A2eng = FnZeroS(xa1 - xb2)
        If C1eng Or A2eng And FnZeroS(ya1 - yb2) Then
            xn = xa1
            yn = ya1
            dne = 2
            Exit Sub
        End If
        A1eng = FnZeroS(xa2 - xb1)
        C1eng = A1eng And FnZeroS(ya2 - yb1)
        A2eng = FnZeroS(xa2 - xb2)
        If C1eng Or A2eng And FnZeroS(ya2 - yb2) Then
            xn = xa2
            yn = ya2
            dne = 2
            Exit Sub
        End If
        ' A vertical first segment against a horizontal second one crosses at (xa1, yb1), and the
        ' next test handles the mirrored case, avoiding any division.
        If FnZeroS(xa1 - xa2) And FnZeroS(yb1 - yb2) Then
            xn = xa1
            yn = yb1
            dne = 1
            Exit Sub
        End If
        If FnZeroS(xb1 - xb2) And FnZeroS(ya1 - ya2) Then
            xn = xb1
            yn = ya1
            dne = 1
            Exit Sub
        End If
        ' Cramer's rule on YP11·x + XP11·y = -E11 and yp22·x + XP22·y = -E22. For (0,0)–(2,2)
        ' against (0,2)–(2,0), ban = -8, x = (2·0 - 2·4)/-8 = 1 and y = (-2·4 - 2·0)/-8 = 1.
        oo1 = YP11
        ok1 = yp22
        yy1 = XP11
        Xb = XP22
        protmy = -E11
        protmx = -E22
        ban = oo1 * Xb - yy1 * ok1
        ' ban is the same value as dia, so this exact zero test only guards the division.
        If ban = 0.0# Then Exit Sub
        antmxa = (Xb * protmy - yy1 * protmx) / ban
        antmya = (oo1 * protmx - ok1 * protmy) / ban
        xn = antmxa
        yn = antmya
        dne = 1
    End Sub
    ''' <summary>
    ''' Extends the first segment to meet the second when their crossing lies off the first segment
    ''' but on the second. ExtendLineToPoint moves whichever endpoint of the first segment is nearer
    ''' the crossing. It returns False for shared endpoints (dne 2), for parallel lines, and when
    ''' the crossing already lies on the first segment.
    ''' </summary>
    Public Function ExtendLines(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef ix1 As Double, ByRef iy1 As Double, ByRef ix2 As Double, ByRef iy2 As Double) As Boolean
        Dim ika1, ika2 As Double
        Dim xn, yn As Double
        Dim dne As Short
        ika1 = 0.0#
        ika2 = 0.0#
        InterSection(x1, y1, x2, y2, ix1, iy1, ix2, iy2, xn, yn, dne)
        If dne <> 1 Then Exit Function
        ' The parentheses pass copies of xn and yn, so any endpoint snapping inside
        ' CheckPointOnLine does not change the point used for the extension.
        CheckPointOnLine(x1, y1, x2, y2, (xn), (yn), ika1)
        If ika1 = 1 Then Exit Function
        CheckPointOnLine(ix1, iy1, ix2, iy2, (xn), (yn), ika2)
        If Not (ika2 = 1) Then Exit Function
        ExtendLineToPoint(x1, y1, x2, y2, xn, yn)
        ExtendLines = True
    End Function
    ''' <summary>
    ''' Makes two segments meet at the crossing of their lines. A segment that does not reach the
    ''' crossing is extended to it. A segment that passes through it is trimmed there, keeping the
    ''' part on the side of its pick point (etx, ety). Shared endpoints (dne 2) and parallel lines
    ''' return False with nothing changed.
    ''' </summary>
    Public Function FilletLines(ByRef x11 As Double, ByRef y11 As Double, ByRef x12 As Double, ByRef y12 As Double, ByRef etx1 As Double, ByRef ety1 As Double, ByRef x21 As Double, ByRef y21 As Double, ByRef x22 As Double, ByRef y22 As Double, ByRef etx2 As Double, ByRef ety2 As Double) As Boolean
        Dim xn, yn As Double
        Dim dne As Short
        Dim ika1, ika2 As Double
        InterSection(x11, y11, x12, y12, x21, y21, x22, y22, xn, yn, dne)
        If dne = 0 Then Exit Function
        If dne = 1 Then
            Dim mth, ody As Double
            ika1 = 0.0#
            ika2 = 0.0#
            mth = 1.0#
            ' ika1 and ika2 end as 1 when the crossing lies on that segment and 0 when it does
            ' not, which selects trim or extend below.
            CheckPointOnLine(x11, y11, x12, y12, (xn), (yn), ika1)
            CheckPointOnLine(x21, y21, x22, y22, (xn), (yn), ika2)
            If ika1 = 0.0# Then
                ExtendLineToPoint(x11, y11, x12, y12, xn, yn)
            Else
                mth = 0.0#
                TrimLineToPoint(mth, etx1, ety1, x11, y11, x12, y12, xn, yn)
            End If
            If ika2 = 0.0# Then
                ExtendLineToPoint(x21, y21, x22, y22, xn, yn)
            Else
                mth = 0.0#
                TrimLineToPoint(mth, etx2, ety2, x21, y21, x22, y22, xn, yn)
            End If
            FilletLines = True
        End If
    End Function
    ''' <summary>
    ''' Produces the offset vector (x1d, y1d) from the line toward the point (x1dist, y1dist). Its
    ''' magnitudes come from ParallelFromDistance. Its signs come from the side of the point, found
    ''' by comparing it with its perpendicular foot on the line. A point exactly on the line gives
    ''' Sign 0 and a zero vector.
    ''' </summary>
    Public Sub OffsetLinePoint(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef OffsetD As Double, ByRef x1dist As Double, ByRef y1dist As Double, ByRef x1d As Double, ByRef y1d As Double)
        Dim xc, yc, dx, dy As Double
        ParallelFromDistance(x1, y1, x2, y2, OffsetD, dx, dy)
        VertFromPointToLine(x1dist, y1dist, x1, y1, x2, y2, xc, yc)
        x1d = x1dist - xc
        y1d = y1dist - yc
        x1d = Math.Sign(x1d) * dx
        y1d = Math.Sign(y1d) * dy
    End Sub
    ''' <summary>
    ''' Cuts the second segment (x1, y1)–(x2, y2) where the first segment crosses it. The crossing
    ''' must lie on both segments and must not be an endpoint of the cut segment. With tmth = 1, the
    ''' part on the side of the pick point (px1, py1) is removed.
    ''' </summary>
    Public Function TrimLines(ByRef wx1 As Double, ByRef wy1 As Double, ByRef wx2 As Double, ByRef wy2 As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef px1 As Double, ByRef py1 As Double) As Boolean
        Dim xn, yn As Double
        Dim dne As Short
        TrimLines = False
        InterSectLines(wx1, wy1, wx2, wy2, x1, y1, x2, y2, xn, yn, dne)
        If dne <> 2 Then Exit Function
        If FnSamePoint(x1, y1, xn, yn) Or FnSamePoint(x2, y2, xn, yn) Then Exit Function
        Dim tmth As Double
        tmth = 1.0#
        TrimLineToPoint(tmth, px1, py1, x1, y1, x2, y2, xn, yn)
        TrimLines = True
    End Function
    ''' <summary>
    ''' Moves whichever endpoint is nearer (xn, yn) onto it. For (0,0)–(1,0) and the point (3,0),
    ''' lm1 = 3 and lm2 = 2, so (x2, y2) becomes (3,0). On a tie, endpoint 2 moves.
    ''' </summary>
    Private Sub ExtendLineToPoint(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef xn As Double, ByRef yn As Double)
        Dim lm1, lm2 As Double
        Distance(x1, y1, xn, yn, lm1)
        Distance(x2, y2, xn, yn, lm2)
        If lm2 > lm1 Then
            x1 = xn
            y1 = yn
        Else
            x2 = xn
            y2 = yn
        End If
    End Sub
    ''' <summary>
    ''' Moves one endpoint to (xn, yn), choosing it by comparing distances from endpoint 1 to the
    ''' crossing (lm1) and to the pick point (lm2). With mth = 0 the part holding the pick point is
    ''' kept: if the pick lies beyond the crossing, endpoint 1 moves. With any other mth that part
    ''' is removed.
    ''' </summary>
    Private Sub TrimLineToPoint(ByRef mth As Double, ByRef etx1 As Double, ByRef ety1 As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef xn As Double, ByRef yn As Double)
        Dim lm1 As Double
        Distance(x1, y1, xn, yn, lm1)
        Dim lm2 As Double
        Distance(x1, y1, etx1, ety1, lm2)
        If mth = 0.0# Then
            If lm2 > lm1 Then
                x1 = xn
                y1 = yn
            Else
                x2 = xn
                y2 = yn
            End If
        Else
            If lm2 > lm1 Then
                x2 = xn
                y2 = yn
            Else
                x1 = xn
                y1 = yn
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds 1 to ok when (x0, y0) lies on the segment, so callers can total the result over two
    ''' segments. When the point is within 0.00001 of an endpoint, it is snapped to that endpoint
    ''' through its ByRef arguments.
    ''' </summary>
    Public Sub CheckPointOnLine(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef x0 As Double, ByRef y0 As Double, ByRef ok As Double)
        Dim a0, a1, a2 As Double
        Dim xA1, yA1 As Double
        Dim xA2, yA2 As Double
        Dim x11, x22, y11, y22 As Double
        x11 = x1
        y11 = y1
        x22 = x2
        y22 = y2
        SwapSingle(x11, y11, x22, y22)
        xA1 = x11
        xA2 = x22
        yA1 = y11
        yA2 = y22
        ' The bounding-box test on its own also accepts points inside the box but off the line.
        ' The callers shown pass points already on the segment's line, such as intersections and
        ' perpendicular feet.
        If xA1 <= x0 And x0 <= xA2 And (yA1 <= y0 And y0 <= yA2) Then
            ok = ok + 1.0#
        ElseIf FnZeroS(x1 - x0) = 1 And FnZeroS(y1 - y0) = 1 Then
            ok = ok + 1.0#
            x0 = x1
            y0 = y1
        ElseIf FnZeroS(x2 - x0) = 1 And FnZeroS(y2 - y0) = 1 Then
            ok = ok + 1.0#
            x0 = x2
            y0 = y2
        Else
            ' A point on the segment makes the two partial distances add up to the full length,
            ' which is the triangle equality, checked to within 0.00001.
            Distance(x1, y1, x2, y2, a0)
            Distance(x1, y1, x0, y0, a1)
            Distance(x2, y2, x0, y0, a2)
            a0 = a0 - a1 - a2
            If FnZeroS(a0) Then
                ok = ok + 1.0#
            End If
        End If
    End Sub
    ' 2d transoformations
    Public Function Scale2dMat(ByRef sclx As Double, ByRef scly As Double, ByRef px As Double, ByRef py As Double, ByRef done As Short, ByRef mat2d(,) As Double) As Boolean
        ' Scaling about (px, py): with a row vector, x' = sclx·x + px·(1 - sclx) = px + sclx·(x -
        ' px). With sclx = 2 and px = 1, the point x = 3 maps to 5.
        MATidn(mat2d)
        mat2d(1, 1) = sclx
        mat2d(2, 2) = scly
        mat2d(3, 1) = px * (1.0# - sclx)
        mat2d(3, 2) = py * (1.0# - scly)
        mat2d(3, 3) = 1.0#
        done = 1
        Return True
    End Function
    ''' <summary>
    ''' Translation matrix, with the offsets in row 3 because points are row vectors.
    ''' </summary>
    Public Function Move2dMat(ByRef mvx As Double, ByRef mvy As Double, ByRef done As Short, ByRef mat2d(,) As Double) As Boolean
        MATidn(mat2d)
        mat2d(3, 1) = mvx
        mat2d(3, 2) = mvy
        done = 1
        Return True
    End Function
    ''' <summary>
    ''' Reflection across the line through the two points. The matrix translates a point (xn, yn) of
    ''' the mirror line to the origin, rotates by thita so the line lies along the x-axis, flips y,
    ''' rotates back by -thita and translates back. done ends at 1 when the chain succeeds, and
    ''' False is returned for a zero-length mirror line or when no point on it is found.
    ''' </summary>
    Public Function Mirror2dMat(ByRef mirx1 As Double, ByRef miry1 As Double, ByRef mirx2 As Double, ByRef miry2 As Double, ByRef done As Short, ByRef mat2d(,) As Double) As Boolean
        Dim A1, B1 As Double, C1, thita As Double
        Dim xa1, ya1 As Double, xa2, ya2 As Double
        Dim xn, yn As Double, dne As Short
        Dim MIR(3, 3), tq(3, 3) As Double
        Dim tM1(3, 3), tM1b(3, 3), tM2(3, 3) As Double
        done = 0
        MATidn(MIR)
        MATidn(tq)
        MATidn(tM2)
        ' Positional mapping puts the line's y1 - y2 in B1 and x2 - x1 in A1, so -B1/A1 is the
        ' slope and thita is minus its angle. A vertical line (A1 = 0) gives -90.
        LineEquation(mirx1, miry1, mirx2, miry2, B1, A1, C1)
        If Math.Abs(B1) + Math.Abs(A1) = 0 Then Exit Function
        If A1 Then
            thita = -FnArcTan(-B1 / A1)
        Else
            thita = -90
        End If
        ' A point on the mirror line is found by crossing it with the x-axis. A horizontal mirror
        ' line is parallel to that axis and falls through to the y-axis test below.
        xa1 = 1.0#
        ya1 = 0.0#
        xa2 = 2.0#
        ya2 = 0.0#
        InterSectLines(mirx1, miry1, mirx2, miry2, xa1, ya1, xa2, ya2, xn, yn, dne)
        If dne = 0 Then
            xa1 = 0.0#
            ya1 = 1.0#
            xa2 = 0.0#
            ya2 = 2.0#
            InterSectLines(mirx1, miry1, mirx2, miry2, xa1, ya1, xa2, ya2, xn, yn, dne)
            If dne = 0 Then GoTo 333
            ' A horizontal mirror line gives thita = 0 and needs the y flip. The non-zero branch
            ' flips x, which with a non-zero angle in this path reflects across the rotated line.
            If thita = 0 Then
                MIR(2, 2) = -1
            Else
                MIR(1, 1) = -1
            End If
        Else
            If thita = 0 Then
                MIR(1, 1) = -1
            Else
                MIR(2, 2) = -1
            End If
        End If
        tq(3, 1) = -xn
        tq(3, 2) = -yn
        tM2(3, 1) = xn
        tM2(3, 2) = yn
        tM1(1, 1) = FnCos(thita)
        tM1(1, 2) = FnSin(thita)
        tM1(2, 1) = -FnSin(thita)
        tM1(2, 2) = FnCos(thita)
        tM1(3, 3) = 1.0#
        tM1b(1, 1) = FnCos(thita)
        tM1b(1, 2) = -FnSin(thita)
        tM1b(2, 1) = FnSin(thita)
        tM1b(2, 2) = FnCos(thita)
        tM1b(3, 3) = 1.0#
        ' The order tq·tM1·MIR·tM1b·tM2 applies the steps to a row vector left to right. Each
        ' MATputRes stores the partial product back into tq before the next MATmul uses Reslt.
        MATmul(tq, tM1, done)
        MATputRes(tq, done)
        MATmul(tq, MIR, done)
        MATputRes(tq, done)
        MATmul(tq, tM1b, done)
        MATputRes(tq, done)
        MATmul(tq, tM2, done)
        MATputRes(mat2d, done)
        If done Then Return True
333:
        Array.Clear(MIR, 0, MIR.Length) : Array.Clear(tq, 0, tq.Length) : Array.Clear(tM1, 0, tM1.Length) : Array.Clear(tM2, 0, tM2.Length) : Array.Clear(tM1b, 0, tM1b.Length)
    End Function
    ''' <summary>
    ''' Counter-clockwise rotation by theta degrees about (RotX, RotY). Row 3 holds R·(1 - cos) plus
    ''' the cross terms. Rotating (2,0) by 90° about (1,0) gives x' = 1·(1 - 0) = 1 and y' = 2·1 -
    ''' 1·1 = 1, so the result is (1,1).
    ''' </summary>
    Public Function Rot2dMat(ByRef theta As Double, ByRef RotX As Double, ByRef RotY As Double, ByRef done As Short, ByRef mat2d(,) As Double) As Boolean
        MATidn(mat2d)
        mat2d(1, 1) = FnCos(theta)
        mat2d(1, 2) = FnSin(theta)
        mat2d(2, 1) = -FnSin(theta)
        mat2d(2, 2) = FnCos(theta)
        mat2d(3, 1) = -RotX * (FnCos(theta) - 1.0#) + RotY * FnSin(theta)
        mat2d(3, 2) = -RotY * (FnCos(theta) - 1.0#) - RotX * FnSin(theta)
        mat2d(3, 3) = 1.0#
        done = 1
        Return True
    End Function
    ' 3d transformations
    Public Function Oblique3dMat(ByRef alpha As Double, ByRef fz As Double, ByRef done As Short, ByRef mat3d(,) As Double) As Boolean
        ' Oblique projection for row vectors (x, y, z, 1): each unit of z shifts x by
        ' -fz·cos(alpha) and y by -fz·sin(alpha). mat3d must have bounds of at least 4.
        MATidn(mat3d)
        mat3d(3, 3) = 1.0#
        mat3d(3, 1) = -fz * FnCos(alpha)
        mat3d(3, 2) = -fz * FnSin(alpha)
        done = 1
        Return True
    End Function
    ''' <summary>
    ''' Builds rotation (about y by alphay, then about x by alphax), translation by (l, m, n), then
    ''' a perspective divide. A zc of 0 is rejected with done = 0. mat3d must be at least 4×4, since
    ''' MATputRes writes each product into it.
    ''' </summary>
    Public Function Perspective3dMat(ByRef l As Double, ByRef m As Double, ByRef n As Double, ByRef alphax As Double, ByRef alphay As Double, ByRef zc As Double, ByRef done As Short, ByRef mat3d(,) As Double) As Boolean
        done = 0
        If zc = 0.0# Then Exit Function
        Dim fr2dX(4, 4), fr2dY(4, 4) As Double
        Dim P(4, 4) As Double
        Dim ffT(4, 4) As Double
        done = 0
        fr2dX(1, 1) = FnCos(alphay)
        fr2dX(1, 3) = -FnSin(alphay)
        fr2dX(2, 2) = 1.0#
        fr2dX(3, 1) = FnSin(alphay)
        fr2dX(3, 3) = FnCos(alphay)
        fr2dX(4, 4) = 1.0#
        fr2dY(1, 1) = 1.0#
        fr2dY(2, 2) = FnCos(alphax)
        fr2dY(2, 3) = FnSin(alphax)
        fr2dY(3, 2) = -FnSin(alphax)
        fr2dY(3, 3) = FnCos(alphax)
        fr2dY(4, 4) = 1.0#
        P(1, 1) = 1.0#
        P(2, 2) = 1.0#
        P(3, 3) = 1.0#
        ' With row vectors, w becomes 1 - z/zc, so dividing by w shrinks points farther along -z.
        P(3, 4) = -1.0# / zc
        P(4, 4) = 1.0#
        MATidn(ffT)
        ffT(4, 1) = l
        ffT(4, 2) = m
        ffT(4, 3) = n
        ' Products accumulate as rotation × rotation × translation × perspective, each stored back
        ' into mat3d before it is used as the left operand of the next product.
        MATmul(fr2dX, fr2dY, done)
        MATputRes(mat3d, done)
        MATmul(mat3d, ffT, done)
        MATputRes(mat3d, done)
        MATmul(mat3d, P, done)
        MATputRes(mat3d, done)
        If done Then Return True
        Array.Clear(fr2dX, 0, fr2dX.Length) : Array.Clear(fr2dY, 0, fr2dY.Length)
        Array.Clear(P, 0, P.Length)
        Array.Clear(ffT, 0, ffT.Length)
    End Function
    ''' <summary>
    ''' Same pair of rotations as Perspective3dMat, without translation or perspective, giving a
    ''' parallel (axonometric) view.
    ''' </summary>
    Public Function Axonometric3dMat(ByRef alphax As Double, ByRef alphay As Double, ByRef done As Short, ByRef mat3d(,) As Double) As Boolean
        Dim fr2dX(4, 4), fr2dY(4, 4) As Double
        done = 0
        fr2dX(1, 1) = FnCos(alphay)
        fr2dX(1, 3) = -FnSin(alphay)
        fr2dX(2, 2) = 1.0#
        fr2dX(3, 1) = FnSin(alphay)
        fr2dX(3, 3) = FnCos(alphay)
        fr2dX(4, 4) = 1.0#
        fr2dY(1, 1) = 1.0#
        fr2dY(2, 2) = FnCos(alphax)
        fr2dY(2, 3) = FnSin(alphax)
        fr2dY(3, 2) = -FnSin(alphax)
        fr2dY(3, 3) = FnCos(alphax)
        fr2dY(4, 4) = 1.0#
        MATmul(fr2dX, fr2dY, done)
        MATputRes(mat3d, done)
        If done Then Return True
        Array.Clear(fr2dX, 0, fr2dX.Length) : Array.Clear(fr2dY, 0, fr2dY.Length)
    End Function
    ''' <summary>
    ''' Euclidean distance between the two points, returned through d.
    ''' </summary>
    Public Sub Distance(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef d As Double)
        Dim x11 As Double = x1
        Dim y11 As Double = y1
        Dim x22 As Double = x2
        Dim y22 As Double = y2
        Dim mgs As Double = Math.Sqrt((x11 - x22) ^ 2 + (y11 - y22) ^ 2)
        d = mgs
    End Sub
    ''' <summary>
    ''' Same distance as Distance, returned as the function value so it can be used inside
    ''' expressions.
    ''' </summary>
    Private Function DistanceX(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double) As Double
        Dim x11 As Double = x1
        Dim y11 As Double = y1
        Dim x22 As Double = x2
        Dim y22 As Double = y2
        Dim mgs As Double = Math.Sqrt((x11 - x22) ^ 2 + (y11 - y22) ^ 2)
        DistanceX = mgs
    End Function
    ''' <summary>
    ''' Returns the magnitudes of the x and y parts of a perpendicular offset of length OffsetD. A
    ''' vertical line puts all of it in x and a horizontal line all of it in y. Both results are
    ''' non-negative for a positive OffsetD; OffsetLinePoint supplies the signs.
    ''' </summary>
    Public Sub ParallelFromDistance(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef OffsetD As Double, ByRef PdistX As Double, ByRef PdistY As Double)
        PdistX = 0.0#
        PdistY = 0.0#
        Dim A, B, C As Double
        Dim AR1, AR2 As Double
        Dim Gwnia2007, pin2007 As Double
        If FnZero(x1 - x2) Then
            PdistX = OffsetD
            Exit Sub
        End If
        If FnZero(y1 - y2) Then
            PdistY = OffsetD
            Exit Sub
        End If
        LineEquation(x1, y1, x2, y2, A, B, C)
        If Math.Abs(A) + Math.Abs(B) = 0 Then Exit Sub
        ' The angle comes from the slope -A/B. For (0,0)–(1,1) with OffsetD = √2 the angle is 45°,
        ' so both parts are 1.
        If B Then
            Gwnia2007 = -A / B
            pin2007 = FnArcTan(Gwnia2007)
        Else
            pin2007 = 90.0#
        End If
        AR1 = FnSin(Math.Abs(pin2007)) * OffsetD
        AR2 = FnCos(Math.Abs(pin2007)) * OffsetD
        PdistX = AR1
        PdistY = AR2
    End Sub
    ''' <summary>
    ''' Angle in degrees, in [0, 360), of the direction from (Xc, Yc) toward (x, y),
    ''' counter-clockwise from +x. Coincident points give 0, and directions within 0.0001 of an axis
    ''' are set to 0, 90, 180 or 270.
    ''' </summary>
    Private Sub FindRealAngle(ByRef x As Double, ByRef y As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef theta As Double)
        If Xc = x And Yc = y Then
            theta = 0.0#
            Exit Sub
        End If
        If FnZero(Xc - x) Then
            If Yc < y Then
                theta = 90.0#
            Else
                theta = 270.0#
            End If
        ElseIf FnZero(Yc - y) Then
            If Xc < x Then
                theta = 0.0#
            Else
                theta = 180.0#
            End If
        Else
            ' Only the magnitude of the arctangent is kept, and the quadrant is chosen from the
            ' signs. For (-1,1) seen from (0,0) the magnitude is 45, and x < Xc with y >= Yc gives
            ' 180 - 45 = 135.
            theta = FnArcTan((Yc - y) / (Xc - x))
            theta = Math.Abs(theta)
            If x >= Xc And y < Yc Then
                theta = 360.0# - theta
            ElseIf x < Xc And y < Yc Then
                theta = 180.0# + theta
            ElseIf x < Xc And y >= Yc Then
                theta = 180.0# - theta
            End If
        End If
    End Sub
    ''' <summary>
    ''' Maps the origin and (R, 0) through the matrix and returns the distance between the images,
    ''' which is the length of the transformed vector (R, 0).
    ''' </summary>
    Public Function TransformR(ByRef R As Double, ByRef mat2 As Double(,)) As Double
        Dim ax, ay As Double
        Dim bx, by As Double
        Dim mgs As Double
        ax = 0.0#
        ay = 0.0#
        Transform2xy(ax, ay, mat2)
        bx = R
        by = 0.0#
        Transform2xy(bx, by, mat2)
        Distance(ax, ay, bx, by, mgs)
        TransformR = mgs
    End Function
    ''' <summary>
    ''' c2x and c2y start at zero, so this maps the origin and a unit point at sAngle degrees, then
    ''' returns the angle between their images in [0, 360).
    ''' </summary>
    Public Function TransformAngle(ByRef sAngle As Double, ByRef mat2 As Double(,)) As Double
        Dim c1x, c1y, c2x, c2y, L1, gon As Double
        L1 = 1.0#
        c1x = c2x + FnCos(sAngle) * L1
        c1y = c2y + FnSin(sAngle) * L1
        Transform2xy(c2x, c2y, mat2)
        Transform2xy(c1x, c1y, mat2)
        FindRealAngle(c1x, c1y, c2x, c2y, gon)
        TransformAngle = gon
    End Function
    ''' <summary>
    ''' Multiplies the row vector (x, y, 1) by mat2, whose first dimension must have an upper bound
    ''' of 3. x and y are updated only when the multiply succeeded; on a size mismatch they stay as
    ''' they were.
    ''' </summary>
    Public Sub Transform2xy(ByRef x As Double, ByRef y As Double, ByRef mat2 As Double(,))
        Dim okmat As Short
        Dim plnmat(1, 3) As Double
        plnmat(1, 1) = x
        plnmat(1, 2) = y
        plnmat(1, 3) = 1.0#
        ' okmat starts at 0 rather than -1, so MATmul does not skip the product.
        MATmul(plnmat, mat2, okmat)
        MATputRes(plnmat, okmat)
        If okmat = 1 Then
            x = plnmat(1, 1)
            y = plnmat(1, 2)
        End If
        Array.Clear(plnmat, 0, plnmat.Length)
    End Sub
    ''' <summary>
    ''' 1-based product of A (k1×k2) and B (k2×k4) into Reslt, with row and column 0 ignored. An
    ''' inner-size mismatch sets done to -1. A done of -1 on entry skips the work, so one failure
    ''' carries through a chain of calls.
    ''' </summary>
    Public Sub MATmul(ByRef A As Double(,), ByRef B As Double(,), ByRef done As Short)
        Dim k1, k2, k3 As Double
        Dim i, j, k As Short
        If done = -1 Then Exit Sub
        done = 0
        k1 = UBound(A, 1)
        k2 = UBound(A, 2)
        k3 = UBound(B, 1)
        Dim k4 As Double = UBound(B, 2)
        If k2 <> k3 Then
            done = -1
            Exit Sub
        End If
        ' ReDim creates a zero-filled Reslt, which the += accumulation below needs.
        ReDim Reslt(k1, k4)
        For j = 1 To k1
            For i = 1 To k4
                For k = 1 To k2
                    Reslt(j, i) = Reslt(j, i) + A(j, k) * B(k, i)
                Next
            Next
        Next
        done = 1
    End Sub
    ''' <summary>
    ''' Writes a 1-based identity over indices 1 to the upper bounds; row and column 0 are left
    ''' untouched.
    ''' </summary>
    Public Sub MATidn(ByRef A As Double(,))
        Dim k1, k2 As Double
        Dim i, j As Short

        k1 = UBound(A, 1)
        k2 = UBound(A, 2)
        For j = 1 To k1
            For i = 1 To k2
                If j = i Then A(j, i) = 1 Else A(j, i) = 0
            Next
        Next
    End Sub
    ''' <summary>
    ''' Copies Reslt into A only when done is 1, then discards Reslt whatever done is. A must have
    ''' at least Reslt's bounds.
    ''' </summary>
    Public Sub MATputRes(ByRef A As Double(,), ByRef done As Short)
        Dim k1, k2 As Double
        Dim i, j As Short
        If done = 1 Then
            k1 = UBound(Reslt, 1)
            k2 = UBound(Reslt, 2)
            For j = 1 To k1
                For i = 1 To k2
                    A(j, i) = Reslt(j, i)
                Next
            Next
        End If
        Reslt = Nothing
    End Sub
    ''' <summary>
    ''' Degree versions of cosine and sine used throughout the class.
    ''' </summary>
    Public Function FnCos(ByRef A As Double) As Double
        Return Math.Cos((A / 180) * pi)
    End Function
    Public Function FnSin(ByRef A As Double) As Double
        Return Math.Sin((A / 180) * pi)
    End Function
    Private Function FnSinD(ByRef A As Double) As Double
        Return Math.Sin((A / 180) * pi)
    End Function
    Private Function FnCosD(ByRef A As Double) As Double
        Return Math.Cos((A / 180) * pi)
    End Function
    ''' <summary>
    ''' Arctangent returned in degrees, in the range (-90, 90).
    ''' </summary>
    Public Function FnArcTan(ByRef A As Double) As Double
        Return Math.Atan(A) * 180 / pi
    End Function
    ''' <summary>
    ''' Arcsine in degrees through atan(A / √(1 - A²)). For 0.5 that is atan(0.577), which is 30. ±1
    ''' maps to ±90, and values outside [-1, 1] return 0.
    ''' </summary>
    Public Function FnArcSin(ByRef A As Double) As Double
        If A = 1.0# Or A = -1.0# Then
            Return A * 90.0#
        ElseIf Math.Abs(A) < 1 Then
            Return FnArcTan(A / Math.Sqrt(1 - A ^ 2))
        Else
            Return 0.0#
        End If
    End Function
    Public Function FnTan(ByRef A As Double) As Double
        Return Math.Tan((A / 180) * pi)
    End Function
    ''' <summary>
    ''' Public name for FindRealAngle: the angle of (x, y) as seen from (Xc, Yc), in [0, 360).
    ''' </summary>
    Public Sub LineInclination(ByRef x As Double, ByRef y As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef Angle As Double)
        FindRealAngle(x, y, Xc, Yc, Angle)
    End Sub
    ''' <summary>
    ''' Measures the angle between two lines at their crossing, taking the side that contains (px,
    ''' py), and then overwrites its segment arguments with arc data. xa and ya become the arc ends
    ''' at radius R along each line, xb1 and yb1 the crossing, and xb2 the radius. ok is 1 on
    ''' success.
    ''' </summary>
    Public Sub Angle2Lines(ByRef px As Double, ByRef py As Double, ByRef xa1 As Double, ByRef ya1 As Double, ByRef xa2 As Double, ByRef ya2 As Double, ByRef xb1 As Double, ByRef yb1 As Double, ByRef xb2 As Double, ByRef yb2 As Double, ByRef Angle As Double, ByRef ok As Double)
        Dim a1, a2 As Double
        Dim xn, yn As Double
        Dim dne As Short
        Dim p1x, p1y As Double
        Dim p2x, p2y As Double
        Dim R As Double
        Dim anges, angee As Double
        Dim Angen, mgs As Double
        Dim lm1, lm2 As Double
        ok = 0.0#
        FindRealAngle(xa1, ya1, xa2, ya2, a2)
        FindRealAngle(xb1, yb1, xb2, yb2, a1)
        ' Only lines with the same direction angle exit here. Lines pointing in opposite
        ' directions differ by 180 and go on to InterSectLines, which reports parallel lines with
        ' dne 0.
        lm1 = a2 - a1
        If FnZero(lm1) Then Exit Sub
        dne = 0
        InterSectLines(xa1, ya1, xa2, ya2, xb1, yb1, xb2, yb2, xn, yn, dne)
        If dne = 0 Then Exit Sub
        ' ******* A2line
        p1x = xa1
        p1y = ya1
        ' Each ray is taken toward the segment endpoint that is not the crossing, so that its
        ' angle can be measured.
        If FnSamePoint(xa1, ya1, xn, yn) Then
            p1x = xa2
            p1y = ya2
        End If
        ' ******* A1line
        p2x = xb1
        p2y = yb1
        If FnSamePoint(xb1, yb1, xn, yn) Then
            p2x = xb2
            p2y = yb2
        End If
        FindRealAngle(p1x, p1y, xn, yn, anges)
        FindRealAngle(p2x, p2y, xn, yn, angee)
        FindRealAngle(px, py, xn, yn, Angen)
        ' After sorting the ray angles, a pick angle between them selects the inner sweep;
        ' otherwise the complement to 360 is used. For rays along +x and +y with the pick at
        ' (1,1), the ray angles are 0 and 90 and the pick angle is 45, so Angle is 90 and R is √2.
        If anges > angee Then Swap(anges, angee)
        ok = 1.0#
        If Angen >= anges And Angen <= angee Then
            Angle = angee - anges
        Else
            Angle = (360.0# - (angee - anges))
        End If
        Distance(px, py, xn, yn, R)
        xa1 = xn + FnCos(anges) * R
        ya1 = yn + FnSin(anges) * R
        xa2 = xn + FnCos(angee) * R
        ya2 = yn + FnSin(angee) * R
        xb1 = xn
        yb1 = yn
        xb2 = R
    End Sub
    ''' <summary>
    ''' Plane A·x + B·y + C·z + d = 0 through three points. The normal comes from Newell's method,
    ''' which sums edge terms. For (0,0,1), (1,0,1) and (0,1,1) it gives A = 0, B = 0, C = 1 and d =
    ''' -1, which is the plane z = 1.
    ''' </summary>
    Public Sub PlaneEquation(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByRef x3 As Double, ByRef y3 As Double, ByRef z3 As Double, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef d As Double)
        Dim mdx As Double
        A = (y1 - y2) * (z1 + z2) + (y2 - y3) * (z2 + z3) + (y3 - y1) * (z3 + z1)
        B = (z1 - z2) * (x1 + x2) + (z2 - z3) * (x2 + x3) + (z3 - z1) * (x3 + x1)
        C = (x1 - x2) * (y1 + y2) + (x2 - x3) * (y2 + y3) + (x3 - x1) * (y3 + y1)
        ' The normal is divided by A or B when that component is non-zero and no larger in
        ' magnitude than the other two, otherwise by C. This keeps the direction but can flip the
        ' sign. If the chosen value is zero, the coefficients are left as they are.
        If A <> 0.0# And Math.Abs(A) <= Math.Abs(B) And Math.Abs(A) <= Math.Abs(C) Then
            mdx = A
        ElseIf B <> 0.0# And Math.Abs(B) <= Math.Abs(A) And Math.Abs(B) <= Math.Abs(C) Then
            mdx = B
        Else
            mdx = C
        End If
        If mdx <> 0.0# Then
            A = A / mdx
            B = B / mdx
            C = C / mdx
        End If
        d = -(A * x1 + B * y1 + C * z1)
    End Sub
    ''' <summary>
    ''' Cramer's rule for the augmented rows a·x + b·y = c held in columns 1 to 3. For x + y = 3 and
    ''' x - y = 1, D = -2, Dx = -4 and Dy = -2, giving x = 2 and y = 1. A zero determinant sets
    ''' nosolve and leaves x untouched.
    ''' </summary>
    Public Sub Solve2x2(ByRef A As Double(,), ByRef x() As Double, ByRef nosolve As Short)
        Dim D, Dx, Dy As Double
        nosolve = 0
        D = A(1, 1) * A(2, 2) - A(2, 1) * A(1, 2)
        If D = 0.0# Then nosolve = 1 : Exit Sub
        Dx = A(1, 3) * A(2, 2) - A(2, 3) * A(1, 2)
        Dy = A(1, 1) * A(2, 3) - A(2, 1) * A(1, 3)
        x(1) = Dx / D
        x(2) = Dy / D
    End Sub
    ''' <summary>
    ''' Finds the point (Xc, Yc, zc) where the line through the two 3D points meets the planes with
    ''' coefficients (a1, b1, c1, d1) and (a2, B2, c2, D2). The line's direction components are held
    ''' in b (x), c (y) and a (z). okd is 1 only when a case produces a point.
    ''' </summary>
    Public Sub IntersecLineAnd2Planes(ByRef a1 As Double, ByRef b1 As Double, ByRef c1 As Double, ByRef d1 As Double, ByRef a2 As Double, ByRef B2 As Double, ByRef c2 As Double, ByRef D2 As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef zc As Double, ByRef okd As Short)
        Dim a, b, c, arb1, da As Double
        Dim zo1, zo2 As Double
        Dim VARE(2, 3) As Double
        Dim xx(2) As Double
        Dim nosolve As Short
        okd = 0
        b = x2 - x1
        c = y2 - y1
        a = z2 - z1
        ' A line parallel to a coordinate axis keeps the other two coordinates of its first point,
        ' and only the second plane is solved for the remaining one. That coefficient must be
        ' non-zero.
        If FnZeroS(a) And FnZeroS(c) And FnZeroS(a2) = 0 Then
            zc = z1
            Yc = y1
            Xc = -(B2 * Yc + c2 * zc + D2) / a2
        ElseIf FnZeroS(b) And FnZeroS(a) And FnZeroS(B2) = 0 Then
            Xc = x1
            zc = z1
            Yc = -(c2 * zc + a2 * Xc + D2) / B2
        ElseIf FnZeroS(b) And FnZeroS(c) And FnZeroS(c2) = 0 Then
            Xc = x1
            Yc = y1
            zc = -(B2 * Yc + a2 * Xc + D2) / c2
        ElseIf FnZeroS(a) Then
            ' mesa piano z=1
            zc = z1
            ' With z fixed by the line, both plane equations become linear in x and y and are
            ' solved as a 2×2 system.
            VARE(1, 1) = a1
            VARE(1, 2) = b1
            VARE(1, 3) = -(c1 * zc + d1)
            VARE(2, 1) = a2
            VARE(2, 2) = B2
            VARE(2, 3) = -(c2 * zc + D2)
            Solve2x2(VARE, xx, nosolve)
            If nosolve = 1 Then GoTo 333
            Xc = xx(1)
            Yc = xx(2)
        ElseIf FnZeroS(b) Then
            ' mesa piano x=1
            Xc = x1
            VARE(1, 1) = b1
            VARE(1, 2) = c1
            VARE(1, 3) = -(a1 * Xc + d1)
            VARE(2, 1) = B2
            VARE(2, 2) = c2
            VARE(2, 3) = -(a2 * Xc + D2)
            Solve2x2(VARE, xx, nosolve)
            If nosolve = 1 Then GoTo 333
            Yc = xx(1)
            zc = xx(2)
        ElseIf FnZeroS(c) Then
            ' mesa piano y=1
            Yc = y1
            VARE(1, 1) = a1
            VARE(1, 2) = c1
            VARE(1, 3) = -(b1 * Yc + d1)
            VARE(2, 1) = a2
            VARE(2, 2) = c2
            VARE(2, 3) = -(B2 * Yc + D2)
            Solve2x2(VARE, xx, nosolve)
            If nosolve = 1 Then GoTo 333
            Xc = xx(1)
            zc = xx(2)
        Else
            ' In the general case z is written as z1 + (x - x1)·a/b. Substituting it into both
            ' planes leaves a 2×2 system in x and y; each row uses its own endpoint, and both
            ' describe the same line.
            If FnZeroS(b) = 0.0# Then
                arb1 = a / b
                VARE(1, 1) = a1 + c1 * arb1
                VARE(1, 2) = b1
                VARE(1, 3) = -(c1 * (z1 - x1 * arb1) + d1)
                VARE(2, 1) = a2 + c2 * arb1
                VARE(2, 2) = B2
                VARE(2, 3) = -(c2 * (z2 - x2 * arb1) + D2)
                Solve2x2(VARE, xx, nosolve)
                If nosolve = 1 Then GoTo 333
                Xc = xx(1)
                Yc = xx(2)
                zo1 = (Xc - x1) * arb1 + z1
                zo2 = (Xc - x2) * arb1 + z2
                ' The solution is accepted only if both endpoint forms give the same z within
                ' 0.0005 and the point's x and z advance by the same fraction of the line's
                ' direction.
                If FnZeroM1(zo1 - zo2) = 0 Then GoTo 333
                zc = zo1
                If FnZeroM1((Xc - x1) / b - (zc - z1) / a) = 0 Then GoTo 333
            ElseIf FnZeroS(c) = 0.0# Then
                da = a / c
                VARE(1, 1) = a1
                VARE(1, 2) = b1 + c1 * da
                VARE(1, 3) = -(c1 * (z1 - y1 * da) + d1)
                VARE(2, 1) = a2
                VARE(2, 2) = B2 + c2 * da
                VARE(2, 3) = -(c2 * (z2 - y2 * da) + D2)
                Solve2x2(VARE, xx, nosolve)
                If nosolve = 1 Then GoTo 333
                Xc = xx(1)
                Yc = xx(2)
                zo1 = (Xc - y1) * da + z1
                zo2 = (Xc - y2) * da + z2
                If FnZeroM1(zo1 - zo2) = 0 Then GoTo 333
                zc = zo1
                If FnZeroM1((Yc - y1) / c - (zc - z1) / a) = 0 Then GoTo 333
            Else
                GoTo 333
            End If
        End If
        okd = 1
333:
        Array.Clear(VARE, 0, VARE.Length) : Array.Clear(xx, 0, xx.Length)
    End Sub
    ''' <summary>
    ''' Object parameters let one routine swap both Double and Short variables, with the values
    ''' converted back when the ByRef arguments are copied out.
    ''' </summary>
    Private Sub Swap(ByRef A As Object, ByRef B As Object)
        Dim xa As Object
        xa = B
        B = A
        A = xa
    End Sub
    ''' <summary>
    ''' Tolerance tests that return 1.0 or 0.0, so callers can use them both as truth values and in
    ''' comparisons with 1 or 0. The thresholds are 0.0001 here, 0.001 in FnZeroM and 0.00001 in
    ''' FnZeroS.
    ''' </summary>
    Private Function FnZero(ByRef A As Double) As Double
        If Math.Abs(A) < 0.0001 Then
            Return 1.0#
        Else
            Return 0.0#
        End If
    End Function
    Private Function FnZeroM(ByRef A As Double) As Double
        If Math.Abs(A) < 0.001 Then
            Return 1.0#
        Else
            Return 0.0#
        End If
    End Function
    Private Function FnZeroS(ByRef A As Double) As Double
        If Math.Abs(A) < 0.00001 Then
            Return 1.0#
        Else
            Return 0.0#
        End If
    End Function

    ''' <summary>
    ''' Late-bound form with a 0.0005 threshold, used for the 3D consistency checks; it returns an
    ''' Integer boxed as Object.
    ''' </summary>
    Private Function FnZeroM1(ByRef A As Object) As Object
        If Math.Abs(A) < 0.0005 Then
            Return 1
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Points count as the same when both coordinates differ by less than 0.0001.
    ''' </summary>
    Private Function FnSamePoint(ByRef xa1 As Double, ByRef ya1 As Double, ByRef xb1 As Double, ByRef yb1 As Double) As Double
        If FnZero(xa1 - xb1) And FnZero(ya1 - yb1) Then
            Return 1.0#
        Else
            Return 0.0#
        End If
    End Function
    Private Sub Equal4Single(ByRef pmnx1 As Double, ByRef pmny1 As Double, ByRef pmxx1 As Double, ByRef pmxy1 As Double, ByRef pmnx As Double, ByRef pmny As Double, ByRef pmxx As Double, ByRef pmxy As Double)
        pmnx1 = pmnx
        pmny1 = pmny
        pmxx1 = pmxx
        pmxy1 = pmxy
    End Sub
    ''' <summary>
    ''' Sorts each axis on its own, so two opposite corners become the min and max corners. (0,5)
    ''' and (3,1) become (0,1) and (3,5).
    ''' </summary>
    Private Sub SwapSingle(ByRef xx1 As Double, ByRef yy1 As Double, ByRef xx2 As Double, ByRef yy2 As Double)
        If xx1 > xx2 Then Swap(xx1, xx2)
        If yy1 > yy2 Then Swap(yy1, yy2)
    End Sub
    Private Sub SwapInteger(ByRef xx1 As Short, ByRef yy1 As Short, ByRef xx2 As Short, ByRef yy2 As Short)
        If xx1 > xx2 Then Swap(xx1, xx2)
        If yy1 > yy2 Then Swap(yy1, yy2)
    End Sub
    ''' <summary>
    ''' Real roots of A·y² + B·y + C = 0, with y1 taking the + square root. A zero A or a negative
    ''' discriminant sets SolveDn to 0 and leaves y1 and y2 unchanged.
    ''' </summary>
    Private Sub SolveSystem2(ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef y1 As Double, ByRef y2 As Double, ByRef SolveDn As Short)
        Dim di As Double
        SolveDn = 1
        di = B ^ 2 - 4.0# * A * C
        If A = 0.0# Or di < 0.0# Then
            SolveDn = 0
            Exit Sub
        End If
        y1 = (-B + Math.Sqrt(di)) / (2.0# * A)
        y2 = (-B - Math.Sqrt(di)) / (2.0# * A)
    End Sub
    ''' <summary>
    ''' Widens a running maximum and minimum to include ax1; the caller seeds both before the first
    ''' call.
    ''' </summary>
    Public Sub FindMaxMin(ByRef ax1 As Double, ByRef amaxx As Double, ByRef aminx As Double)
        If ax1 > amaxx Then amaxx = ax1
        If ax1 < aminx Then aminx = ax1
    End Sub
    Public Sub FindMaxMinXY(ByRef sx1 As Double, ByRef sy1 As Double, ByRef MaxPx As Double, ByRef MinPx As Double, ByRef MaxPy As Double, ByRef MinPy As Double)
        FindMaxMin(sx1, MaxPx, MinPx)
        FindMaxMin(sy1, MaxPy, MinPy)
    End Sub
    ''' <summary>
    ''' Bounding-box overlap test between two segments, where boxes that only touch count as
    ''' overlapping. okint is 1 when they overlap, and the callers use it to skip the exact
    ''' intersection for edges that are far apart.
    ''' </summary>
    Private Sub CheckIntersec(ByRef xa1 As Double, ByRef ya1 As Double, ByRef xa2 As Double, ByRef ya2 As Double, ByRef xb1 As Double, ByRef yb1 As Double, ByRef xb2 As Double, ByRef yb2 As Double, ByRef okint As Short)
        okint = 0
        Dim a11, b11, a22, b22 As Double
        Dim a33, b33, a44, b44 As Double
        a11 = xa1
        b11 = ya1
        a22 = xa2
        b22 = ya2
        a33 = xb1
        b33 = yb1
        a44 = xb2
        b44 = yb2
        SwapSingle(a11, b11, a22, b22)
        SwapSingle(a33, b33, a44, b44)
        If a11 > a44 Or a22 < a33 Then Exit Sub
        If b11 > b44 Or b22 < b33 Then Exit Sub
        If a33 > a22 Or a44 < a11 Then Exit Sub
        If b33 > b22 Or b44 < b11 Then Exit Sub
        okint = 1
    End Sub
    ''' <summary>
    ''' True when the point lies outside the box by more than 0.0001 on any side; And binds tighter
    ''' than Or in the condition.
    ''' </summary>
    Private Function CheckOutMinMax(ByRef x As Double, ByRef y As Double, ByRef xMin As Double, ByRef yMin As Double, ByRef xMax As Double, ByRef yMax As Double) As Boolean
        CheckOutMinMax = False
        If x < xMin And FnZero(x - xMin) = 0 Or x > xMax And FnZero(x - xMax) = 0 Or y < yMin And FnZero(y - yMin) = 0 Or y > yMax And FnZero(y - yMax) = 0 Then CheckOutMinMax = True
    End Function
    ''' <summary>
    ''' True when p lies between p1 and p2 in either order, with 0.0001 tolerance at both ends.
    ''' </summary>
    Private Function pΑνάμεσα(ByRef p As Double, ByRef p1 As Double, ByRef p2 As Double) As Boolean
        pΑνάμεσα = False
        Dim pm1 As Double
        Dim pm2 As Double
        If p1 < p2 Then
            pm1 = p1
            pm2 = p2
        Else
            pm1 = p2
            pm2 = p1
        End If
        If FnZero(pm1 - p) Then
            pΑνάμεσα = True
            Exit Function
        End If
        If FnZero(pm2 - p) Then
            pΑνάμεσα = True
            Exit Function
        End If
        If p >= pm1 And p <= pm2 Then
            pΑνάμεσα = True
        End If
    End Function
    ''' <summary>
    ''' Cohen–Sutherland outcode for a point: 1 for left of mnx, 4 for right of mxx, 2 for below
    ''' mny, 8 for above mxy. A point left of and above the box gets 1 Or 8 = 9.
    ''' </summary>
    Private Sub PsaCodes(ByRef mnx As Double, ByRef mny As Double, ByRef mxx As Double, ByRef mxy As Double, ByRef C As Short, ByRef x As Double, ByRef y As Double)
        C = 0
        If x < mnx Then
            C = C Or 1
        ElseIf x > mxx Then
            C = C Or 4
        End If
        If y < mny Then
            C = C Or 2
        ElseIf y > mxy Then
            C = C Or 8
        End If
    End Sub
    ''' <summary>
    ''' Moves (rx1, ry1) along the segment onto the boundary named by the lowest set bit in C. For
    ''' the box 0..10 and the segment (-5,5)–(5,5) with C = 1, ry1 stays 5 and rx1 becomes 0. A zero
    ''' dx or dy for that boundary leaves the point as it is.
    ''' </summary>
    Private Sub PsaMake(ByRef mnx As Double, ByRef mny As Double, ByRef mxx As Double, ByRef mxy As Double, ByRef C As Short, ByRef rx1 As Double, ByRef ry1 As Double, ByRef rx2 As Double, ByRef ry2 As Double)
        Dim dx, dy As Double
        If C = 0 Then Exit Sub
        dx = rx2 - rx1
        dy = ry2 - ry1
        If (C And 1) <> 0 Then
            If dx = 0.0# Then Exit Sub
            ry1 = ry1 + dy * (mnx - rx1) / dx
            rx1 = mnx
        ElseIf (C And 2) <> 0 Then
            If dy = 0.0# Then Exit Sub
            rx1 = rx1 + dx * (mny - ry1) / dy
            ry1 = mny
        ElseIf (C And 4) <> 0 Then
            If dx = 0.0# Then Exit Sub
            ry1 = ry1 + dy * (mxx - rx1) / dx
            rx1 = mxx
        ElseIf (C And 8) <> 0 Then
            If dy = 0.0# Then Exit Sub
            rx1 = rx1 + dx * (mxy - ry1) / dy
            ry1 = mxy
        End If
    End Sub
    ''' <summary>
    ''' Clips the segment in place, repeating until it is classified. ok is 1 when it lies wholly
    ''' inside and 2 when it is rejected. With a non-zero nowsct, ok is 3 when an endpoint lies
    ''' inside. With inWin = 1, any endpoint outside rejects the segment unchanged.
    ''' </summary>
    Private Sub PsalidisiLine(ByRef nowsct As Short, ByRef inWin As Short, ByRef mnx As Double, ByRef mny As Double, ByRef mxx As Double, ByRef mxy As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef ok As Short)
        Dim x01, y01, x02, y02 As Short
        ok = 0
        While ok = 0
            PsaCodes(mnx, mny, mxx, mxy, x01, x1, y1)
            PsaCodes(mnx, mny, mxx, mxy, x02, x2, y2)
            If inWin = 1 And (x01 Or x02) Then
                ok = 2 ' psalo
            ElseIf (x01 = 0 Or x02 = 0) And nowsct Then
                ok = 3 ' psalo akro
            ElseIf (x01 Or x02) = 0 Then
                ok = 1 ' mesa
            ElseIf (x01 And x02) Then
                ok = 2 ' psalo
            Else
                ' Endpoint 1 is clipped first when it is outside; otherwise endpoint 2 is moved by
                ' passing the points in reverse order. The outcodes are recomputed on the next
                ' pass.
                PsaMake(mnx, mny, mxx, mxy, x01, x1, y1, x2, y2)
                If x01 = 0 Then PsaMake(mnx, mny, mxx, mxy, x02, x2, y2, x1, y1)
            End If
        End While
    End Sub
    ''' <summary>
    ''' Quick test only: it returns False when both endpoints lie beyond the same side, or, with
    ''' finWin, when any endpoint is outside. A segment whose endpoints lie in different outside
    ''' regions returns True without being clipped. The ByVal box is sorted locally.
    ''' </summary>
    Public Function LineInBox(ByVal Minx As Double, ByVal Miny As Double, ByVal Maxx As Double, ByVal Maxy As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, Optional ByRef finWin As Boolean = False) As Boolean
        Dim x01, y01, x02, y02 As Short
        SwapSingle(Minx, Miny, Maxx, Maxy)
        PsaCodes(Minx, Miny, Maxx, Maxy, x01, x1, y1)
        PsaCodes(Minx, Miny, Maxx, Maxy, x02, x2, y2)
        If finWin And (x01 Or x02) Then
            Return False ' psalo
        ElseIf (x01 And x02) Then
            Return False ' psalo
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Clips the caller's segment to the box in place and returns True unless it is rejected. With
    ''' finWin set, a segment that is not wholly inside is rejected and its coordinates are left as
    ''' given.
    ''' </summary>
    Public Function ClipLine(ByVal Minx As Double, ByVal Miny As Double, ByVal Maxx As Double, ByVal Maxy As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, Optional ByRef finWin As Boolean = False) As Boolean
        Dim outp As Short = 0
        Dim nowsct As Short = 0
        Dim inWin As Short
        SwapSingle(Minx, Miny, Maxx, Maxy)
        If finWin = True Then
            inWin = 1
        Else
            inWin = 0
        End If
        PsalidisiLine(nowsct, inWin, Minx, Miny, Maxx, Maxy, x1, y1, x2, y2, outp)
        If outp <> 2 Then ClipLine = True
    End Function
    ''' <summary>
    ''' UBound raises an error on an unallocated array; the handler turns that into 0, which the
    ''' callers read as empty.
    ''' </summary>
    Private Function UboundLngX(ByRef A() As Integer) As Integer
        On Error GoTo L0
        Return UBound(A)
L0:
        Return 0
    End Function
    Private Function UboundSngX(ByRef A() As Double) As Integer
        On Error GoTo L0
        Return UBound(A)
L0:
        Return 0
    End Function
    Private Function UboundStrX(ByRef sArray() As String) As Short
        On Error GoTo L0
        UboundStrX = UBound(sArray)
        Exit Function
L0:
        UboundStrX = 0
    End Function
    ''' <summary>
    ''' Bounding box of vertices 1 to nVert, seeded from vertex 1. It returns False for an empty
    ''' array.
    ''' </summary>
    Private Function FindVertexMinMaxArr(ByRef xV() As Double, ByRef yV() As Double, ByRef mnx As Double, ByRef mny As Double, ByRef mxx As Double, ByRef mxy As Double) As Boolean
        Dim i, nVert As Integer
        nVert = UboundSngX(xV)
        If nVert = 0 Then Exit Function
        mxx = xV(1)
        mnx = xV(1)
        mxy = yV(1)
        mny = yV(1)
        For i = 1 To nVert
            FindMaxMinXY(xV(i), yV(i), mxx, mnx, mxy, mny)
        Next
        SwapSingle(mnx, mny, mxx, mxy)
        Return True
    End Function
    ''' <summary>
    ''' True when two edges of the polyline cross properly. Each edge i is tested against every
    ''' later edge, and arrays of unequal length are also reported as crossing. Fewer than three
    ''' vertices returns False.
    ''' </summary>
    Private Function CheckCrossVertexArr(ByRef xV() As Double, ByRef yV() As Double) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim ub As Integer
        Dim uy As Integer
        Dim okint As Short
        Dim x1, y1 As Double
        Dim x2, y2 As Double
        Dim a3, b3 As Double
        Dim a4, b4 As Double
        Dim pjx As Double
        Dim pjy As Double
        ub = UboundSngX(xV)
        If ub < 3 Then Exit Function
        uy = UboundSngX(yV)
        If Not (uy = ub) Then
            Return True
        End If
        For i = 1 To ub - 2
            a3 = xV(i)
            b3 = yV(i)
            a4 = xV(i + 1)
            b4 = yV(i + 1)
            For j = i + 1 To ub - 1
                x1 = xV(j)
                y1 = yV(j)
                x2 = xV(j + 1)
                y2 = yV(j + 1)
                If ClearInterSectLines(a3, b3, a4, b4, x1, y1, x2, y2) Then
                    Return True
                End If
            Next
        Next
    End Function
    ''' <summary>
    ''' True when the segments meet at a point (dne 2) that is not an endpoint of both at once.
    ''' Adjacent edges meeting at their shared vertex are therefore ignored, while a T-junction,
    ''' where the point is an endpoint of only one segment, counts.
    ''' </summary>
    Private Function ClearInterSectLines(ByRef xa1 As Double, ByRef ya1 As Double, ByRef xa2 As Double, ByRef ya2 As Double, ByRef xb1 As Double, ByRef yb1 As Double, ByRef xb2 As Double, ByRef yb2 As Double) As Boolean
        Dim den, xn, yn As Double
        Dim okint As Short
        okint = 0
        InterSectLines(xa1, ya1, xa2, ya2, xb1, yb1, xb2, yb2, xn, yn, okint)
        If okint = 2 Then
            If Not ((FnZero(xn - xb1) = 1 And FnZero(yn - yb1) = 1 Or FnZero(xn - xb2) = 1 And FnZero(yn - yb2) = 1) And (FnZero(xn - xa1) = 1 And FnZero(yn - ya1) = 1 Or FnZero(xn - xa2) = 1 And FnZero(yn - ya2) = 1)) Then
                Return True ' krovei
            End If
        End If
    End Function
    ''' <summary>
    ''' Shoelace area and centroid over consecutive pairs 1..nVert. The closing edge must come from
    ''' a last vertex that repeats the first. For the unit square (0,0), (1,0), (1,1), (0,1), (0,0)
    ''' the cross terms sum to 2 and both sums are 3. Self-crossing polygons, fewer than three
    ''' vertices and zero area leave ok at 0.
    ''' </summary>
    Private Sub CentroidAndAreaArr(ByRef xV() As Double, ByRef yV() As Double, ByRef vxc As Double, ByRef vyc As Double, ByRef Embado As Double, ByRef ok As Double)
        Dim i, j, nVert As Integer
        Dim mxx, mxy As Double
        Dim trigo, eba As Double
        Dim sxc, syc As Double
        Dim x1, y1 As Double
        Dim x2, y2 As Double
        ok = 0.0#
        Embado = 0.0#
        nVert = UboundSngX(xV)
        If nVert < 3 Then Exit Sub
        trigo = 0.0#
        If CrossVertices(xV, yV) Then Exit Sub
        sxc = 0.0#
        syc = 0.0#
        For i = 1 To nVert - 1
            mxx = xV(i)
            mxy = yV(i)
            x1 = xV(i + 1)
            y1 = yV(i + 1)
            eba = mxx * y1 - x1 * mxy
            trigo = trigo + eba
            sxc = sxc + (mxx + x1) * eba
            syc = syc + (mxy + y1) * eba
        Next
        If trigo = 0.0# Then Exit Sub
        ok = 1.0#
        ' trigo is twice the signed area, so dividing by 3·trigo is the usual division by 6·area.
        ' The square gives 3/6, so the centroid is (0.5, 0.5) and the area is 1.
        sxc = sxc / (3.0# * trigo)
        syc = syc / (3.0# * trigo)
        vxc = sxc
        vyc = syc
        trigo = trigo / 2.0#
        Embado = Math.Abs(trigo)
    End Sub
    ''' <summary>
    ''' Same affine product as Transform2xy, written out directly without Reslt and ignoring the
    ''' matrix's third column.
    ''' </summary>
    Private Sub FastTransForm2xy(ByRef x As Double, ByRef y As Double, ByRef mat2 As Double(,))
        Dim ax, ay As Double
        ax = mat2(1, 1) * x
        ax = ax + mat2(2, 1) * y
        ax = ax + mat2(3, 1)
        ay = mat2(1, 2) * x
        ay = ay + mat2(2, 2) * y
        ay = ay + mat2(3, 2)
        x = ax
        y = ay

    End Sub
    ''' <summary>
    ''' π·(a + b), which equals the exact circumference when a = b.
    ''' </summary>
    Public Function EllipsePerimeter(ByRef aR As Double, ByRef bR As Double) As Double
        Dim lm, rm As Double
        lm = aR
        rm = bR
        Dim per As Double = pi * (lm + rm)
        Return per
    End Function
    Public Function EllipseArea(ByRef aR As Double, ByRef bR As Double) As Double
        Dim lm, rm As Double
        lm = aR
        rm = bR
        Dim area As Double = pi * lm * rm
        Return area
    End Function
    ''' <summary>
    ''' For circumradius R, a side is 2R·sin(π/n). With n = 4 and R = 1 this gives √2, and the
    ''' perimeter below is 4√2. Fewer than three sides returns 0.
    ''' </summary>
    Public Function RegularPolygonSideLength(ByRef R As Double, ByRef nSides As Integer) As Double
        If nSides < 3 Then Exit Function
        Dim anglex As Double
        Dim lRadius As Double = R
        anglex = 2 * pi / nSides
        Return 2.0# * lRadius * Math.Sin(anglex / 2)
    End Function
    Public Function RegularPolygonPerimeter(ByRef R As Double, ByRef nSides As Integer) As Double
        If nSides < 3 Then Exit Function
        Dim anglex As Double
        Dim lRadius As Double = R
        anglex = 2 * pi / nSides
        Return 2.0# * nSides * lRadius * Math.Sin(anglex / 2)
    End Function
    ''' <summary>
    ''' n triangles of area R²·sin(2π/n)/2 each. With n = 4 and R = 1 the total is 2.
    ''' </summary>
    Public Function RegularPolygonArea(ByRef R As Double, ByRef nSides As Integer) As Double
        If nSides < 3 Then Exit Function
        Dim anglex As Double
        Dim lRadius As Double = R
        anglex = 2 * pi / nSides
        Return nSides * ((lRadius ^ 2) / 2.0#) * Math.Sin(anglex)
    End Function
    Public Function CirclePerimeter(ByRef R As Double) As Double
        Dim radi As Double = R
        Return 2.0# * pi * radi
    End Function
    Public Function CircleArea(ByRef R As Double) As Double
        Dim radi As Double = R
        Return pi * radi ^ 2
    End Function
    ''' <summary>
    ''' Applies Transform2xy to vertices 1..n in place. Arrays of unequal length return False
    ''' unchanged, and an empty pair returns True with nothing done.
    ''' </summary>
    Public Function TransformVertices(ByRef mat2d As Double(,), ByRef xV() As Double, ByRef yV() As Double) As Boolean
        On Error GoTo L0
        Dim nVert As Integer = UboundSngX(xV)
        If Not (UboundSngX(yV) = nVert) Then
            Exit Function
        End If
        Dim j As Integer
        For j = 1 To nVert
            Transform2xy(xV(j), yV(j), mat2d)
        Next
        Return True
L0:
        Return False
    End Function
    ''' <summary>
    ''' Strips trailing spaces from the caller's string.
    ''' </summary>
    Private Sub Dejikena(ByRef ss As String)
        ss = RTrim(ss)
    End Sub
    ''' <summary>
    ''' Polygon area through CentroidAndAreaArr, returning True only when that routine set ok.
    ''' </summary>
    Public Function VerticesArea(ByRef xV() As Double, ByRef yV() As Double, ByRef Area As Double) As Boolean
        On Error GoTo L0
        Dim nVert As Integer = UboundSngX(xV)
        Area = 0.0#
        If Not (UboundSngX(yV) = nVert) Then
            Exit Function
        End If
        Dim ok As Double = 0.0#
        Dim Xc As Double = 0.0#
        Dim Yc As Double = 0.0#
        CentroidAndAreaArr(xV, yV, Xc, Yc, Area, ok)
        ' Rounds to 5 decimal places; strogilS leaves zero unchanged, so a failed area stays 0.
        strogilS(Area, 5)
        If ok = 1.0# Then Return True
        Exit Function
L0:
        Return False
    End Function
    ''' <summary>
    ''' Sums edge lengths from vertex 1 through vertex n-1, then closes back to vertex 1.
    ''' </summary>
    Public Function VerticesPerimeter(ByRef xV() As Double, ByRef yV() As Double, ByRef Perimeter As Double) As Boolean
        On Error GoTo L0
        Perimeter = 0.0#
        Dim nVert As Integer = UboundSngX(xV)
        If Not (UboundSngX(yV) = nVert) Then
            Exit Function
        End If
        Dim i As Integer
        Dim perim1, perimRes As Double
        For i = 1 To nVert - 1
            perim1 = 0.0#
            ' The last step measures from vertex n-1 to vertex 1 instead of to vertex n. For a
            ' closed array, whose last vertex repeats the first, this is the same edge, so a unit
            ' square given as five vertices totals 4. Nothing is added when vertex n-1 already
            ' sits on vertex 1.
            If i <> nVert - 1 Then
                perim1 = DistanceX(xV(i), yV(i), xV(i + 1), yV(i + 1))
            Else
                If FnSamePoint(xV(i), yV(i), xV(1), yV(1)) = 0.0# Then perim1 = DistanceX(xV(i), yV(i), xV(1), yV(1))
            End If
            perimRes = perimRes + perim1
        Next
        Perimeter = perimRes
        Return True
L0:
        Return False
    End Function
    ''' <summary>
    ''' Bounding box wrapper that first requires x and y arrays of equal length.
    ''' </summary>
    Public Function VerticesBorder(ByRef xV() As Double, ByRef yV() As Double, ByRef Minx As Double, ByRef Miny As Double, ByRef Maxx As Double, ByRef Maxy As Double) As Boolean
        Dim nVert As Integer = UboundSngX(xV)
        If Not (UboundSngX(yV) = nVert) Then
            VerticesBorder = False
            Exit Function
        End If
        VerticesBorder = FindVertexMinMaxArr(xV, yV, Minx, Miny, Maxx, Maxy)
    End Function
    ''' <summary>
    ''' Polygon centroid through CentroidAndAreaArr. strogilS rounds only positive values, so a
    ''' positive coordinate is rounded to 5 places while a zero or negative one is returned as
    ''' computed.
    ''' </summary>
    Public Function VerticesCenter(ByRef xV() As Double, ByRef yV() As Double, ByRef Xc As Double, ByRef Yc As Double) As Boolean
        On Error GoTo L0
        Dim Area As Double
        Dim nVert As Integer = UboundSngX(xV)
        If Not (UboundSngX(yV) = nVert) Then
            Exit Function
        End If
        Dim ok As Double = 0.0#
        Xc = 0.0#
        Yc = 0.0#
        CentroidAndAreaArr(xV, yV, Xc, Yc, Area, ok)
        strogilS(Xc, 5)
        strogilS(Yc, 5)
        If ok = 1.0# Then Return True
        Exit Function
L0:
        Return False
    End Function
    Public Function CrossVertices(ByRef xV() As Double, ByRef yV() As Double) As Boolean
        Return CheckCrossVertexArr(xV, yV)
    End Function
    ''' <summary>
    ''' Fills 1-based arrays with points on the axis-aligned ellipse centred at (fx, fy), starting
    ''' at (fx + aR, fy) and going counter-clockwise. nVert is ByRef and returns one larger than
    ''' requested, matching the new upper bound. Fewer than 4 points or a zero semi-axis returns
    ''' False.
    ''' </summary>
    Public Function GetEllipseVertices(ByRef fx As Double, ByRef fy As Double, ByRef aR As Double, ByRef bR As Double, ByRef nVert As Integer, ByRef xV() As Double, ByRef yV() As Double, ByRef zV() As Double) As Boolean
        On Error GoTo L0
        If nVert < 4 Or aR = 0.0 Or bR = 0.0 Then Exit Function
        Dim i, nPoint As Integer
        Dim teta As Double
        Dim Sin1, Sin2 As Double
        Dim sin1x, sin1y As Double
        Dim sin2x, sin2y As Double
        Dim Cosin As Double
        Dim xsy0, ysy0 As Double
        Dim xsy1, ysy1 As Double
        Dim x0, y0 As Double
        Dim zc As Double
        nVert = nVert + 1
        ReDim xV(nVert)
        ReDim yV(nVert)
        ReDim zV(nVert)
        nPoint = nVert - 1
        ' The step is 360/(n - 1) for n requested points, so point n returns to the start angle.
        ' Four points step by 120° through 0, 120, 240 and 360.
        teta = 360.0# / (nPoint - 1)
        Cosin = FnCos(teta)
        Sin1 = FnSin(teta)
        ' Each step applies a rotation whose sine terms are scaled by aR/bR and bR/aR, which
        ' carries a point on the ellipse to the next parametric angle. With aR = 2, bR = 1 and a
        ' 90° step, (2,0) goes to (0,1).
        Sin2 = Sin1 * (aR / bR)
        Sin1 = Sin1 * (bR / aR)
        x0 = aR
        y0 = 0.0#
        For i = 2 To nPoint + 1
            sin2x = x0 * Cosin - Sin2 * y0
            sin2y = Sin1 * x0 + y0 * Cosin
            zc = 0.0#
            xsy0 = x0 + fx
            ysy0 = y0 + fy
            xsy1 = sin2x + fx
            ysy1 = sin2y + fy
            If i > 1 Then
                xV(i - 1) = xsy0
                yV(i - 1) = ysy0
            End If
            x0 = sin2x
            y0 = sin2y
        Next
        ' The extra slot copies point 1, so the list ends on the start point.
        xV(nVert) = xV(1)
        yV(nVert) = yV(1)
        Return True
L0:
        Return False
    End Function
    ''' <summary>
    ''' Circle as an ellipse with equal semi-axes; a zero radius returns False.
    ''' </summary>
    Public Function GetCircleVertices(ByRef fx As Double, ByRef fy As Double, ByRef R As Double, ByRef nVert As Integer, ByRef xV() As Double, ByRef yV() As Double, ByRef zV() As Double) As Boolean
        If R = 0.0 Then Exit Function
        Dim lRadius As Double = R
        Return GetEllipseVertices(fx, fy, lRadius, lRadius, nVert, xV, yV, zV)
    End Function
    ''' <summary>
    ''' Closed rectangle in five slots starting at (x0, y0) and going up the left side first, which
    ''' is clockwise for a positive Width and Height. zV is left at zero, and a zero width or height
    ''' returns False.
    ''' </summary>
    Public Function GetBoxVertices(ByRef x0 As Double, ByRef y0 As Double, ByRef Width As Double, ByRef Height As Double, ByRef xV() As Double, ByRef yV() As Double, ByRef zV() As Double) As Boolean
        If Width = 0.0 Or Height = 0.0 Then Exit Function
        Dim kTr0, kTr1 As Integer
        kTr0 = 5
        kTr1 = 5
        ReDim xV(kTr0), yV(kTr0), zV(kTr0)
        xV(1) = x0
        yV(1) = y0
        xV(2) = x0
        yV(2) = y0 + Height
        xV(3) = x0 + Width
        yV(3) = y0 + Height
        xV(4) = x0 + Width
        yV(4) = y0
        xV(5) = x0
        yV(5) = y0
        Return True
    End Function
    ''' <summary>
    ''' n vertices at multiples of 360/n degrees around (fx, fy), starting at (fx + R, fy), with
    ''' slot n + 1 repeating the first. Each point is the previous one rotated by a fixed step, so
    ''' rounding builds up along the list. Fewer than 3 sides or a zero radius returns False.
    ''' </summary>
    Public Function GetRegularPolygonVertices(ByRef fx As Double, ByRef fy As Double, ByRef R As Double, ByRef nVert As Integer, ByRef xV() As Double, ByRef yV() As Double, ByRef zV() As Double) As Boolean
        If nVert < 3 Then Exit Function
        If R = 0.0 Then Exit Function
        Dim i, nPoint As Integer
        Dim anglex As Double
        Dim CosinD, SinusD As Double
        Dim lRadius As Double = R
        Dim x0, y0 As Double
        Dim xsy0, ysy0, sinx, siny As Double
        Dim xsy1, ysy1 As Double
        nPoint = nVert + 1
        ReDim xV(nVert + 1)
        ReDim yV(nVert + 1)
        ReDim zV(nVert + 1)
        anglex = 360.0# / nVert
        CosinD = FnCosD(anglex)
        SinusD = FnSinD(anglex)
        x0 = lRadius
        y0 = 0.0#
        For i = 2 To nPoint
            ' Rotates the previous point by anglex. For n = 4 and R = 1 at the origin, the points
            ' are close to (1,0), (0,1), (-1,0) and (0,-1).
            sinx = CosinD * x0 - SinusD * y0
            siny = SinusD * x0 + y0 * CosinD
            xsy0 = x0 + fx
            ysy0 = y0 + fy
            xsy1 = sinx + fx
            ysy1 = siny + fy
            xV(i - 1) = xsy0
            yV(i - 1) = ysy0
            x0 = sinx
            y0 = siny
        Next
        xV(nVert + 1) = xV(1)
        yV(nVert + 1) = yV(1)
        Return True
    End Function
    ''' <summary>
    ''' Vertices of the counter-clockwise arc about (xc1, yc1) from the first point to the second,
    ''' with the radius taken from the first point. With fClosed, nVert is raised by one so that the
    ''' list can end back at the start point. Equal start and end angles produce a full circle
    ''' instead.
    ''' </summary>
    Public Function GetArcVertices(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef xc1 As Double, ByRef yc1 As Double, ByRef nVert As Integer, ByRef xV() As Double, ByRef yV() As Double, ByRef zV() As Double, Optional ByRef fClosed As Boolean = True) As Boolean
        On Error GoTo L0
        If nVert < 3 Then Exit Function
        Dim rr1 As Double
        Distance(x1, y1, xc1, yc1, rr1)
        If rr1 = 0.0# Then Exit Function
        Dim z1, z2, zc1 As Double
        Dim Gon1, Gon2 As Double
        FindRealAngle(x1, y1, xc1, yc1, Gon1)
        FindRealAngle(x2, y2, xc1, yc1, Gon2)
        If Gon1 = Gon2 Then Return GetCircleVertices(xc1, yc1, rr1, nVert, xV, yV, zV)
        Dim xc2, yc2, zc2 As Double
        Dim Gon3 As Double
        If fClosed Then nVert = nVert + 1
        ReDim xV(nVert), yV(nVert), zV(nVert)
        ' A middle point fixes which of the two arcs is meant. When the sweep wraps through 0°,
        ' 180 is added, so 350° to 10° gives 10 + 170 + 180 = 360, which is the 0° direction.
        If Gon1 < Gon2 Then
            Gon3 = Gon1 + (Gon2 - Gon1) / 2
        Else
            Gon3 = Gon2 + (Gon1 - Gon2) / 2 + 180
        End If
        xc2 = xc1 + FnCos(Gon3) * rr1
        yc2 = yc1 + FnSin(Gon3) * rr1
        zc2 = 0.0#
        Return GetArc(x1, y1, z1, x2, y2, z2, xc1, yc1, zc1, xc2, yc2, zc2, nVert, xV, yV, zV, fClosed)
L0:
        Return False
    End Function

    ''' <summary>
    ''' Passes the radius and the arrays to Arc3Points. The slot count comes from the arrays'
    ''' current upper bound, which must be at least 3.
    ''' </summary>
    Private Function GetArc(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByRef xc1 As Double, ByRef yc1 As Double, ByRef zc1 As Double, ByRef xr1 As Double, ByRef yr1 As Double, ByRef zr1 As Double, ByRef nVert As Integer, ByRef xV() As Double, ByRef yV() As Double, ByRef zV() As Double, ByRef fClosed As Boolean) As Boolean
        Dim ok1 As Boolean = False
        Dim ArcPoints As Double = UboundSngX(xV)
        If ArcPoints < 3.0# Then Exit Function
        Dim rr1 As Double
        Distance(x1, y1, xc1, yc1, rr1)
        ok1 = Arc3Points(xc1, yc1, zc1, rr1, x1, y1, x2, y2, xr1, yr1, ArcPoints, xV, yV, zV, fClosed)
        Return ok1
    End Function

    ''' <summary>
    ''' Samples the arc from Start to End that passes through (NewX, NewY), writing points 1..M1 and
    ''' trimming the arrays to that length. Start and End may be swapped during the work, and swrafl
    ''' records this so that they are swapped back before returning. Equal start and end angles
    ''' return False.
    ''' </summary>
    Private Function Arc3Points(ByRef Xc As Double, ByRef Yc As Double, ByRef zc As Double, ByRef R As Double, ByRef Startx As Double, ByRef Starty As Double, ByRef Endx As Double, ByRef Endy As Double, ByRef NewX As Double, ByRef NewY As Double, ByRef ArcPoints As Double, ByRef xV() As Double, ByRef yV() As Double, ByRef zV() As Double, ByRef fClosed As Boolean) As Boolean
        Dim xs2, ys2 As Double
        Dim xe2, ye2 As Double
        Dim xr2, yr2 As Double
        Dim swrafl As Short
        Dim theta, theta1, theta2 As Double
        Dim tta2 As Double
        Dim AuxPoints As Double
        Dim M0 As Short, M1 As Short
        Dim xi2, yi2 As Double
        Dim xir1, yir1 As Double
        Dim zc1, zc2 As Double
        Dim yyy, xg1 As Double
        AuxPoints = ArcPoints
        If AuxPoints <= 1.0# Then Exit Function
        FindRealAngle(Startx, Starty, Xc, Yc, theta1)
        FindRealAngle(Endx, Endy, Xc, Yc, theta2)
        FindRealAngle(NewX, NewY, Xc, Yc, tta2)
        ' The angles are ordered so that theta1 < theta2 before the sweep is chosen.
        If theta1 > theta2 Then
            swrafl = 1
        Else
            swrafl = 0
        End If
        If theta1 = theta2 Then GoTo L2
        If swrafl = 1 Then
            Swap(Startx, Endx)
            Swap(Starty, Endy)
            Swap(theta1, theta2)
        End If
        ' If the middle point lies outside [theta1, theta2], the wanted arc is the other one. The
        ' ends are swapped back and 360 is added to theta2, so the sweep crosses 0°, and angles
        ' above 360 are reduced when sampled.
        If tta2 > theta2 Or tta2 < theta1 Then
            Swap(Startx, Endx)
            Swap(Starty, Endy)
            Swap(theta1, theta2)
            theta2 = 360.0# + theta2
            If swrafl = 1 Then
                swrafl = 0
            Else
                swrafl = 1
            End If
        End If
        ' The step size is sweep/(points - 1) when closed and sweep/points when open. A 90° sweep
        ' with 4 closed points gives Ar = 4·3 = 12, so the step is 30°.
        Dim Ar As Double
        If fClosed Then
            Ar = 360.0# / (theta2 - theta1) * (AuxPoints - 1)
        Else
            Ar = 360.0# / (theta2 - theta1) * AuxPoints
        End If
        theta = 360.0# / Ar
        zc1 = zc
        zc2 = zc
        M1 = 0
        M0 = 0
        ' Each sample is written one pass later through xir1/yir1, and the sample on the second
        ' pass is replaced by the exact Start point. Consecutive duplicates are skipped, and the
        ' arrays grow with ReDim Preserve if needed.
        For yyy = theta1 To theta2 Step theta
            M0 = M0 + 1
            xg1 = yyy
            If xg1 > 360.0# Then xg1 = xg1 - 360.0#
            xi2 = Xc + (R * FnCos(xg1))
            yi2 = Yc + (R * FnSin(xg1))
            If M0 = 2 Then
                xir1 = Startx
                yir1 = Starty
            End If
            If M0 > 1 Then
                If xir1 <> xi2 Or yir1 <> yi2 Or M1 = 0 Then
                    M1 = M1 + 1
                    If M1 > AuxPoints Then
                        ReDim Preserve xV(M1), yV(M1), zV(M1)
                        AuxPoints = M1
                    End If
                    xV(M1) = xir1
                    yV(M1) = yir1
                End If
            End If
            xir1 = xi2
            yir1 = yi2
        Next
        If AuxPoints >= 1.0# Then
            xV(1) = Startx
            yV(1) = Starty
        End If
        ' The exact End point is appended unless the last written point already equals it exactly.
        ' With fClosed, Start is appended after it.
        If xV(M1) <> Endx Or yV(M1) <> Endy Then
            M1 = M1 + 1
            If M1 > AuxPoints Then
                ReDim Preserve xV(M1), yV(M1), zV(M1)
                AuxPoints = M1
            End If
            xV(M1) = Endx
            yV(M1) = Endy
        End If
        If fClosed Then
            M1 = M1 + 1
            If M1 > AuxPoints Then
                ReDim Preserve xV(M1), yV(M1), zV(M1)
                AuxPoints = M1
            End If
            xV(M1) = Startx
            yV(M1) = Starty
        End If
        ReDim Preserve xV(M1), yV(M1), zV(M1)
        If swrafl = 1 Then
            Swap(Startx, Endx)
            Swap(Starty, Endy)
        End If
        If M1 Then Return True
L2:
    End Function
    ''' <summary>
    ''' Half-angle formula: tan(θ/2) = √((s - B)(s - C) / (s(s - A))) gives the angle in degrees
    ''' opposite side A. For sides 5, 4 and 3, s = 6 and X = 2·3/6 = 1, so θ = 2·45 = 90. A zero
    ''' side or a failed triangle inequality sets problem to 1.
    ''' </summary>
    Private Sub FindA1(ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef th1 As Double, ByRef problem As Short)
        Dim X, Y As Double, Z As Double
        Dim res As Double
        If A * B * C = 0.0# Then
            problem = 1
            Exit Sub
        End If
        Z = (A + B + C) / 2.0#
        Y = Z * (Z - A)
        If Y = 0.0# Then
            problem = 1
            Exit Sub
        End If
        X = (Z - B) * (Z - C) / Y
        If X < 0.0# Then
            problem = 1
            Exit Sub
        End If
        res = Math.Sqrt(X)
        th1 = FnArcTan(res) * 2.0#
    End Sub
    ''' <summary>
    ''' Builds a closed triangle in slots 1–4, with the first vertex at the origin and side d1 along
    ''' +x. Trig 1 takes three sides (d1, D2, d3). Trig 2 takes side, included angle, side (d1, D2°,
    ''' d3). Trig 3 takes angle, side, angle (d1°, D2, d3°). problem is 1 when no triangle results.
    ''' </summary>
    Private Sub SolveAnyTriangle(ByRef Trig As Double, ByVal d1 As Double, ByVal D2 As Double, ByVal d3 As Double, ByRef xV() As Double, ByRef yV() As Double, ByRef zV() As Double, ByRef problem As Short)
        Dim th1 As Double
        ReDim xV(4), yV(4), zV(4)
        problem = 0
        If Trig <> 1.0# Then GoTo L1
        If d1 < 0.0# Or D2 < 0.0# Or d3 < 0.0# Then
            problem = 1
            Exit Sub
        End If
L0:
        ' The angle opposite D2 sits at the origin between d1 and d3. Sides 3, 5 and 4 give 90°,
        ' so the vertices are (0,0), (3,0) and (0,4).
        FindA1(D2, d3, d1, th1, problem)
        If problem = 1 Then Exit Sub
        Dim xx1, xx2, xx3 As Double
        Dim yy1, yy2, yy3 As Double
        Dim xo1, yo1 As Double
        xx1 = 0.0#
        yy1 = 0.0#
        xx2 = d1
        yy2 = 0.0#
        xo1 = xx1 + FnCos(th1) * d3
        yo1 = yy1 + FnSin(th1) * d3
        xV(1) = xx1
        yV(1) = yy1
        xV(2) = xx2
        yV(2) = yy2
        xV(3) = xo1
        yV(3) = yo1
        xV(4) = xx1
        yV(4) = yy1
        Exit Sub
L1:
        Dim x, X1, X2 As Double
        Dim x1c, x2c, Y As Double
        Dim Z1, Z2 As Double
        ' The law of cosines gives the side opposite the angle, and after the swap the three-side
        ' path is used. With 3, 90° and 4 the new side is 5. FindA1(4, 5, 3) gives about 53.13°,
        ' which places the third vertex at about (3,4).
        If Trig = 2.0# Then
            x = d1 ^ 2 + d3 ^ 2 - 2.0# * d1 * d3 * FnCos(D2)
            If x < 0.0# Then
                problem = 1
                Exit Sub
            End If
            D2 = Math.Sqrt(x)
            Swap(D2, d3)
            GoTo L0
        ElseIf Trig = 3.0# Then
            X1 = D2
            Z1 = d3
            Y = d1
            Z2 = 180.0# - Y - Z1
            If FnSin(Y) = 0.0# Or FnSin(Z2) = 0.0# Then
                problem = 1
                Exit Sub
            End If
            x1c = X1 / (FnSin(Z2) / FnSin(Y))
            x2c = x1c * FnSin(Z1) / FnSin(Y)
            d1 = X1
            D2 = x1c
            d3 = x2c
            GoTo L0
        End If
    End Sub
    ''' <summary>
    ''' Triangle from three sides, returning True when SolveAnyTriangle reports no problem.
    ''' </summary>
    Public Function GetTriangleVerticesABC(ByRef a1 As Double, ByRef b1 As Double, ByRef c1 As Double, ByRef xV() As Double, ByRef yV() As Double, ByRef zV() As Double, Optional ByRef fClosed As Boolean = True) As Boolean
        On Error GoTo L0
        Dim xpr As Double = 1.0#
        Dim ok As Short = 0
        SolveAnyTriangle(xpr, a1, b1, c1, xV, yV, zV, ok)
        If ok = 0 Then Return True
        Exit Function
L0:
        Return False
    End Function
    ''' <summary>
    ''' Triangle from two sides and the angle in degrees between them, passed as a1, C, b1.
    ''' </summary>
    Public Function GetTriangleVerticesAcB(ByRef a1 As Double, ByRef C As Double, ByRef b1 As Double, ByRef xV() As Double, ByRef yV() As Double, ByRef zV() As Double, Optional ByRef fClosed As Boolean = True) As Boolean
        On Error GoTo L0
        Dim xpr As Double = 2.0#
        Dim ok As Short = 0
        SolveAnyTriangle(xpr, a1, C, b1, xV, yV, zV, ok)
        If ok = 0 Then Return True
        Exit Function
L0:
        Return False
    End Function
    ''' <summary>
    ''' Triangle from two angles in degrees (B and C) and the side a1 between them.
    ''' </summary>
    Public Function GetTriangleVerticesbAc(ByRef B As Double, ByRef a1 As Double, ByRef C As Double, ByRef xV() As Double, ByRef yV() As Double, ByRef zV() As Double, Optional ByRef fClosed As Boolean = True) As Boolean
        On Error GoTo L0
        Dim xpr As Double = 3.0#
        Dim ok As Short = 0
        SolveAnyTriangle(xpr, B, a1, C, xV, yV, zV, ok)
        If ok = 0 Then Return True
        Exit Function
L0:
        Return False
    End Function
    ''' <summary>
    ''' True when the points are within 0.0001 on both axes; otherwise the default False is
    ''' returned.
    ''' </summary>
    Public Function IsSamePoint(ByRef xa1 As Double, ByRef ya1 As Double, ByRef xb1 As Double, ByRef yb1 As Double) As Boolean
        If FnSamePoint(xa1, ya1, xb1, yb1) = 1.0# Then Return True
    End Function
    ''' <summary>
    ''' Sets ans to 1 when some edge of the first polygon properly crosses an edge of the second at
    ''' a point that is not an endpoint of either. It returns True when both vertex arrays are
    ''' usable, and False for mismatched arrays or fewer than three vertices.
    ''' </summary>
    Private Function mCompareCrossPolygons(ByRef xMainV() As Double, ByRef yMainV() As Double, ByRef xV1() As Double, ByRef yV1() As Double, ByRef ans As Short) As Boolean
        Dim i1, j1, uMain, u1 As Integer
        Dim x1, y1 As Double
        Dim x2, y2 As Double
        Dim x3, y3 As Double
        Dim x4, y4 As Double
        Dim okint, okintn As Short
        Dim xk, yk As Double
        ans = 0
        uMain = UboundSngX(xMainV)
        If Not (UboundSngX(yMainV) = uMain) Then Exit Function
        If uMain < 3 Then Exit Function
        u1 = UboundSngX(xV1)
        If Not (UboundSngX(yV1) = u1) Then Exit Function
        If u1 < 3 Then GoTo L0
        mCompareCrossPolygons = True
        For i1 = 1 To uMain - 1
            x1 = xMainV(i1)
            y1 = yMainV(i1)
            x2 = xMainV(i1 + 1)
            y2 = yMainV(i1 + 1)
            For j1 = 1 To u1 - 1
                x3 = xV1(j1)
                y3 = yV1(j1)
                x4 = xV1(j1 + 1)
                y4 = yV1(j1 + 1)
                ' The bounding-box overlap test screens out edge pairs that are far apart before
                ' the exact intersection is computed.
                CheckIntersec(x1, y1, x2, y2, x3, y3, x4, y4, okintn)
                If okintn = 1 Then
                    InterSectLines(x1, y1, x2, y2, x3, y3, x4, y4, xk, yk, okint)
                    If okint = 2 Then
                        If FnSamePoint(xk, yk, x1, y1) = 0.0# And FnSamePoint(xk, yk, x2, y2) = 0.0# And FnSamePoint(xk, yk, x3, y3) = 0.0# And FnSamePoint(xk, yk, x4, y4) = 0.0# Then
                            ans = 1
                            GoTo L0
                        End If
                    End If
                End If
            Next
        Next
L0:
    End Function
    ''' <summary>
    ''' Splits a flat 1-based x, y, z triplet array into three vertex arrays. An upper bound of 9
    ''' gives three vertices. The count must be a multiple of three and give more than two vertices.
    ''' </summary>
    Public Function GetAvaxShapeVertices(ByRef xyz() As Double, ByRef xV() As Double, ByRef yV() As Double, ByRef zV() As Double) As Boolean
        Dim nVert As Integer
        nVert = UboundSngX(xyz)
        If nVert = 0 Or nVert Mod 3 <> 0 Then Exit Function
        nVert = nVert / 3
        If nVert > 2 Then
            Dim i As Short
            ReDim xV(nVert), yV(nVert), zV(nVert)
            Dim g2x As Integer
            g2x = 0
            For i = 1 To nVert
                g2x = g2x + 1
                xV(i) = xyz(g2x)
                g2x = g2x + 1
                yV(i) = xyz(g2x)
                g2x = g2x + 1
                zV(i) = xyz(g2x)
            Next
            ' When the last vertex differs from the first in x or y by 0.0001 or more, the first
            ' vertex is appended, so the result is closed.
            If FnSamePoint(xV(1), yV(1), xV(nVert), yV(nVert)) = 0.0# Then
                i = nVert + 1
                ReDim Preserve xV(i), yV(i), zV(i)
                xV(i) = xV(1)
                yV(i) = yV(1)
                zV(i) = zV(1)
            End If
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Flattens the vertex arrays back into 1-based triplets, dropping a closing vertex that
    ''' matches the first. A closed five-vertex square becomes xyz(1..12).
    ''' </summary>
    Public Function SetAvaxShapeVertices(ByRef xV() As Double, ByRef yV() As Double, ByRef zV() As Double, ByRef xyz() As Double) As Boolean
        Dim nVert As Integer = UboundSngX(xV)
        If Not (nVert = UboundSngX(yV)) Or Not (nVert = UboundSngX(zV)) Then Exit Function
        Dim i As Integer
        Dim j As Integer
        Dim nVert2 As Integer
        nVert2 = nVert * 3
        If FnSamePoint(xV(1), yV(1), xV(nVert), yV(nVert)) = 1.0# Then
            nVert2 = nVert2 - 3
            nVert = nVert - 1
        End If
        ReDim xyz(nVert2)
        j = 0
        For i = 1 To nVert
            xyz(j + 1) = xV(i)
            xyz(j + 2) = yV(i)
            xyz(j + 3) = zV(i)
            j = j + 3
        Next
        Return True
    End Function
    ''' <summary>
    ''' Point at Dist along the direction Angle (degrees) from (Xc, Yc).
    ''' </summary>
    Public Sub PolarPoint(ByRef Xc As Double, ByRef Yc As Double, ByRef Dist As Double, ByRef Angle As Double, ByRef xNew As Double, ByRef yNew As Double)
        xNew = Xc + FnCos(Angle) * Dist
        yNew = Yc + FnSin(Angle) * Dist
    End Sub
    ''' <summary>
    ''' Forces the point onto the horizontal or vertical through (Xc, Yc), keeping the axis with the
    ''' larger offset; equal offsets give the vertical. It returns True when the point moved.
    ''' </summary>
    Public Function OrthoPoint(ByRef Xc As Double, ByRef Yc As Double, ByRef x As Double, ByRef y As Double, ByRef NewX As Double, ByRef NewY As Double) As Boolean
        NewX = x
        NewY = y
        Dim dxer As Double = Math.Abs(x - Xc)
        Dim dyer As Double = Math.Abs(y - Yc)
        If dxer > dyer Then
            NewY = Yc
        Else
            NewX = Xc
        End If
        If NewY <> y Or NewX <> x Then Return True
    End Function
    ''' <summary>
    ''' Snaps to the grid with spacings SnapMdx and SnapMdy; a zero spacing on either axis leaves
    ''' the point as it is and returns False.
    ''' </summary>
    Public Function SnapPoint(ByRef SnapMdx As Double, ByRef SnapMdy As Double, ByRef x As Double, ByRef y As Double, ByRef NewX As Double, ByRef NewY As Double) As Boolean
        NewX = x
        NewY = y
        If SnapMdx * SnapMdy = 0.0# Then
            Exit Function
        Else
            Return DoStrogXY(NewX, NewY, SnapMdx, SnapMdy)
        End If
    End Function
    ''' <summary>
    ''' Rounds each coordinate to the nearest grid multiple. Int floors, so negative values work,
    ''' and a tie goes to the upper multiple. With a spacing of 2, 7.3 lies between 6 and 8 and,
    ''' being 0.7 from 8, becomes 8. It returns True when either coordinate moved.
    ''' </summary>
    Private Function DoStrogXY(ByRef xNew As Double, ByRef yNew As Double, ByRef GridMdx As Double, ByRef GridMdy As Double) As Boolean
        Dim xnm As Double
        Dim ynm As Double
        Dim ntr As Short
        ntr = 0
        xnm = Int(xNew / GridMdx) * GridMdx
        Dim xpl As Double = Int(xNew / GridMdx) * GridMdx + GridMdx
        If xNew <> xnm And xNew <> xpl Then
            If Math.Abs(xNew - xnm) < Math.Abs(xNew - xpl) Then
                xNew = xnm
            Else
                xNew = xpl
            End If
            ntr = ntr + 1
        End If
        ynm = Int(yNew / GridMdy) * GridMdy
        Dim ypl As Double = Int(yNew / GridMdy) * GridMdy + GridMdy
        If yNew <> ynm And yNew <> ypl Then
            If Math.Abs(yNew - ynm) < Math.Abs(yNew - ypl) Then
                yNew = ynm
            Else
                yNew = ypl
            End If
            ntr = ntr + 1
        End If
        If ntr Then Return True
    End Function
    ''' <summary>
    ''' Scans the line arrays from index lFoundClipLine + 1. Without finWin, it returns True at the
    ''' first line that reaches the box and stores its index, so the next call resumes after it.
    ''' With finWin, it returns False at the first line not wholly inside, or True with the last
    ''' index when all are inside.
    ''' </summary>
    Public Function ClipArrayLines(ByVal eselx1m As Double, ByVal esely1m As Double, ByVal eselx2m As Double, ByVal esely2m As Double, ByRef ux1() As Double, ByRef uy1() As Double, ByRef ux2() As Double, ByRef uy2() As Double, Optional ByRef lFoundClipLine As Integer = 0, Optional ByRef finWin As Boolean = False) As Boolean
        Dim x1, y1 As Double
        Dim x2, y2 As Double
        Dim ua1 As Integer
        Dim i1 As Integer
        ua1 = UboundSngX(ux1)
        If lFoundClipLine < 0 Then lFoundClipLine = 0
        If Not (lFoundClipLine < ua1) Then Exit Function
        For i1 = lFoundClipLine + 1 To ua1
            ' Copies are clipped, so ClipLine never changes the caller's line arrays.
            x1 = ux1(i1)
            y1 = uy1(i1)
            x2 = ux2(i1)
            y2 = uy2(i1)
            If ClipLine(eselx1m, esely1m, eselx2m, esely2m, x1, y1, x2, y2, finWin) = True Then
                If Not finWin Then
                    lFoundClipLine = i1
                    Return True
                End If
            Else
                If finWin Then Exit Function
            End If
        Next
        If finWin Then
            lFoundClipLine = ua1
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns 1 when the first endpoint of line a touches either end of line b, 2 when its second
    ''' endpoint does, and 0 for no contact. The first match in the order shown wins.
    ''' </summary>
    Private Function HasSamePoint(ByRef xa1 As Double, ByRef ya1 As Double, ByRef xa2 As Double, ByRef ya2 As Double, ByRef xb1 As Double, ByRef yb1 As Double, ByRef xb2 As Double, ByRef yb2 As Double) As Integer
        If IsSamePoint(xa1, ya1, xb1, yb1) = True Then Return 1
        If IsSamePoint(xa2, ya2, xb1, yb1) = True Then Return 2
        If IsSamePoint(xa1, ya1, xb2, yb2) = True Then Return 1
        If IsSamePoint(xa2, ya2, xb2, yb2) = True Then Return 2
    End Function
    Public Function SortArrayLines(ByRef x1() As Double, ByRef y1() As Double, ByRef z1() As Double, ByRef x2() As Double, ByRef y2() As Double, ByRef z2() As Double) As Boolean
        Dim j1 As Integer
        Dim ii As Integer
        Dim jj As Integer
        Dim ua As Integer
        ua = UboundSngX(x1)
        If ua = 0 Then
            Exit Function
        ElseIf ua = 1 Then
            Return True
        End If
        j1 = 1
kl66:
        jj = j1 + 1
        While jj <= ua
            ii = HasSamePoint(x1(jj), y1(jj), x2(jj), y2(jj), x1(j1), y1(j1), x2(j1), y2(j1))
            If ii Then
                ' An adjacent match is left as it is. Otherwise a first-endpoint match is moved as
                ' it stands, while for a second-endpoint match each record is reversed as it
                ' moves, so the touching endpoint comes first.
                If jj <> j1 + 1 Then
                    If ii = 1 Then
                        Swap(x1(jj), x1(j1 + 1))
                        Swap(y1(jj), y1(j1 + 1))
                        Swap(z1(jj), z1(j1 + 1))
                        Swap(x2(jj), x2(j1 + 1))
                        Swap(y2(jj), y2(j1 + 1))
                        Swap(z2(jj), z2(j1 + 1))
                    Else
                        Swap(x1(jj), x2(j1 + 1))
                        Swap(y1(jj), y2(j1 + 1))
                        Swap(z1(jj), z2(j1 + 1))
                        Swap(x2(jj), x1(j1 + 1))
                        Swap(y2(jj), y1(j1 + 1))
                        Swap(z2(jj), z1(j1 + 1))
                    End If
                End If
                j1 = j1 + 1
                GoTo kl66
            End If
            jj = jj + 1
        End While
        Return True
    End Function
    ''' <summary>
    ''' Bounding box in x and y over both endpoints of every line; zMin and zMax are not set. It
    ''' returns False for empty arrays.
    ''' </summary>
    Public Function GetArrayLinesBorder(ByRef x1() As Double, ByRef y1() As Double, ByRef z1() As Double, ByRef x2() As Double, ByRef y2() As Double, ByRef z2() As Double, ByRef xMin As Double, ByRef yMin As Double, ByRef zMin As Double, ByRef xMax As Double, ByRef yMax As Double, ByRef zMax As Double) As Boolean
        Dim i As Integer
        Dim j As Integer
        j = UboundSngX(x1)
        If j = 0 Then Exit Function
        GetArrayLinesBorder = True
        If j < 1 Then Exit Function
        ' find maximum-minimums from every single vertex
        For i = 1 To j
            If i = 1 Then
                xMin = x1(i)
                yMin = y1(i)
                xMax = x1(i)
                yMax = y1(i)
            End If
            If x1(i) < xMin Then xMin = x1(i)
            If y1(i) < yMin Then yMin = y1(i)
            If x1(i) > xMax Then xMax = x1(i)
            If y1(i) > yMax Then yMax = y1(i)
            If x2(i) < xMin Then xMin = x2(i)
            If y2(i) < yMin Then yMin = y2(i)
            If x2(i) > xMax Then xMax = x2(i)
            If y2(i) > yMax Then yMax = y2(i)
        Next
    End Function
    ''' <summary>
    ''' Returns the index of the line whose perpendicular foot from (x, y) lies on the segment and
    ''' is nearest, or 0 when no foot lies on any segment. Ties keep the earlier line.
    ''' </summary>
    Public Function GetNearestArrayLineFromPoint(ByRef ax1() As Double, ByRef ay1() As Double, ByRef ax2() As Double, ByRef ay2() As Double, ByRef x As Double, ByRef y As Double) As Integer
        Dim i As Integer
        Dim from1 As Boolean
        Dim DistFrom1 As Double
        Dim j As Integer
        j = UboundSngX(ax1)
        If j = 0 Then Exit Function
        Dim x1, y1, x2, y2 As Double
        Dim xp1, yp1 As Double
        Dim pdone As Double
        Dim dp As Double
        For i = 1 To j
            x1 = ax1(i)
            y1 = ay1(i)
            x2 = ax2(i)
            y2 = ay2(i)
            VertFromPointToLine(x, y, x1, y1, x2, y2, xp1, yp1)
            pdone = 0.0
            CheckPointOnLine(x1, y1, x2, y2, xp1, yp1, pdone)
            If pdone <> 0.0 Then
                Distance(x, y, xp1, yp1, dp)
                If Not from1 Then
                    DistFrom1 = dp
                    GetNearestArrayLineFromPoint = i
                    from1 = True
                End If
                If DistFrom1 > dp Then
                    DistFrom1 = dp
                    GetNearestArrayLineFromPoint = i
                End If
            End If
        Next
    End Function
    ' 1 πίνακα διάστασης i/x/j
    ' 2 έγκυρος πίνακας i/x/j
    ' 3 μονάδες στη διαγώνιο
    Public Function InvertMatrix(ByRef Mat(,) As Double) As Boolean
        ' In-place inversion of a square 1-based matrix, pivoting on each diagonal element in
        ' turn. For diag(2, 4) it produces diag(0.5, 0.25).
        Dim i As Short
        Dim j As Short
        Dim k As Short
        On Error GoTo L0
        Dim ua As Short = UBound(Mat, 1)
        If UBound(Mat, 2) <> ua Then Exit Function
        Dim xd(,) As Double
        ReDim xd(ua, ua)
        ' Snapshot used to restore Mat if a run-time error occurs. Dividing Doubles by zero raises
        ' no error, so a zero pivot fills entries with infinity or NaN instead of taking this
        ' path.
        xd = Support.CopyArray(Mat)
        ' For pivot p = Mat(i, i): row i is divided by p, the other rows are reduced using their
        ' column-i values, that column becomes -Mat(k, i)/p, and the pivot becomes 1/p.
        For i = 1 To ua
            For j = 1 To ua
                If j <> i Then
                    Mat(i, j) = Mat(i, j) / Mat(i, i)
                End If
            Next
            For k = 1 To ua
                If k <> i Then
                    For j = 1 To ua
                        If j <> i Then
                            Mat(k, j) = Mat(k, j) - Mat(i, j) * Mat(k, i)
                        End If
                    Next
                End If
            Next
            For k = 1 To ua
                If k <> i Then
                    Mat(k, i) = -Mat(k, i) / Mat(i, i)
                End If
            Next
            Mat(i, i) = 1 / Mat(i, i)
        Next
        Return True
L0:
        Mat = Support.CopyArray(xd) : Return False
    End Function
    ''' <summary>
    ''' Rotation angle of a 3×3 matrix in [0, 360). The translation is removed, (100, 0) is mapped,
    ''' and its angle from the origin is measured, so a Rot2dMat of 30 gives 30. Matrices whose
    ''' bounds are not 3 return 0.
    ''' </summary>
    Public Function GetTransformationAngle(ByVal Mat2d(,) As Double) As Double
        On Error Resume Next
        Dim nMatr(,) As Double
        Dim cx, cy As Double
        Dim x1, y1, x2, y2, theta As Double
        ' Clone keeps the caller's matrix intact, since the array argument would otherwise share
        ' its elements and lose its translation.
        nMatr = Mat2d.Clone
        If UBound(nMatr, 1) <> 3 Then Exit Function
        If UBound(nMatr, 2) <> 3 Then Exit Function
        nMatr(3, 1) = 0
        nMatr(3, 2) = 0
        cx = 0 : cy = 0
        x1 = 100 : y1 = 0
        x2 = x1 : y2 = y1
        Transform2xy(x2, y2, nMatr)
        LineInclination(x2, y2, cx, cy, theta)
        Return theta
    End Function
End Class
