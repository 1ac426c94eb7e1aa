Imports DXF2SVG

Public Class Dxf2SvgTests
    Private Shared Function Convert(ParamArray lines() As String) As String
        Dim dir As String = NewFolder()
        Dim dxf As String = WriteDxf(dir, lines)
        Dim svg As String = Path.Combine(dir, "out.svg")
        Using New DemoBox
            Assert.True(New cDXF2SVG().ConvertDXF2SVG(dxf, svg, 10, 10))
        End Using
        Return File.ReadAllText(svg)
    End Function

    <Fact>
    Public Sub LineAndCircleReachTheSvg()
        Dim t As String = Convert("0", "SECTION", "2", "ENTITIES",
            "0", "LINE", "8", "0", "10", "0", "20", "0", "11", "10", "21", "5",
            "0", "CIRCLE", "8", "0", "10", "5", "20", "5", "40", "2",
            "0", "ENDSEC", "0", "EOF")
        Console.WriteLine(t)
        Assert.Contains("<line", t)
        Assert.Contains("<circle", t)
    End Sub
End Class
