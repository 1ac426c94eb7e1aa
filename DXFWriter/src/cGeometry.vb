Option Strict Off
Option Explicit On
''' <summary>
''' The geometry helpers (cAvMath) under the name that DXFWriter's classes use. It adds only what
''' cAvMath lacks: the layer, line type and colour that the dimension entities are written with,
''' the count and box that the callers read back, the hatch lines and the dimensions.
''' </summary>
Friend Class cGeometry
    Inherits cAvMath

    Public LayerName As String
    Public LineTypeName As String
    Public ColorIndex As Short
    Public m_count As Integer
    Public m_xMin, m_yMin, m_zMin, m_xMax, m_yMax, m_zMax As Double

#Region " LINEAR HATCH "
    ''' <summary>
    ''' Cuts parallel lines, Angle degrees from +x and Distance apart, at the edges of the boundary
    ''' xV(1..n), yV(1..n), closed from n back to 1. The first line lies one Distance past the corner
    ''' of the bounding box that comes first across the lines. InsideHatch = 1 keeps the parts
    ''' inside the boundary, 0 the parts outside it but inside its bounding box. Mask ("1" keep, "0"
    ''' leave out, repeated) picks the successive lines; AddBorder = 1 adds the edges. The arrays are
    ''' filled from index 1 with z = 0, and the count is returned.
    ''' </summary>
    Public Function GetHatchBlockLines(ByRef xV() As Double, ByRef yV() As Double, ByVal Distance As Double, ByVal Angle As Double, ByVal InsideHatch As Short, ByVal AddBorder As Short, ByVal Mask As String, ByRef xLines() As Double, ByRef yLines() As Double, ByRef zLines() As Double, ByRef xEnds() As Double, ByRef yEnds() As Double, ByRef zEnds() As Double) As Integer
        Dim i, j, k, m, n, nLine, c As Integer
        Dim ca, sa, p, t, pMin, pMax, tMin, tMax, xn, yn As Double
        Dim Minx, Miny, Maxx, Maxy As Double
        Dim pV() As Double
        Dim xC() As Double, yC() As Double, tC() As Double

        ReDim xLines(0), yLines(0), zLines(0), xEnds(0), yEnds(0), zEnds(0)
        n = UBound(xV)
        If n < 3 Or Distance <= 0 Then Return 0

        ca = FnCos(Angle)
        sa = FnSin(Angle)
        Minx = xV(1) : Maxx = xV(1) : Miny = yV(1) : Maxy = yV(1)
        For i = 2 To n
            FindMaxMinXY(xV(i), yV(i), Maxx, Minx, Maxy, Miny)
        Next
        ' p is measured across the lines (along -sin, cos) and t along them (cos, sin). Their
        ' ranges come from the box corners, so inside and outside hatches of one boundary line up.
        pMin = -Minx * sa + Miny * ca : pMax = pMin : tMin = Minx * ca + Miny * sa : tMax = tMin
        For i = 0 To 3
            xn = If(i Mod 2 = 0, Minx, Maxx) : yn = If(i < 2, Miny, Maxy)
            p = -xn * sa + yn * ca
            t = xn * ca + yn * sa
            FindMaxMin(p, pMax, pMin)
            FindMaxMin(t, tMax, tMin)
        Next
        ReDim pV(n)
        For i = 1 To n
            pV(i) = -xV(i) * sa + yV(i) * ca
        Next

        Do
            nLine = nLine + 1
            p = pMin + nLine * Distance
            If pMax - p < 0.0001 Then Exit Do
            If Mask <> "" Then
                If Mid(Mask, (nLine - 1) Mod Len(Mask) + 1, 1) = "0" Then Continue Do
            End If
            ' The line across the whole box: index 0 is its start and m + 1 its end, 1..m are the
            ' crossings with the edges, sorted along the line.
            ReDim xC(1), yC(1), tC(1)
            xC(0) = -sa * p + ca * (tMin - 1) : yC(0) = ca * p + sa * (tMin - 1)
            xC(1) = -sa * p + ca * (tMax + 1) : yC(1) = ca * p + sa * (tMax + 1)
            If Not ClipLine(Minx, Miny, Maxx, Maxy, xC(0), yC(0), xC(1), yC(1)) Then Continue Do
            m = 0
            For i = 1 To n
                j = i Mod n + 1
                ' A vertex on the line counts as lying on its lower side, so each crossing at a
                ' vertex is found once and the crossings come in pairs.
                If (pV(i) > p) <> (pV(j) > p) Then
                    m = m + 1
                    ReDim Preserve xC(m + 1), yC(m + 1), tC(m + 1)
                    xC(m + 1) = xC(m) : yC(m + 1) = yC(m)
                    t = (p - pV(i)) / (pV(j) - pV(i))
                    xn = xV(i) + (xV(j) - xV(i)) * t
                    yn = yV(i) + (yV(j) - yV(i)) * t
                    t = xn * ca + yn * sa
                    k = m
                    Do While k > 1 AndAlso tC(k - 1) > t
                        xC(k) = xC(k - 1) : yC(k) = yC(k - 1) : tC(k) = tC(k - 1)
                        k = k - 1
                    Loop
                    xC(k) = xn : yC(k) = yn : tC(k) = t
                End If
            Next
            ' Inside parts run from crossing 1 to 2, 3 to 4, ...; outside parts from the start to
            ' crossing 1, 2 to 3, ..., m to the end.
            For k = InsideHatch To m - InsideHatch Step 2
                If Not IsSamePoint(xC(k), yC(k), xC(k + 1), yC(k + 1)) Then
                    c = c + 1
                    ReDim Preserve xLines(c), yLines(c), zLines(c), xEnds(c), yEnds(c), zEnds(c)
                    xLines(c) = xC(k) : yLines(c) = yC(k) : xEnds(c) = xC(k + 1) : yEnds(c) = yC(k + 1)
                End If
            Next
        Loop

        If AddBorder = 1 Then
            For i = 1 To n
                j = i Mod n + 1
                If Not IsSamePoint(xV(i), yV(i), xV(j), yV(j)) Then
                    c = c + 1
                    ReDim Preserve xLines(c), yLines(c), zLines(c), xEnds(c), yEnds(c), zEnds(c)
                    xLines(c) = xV(i) : yLines(c) = yV(i) : xEnds(c) = xV(j) : yEnds(c) = yV(j)
                End If
            Next
        End If
        Return c
    End Function
#End Region

#Region " LINEAR DIMENSION "
    ''' <summary>
    ''' Writes a linear dimension (LineType 0, the only kind) as LINEs, SOLIDs and a TEXT: the
    ''' dimension line Distance to the left (+90°) of the direction (DirX, DirY), or of point 1 to
    ''' point 2 when both are 0, two extension lines, an arrowhead or tick at each end and the text.
    ''' </summary>
    Public Function PutDimension(ByVal LineType As Short, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Distance As Double, ByVal DirX As Double, ByVal DirY As Double, ByRef tDist As Double, ByRef tDimDist As Double, ByRef DtAngle As Double, ByRef tPts As Double, ByVal DimScale As Double, ByVal DtAbove As Short, ByVal DtHorizontal As Short, ByVal dasz As Double, ByVal dtsz As Double, ByVal doff As Double, ByVal diff As Double, ByVal dtextheight As Double, ByVal ddecimal As Double, ByVal dtext As String, ByVal dfactor As Double, ByVal darrowtype As Short, ByVal DtVertical As Short, ByVal dtfont As Short) As String
        Dim sDxf As String = ""
        Dim dx, dy, dLen, ux, uy, nx, ny, t, s2, e, ang As Double
        Dim fx1, fy1, fx2, fy2, wx, wy, tx, ty As Double
        dx = DirX
        dy = DirY
        If dx = 0 And dy = 0 Then
            dx = x2 - x1
            dy = y2 - y1
        End If
        MyBase.Distance(0, 0, dx, dy, dLen)
        LineInclination(dx, dy, 0, 0, ang)
        ' u is the measuring direction and n its left normal.
        ux = dx / dLen
        uy = dy / dLen
        nx = -uy
        ny = ux
        ' t: point 2 along u from point 1; s2: point 2 along n.
        t = (x2 - x1) * ux + (y2 - y1) * uy
        s2 = (x2 - x1) * nx + (y2 - y1) * ny
        fx1 = x1 + Distance * nx
        fy1 = y1 + Distance * ny
        fx2 = x1 + t * ux + Distance * nx
        fy2 = y1 + t * uy + Distance * ny
        dasz = dasz * DimScale
        dtsz = dtsz * DimScale
        doff = doff * DimScale
        diff = diff * DimScale
        dtextheight = dtextheight * DimScale

        m_count = 0
        m_xMin = fx1 : m_xMax = fx1 : m_yMin = fy1 : m_yMax = fy1
        m_zMin = 0 : m_zMax = 0
        sDxf = sDxf & DimLine(fx1, fy1, fx2, fy2, 0)
        ' Each extension line runs along n from its point toward the dimension line.
        e = Math.Sign(Distance)
        sDxf = sDxf & DimLine(x1 + e * diff * nx, y1 + e * diff * ny, fx1 + e * doff * nx, fy1 + e * doff * ny, 0)
        e = Math.Sign(Distance - s2)
        sDxf = sDxf & DimLine(x2 + e * diff * nx, y2 + e * diff * ny, fx2 + e * doff * nx, fy2 + e * doff * ny, 0)
        If darrowtype = 0 Then
            ' w runs along the dimension line from end 1 to end 2.
            wx = Math.Sign(t) * ux * dasz
            wy = Math.Sign(t) * uy * dasz
            sDxf = sDxf & DimSolid(fx1, fy1, fx1 + wx, fy1 + wy, 0)
            sDxf = sDxf & DimSolid(fx2, fy2, fx2 - wx, fy2 - wy, 0)
        Else
            ' The ticks lie at 45° between u and n.
            wx = (ux + nx) * dtsz / 2 / Math.Sqrt(2)
            wy = (uy + ny) * dtsz / 2 / Math.Sqrt(2)
            sDxf = sDxf & DimLine(fx1 - wx, fy1 - wy, fx1 + wx, fy1 + wy, 0)
            sDxf = sDxf & DimLine(fx2 - wx, fy2 - wy, fx2 + wx, fy2 + wy, 0)
        End If

        tDist = Math.Abs(t)
        tDimDist = Distance
        DtAngle = ang
        If DtHorizontal = 1 Then DtAngle = 0
        If DtVertical = 1 Then DtAngle = ang + 90
        If dtext = "" Then dtext = DimNumber(tDist * dfactor, ddecimal)
        tx = (fx1 + fx2) / 2
        ty = (fy1 + fy2) / 2
        If DtAbove = 1 Then
            ' Half the text height and a gap of a quarter of it.
            tx = tx + nx * dtextheight * 0.75
            ty = ty + ny * dtextheight * 0.75
        End If
        sDxf = sDxf & DimText(dtext, tx, ty, 0, dtextheight, DtAngle, dtfont)
        tPts = m_count
        PutDimension = sDxf
    End Function

    ''' <summary>
    ''' The entity writers of both dimensions: each one counts its entity in m_count and widens the
    ''' box (seeded by the caller) by its points.
    ''' </summary>
    Private Function DimLine(ByVal xa As Double, ByVal ya As Double, ByVal xb As Double, ByVal yb As Double, ByVal z As Double) As String
        Dim oLine As New cLine With {.x1 = xa, .y1 = ya, .z1 = z, .x2 = xb, .y2 = yb, .z2 = z, .LayerName = LayerName, .LineTypeName = LineTypeName, .ColorIndex = ColorIndex}
        DimPoint(xa, ya, z)
        DimPoint(xb, yb, z)
        m_count = m_count + 1
        DimLine = oLine.DxfLine
    End Function

    ''' <summary>
    ''' A filled arrowhead with its tip at (xt, yt) and the middle of its base at (xb, yb); the base
    ''' is a third of its length wide.
    ''' </summary>
    Private Function DimSolid(ByVal xt As Double, ByVal yt As Double, ByVal xb As Double, ByVal yb As Double, ByVal z As Double) As String
        Dim px As Double = -(yb - yt) / 6
        Dim py As Double = (xb - xt) / 6
        Dim oSolid As New cSolid With {.x1 = xt, .y1 = yt, .z1 = z, .x2 = xb + px, .y2 = yb + py, .z2 = z, .x3 = xb - px, .y3 = yb - py, .z3 = z, .x4 = xb - px, .y4 = yb - py, .z4 = z, .LayerName = LayerName, .LineTypeName = LineTypeName, .ColorIndex = ColorIndex}
        DimPoint(xt, yt, z)
        DimPoint(xb + px, yb + py, z)
        DimPoint(xb - px, yb - py, z)
        m_count = m_count + 1
        DimSolid = oSolid.DxfSolid
    End Function

    Private Function DimText(ByVal sText As String, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal h As Double, ByVal Angle As Double, ByVal FontIndex As Short) As String
        Dim oText As New cText With {.Text = sText, .x = x, .y = y, .z = z, .Height = h, .Angle = Angle, .FontIndex = FontIndex, .LayerName = LayerName, .ColorIndex = ColorIndex}
        DimPoint(x, y, z)
        m_count = m_count + 1
        DimText = oText.DxfText
    End Function

    Private Sub DimPoint(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        FindMaxMinXY(x, y, m_xMax, m_xMin, m_yMax, m_yMin)
        FindMaxMin(z, m_zMax, m_zMin)
    End Sub

    ''' <summary>
    ''' v with dec decimals and a point as decimal sign whatever the culture: 10 with 2 gives "10.00".
    ''' </summary>
    Private Function DimNumber(ByVal v As Double, ByVal dec As Double) As String
        DimNumber = v.ToString("F" & CInt(dec), System.Globalization.CultureInfo.InvariantCulture)
    End Function
#End Region

#Region " ANGULAR DIMENSION "
    ''' <summary>
    ''' Writes an angular dimension: an ARC about the vertex (x, y, z) of radius Distance from arm 1
    ''' (through (x1, y1)) counter-clockwise to arm 2 (through (x2, y2)), an arrowhead at each end
    ''' when dasz > 0 and the text just outside the middle of the arc. The ARC goes on layer "0".
    ''' </summary>
    Public Function PutAngularDimension(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Distance As Double, ByVal dasz As Double, ByVal dtextheight As Double, ByVal ddecimal As Short, ByVal dtext As String, ByVal dtfont As Short) As String
        Dim sDxf As String = ""
        Dim a1, a2, sweep, q, d1, d2, xs, ys, xe, ye, xb, yb, tx, ty As Double
        LineInclination(x1, y1, x, y, a1)
        LineInclination(x2, y2, x, y, a2)
        sweep = a2 - a1
        If sweep < 0 Then sweep = sweep + 360
        ' The arc's ends (xs, ys) and (xe, ye) lie on the arms.
        MyBase.Distance(x, y, x1, y1, d1)
        MyBase.Distance(x, y, x2, y2, d2)
        xs = x + (x1 - x) * Distance / d1
        ys = y + (y1 - y) * Distance / d1
        xe = x + (x2 - x) * Distance / d2
        ye = y + (y2 - y) * Distance / d2

        m_count = 1
        m_xMin = xs : m_xMax = xs : m_yMin = ys : m_yMax = ys
        m_zMin = z : m_zMax = z
        DimPoint(xe, ye, z)
        ' The box takes in the arc's ends and every quadrant point the arc passes.
        For q = 0 To 270 Step 90
            If (q - a1 + 360) Mod 360 <= sweep Then
                PolarPoint(x, y, Distance, q, xb, yb)
                DimPoint(xb, yb, z)
            End If
        Next
        Dim oArc As New cArc With {.x = x, .y = y, .z = z, .R = Distance, .StartAngle = a1, .EndAngle = a2, .ColorIndex = ColorIndex}
        sDxf = oArc.DxfArc

        If dasz > 0 Then
            ' Each arrowhead's base lies along the arc's tangent at its end, toward the arc.
            sDxf = sDxf & DimSolid(xs, ys, xs - (ys - y) * dasz / Distance, ys + (xs - x) * dasz / Distance, z)
            sDxf = sDxf & DimSolid(xe, ye, xe + (ye - y) * dasz / Distance, ye - (xe - x) * dasz / Distance, z)
        End If

        If dtext = "" Then dtext = DimNumber(sweep, ddecimal) & "%%d"
        PolarPoint(x, y, Distance + dtextheight / 2, a1 + sweep / 2, tx, ty)
        sDxf = sDxf & DimText(dtext, tx, ty, z, dtextheight, 0, dtfont)
        PutAngularDimension = sDxf
    End Function
#End Region

End Class
