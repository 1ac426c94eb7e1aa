Imports DXFWriter
Imports System.Globalization

''' <summary>
''' Each test saves one dimension in colour 3 and checks the entities it wrote, in order, against
''' values traced through cGeometry.
''' </summary>
Public Class DimensionTests
    ''' <summary>
    ''' Holds the last saved text split into lines for Ext. Each Save replaces it.
    ''' </summary>
    Private m_Lines() As String

    ''' <summary>Saves the drawing; gives back its entities of colour 3 (the dimension's), each as its group codes.</summary>
    Private Function Save(d As cDrawing) As List(Of Dictionary(Of String, String))
        Dim t As String = SaveDxf(New cDXF, d)
        m_Lines = t.Split({vbCrLf}, StringSplitOptions.None)
        ' Filtering on group code 62 = 3 keeps only the dimension's entities and drops any without
        ' a colour.
        Return Entities(t).Where(Function(e) e.ContainsKey("62") AndAlso e("62") = "3").ToList()
    End Function

    Private Shared Function N(e As Dictionary(Of String, String), code As String) As Double
        Return Double.Parse(e(code), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The header's $EXTMIN or $EXTMAX value of the given coordinate (1 x, 2 y).</summary>
    Private Function Ext(name As String, coord As Integer) As Double
        ' After the variable's name come code 10 and its value, then code 20 and its value, so +2
        ' reaches x and +4 reaches y.
        Return Double.Parse(m_Lines(Array.IndexOf(m_Lines, name) + 2 * coord), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Kinds(ents As List(Of Dictionary(Of String, String))) As String
        ' Group code 0 holds each entity's type name.
        Return String.Join(" ", ents.Select(Function(e) e("0")))
    End Function

    <Fact>
    Public Sub LinearDimensionWritesLinesArrowsTextAndExtents()
        Dim d As New cDrawing
        ' Point 1 is the origin, point 2 is (10, 0) and the direction is +x. The left normal is
        ' (0, 1), so the dimension line runs from (0, 2) to (10, 2) and t = 10.
        d.InsertLinearDimension(New cLinearDimension With {.x2 = 10, .DirX = 1, .Distance = 2, .ColorIndex = 3})
        Dim e = Save(d)
        Assert.Equal("LINE LINE LINE SOLID SOLID TEXT", Kinds(e))
        Assert.Equal({0, 2, 10, 2}, {N(e(0), "10"), N(e(0), "20"), N(e(0), "11"), N(e(0), "21")})
        ' Extension lines: DimInExtLines 0.2 off each point, DimOutExtLines 0.1 past the line.
        Assert.Equal({0, 0.2, 0, 2.1}, {N(e(1), "10"), N(e(1), "20"), N(e(1), "11"), N(e(1), "21")})
        Assert.Equal({10, 0.2, 10, 2.1}, {N(e(2), "10"), N(e(2), "20"), N(e(2), "11"), N(e(2), "21")})
        ' Arrowheads with their tips on the ends, pointing outward.
        Assert.Equal({0, 2, 0.2}, {N(e(3), "10"), N(e(3), "20"), N(e(3), "11")})
        Assert.Equal({10, 2, 9.8}, {N(e(4), "10"), N(e(4), "20"), N(e(4), "11")})
        ' tDist 10 is formatted with two decimals, and the text sits at the middle of the line at
        ' angle 0.
        Assert.Equal("10.00", e(5)("1"))
        Assert.Equal({5, 2, 0}, {N(e(5), "10"), N(e(5), "20"), N(e(5), "50")})
        Assert.Equal(10, Ext("$EXTMAX", 1), 9)
        Assert.Equal(2.1, Ext("$EXTMAX", 2), 9)
        Assert.True(Ext("$EXTMIN", 1) <= 0 And Ext("$EXTMIN", 2) <= 0.2)
    End Sub

    <Fact>
    Public Sub LinearDimensionWithOwnTextAndTicks()
        Dim d As New cDrawing
        d.InsertLinearDimension(New cLinearDimension With {.x2 = 10, .DirX = 1, .Distance = 2, .ColorIndex = 3, .DimDefText = "abc", .DimArrowType = 1})
        Dim e = Save(d)
        Assert.Equal("LINE LINE LINE LINE LINE TEXT", Kinds(e))
        Assert.Equal("abc", e(5)("1"))
        ' The tick at the first end: 0.1 long at 45 degrees, through (0, 2).
        Assert.Equal(0, (N(e(3), "10") + N(e(3), "11")) / 2, 9)
        Assert.Equal(2, (N(e(3), "20") + N(e(3), "21")) / 2, 9)
        ' The tick is wx = dtsz/(2√2) either side of its end along (1, 1), so each span is
        ' dtsz/√2, a length of 0.1.
        Assert.Equal(0.1 / Math.Sqrt(2), N(e(3), "11") - N(e(3), "10"), 9)
        Assert.Equal(0.1 / Math.Sqrt(2), N(e(3), "21") - N(e(3), "20"), 9)
    End Sub

    <Fact>
    Public Sub AlignedLinearDimensionMeasuresWithDecimalPointUnderAnyCulture()
        Dim keep As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE writes a comma as its decimal sign, so "5.00" shows the invariant formatting.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Dim d As New cDrawing
            d.InsertLinearDimension(New cLinearDimension With {.x2 = 3, .y2 = 4, .Distance = 1, .ColorIndex = 3})
            Dim e = Save(d)
            ' DirX and DirY are 0, so the direction is (3, 4), with length 5 and t = 5.
            Assert.Equal("5.00", e(5)("1"))
            ' Along (3, 4) the left normal is (-0.8, 0.6).
            Assert.Equal({-0.8, 0.6, 2.2, 4.6}, {N(e(0), "10"), N(e(0), "20"), N(e(0), "11"), N(e(0), "21")})
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = keep
        End Try
    End Sub

    <Fact>
    Public Sub AngularDimensionWritesArcArrowsTextAndExtents()
        Dim d As New cDrawing
        ' Arm 1 lies at 0° and arm 2 at 90°, so the sweep is 90. The radius 5 puts the arc's ends,
        ' which are also the arrow tips, at (5, 0) and (0, 5).
        d.InsertAngularDimension(New cAngularDimension With {.x1 = 10, .y2 = 10, .Distance = 5, .ColorIndex = 3})
        Dim e = Save(d)
        Assert.Equal("ARC SOLID SOLID TEXT", Kinds(e))
        Assert.Equal({0, 0, 5, 0, 90}, {N(e(0), "10"), N(e(0), "20"), N(e(0), "40"), N(e(0), "50"), N(e(0), "51")})
        Assert.Equal({5, 0, 0, 5}, {N(e(1), "10"), N(e(1), "20"), N(e(2), "10"), N(e(2), "20")})
        Assert.Equal("90.00%%d", e(3)("1"))
        ' The quadrant points at 0° and 90° fall within the sweep and widen the box to 5.
        Assert.True(Ext("$EXTMAX", 1) >= 5 And Ext("$EXTMAX", 2) >= 5)
        Assert.True(Ext("$EXTMIN", 1) <= 0 And Ext("$EXTMIN", 2) <= 0)
    End Sub
End Class
