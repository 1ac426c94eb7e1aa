Imports System.Text.RegularExpressions
Imports DXF2SVG

''' <summary>Issue 7: DXF to SVG faults on good input, one test per item.</summary>
Public Class Dxf2SvgFaultTests
    Private Shared Function Convert(ParamArray lines() As String) As String
        Return ConvertWith(New cDXF2SVG(), lines)
    End Function

    Private Shared Function ConvertWith(c As cDXF2SVG, ParamArray lines() As String) As String
        Return File.ReadAllText(ConvertDxf(c, lines))
    End Function

    ''' <summary>The end points of each &lt;line&gt;, as "x1 y1 x2 y2" in SVG units.</summary>
    Private Shared Function Lines(svg As String) As String()
        Return Regex.Matches(svg, "<line x1=""([^""]*)"" y1=""([^""]*)"" x2=""([^""]*)"" y2=""([^""]*)""").Cast(Of Match)().
            Select(Function(m) String.Join(" ", Enumerable.Range(1, 4).Select(Function(k) Val(m.Groups(k).Value)))).ToArray()
    End Function

    Private Shared Function ViewBox(svg As String) As String
        Return Regex.Match(svg, "viewBox=""([^""]*)""").Groups(1).Value
    End Function

    Private Shared Function Ents(ParamArray lines() As String) As String()
        Return {"0", "SECTION", "2", "ENTITIES"}.Concat(lines).Concat({"0", "ENDSEC", "0", "EOF"}).ToArray()
    End Function

    Private Shared Function LineAt(x1 As String, y1 As String, x2 As String, y2 As String, Optional col As String = "0") As String()
        Return {"0", "LINE", "8", "0", "62", col, "10", x1, "20", y1, "11", x2, "21", y2}
    End Function

    <Fact>
    Public Sub Item1_ColoursWrappedTo16BitsAreRight()
        Dim t As String = Convert(Ents(LineAt("0", "0", "1", "0", "2").Concat(LineAt("0", "1", "1", "1", "3")).
            Concat(LineAt("0", "2", "1", "2", "40")).ToArray()))
        Assert.Contains("stroke:yellow;", t)
        Assert.Contains("stroke:lime;", t)
        Assert.Matches("stroke:rgb\( *255, *191, *0\);", t)
        Assert.DoesNotContain("stroke:none", t)
    End Sub

    <Fact>
    Public Sub Item2_TextIsWrittenAsCharacterReferences()
        Dim t As String = Convert(Ents("0", "TEXT", "8", "0", "10", "1", "20", "1", "40", "1", "1", "A<&%%d"))
        Assert.Contains("&#x41;&#x3C;&#x26;&#xB0;", t)
        Dim doc As New Xml.XmlDocument With {.XmlResolver = Nothing}
        doc.LoadXml(t)
        Assert.Contains("A<&" & ChrW(&HB0), doc.DocumentElement.InnerText)
    End Sub

    <Fact>
    Public Sub Item3_PolylineKeepsItsColourAndLayer()
        Dim t As String = Convert("0", "SECTION", "2", "TABLES", "0", "TABLE", "2", "LAYER", "70", "1",
            "0", "LAYER", "2", "L", "70", "0", "62", "5", "6", "CONTINUOUS", "0", "ENDTAB", "0", "ENDSEC",
            "0", "SECTION", "2", "ENTITIES",
            "0", "POLYLINE", "8", "0", "62", "1", "66", "1", "70", "0",
            "0", "VERTEX", "10", "0", "20", "0", "0", "VERTEX", "10", "5", "20", "5", "0", "SEQEND",
            "0", "POLYLINE", "8", "L", "62", "256", "66", "1", "70", "0",
            "0", "VERTEX", "10", "0", "20", "5", "0", "VERTEX", "10", "5", "20", "0", "0", "SEQEND",
            "0", "ENDSEC", "0", "EOF")
        Assert.Matches("<polyline[^>]*stroke:red;", t)
        Assert.Matches("<polyline[^>]*stroke:blue;", t)
    End Sub

    ''' <summary>Each block line must lie where a plain LINE drawn at the expected place lies.</summary>
    <Fact>
    Public Sub Item4_InsertPutsTheBasePointAtTheInsertionPoint()
        Dim t As String = Convert({"0", "SECTION", "2", "BLOCKS", "0", "BLOCK", "8", "0", "2", "B1", "70", "0", "10", "1", "20", "1"}.
            Concat(LineAt("1", "1", "3", "1")).Concat({"0", "ENDBLK", "0", "ENDSEC"}).
            Concat(Ents({"0", "INSERT", "8", "0", "2", "B1", "10", "10", "20", "10"}.Concat(LineAt("10", "10", "12", "10")).ToArray())).ToArray())
        Dim l() As String = Lines(t)
        Assert.Equal(2, l.Length)
        Assert.Equal(l(1), l(0))
    End Sub

    <Fact>
    Public Sub Item5_NestedInsertIsTransformedOnce()
        Dim t As String = Convert({"0", "SECTION", "2", "BLOCKS", "0", "BLOCK", "8", "0", "2", "A", "70", "0", "10", "0", "20", "0"}.
            Concat(LineAt("0", "0", "1", "0")).Concat({"0", "ENDBLK",
            "0", "BLOCK", "8", "0", "2", "B", "70", "0", "10", "0", "20", "0", "0", "INSERT", "8", "0", "2", "A", "10", "5", "20", "0",
            "0", "ENDBLK", "0", "ENDSEC"}).
            Concat(Ents({"0", "INSERT", "8", "0", "2", "B", "10", "10", "20", "0", "41", "2", "42", "2"}.
            Concat(LineAt("20", "0", "22", "0")).ToArray())).ToArray())
        Dim l() As String = Lines(t)
        Assert.Equal(2, l.Length)
        Assert.Equal(l(1), l(0))
    End Sub

    <Fact>
    Public Sub Item6_InsertWithAttributesKeepsTheDrawing()
        Dim t As String = Convert({"0", "SECTION", "2", "BLOCKS", "0", "BLOCK", "8", "0", "2", "B1", "70", "2", "10", "0", "20", "0"}.
            Concat(LineAt("0", "0", "2", "0")).Concat({"0", "ENDBLK", "0", "ENDSEC"}).
            Concat(Ents({"0", "INSERT", "8", "0", "66", "1", "2", "B1", "10", "0", "20", "0",
                "0", "ATTRIB", "8", "0", "10", "1", "20", "1", "40", "1", "1", "V", "2", "TAG", "70", "0", "0", "SEQEND"}.
                Concat(LineAt("0", "2", "2", "2")).ToArray())).ToArray())
        Assert.Equal(2, Lines(t).Length)
        Dim vb() As Double = ViewBox(t).Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) Val(s)).ToArray()
        Assert.True(vb(2) > 0 AndAlso vb(3) > 0, ViewBox(t))
    End Sub

    <Fact>
    Public Sub Item7_SplineDoesNotSwallowTheRestOfTheFile()
        Dim t As String = Convert(Ents(LineAt("0", "0", "5", "0").Concat({"0", "SPLINE", "8", "0", "70", "8", "71", "3",
            "10", "0", "20", "1", "10", "2", "20", "3", "10", "4", "20", "1"}).Concat(LineAt("0", "5", "5", "5")).
            Concat({"0", "CIRCLE", "8", "0", "10", "2", "20", "2", "40", "1"}).ToArray()))
        Assert.Equal(2, Lines(t).Length)
        Assert.Contains("<polyline", t)
        Assert.Contains("<circle", t)
    End Sub

    <Fact>
    Public Sub Item8_SecondConversionStartsAfresh()
        Dim big() As String = {"0", "SECTION", "2", "BLOCKS", "0", "BLOCK", "8", "0", "2", "B1", "70", "0", "10", "0", "20", "0"}.
            Concat(LineAt("0", "0", "50", "0")).Concat({"0", "ENDBLK", "0", "ENDSEC"}).
            Concat(Ents(LineAt("0", "0", "100", "100"))).ToArray()
        Dim small() As String = Ents(LineAt("0", "0", "1", "1").Concat({"0", "INSERT", "8", "0", "2", "B1", "10", "0", "20", "0"}).ToArray())
        Dim c As New cDXF2SVG()
        Dim first As String = ConvertWith(c, big)
        Dim second As String = ConvertWith(c, small)
        Dim fresh As String = Convert(small)
        Assert.NotEqual(ViewBox(first), ViewBox(second))
        Assert.Equal(ViewBox(fresh), ViewBox(second))
        Assert.Single(Lines(second))
    End Sub
End Class
