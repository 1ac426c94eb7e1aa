Imports DXFWriter

Public Class HatchTests
    ''' <summary>A hatch, Distance 2 and Angle 0 unless changed, over the boundary given as x, y pairs.</summary>
    Private Shared Function Hatch(ParamArray xy() As Double) As cLinearHatch
        ' Distance starts at 2, and each test may change it. The loop steps by 2 up to Length - 2,
        ' so an odd trailing value is ignored. Every vertex gets z 0.
        Dim h As New cLinearHatch With {.Distance = 2}
        For i As Integer = 0 To xy.Length - 2 Step 2
            h.InsertVertex(xy(i), xy(i + 1), 0)
        Next
        Return h
    End Function

    ''' <summary>Writes the hatch through cDrawing and cDXF.Save and returns the DXF text.</summary>
    Private Shared Function Save(h As cLinearHatch) As String
        Dim d As New cDrawing
        ' InsertLinearHatch must accept the hatch before the drawing is written out through a new
        ' cDXF.
        Assert.True(d.InsertLinearHatch(h))
        Return SaveDxf(New cDXF, d)
    End Function

    ''' <summary>The LINE entities of a DXF text, each as {x1, y1, x2, y2}.</summary>
    Private Shared Function Lines(t As String) As List(Of Double())
        ' Each entity is keyed by group code text. The LINE end points go through Val into {x1,
        ' y1, x2, y2}.
        Return Entities(t).Where(Function(e) e("0") = "LINE").Select(Function(e) {Val(e("10")), Val(e("20")), Val(e("11")), Val(e("21"))}).ToList()
    End Function

    ''' <summary>
    ''' Square is 10 by 10. Triangle has legs of 10 on the axes, and its third edge is x + y = 10.
    ''' </summary>
    Private Shared ReadOnly Square() As Double = {0, 0, 10, 0, 10, 10, 0, 10}
    Private Shared ReadOnly Triangle() As Double = {0, 0, 10, 0, 0, 10}

    <Fact>
    Public Sub SquareGetsHorizontalLinesInsideOnly()
        Dim ls = Lines(Save(Hatch(Square)))
        ' With Distance 2 and Angle 0 across y from 0 to 10, the expected rows are 2, 4, 6 and 8,
        ' so the rows on the edges y = 0 and y = 10 give no line. Each row must run from x 0 to x
        ' 10.
        Assert.Equal({2.0, 4, 6, 8}, ls.Select(Function(l) l(1)))
        Assert.All(ls, Sub(l) Assert.Equal({0.0, l(1), 10, l(1)}, l))
    End Sub

    <Fact>
    Public Sub LShapeCutsALineIntoTwoPieces()
        Dim h = Hatch(0, 0, 10, 0, 10, 4, 4, 4, 4, 10, 0, 10)
        ' At angle 135 with Distance 1, every line keeps x + y constant. The notch removes x > 4,
        ' y > 4 from the square.
        h.Angle = 135 : h.Distance = 1
        Dim ls = Lines(Save(h))
        ' No piece crosses the notch (x > 4 and y > 4); lines of one x + y come in two pieces there.
        Assert.All(ls, Sub(l) Assert.False(l(0) + l(2) > 8 And l(1) + l(3) > 8))
        ' Lines are grouped by x + y of their first end, rounded to 6 places. At least one value
        ' must hold exactly two pieces.
        Assert.Contains(ls.GroupBy(Function(l) Math.Round(l(0) + l(1), 6)), Function(g) g.Count() = 2)
    End Sub

    <Fact>
    Public Sub Angle45EndsLieOnTheEdges()
        Dim h = Hatch(Triangle)
        h.Angle = 45 : h.Distance = 1
        Dim ls = Lines(Save(h))
        Assert.NotEmpty(ls)
        For Each l In ls
            ' At 45 degrees each piece rises as far as it runs, compared to 6 digits.
            Assert.Equal(l(2) - l(0), l(3) - l(1), 6)
            For e As Integer = 0 To 2 Step 2
                ' Each end must lie within 1e-6 of x = 0, y = 0 or x + y = 10, the three edges of
                ' the triangle.
                Assert.True(Math.Min(Math.Min(Math.Abs(l(e)), Math.Abs(l(e + 1))), Math.Abs(l(e) + l(e + 1) - 10)) < 0.000001)
            Next
        Next
    End Sub

    <Fact>
    Public Sub OutsideKeepsTheBoundingBoxPartsOutsideTheTriangle()
        Dim h = Hatch(Triangle)
        h.Outside = True
        Dim ls = Lines(Save(h))
        Assert.Equal(4, ls.Count)
        ' Outside fills the bounding box 0..10 minus the triangle. Row y = 2, for example, must
        ' run from the third edge at x = 8 to x = 10, which gives (10 - y, y)-(10, y) for the four
        ' rows.
        Assert.All(ls, Sub(l) Assert.Equal({10 - l(1), l(1), 10, l(1)}, l))
    End Sub

    <Fact>
    Public Sub BorderAddsTheEdgesAndAroundOnePolyline()
        Dim h = Hatch(Square)
        h.Border = True : h.Αround = True
        Dim t As String = Save(h)
        Dim ls = Lines(t)
        ' The four hatch rows come first, then four border LINEs following the vertices in order,
        ' closing back to (0,0).
        Assert.Equal(8, ls.Count)
        Assert.Equal({{0.0, 0, 10, 0}, {10, 0, 10, 10}, {10, 10, 0, 10}, {0, 10, 0, 0}}.Cast(Of Double), ls.Skip(4).SelectMany(Function(l) l))
        ' Splitting on a POLYLINE entity name between CRLFs leaves one part per POLYLINE after the
        ' first, so Single asks for exactly one.
        Assert.Single(t.Split({vbCrLf & "POLYLINE" & vbCrLf}, StringSplitOptions.None).Skip(1))
    End Sub

    <Fact>
    Public Sub MaskKeepsEverySecondLine()
        Dim h = Hatch(Square)
        h.Distance = 1 : h.Mask = "10"
        ' Distance 1 gives candidate rows at y 1 to 9. With Mask "10", the expected rows are 1, 3,
        ' 5, 7 and 9: the first row is kept and the next is skipped, in turn.
        Assert.Equal({1.0, 3, 5, 7, 9}, Lines(Save(h)).Select(Function(l) l(1)))
    End Sub

    <Fact>
    Public Sub TwoVerticesOrNoDistanceWriteNothing()
        ' Two vertices enclose no area, and Distance 0 gives no spacing. Neither may write a LINE.
        Assert.Empty(Lines(Save(Hatch(0, 0, 10, 0))))
        Dim h = Hatch(Square)
        h.Distance = 0
        Assert.Empty(Lines(Save(h)))
    End Sub
End Class
