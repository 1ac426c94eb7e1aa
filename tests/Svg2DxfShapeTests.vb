Imports DXF2SVG

Public Class Svg2DxfShapeTests
    ''' <summary>
    ''' Converts an SVG of the given body and returns the entities of the DXF, each as its type
    ''' (code 0) and the values of its codes 10/20/11/21/40/62, rounded to 2 places.
    ''' </summary>
    Private Shared Function Convert(body As String, Optional size As String = "width=""100"" height=""100"" viewBox=""0 0 100 100""") As List(Of Dictionary(Of String, String))
        ' The root here has no xmlns, unlike the other SVG tests.
        Dim ents = Entities(ConvertSvg("<svg " & size & ">" & body & "</svg>"))
        For Each e In ents
            ' The keys are copied first so each value can be replaced while looping.
            For Each k As String In e.Keys.ToArray()
                Dim v As Double
                ' Only values that parse as numbers in the invariant culture are rounded, to 2
                ' places (18.660254 becomes "18.66"). Entity names such as "LINE" stay as they
                ' are.
                If Double.TryParse(e(k), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v) Then
                    e(k) = Math.Round(v, 2).ToString(Globalization.CultureInfo.InvariantCulture)
                End If
            Next
        Next
        Return ents
    End Function

    Private Shared Function Lines(ents As List(Of Dictionary(Of String, String))) As String()
        Return ents.Where(Function(e) e("0") = "LINE").Select(Function(e) e("10") & " " & e("20") & " " & e("11") & " " & e("21")).ToArray()
    End Function

    Private Shared Function Vertices(ents As List(Of Dictionary(Of String, String))) As String
        Return String.Join(" ", ents.Where(Function(e) e("0") = "VERTEX").Select(Function(e) e("10") & "," & e("20")))
    End Function

    <Fact>
    Public Sub LineEndsAreTransformed()
        ' Rotating (10,0) by 30 degrees gives (8.66, 5), and translating gives (18.66, 25). The
        ' start moves to (10, 20). The DXF negates y, so the line is 10 -20 18.66 -25.
        Dim e = Convert("<g transform=""translate(10,20) rotate(30)""><line x1=""0"" y1=""0"" x2=""10"" y2=""0""/></g>")
        Assert.Equal({"10 -20 18.66 -25"}, Lines(e))
    End Sub

    <Fact>
    Public Sub LinePolylineAndShapesTakeTheStrokeColour()
        Dim e = Convert("<line x1=""0"" y1=""0"" x2=""10"" y2=""0"" stroke=""blue""/><polyline points=""0,0 10,10"" stroke=""blue""/>" &
                        "<rect x=""0"" y=""0"" width=""10"" height=""10"" fill=""none"" stroke=""blue""/>")
        ' The blue stroke must give colour 5 on the line, the polyline and the rect, all three
        ' read as LINE or POLYLINE entities. Every VERTEX must carry colour 5 too.
        Assert.Equal({"5", "5", "5"}, e.Where(Function(x) x("0") = "LINE" OrElse x("0") = "POLYLINE").Select(Function(x) x("62")).ToArray())
        Assert.All(e.Where(Function(x) x("0") = "VERTEX"), Sub(x) Assert.Equal("5", x("62")))
    End Sub

    <Fact>
    Public Sub CircleAndEllipseRadiiAreScaled()
        ' scale(2) turns the circle's radius of 10 into 20. The ellipse becomes centre (20,20)
        ' with radii 20 and 10, so its vertices reach x 40 and, with y negated, -30. The tolerance
        ' is 1 digit because the vertices only approximate the ellipse.
        Dim e = Convert("<g transform=""scale(2)""><circle cx=""10"" cy=""10"" r=""10"" fill=""none""/><ellipse cx=""10"" cy=""10"" rx=""10"" ry=""5"" fill=""none""/></g>")
        Assert.Equal("20", e.Single(Function(x) x("0") = "CIRCLE")("40"))
        Assert.Equal(40, e.Where(Function(x) x("0") = "VERTEX").Max(Function(x) CDbl(x("10"))), 1)
        Assert.Equal(-30, e.Where(Function(x) x("0") = "VERTEX").Min(Function(x) CDbl(x("20"))), 1)
    End Sub

    <Fact>
    Public Sub PolygonIsClosed()
        ' The three points come back with the first repeated at the end, closing the polygon.
        Assert.Equal("0,0 10,0 10,-10 0,0", Vertices(Convert("<polygon points=""0,0 10,0 10,10""/>")))
    End Sub

    <Fact>
    Public Sub PointsSeparatedBySpacesAreRead()
        Assert.Equal("10,-90 20,-80 30,-90", Vertices(Convert("<polyline points=""10 90 20 80 30 90""/>")))
    End Sub

    <Fact>
    Public Sub PixelPageScalesXAndYAlike()
        ' There is no viewBox, so 200 by 100 are taken as px. The point (100, 50) must become
        ' (2.8, -1.4), which is 0.028 units per px on both axes.
        Assert.Equal({"2.8 -1.4 0 0"}, Lines(Convert("<line x1=""100"" y1=""50"" x2=""0"" y2=""0""/>", "width=""200"" height=""100""")))
    End Sub

    <Fact>
    Public Sub MatrixRotateAndScaleFollowSvg()
        Dim e = Convert("<g transform=""matrix(1,0,0.5,1,0,0)""><line x1=""0"" y1=""0"" x2=""0"" y2=""10""/></g>" &
                        "<g transform=""rotate(90) scale(2,1)""><line x1=""0"" y1=""0"" x2=""10"" y2=""0""/></g>" &
                        "<g transform=""scale(2,1) rotate(90)""><line x1=""0"" y1=""0"" x2=""10"" y2=""0""/></g>" &
                        "<g transform=""rotate(90 50 10)""><line x1=""50"" y1=""10"" x2=""50"" y2=""0""/></g>")
        ' The matrix shifts x by half of y, so (0,10) goes to (5,10). In "rotate(90) scale(2,1)"
        ' the scale acts first: (20,0), then (0,20). In the reversed order the rotation gives
        ' (0,10) and the x scale leaves it alone. Rotating about (50,10) takes (50,0) to (60,10).
        ' All y values then change sign.
        Assert.Equal({"0 0 5 -10", "0 0 0 -20", "0 0 0 -10", "50 -10 60 -10"}, Lines(e))
    End Sub

    <Fact>
    Public Sub RootStyleRulesApply()
        ' A class rule in a root style element must reach the line and give colour 5.
        Dim e = Convert("<style>.b{stroke:blue}</style><line class=""b"" x1=""0"" y1=""0"" x2=""10"" y2=""0""/>")
        Assert.Equal("5", e.Single(Function(x) x("0") = "LINE")("62"))
    End Sub

    <Fact>
    Public Sub MalformedSvgGivesFalse()
        Dim dir As String = NewFolder()
        ' The unclosed line tag makes the file malformed XML.
        File.WriteAllText(Path.Combine(dir, "in.svg"), "<svg><line x1=""0""</svg>")
        Using New DemoBox
            Assert.False(New cDXF2SVG().ConvertSVG2DXF(Path.Combine(dir, "in.svg"), Path.Combine(dir, "out.dxf")))
        End Using
    End Sub

    <Fact>
    Public Sub DoctypeWithEntityDeclarationsIsRead()
        ' The namespace comes from an entity declared in the internal DOCTYPE subset. Reading the
        ' single LINE needs that DOCTYPE to be accepted and the entity expanded.
        Dim e = Entities(ConvertSvg("<?xml version=""1.0""?>" & vbLf & "<!DOCTYPE svg PUBLIC ""-//W3C//DTD SVG 1.1//EN"" " &
            """http://www.w3.org/Graphics/SVG/1.1/DTD/svg11.dtd"" [" & vbLf & "<!ENTITY ns_svg ""http://www.w3.org/2000/svg"">" & vbLf & "]>" & vbLf &
            "<svg xmlns=""&ns_svg;"" width=""100"" height=""100"" viewBox=""0 0 100 100""><line x1=""0"" y1=""0"" x2=""10"" y2=""0""/></svg>"))
        Assert.Single(e, Function(x) x("0") = "LINE")
    End Sub
End Class
