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
    ''' of the bounding box that comes first across the lines. AddOutsideHatch = 1 keeps the parts
    ''' inside the boundary, 0 the parts outside it but inside its bounding box. Mask ("1" keep, "0"
    ''' leave out, repeated) picks the successive lines; AddBorder = 1 adds the edges. The arrays are
    ''' filled from index 1 with z = 0, and the count is returned.
    ''' </summary>
    Public Function GetHatchBlockLines(ByRef xV() As Double, ByRef yV() As Double, ByVal Distance As Double, ByVal Angle As Double, ByVal AddOutsideHatch As Short, ByVal AddBorder As Short, ByVal Mask As String, ByRef xLines() As Double, ByRef yLines() As Double, ByRef zLines() As Double, ByRef xEnds() As Double, ByRef yEnds() As Double, ByRef zEnds() As Double) As Integer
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
            For k = AddOutsideHatch To m - AddOutsideHatch Step 2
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
    Public Function PutDimension(ByVal LineType As Short, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Distance As Double, ByVal DirX As Double, ByVal DirY As Double, ByRef tDist As Double, ByRef tDimDist As Double, ByRef DtAngle As Double, ByRef tPts As Double, ByVal DimScale As Double, ByVal DtAbove As Short, ByVal DtHorizontal As Short, ByVal dasz As Double, ByVal dtsz As Double, ByVal doff As Double, ByVal diff As Double, ByVal dtextheight As Double, ByVal ddecimal As Double, ByVal dtext As String, ByVal dfactor As Double, ByVal darrowtype As Short, ByVal DtVertical As Short, ByVal dtfont As Short) As String
        PutDimension = ""
    End Function
#End Region

#Region " ANGULAR DIMENSION "
    Public Function PutAngularDimension(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Distance As Double, ByVal dasz As Double, ByVal dtextheight As Double, ByVal ddecimal As Short, ByVal dtext As String, ByVal dtfont As Short) As String
        PutAngularDimension = ""
    End Function
#End Region

End Class
