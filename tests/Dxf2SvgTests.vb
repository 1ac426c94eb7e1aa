Imports System.Xml
Imports DXF2SVG

Public Class Dxf2SvgTests
    ''' <summary>
    ''' A line from (0,0) to (10,5) and a circle of radius 2 centred at (5,5), with no HEADER or
    ''' TABLES section.
    ''' </summary>
    Private Shared ReadOnly LineAndCircle() As String = {"0", "SECTION", "2", "ENTITIES",
        "0", "LINE", "8", "0", "10", "0", "20", "0", "11", "10", "21", "5",
        "0", "CIRCLE", "8", "0", "10", "5", "20", "5", "40", "2",
        "0", "ENDSEC", "0", "EOF"}

    Private Shared Function Attr(doc As XmlDocument, element As String, name As String) As Double
        ' The invariant culture reads "." as the decimal point on any machine. Only the first
        ' element with that tag is read.
        Return Double.Parse(doc.GetElementsByTagName(element)(0).Attributes(name).Value, Globalization.CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub LineAndCircleReachTheSvgMirrored()
        Dim doc As New XmlDocument With {.XmlResolver = Nothing}
        doc.Load(ConvertDxf(New cDXF2SVG(), LineAndCircle))
        ' y grows downwards in SVG: the line's end (10, 5) lies 5 above its start, level with the circle's centre.
        Assert.Equal(10, Attr(doc, "line", "x2") - Attr(doc, "line", "x1"))
        Assert.Equal(5, Attr(doc, "line", "y1") - Attr(doc, "line", "y2"), 6)
        Assert.Equal(5, Attr(doc, "circle", "cx"))
        ' The line's end and the circle's centre share the drawing y 5, so they must share one SVG
        ' y, compared to 6 digits.
        Assert.Equal(Attr(doc, "line", "y2"), Attr(doc, "circle", "cy"), 6)
        Assert.Equal(2, Attr(doc, "circle", "r"))
        ' No UnLock call was made, so the output must carry the demo text.
        Assert.Contains("DEMO MODE", doc.DocumentElement.InnerText)
    End Sub

    <Fact>
    Public Sub BadArgumentsGiveFalse()
        Dim dir As String = NewFolder()
        Dim dxf As String = WriteDxf(dir, LineAndCircle)
        Dim svg As String = Path.Combine(dir, "out.svg")
        Dim c As New cDXF2SVG
        ' These three calls fail for different reasons: a missing input file, an empty input name,
        ' and 0 as the first number argument. No file may exist afterwards, so no failure leaves a
        ' partial SVG behind.
        Assert.False(c.ConvertDXF2SVG(Path.Combine(dir, "missing.dxf"), svg, 10, 10))
        Assert.False(c.ConvertDXF2SVG("", svg, 10, 10))
        Assert.False(c.ConvertDXF2SVG(dxf, svg, 0, 10))
        Assert.False(File.Exists(svg))
        ' Issue 17, find 28: an SVG in a folder that does not exist.
        Using New DemoBox
            Assert.False(c.ConvertDXF2SVG(dxf, Path.Combine(dir, "missing", "out.svg"), 10, 10))
        End Using
        ' The reverse conversion must also refuse a missing SVG and an empty output name.
        Assert.False(c.ConvertSVG2DXF(Path.Combine(dir, "missing.svg"), Path.Combine(dir, "out.dxf")))
        Assert.False(c.ConvertSVG2DXF(dxf, ""))
    End Sub

    <Fact>
    Public Sub AnInvalidSerialGivesFalseAndDemoMode()
        Dim c As New cDXF2SVG
        ' A malformed serial makes UnLock return False. The conversion after it must still run, in
        ' demo mode.
        Assert.False(c.UnLock("NOT-A-SERIAL"))
        Dim boxes As Integer
        Dim svg As String = ConvertDxf(c, LineAndCircle, boxes)
        ' The count that ConvertDxf passes back must be exactly 1 for this one conversion.
        Assert.Equal(1, boxes)
        Dim doc As New XmlDocument With {.XmlResolver = Nothing}
        doc.Load(svg)
        Assert.Contains("DEMO MODE", doc.DocumentElement.InnerText)
    End Sub
End Class
