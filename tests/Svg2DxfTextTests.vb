Imports DXF2SVG

Public Class Svg2DxfTextTests
    ''' <summary>Converts a 100 x 100 viewBox SVG holding body and returns the DXF text.</summary>
    Private Shared Function Convert(body As String) As String
        ' The root has only a viewBox, with no width or height.
        Return ConvertSvg("<svg xmlns=""http://www.w3.org/2000/svg"" viewBox=""0 0 100 100"">" & body & "</svg>")
    End Function

    ''' <summary>The group codes and values of the TEXT entity whose text (code 1) is s.</summary>
    Private Shared Function Text(dxf As String, s As String) As Dictionary(Of String, String)
        Return Entities(dxf).First(Function(e) e("0") = "TEXT" AndAlso e("1") = s)
    End Function

    Private Shared Sub AssertAt(t As Dictionary(Of String, String), x As Double, y As Double, h As Double, a As Double)
        Assert.Equal(x, Val(t("10")), 6)
        Assert.Equal(y, Val(t("20")), 6)
        Assert.Equal(h, Val(t("40")), 6)
        ' VB's Mod keeps the sign, so the written angle must be 330 plus or minus a multiple of
        ' 360. A written -30 would fail. Precision is 4 digits.
        Assert.Equal(a, Val(t("50")) Mod 360, 4)
    End Sub

    <Fact>
    Public Sub TextIsWrittenWithGroupTransform()
        Dim d As String = Convert("<text x=""40"" y=""95"" font-size=""5"">Hello</text>" &
            "<g transform=""translate(10,20) rotate(30)""><text x=""0"" y=""0"" font-size=""5"">Turned</text></g>")
        AssertAt(Text(d, "Hello"), 40, -95, 5, 0)
        ' rotate(30) turns clockwise on the y-down page, which is -30 in the y-up DXF and so 330.
        ' The text origin (0,0) goes to (10,20) and then to (10,-20).
        AssertAt(Text(d, "Turned"), 10, -20, 5, 330)
        ' No UnLock was called, so the demo text appears in the DXF.
        Assert.Contains("DEMO MODE", d)
    End Sub

    <Fact>
    Public Sub TspansGiveOneTextEach()
        Dim d As String = Convert("<text x=""40"" y=""95"" font-size=""8""><tspan x=""40"" y=""95"">Hello</tspan>" &
            "<tspan x=""50"" dy=""10"">a&lt;b</tspan></text>")
        ' The first tspan repeats the text's own position. The second takes x 50 and adds dy 10 to
        ' the previous y of 95, giving 105, which is -105 in the DXF. Both inherit font-size 8.
        ' The XML parser turns "&lt;" into "<".
        AssertAt(Text(d, "Hello"), 40, -95, 8, 0)
        AssertAt(Text(d, "a<b"), 50, -105, 8, 0)
    End Sub

    <Fact>
    Public Sub FontsNamedInTheSvgStandInTheStyleTable()
        ' Uses the first installed font family, so the named font exists on the machine running
        ' the test.
        Dim font As String = Drawing.FontFamily.Families(0).Name
        Dim d As String = Convert("<text x=""1"" y=""9"">Plain</text><text x=""1"" y=""2"" font-family=""" & font & """>Named</text>")
        Dim n As String = Text(d, "Named")("7")
        ' The named font is expected in style FONT9 and the default font in FONT1. Both style
        ' names must appear after group code 2 (written as "  2") in the STYLE table, and the
        ' font's name must appear on a line of its own.
        Assert.Equal("FONT9", n)
        Assert.Equal("FONT1", Text(d, "Plain")("7"))
        Assert.Contains("STYLE" & vbCrLf & "  2" & vbCrLf & n & vbCrLf, d)
        Assert.Contains("STYLE" & vbCrLf & "  2" & vbCrLf & "FONT1" & vbCrLf, d)
        Assert.Contains(vbCrLf & font & vbCrLf, d)
    End Sub

    <Fact>
    Public Sub PointSizesAreTakenAsPoints()
        ' 12pt (0.42 cm) on the default 20 cm wide page of 100 units is about 2.1 units.
        Dim d As String = Convert("<text x=""1"" y=""2"" font-size=""12pt"">Pt</text>")
        ' The range 1.5 to 3.5 allows for rounding in the page size around the expected value of
        ' about 2.1.
        Assert.InRange(Val(Text(d, "Pt")("40")), 1.5, 3.5)
    End Sub

    <Fact>
    Public Sub FontOfOneTextIsNotCarriedToTheNext()
        ' The named text comes first, so a font left over from it would give the plain text a
        ' style other than FONT1.
        Dim d As String = Convert("<text x=""1"" y=""2"" font-family=""" & Drawing.FontFamily.Families(0).Name & """>Named</text><text x=""1"" y=""9"">Plain</text>")
        Assert.Equal("FONT1", Text(d, "Plain")("7"))
    End Sub

    <Fact>
    Public Sub TspansStartAtTheTextXOnAPixelPage()
        ' A page of plain numbers and no viewBox takes them as px: 100 px is 2.8 units.
        Dim d As String = ConvertSvg("<svg xmlns=""http://www.w3.org/2000/svg"" width=""500"" height=""500"">" &
            "<text x=""100"" y=""50"" font-size=""8""><tspan>Hi</tspan></text><text x=""100"" y=""80"" font-size=""8"">Plain</text></svg>")
        ' The tspan has no x, so it must start at the text's x of 100 px, which is 2.8 units, like
        ' the plain text.
        Assert.Equal(2.8, Val(Text(d, "Plain")("10")), 6)
        Assert.Equal(2.8, Val(Text(d, "Hi")("10")), 6)
    End Sub
End Class
