Imports DXF2SVG

''' <summary>Issue 9: path commands of SVG to DXF. The viewBox equals the size, so SVG units map
''' 1:1; the DXF holds y negated.</summary>
Public Class Svg2DxfPathTests
    ''' <summary>Converts an SVG with one path per d and returns each POLYLINE's vertices as
    ''' "x,y x,y ..." (rounded to 3 places).</summary>
    Private Shared Function Polylines(ParamArray d() As String) As List(Of String)
        Dim r As New List(Of String)
        For Each e In Entities(ConvertSvg("<svg xmlns=""http://www.w3.org/2000/svg"" width=""100"" height=""100"" viewBox=""0 0 100 100"">" &
                String.Concat(d.Select(Function(p) "<path fill=""none"" stroke=""black"" d=""" & p & """/>")) & "</svg>"))
            If e("0") = "POLYLINE" Then r.Add("")
            If e("0") = "VERTEX" Then r(r.Count - 1) = (r.Last() & " " & Rounded(e("10")) & "," & Rounded(e("20"))).Trim()
        Next
        Return r
    End Function

    Private Shared Function Rounded(v As String) As String
        Return (Math.Round(Double.Parse(v, Globalization.CultureInfo.InvariantCulture), 3) + 0.0).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>True when every vertex lies at distance r from (cx, cy).</summary>
    Private Shared Function OnCircle(p As String, cx As Double, cy As Double, r As Double) As Boolean
        Return p.Split(" "c).All(Function(v) Math.Abs(Math.Sqrt((Val(v.Split(","c)(0)) - cx) ^ 2 + (Val(v.Split(","c)(1)) - cy) ^ 2) - r) < 0.01)
    End Function

    <Fact>
    Public Sub CurveAfterLineKeepsItsY()
        Assert.Contains("15,-7.5", Polylines("M 0 0 L 10 0 C 10 10 20 10 20 0")(0))
    End Sub

    <Fact>
    Public Sub MovetoStartsNewPolyline()
        Assert.Equal({"0,0 10,0", "0,-10 10,-10", "0,0 10,0", "10,-10 20,-10"},
                     Polylines("M 0 0 L 10 0 M 0 10 L 10 10", "M0 0 L10 0 m0 10 l10 0"))
    End Sub

    <Fact>
    Public Sub NumberListsWithSpacesTabsAndLineBreaks()
        Assert.Equal({"10,-20 30,-40", "10,-20 30,-40"}, Polylines("M 10, 20 L 30, 40", "M&#13;&#10;10&#9; 20&#10;L 30   40"))
    End Sub

    <Fact>
    Public Sub CubicCurvesAbsoluteAndRelative()
        Dim p = Polylines("M 0 0 C 0 10 10 10 10 0 10 10 20 10 20 0 L 30 0", "M 0 0 c 0 10 10 10 10 0 0 10 10 10 10 0 l 10 0")
        Assert.Equal(p(0), p(1))
        Assert.Contains(" 5,-7.5 ", p(0))
        Assert.Contains(" 15,-7.5 ", p(0))
        Assert.EndsWith(" 20,0 30,0", p(0))
    End Sub

    <Fact>
    Public Sub SmoothAndQuadraticCurves()
        Dim p = Polylines("M 0 0 C 0 10 10 10 10 0 S 20 -10 20 0", "m 0 0 c 0 10 10 10 10 0 s 10 -10 10 0",
                          "M 0 0 Q 5 10 10 0 T 20 0", "m 0 0 q 5 10 10 0 t 10 0")
        Assert.Equal(p(0), p(1))
        Assert.Contains(" 15,7.5 ", p(0))
        Assert.Equal(p(2), p(3))
        Assert.Contains(" 5,-5 ", p(2))
        Assert.Contains(" 15,5 ", p(2))
        Assert.EndsWith(" 20,0", p(2))
    End Sub

    <Fact>
    Public Sub ArcsEndRightAndTakeTheFlaggedCentre()
        Dim p = Polylines("M10 0 A10 10 0 0 1 20 10", "M0 0 A5 5 0 0 1 10 0 5 5 0 0 0 20 0", "M0 0 A5 10 0 0 1 10 0 L 20 0")
        ' Quarter circle about (10, 10), from (10, 0) to (20, 10).
        Assert.True(OnCircle(p(0), 10, -10, 10), p(0))
        Assert.StartsWith("10,0 ", p(0))
        Assert.EndsWith(" 20,-10", p(0))
        Assert.Contains(" 17.071,-2.929 ", p(0))
        ' Two semicircles of radius 5: the first bulges to -y in SVG, the second (sweep 0) to +y.
        Dim a = p(1).Split(" "c)
        Assert.True(OnCircle(String.Join(" ", a.Where(Function(v) Val(v) <= 10)), 5, 0, 5), p(1))
        Assert.True(OnCircle(String.Join(" ", a.Where(Function(v) Val(v) >= 10)), 15, 0, 5), p(1))
        Assert.Contains("5,5", p(1))
        Assert.Contains("15,-5", p(1))
        Assert.EndsWith(" 20,0", p(1))
        ' Unequal radii: the end point alone.
        Assert.Equal("0,0 10,0 20,0", p(2))
    End Sub

    <Fact>
    Public Sub PathsLongerThan32767Characters()
        Dim n = Enumerable.Range(1, 1300)
        Assert.Equal("0,0 " & String.Join(" ", n.Select(Function(i) i & ".123,-" & i & ".877")),
                     Polylines("M0 0" & String.Concat(n.Select(Function(i) " L" & i & ".1234567 " & i & ".8765432"))).Single())
    End Sub

    ''' <summary>Issue 17, find 2: an arc across 0° gets as many points as an arc of the same sweep elsewhere.</summary>
    <Fact>
    Public Sub ArcAcrossZeroDegreesKeepsItsPoints()
        Dim n = Polylines("M 59.848 48.264 A 10 10 0 0 1 59.848 51.736", "M 51.736 59.848 A 10 10 0 0 1 48.264 59.848").
            Select(Function(p) p.Split(" "c).Length).ToArray()
        ' Rounding in the angle loop may leave one point more or less.
        Assert.InRange(n(0), n(1) - 1, n(1) + 1)
    End Sub
End Class
