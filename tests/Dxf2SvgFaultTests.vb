Imports System.Text.RegularExpressions
Imports DXF2SVG

''' <summary>Issues 7 and 13: DXF to SVG faults on good input, one test per item.</summary>
Public Class Dxf2SvgFaultTests
    ''' <summary>
    ''' Uses a new cDXF2SVG for every call, so nothing left from an earlier conversion can shape the
    ''' result. Item8 compares against this as its clean baseline.
    ''' </summary>
    Private Shared Function Convert(ParamArray lines() As String) As String
        Return ConvertWith(New cDXF2SVG(), lines)
    End Function

    ''' <summary>
    ''' Takes the converter from the caller so that one test can run two conversions on the same
    ''' instance. It reads back the text of the SVG file whose path ConvertDxf returns.
    ''' </summary>
    Private Shared Function ConvertWith(c As cDXF2SVG, ParamArray lines() As String) As String
        Return File.ReadAllText(ConvertDxf(c, lines))
    End Function

    ''' <summary>The end points of each &lt;line&gt;, as "x1 y1 x2 y2" in SVG units.</summary>
    Private Shared Function Lines(svg As String) As String()
        ' Matches only when x1, y1, x2 and y2 come in that order, each quoted and single-spaced
        ' after "<line ". Each value goes through Val and the four are joined with spaces, so
        ' "10.0" and "10" both become "10". Item4 and Item5 rely on this when they compare two
        ' lines as strings.
        Return Regex.Matches(svg, "<line x1=""([^""]*)"" y1=""([^""]*)"" x2=""([^""]*)"" y2=""([^""]*)""").Cast(Of Match)().
            Select(Function(m) String.Join(" ", Enumerable.Range(1, 4).Select(Function(k) Val(m.Groups(k).Value)))).ToArray()
    End Function

    Private Shared Function ViewBox(svg As String) As String
        Return Regex.Match(svg, "viewBox=""([^""]*)""").Groups(1).Value
    End Function

    Private Shared Function ViewBoxNumbers(svg As String) As Double()
        ' Splitting on spaces with RemoveEmptyEntries means doubled spaces add no extra entries.
        ' The order is min-x, min-y, width, height, so index 2 is the width and index 3 is the
        ' height.
        Return ViewBox(svg).Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) Val(s)).ToArray()
    End Function

    Private Shared Function Ents(ParamArray lines() As String) As String()
        ' Each array element is one DXF line, with group codes and values alternating. The given
        ' entity lines are wrapped in an ENTITIES section and the file is closed with EOF.
        Return {"0", "SECTION", "2", "ENTITIES"}.Concat(lines).Concat({"0", "ENDSEC", "0", "EOF"}).ToArray()
    End Function

    Private Shared Function LineAt(x1 As String, y1 As String, x2 As String, y2 As String, Optional col As String = "0") As String()
        ' Builds a LINE on layer "0" with its colour under group 62, "0" unless given. The
        ' coordinates are strings, so each test writes the exact DXF text the reader will see.
        Return {"0", "LINE", "8", "0", "62", col, "10", x1, "20", y1, "11", x2, "21", y2}
    End Function

    <Fact>
    Public Sub Item1_ColoursWrappedTo16BitsAreRight()
        ' Builds three lines on the rows y = 0, 1 and 2, with colours 2, 3 and 40.
        Dim t As String = Convert(Ents(LineAt("0", "0", "1", "0", "2").Concat(LineAt("0", "1", "1", "1", "3")).
            Concat(LineAt("0", "2", "1", "2", "40")).ToArray()))
        ' Each colour must reach its own stroke: 2 as yellow, 3 as lime and 40 as rgb(255, 191,
        ' 0), with any spacing after the commas. None of them may end as "none".
        Assert.Contains("stroke:yellow;", t)
        Assert.Contains("stroke:lime;", t)
        Assert.Matches("stroke:rgb\( *255, *191, *0\);", t)
        Assert.DoesNotContain("stroke:none", t)
    End Sub

    <Fact>
    Public Sub Item2_TextIsWrittenAsCharacterReferences()
        ' The TEXT value holds an XML-special "<" and "&" and the pair "%%d".
        Dim t As String = Convert(Ents("0", "TEXT", "8", "0", "10", "1", "20", "1", "40", "1", "1", "A<&%%d"))
        ' Every character must be written as a hex character reference, and the pair "%%d" must
        ' become the single reference for U+00B0.
        Assert.Contains("&#x41;&#x3C;&#x26;&#xB0;", t)
        ' A null XmlResolver keeps the parser from fetching anything. Parsing then turns the
        ' references back into characters, so InnerText shows whether they decode to "A<&" plus
        ' U+00B0.
        Dim doc As New Xml.XmlDocument With {.XmlResolver = Nothing}
        doc.LoadXml(t)
        Assert.Contains("A<&" & ChrW(&HB0), doc.DocumentElement.InnerText)
    End Sub

    <Fact>
    Public Sub Item3_PolylineKeepsItsColourAndLayer()
        ' The LAYER table gives layer L colour 5. The first POLYLINE sets colour 1 itself. The
        ' second sits on L with colour 256, which the DXF standard reads as "by layer", so its
        ' stroke has to come from L's table entry and end up blue.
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
        ' Block B1 has base point (1,1) and a line from (1,1) to (3,1). Inserting it at (10,10)
        ' moves the base onto that point, so the block line should become (10,10)-(12,10),
        ' matching the plain LINE drawn after the INSERT.
        Dim t As String = Convert({"0", "SECTION", "2", "BLOCKS", "0", "BLOCK", "8", "0", "2", "B1", "70", "0", "10", "1", "20", "1"}.
            Concat(LineAt("1", "1", "3", "1")).Concat({"0", "ENDBLK", "0", "ENDSEC"}).
            Concat(Ents({"0", "INSERT", "8", "0", "2", "B1", "10", "10", "20", "10"}.Concat(LineAt("10", "10", "12", "10")).ToArray())).ToArray())
        Dim l() As String = Lines(t)
        Assert.Equal(2, l.Length)
        ' Lines formats both lines with the same Val normalisation, so equal strings mean equal
        ' SVG end points.
        Assert.Equal(l(1), l(0))
    End Sub

    <Fact>
    Public Sub Item5_NestedInsertIsTransformedOnce()
        ' Block A holds the line (0,0)-(1,0), and block B inserts A at (5,0), putting the line at
        ' (5,0)-(6,0) in B. The outer INSERT of B at (10,0), scaled by 2, gives (10,0)-(12,0)
        ' shifted to (20,0)-(22,0), the same as the plain LINE. Applying any transform twice would
        ' move it elsewhere.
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
        ' The block carries flag 2. The INSERT has 66 = 1 and is followed by an ATTRIB and a
        ' SEQEND before the next LINE, so the reader has to step over the attribute list without
        ' losing the block or that line.
        Dim t As String = Convert({"0", "SECTION", "2", "BLOCKS", "0", "BLOCK", "8", "0", "2", "B1", "70", "2", "10", "0", "20", "0"}.
            Concat(LineAt("0", "0", "2", "0")).Concat({"0", "ENDBLK", "0", "ENDSEC"}).
            Concat(Ents({"0", "INSERT", "8", "0", "66", "1", "2", "B1", "10", "0", "20", "0",
                "0", "ATTRIB", "8", "0", "10", "1", "20", "1", "40", "1", "1", "V", "2", "TAG", "70", "0", "0", "SEQEND"}.
                Concat(LineAt("0", "2", "2", "2")).ToArray())).ToArray())
        Assert.Equal(2, Lines(t).Length)
        Dim vb() As Double = ViewBoxNumbers(t)
        ' A zero or negative width or height in the viewBox would mean the extents were lost. The
        ' viewBox text is passed as the failure message.
        Assert.True(vb(2) > 0 AndAlso vb(3) > 0, ViewBox(t))
    End Sub

    <Fact>
    Public Sub Item7_SplineDoesNotSwallowTheRestOfTheFile()
        ' The SPLINE sits between two LINEs and is followed by a CIRCLE. If its reader ran on past
        ' its own group codes, the second line and the circle would vanish, and fewer than two
        ' lines or no circle would appear.
        Dim t As String = Convert(Ents(LineAt("0", "0", "5", "0").Concat({"0", "SPLINE", "8", "0", "70", "8", "71", "3",
            "10", "0", "20", "1", "10", "2", "20", "3", "10", "4", "20", "1"}).Concat(LineAt("0", "5", "5", "5")).
            Concat({"0", "CIRCLE", "8", "0", "10", "2", "20", "2", "40", "1"}).ToArray()))
        Assert.Equal(2, Lines(t).Length)
        Assert.Contains("<polyline", t)
        Assert.Contains("<circle", t)
    End Sub

    <Fact>
    Public Sub Item8_SecondConversionStartsAfresh()
        ' The big drawing defines block B1, a 50-unit line, next to a 100 by 100 diagonal. The
        ' small drawing has no BLOCKS section, yet it inserts B1.
        Dim big() As String = Block("B1", LineAt("0", "0", "50", "0")).Concat(Ents(LineAt("0", "0", "100", "100"))).ToArray()
        Dim small() As String = Ents(LineAt("0", "0", "1", "1").Concat({"0", "INSERT", "8", "0", "2", "B1", "10", "0", "20", "0"}).ToArray())
        Dim c As New cDXF2SVG()
        ' The first call fills the converter with B1 and wide extents before the second call on
        ' the same instance.
        Dim first As String = ConvertWith(c, big)
        Dim second As String = ConvertWith(c, small)
        Dim fresh As String = Convert(small)
        ' The second viewBox must differ from the first and equal the one a new converter gives. A
        ' single line in the output shows that B1, kept from the first file, was not drawn into
        ' the second.
        Assert.NotEqual(ViewBox(first), ViewBox(second))
        Assert.Equal(ViewBox(fresh), ViewBox(second))
        Assert.Single(Lines(second))
    End Sub

    ''' <summary>A BLOCKS section with one block of base point 0,0.</summary>
    Private Shared Function Block(name As String, ParamArray ents() As String) As String()
        ' The base point is (0,0), so block coordinates plus the insertion point give drawing
        ' coordinates directly.
        Return {"0", "SECTION", "2", "BLOCKS", "0", "BLOCK", "8", "0", "2", name, "70", "0", "10", "0", "20", "0"}.
            Concat(ents).Concat({"0", "ENDBLK", "0", "ENDSEC"}).ToArray()
    End Function

    ''' <summary>An SVG point read back into drawing coordinates (the SVG's y runs down), rounded.</summary>
    Private Shared Function DrawingPoint(svg As String, x As Double, y As Double) As String
        Dim vb() As Double = ViewBoxNumbers(svg)
        ' The y formula undoes a mirror about the viewBox's horizontal middle: an SVG y equal to
        ' min-y comes back as min-y + height, and the reverse. x is returned as it is. Rounding to
        ' 6 places removes floating noise so the results can be compared as strings.
        Return Math.Round(x, 6) & " " & Math.Round(vb(1) + vb(1) + vb(3) - y, 6)
    End Function

    ''' <summary>Issue 13, item 1: an INSERT scales the block about its base point before it rotates it.</summary>
    <Fact>
    Public Sub Insert_ScalesBeforeItRotates()
        ' B1 holds the line (0,0)-(2,0) and a circle at (1,1). It is inserted at (10,10) with x
        ' scale 2 and rotation 90. Scaling first gives (0,0)-(4,0), rotating gives (0,0)-(0,4),
        ' and moving gives (10,10)-(10,14). The circle centre goes (2,1), then (-1,2), then
        ' (9,12). Rotating first would give (8,11) for the circle instead.
        Dim t As String = Convert(Block("B1", LineAt("0", "0", "2", "0").Concat({"0", "CIRCLE", "8", "0", "10", "1", "20", "1", "40", "0.5"}).ToArray()).
            Concat(Ents("0", "INSERT", "8", "0", "2", "B1", "10", "10", "20", "10", "41", "2", "42", "1", "50", "90")).ToArray())
        ' Single fails unless exactly one line was written.
        Dim l() As Double = Lines(t).Single().Split(" "c).Select(Function(s) Val(s)).ToArray()
        Assert.Equal({"10 10", "10 14"}, {DrawingPoint(t, l(0), l(1)), DrawingPoint(t, l(2), l(3))})
        Dim c As Match = Regex.Match(t, "<circle cx=""([^""]*)"" cy=""([^""]*)""")
        Assert.Equal("9 12", DrawingPoint(t, Val(c.Groups(1).Value), Val(c.Groups(2).Value)))
    End Sub

    ''' <summary>Issue 13, item 2: a mirrored ARC keeps its own quarter of the circle, from (10,1) to (9,0).</summary>
    <Fact>
    Public Sub MirroredArc_KeepsItsPartOfTheCircle()
        ' The ARC runs from 0 to 90 degrees around (0,0) with radius 1. It is inserted at (10,0)
        ' with x scale -1, so its ends (1,0) and (0,1) land on (9,0) and (10,1). The arc must be
        ' written from (10,1) to (9,0) and stay in the quarter with x <= 10 and y >= 0, not the
        ' other three quarters.
        Dim t As String = Convert(Block("C", "0", "ARC", "8", "0", "10", "0", "20", "0", "40", "1", "50", "0", "51", "90").
            Concat(Ents("0", "INSERT", "8", "0", "2", "C", "10", "10", "20", "0", "41", "-1", "42", "1")).ToArray())
        ' Collects every number in the first points attribute, including a sign and an exponent if
        ' present. Val reads the exponent form as well.
        Dim n() As Double = Regex.Matches(Regex.Match(t, "points=""([^""]*)""").Groups(1).Value, "-?[\d.]+(E[-+]?\d+)?").
            Cast(Of Match)().Select(Function(m) Val(m.Value)).ToArray()
        ' Consecutive numbers form x, y pairs. The integer division drops a lone trailing number.
        Dim pts() As String = Enumerable.Range(0, n.Length \ 2).Select(Function(k) DrawingPoint(t, n(2 * k), n(2 * k + 1))).ToArray()
        Assert.Equal("10 1", pts.First())
        Assert.Equal("9 0", pts.Last())
        ' Every point must satisfy x <= 10 and y >= 0, with the two ends allowed to touch the
        ' limits.
        Assert.All(pts, Sub(p) Assert.True(Val(p.Split(" "c)(0)) <= 10 AndAlso Val(p.Split(" "c)(1)) >= 0, p))
    End Sub
End Class
