Imports DXFWriter

Public Class WriterTests
    ''' <summary>Saves the drawing (closing the demo box) and gives the file's group code/value pairs.</summary>
    Private Shared Function Save(dxf As cDXF, d As cDrawing, Optional ByRef boxes As Integer = 0) As List(Of KeyValuePair(Of Integer, String))
        ' The text is split at CRLF and read as code, value line pairs. Trim removes the padding
        ' around the codes. Stepping to Length - 2 drops a lone trailing line.
        Dim lines() As String = SaveDxf(dxf, d, boxes).Split({vbCrLf}, StringSplitOptions.None)
        Dim pairs As New List(Of KeyValuePair(Of Integer, String))
        For i As Integer = 0 To lines.Length - 2 Step 2
            pairs.Add(New KeyValuePair(Of Integer, String)(CInt(lines(i).Trim()), lines(i + 1)))
        Next
        Return pairs
    End Function

    ''' <summary>The value of the first group code after the first pair whose value is name.</summary>
    Private Shared Function Text(pairs As List(Of KeyValuePair(Of Integer, String)), name As String, code As Integer) As String
        ' Searching starts at the matched pair itself. If no pair has that value, FindIndex
        ' returns -1 and Skip(-1) skips nothing. For example, BLOCKS is a code 2 value, so asking
        ' for code 0 after it returns the first entity name in that section.
        Return pairs.Skip(pairs.FindIndex(Function(p) p.Value = name)).First(Function(p) p.Key = code).Value
    End Function

    Private Shared Function After(pairs As List(Of KeyValuePair(Of Integer, String)), name As String, code As Integer) As Double
        Return Double.Parse(Text(pairs, name, code), Globalization.CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub WritesEveryEntityAndBlockWithTheDrawingsExtents()
        Dim dxf As New cDXF
        Dim blk As New cDrawing With {.Name = "B1"}
        blk.InsertLine(New cLine With {.x2 = 2, .y2 = 3})
        ' A two-slot array with slot 0 left empty. Only slot 1 holds the block.
        Dim blocks(1) As cDrawing
        blocks(1) = blk
        Assert.True(dxf.InsertBlocks(blocks))
        Dim d As New cDrawing
        d.InsertLine(New cLine With {.x1 = 0, .y1 = 0, .x2 = 10, .y2 = 0})
        d.InsertPoint(New cPoint With {.x = 1, .y = 1})
        Dim pl As New cPolyline
        pl.InsertVertex(0, 0, 0) : pl.InsertVertex(4, 4, 0)
        d.InsertPolyLine(pl)
        d.InsertText(New cText With {.Text = "T", .x = 5, .y = 5, .Height = 1})
        d.InsertCircle(New cCircle With {.x = 5, .y = 5, .r = 3})
        d.InsertArc(New cArc With {.x = 1, .y = 1, .R = 2, .StartAngle = 0, .EndAngle = 90})
        d.InsertEllipse(New cEllipse With {.x = 5, .y = 5, .aR = 4, .bR = 2})
        d.InsertRegularPolygon(New cRegularPolygon With {.x = 5, .y = 5, .R = 2, .Apexes = 6})
        ' x1 and y1 keep their defaults.
        d.InsertSolid(New cSolid With {.x2 = 1, .x3 = 0, .y3 = 1, .x4 = 1, .y4 = 1})
        d.InsertRectangle(New cRectangle With {.x = 2, .y = 2, .Width = 1, .Height = 1})
        d.InsertBlock(New cBlock With {.Name = "B1", .x = 20, .y = 20})
        Dim pairs = Save(dxf, d)
        Dim names = pairs.Where(Function(p) p.Key = 0).Select(Function(p) p.Value).ToList()
        For Each n As String In {"LINE", "POINT", "POLYLINE", "VERTEX", "TEXT", "CIRCLE", "ARC", "SOLID", "INSERT", "BLOCK", "ENDBLK"}
            Assert.Contains(n, names)
        Next
        ' Only the ARC at (1,1) with radius 2 reaches x = -1, through 1 - 2. So the minimum extent
        ' takes its whole circle, although the quarter from 0 to 90 degrees stays at x >= 1.
        Assert.Equal(3, After(pairs, "CIRCLE", 40))
        Assert.Equal(90, After(pairs, "ARC", 51))
        Assert.Equal("B1", Text(pairs, "INSERT", 2))
        Assert.Equal("BLOCK", Text(pairs, "BLOCKS", 0))
        Assert.Equal("B1", Text(pairs, "BLOCKS", 3))
        ' The block (0..2, 0..3) inserted at (20, 20) widens the extents to (22, 23).
        Assert.Equal(22, After(pairs, "$EXTMAX", 10))
        Assert.Equal(23, After(pairs, "$EXTMAX", 20))
        ' The block's line, 0..2 by 0..3, inserted at (20,20), gives the maximum of (22,23).
        Assert.Equal(-1, After(pairs, "$EXTMIN", 10))
    End Sub

    <Fact>
    Public Sub TablesAndLineTypeScaleReachTheFile()
        Dim dxf As New cDXF
        ' Slot 0 of every table array stays empty, and the entries start at 1.
        Dim names() As String = {"", "WALLS"}, types() As String = {"", "DASHED"}
        Dim flags() As Short = {0, 0}, colours() As Short = {0, 3}
        Assert.True(dxf.SetLayers(names, flags, colours, types))
        Dim fonts() As String = {"", "Arial", "Courier"}
        Assert.True(dxf.SetFonts(fonts, 7))
        Dim lineTypes() As String = {"", "DASHED, 0.5, -0.25"}
        Assert.True(dxf.SetLineTypes(lineTypes))
        ' Setting LineTypeScale to 0 must read back as 1. The next line sets a real value.
        dxf.LineTypeScale = 0
        Assert.Equal(1, dxf.LineTypeScale)
        dxf.LineTypeScale = 2.5
        Dim gotNames() As String = Nothing, gotTypes() As String = Nothing, gotFlags() As Short = Nothing, gotColours() As Short = Nothing
        Assert.Equal(1, dxf.GetLayers(gotNames, gotFlags, gotColours, gotTypes))
        Assert.Equal("WALLS", gotNames(1))
        Dim gotFonts() As String = Nothing, charSet As Integer
        Assert.Equal(2, dxf.GetFonts(gotFonts, charSet))
        Assert.Equal(7, charSet)
        Dim gotLineTypes() As String = Nothing
        Assert.Equal(1, dxf.GetLineTypes(gotLineTypes))
        Dim d As New cDrawing
        d.InsertLine(New cLine With {.x2 = 1, .LayerName = "WALLS"})
        Dim pairs = Save(dxf, d)
        ' The WALLS layer must carry colour 3, style FONT2 the font in slot 2, Courier, and
        ' $LTSCALE the value 2.5.
        Assert.Equal(2.5, After(pairs, "$LTSCALE", 40))
        Assert.Equal(3, After(pairs, "WALLS", 62))
        Assert.Equal("Courier", Text(pairs, "FONT2", 3))
        ' The first group 49 after the DASHED name must be 0.5, the first dash of the definition,
        ' since 0.5 - 0.75 = -0.25.
        Assert.Equal(-0.25, After(pairs, "DASHED", 49) - 0.75)
    End Sub

    <Fact>
    Public Sub AnInvalidSerialKeepsDemoMode()
        Dim dxf As New cDXF
        ' A malformed serial leaves the writer in demo mode. Saving must still succeed, count one
        ' box and add a "DEMO MODE" value under group 1.
        Assert.False(dxf.UnLock("NOT-A-SERIAL"))
        Dim d As New cDrawing
        d.InsertLine(New cLine With {.x2 = 100})
        Dim boxes As Integer
        Dim pairs = Save(dxf, d, boxes)
        Assert.Equal(1, boxes)
        Assert.Contains(pairs, Function(p) p.Key = 1 AndAlso p.Value = "DEMO MODE")
    End Sub

    ''' <summary>Saves d through a new cDXF and gives its $EXTMAX x, y and z.</summary>
    Private Shared Function ExtMax(d As cDrawing) As Double()
        ' Each drawing is written through a new cDXF, so no blocks or earlier extents carry over.
        Dim pairs = Save(New cDXF, d)
        Return {After(pairs, "$EXTMAX", 10), After(pairs, "$EXTMAX", 20), After(pairs, "$EXTMAX", 30)}
    End Function

    <Fact>
    Public Sub AFirstShapeOffTheOriginSeedsTheMaximumExtents()
        ' One shape per drawing at x, y < 0 (z > 0 where z is not widened): the maximum is its own, not 0.
        Dim d(9) As cDrawing
        ' Ten drawings, each holding one shape below the origin in x and y.
        For i As Integer = 0 To 9 : d(i) = New cDrawing : Next
        d(0).InsertPoint(New cPoint With {.x = -5, .y = -6, .z = -7})
        d(1).InsertCircle(New cCircle With {.x = -5, .y = -6, .z = -7, .r = 1})
        d(2).InsertText(New cText With {.Text = "T", .x = -5, .y = -6, .z = -7, .Height = 1})
        d(3).InsertArc(New cArc With {.x = -5, .y = -6, .z = -7, .R = 1, .EndAngle = 90})
        d(4).InsertRegularPolygon(New cRegularPolygon With {.x = -5, .y = -6, .z = 7, .R = 1, .Apexes = 6})
        d(5).InsertEllipse(New cEllipse With {.x = -5, .y = -6, .z = 7, .aR = 1, .bR = 1})
        d(6).InsertRectangle(New cRectangle With {.x = -5, .y = -6, .z = 7, .Width = 1, .Height = 1})
        Dim h As New cLinearHatch
        h.InsertVertex(-9, -9, 0) : h.InsertVertex(-5, -9, 0) : h.InsertVertex(-5, -5, 0) : h.InsertVertex(-9, -5, 0)
        d(7).InsertLinearHatch(h)
        d(8).InsertLinearDimension(New cLinearDimension With {.x1 = -9, .y1 = -9, .x2 = -5, .y2 = -9, .DirX = 1, .Distance = 2})
        d(9).InsertAngularDimension(New cAngularDimension With {.x = -9, .y = -9, .x1 = -5, .y1 = -9, .x2 = -9, .y2 = -5, .Distance = 2})
        Dim want()() As Double = {({-5.0, -6, -7}), ({-4.0, -5, -6}), ({-4.0, -5, -6}), ({-4.0, -5, -6}),
            ({-4.0, -5, 7}), ({-4.0, -5, 7}), ({-4.0, -5, 7}), ({-5.0, -5, 0}), ({-5.0, -6.9, 0}), ({-6.96666666666667, -6.96666666666667, 0})}
        For i As Integer = 0 To 9
            ' A point gives its own coordinates. A circle, text or arc of size 1 adds 1 to x, y
            ' and z. A polygon, ellipse or rectangle at z 7 keeps z 7. The hatch square ends at
            ' (-5,-5,0).
            Assert.Equal(want(i), ExtMax(d(i)))
        Next
    End Sub

    <Fact>
    Public Sub ABlockIsFoundPastAnEmptySlotAndNotWithoutBlocks()
        Dim blk As New cDrawing With {.Name = "B"}
        blk.InsertLine(New cLine With {.x2 = 2, .y2 = 3})
        Dim dxf As New cDXF
        Dim blocks(2) As cDrawing
        ' Slots 0 and 1 stay empty, so the lookup must step past them to reach block "B" in slot
        ' 2.
        blocks(2) = blk
        Assert.True(dxf.InsertBlocks(blocks))
        Dim d As New cDrawing
        d.InsertLine(New cLine With {.x2 = 1, .y2 = 1})
        d.InsertBlock(New cBlock With {.Name = "B", .x = 20, .y = 20})
        Dim pairs = Save(dxf, d)
        ' The block's 2 by 3 line at (20,20) gives a maximum of (22,23).
        Assert.Equal({22.0, 23}, {After(pairs, "$EXTMAX", 10), After(pairs, "$EXTMAX", 20)})
        ' With no blocks at all the unknown block leaves the extents alone.
        dxf = New cDXF
        d = New cDrawing
        d.InsertLine(New cLine With {.x2 = 1, .y2 = 1})
        d.InsertBlock(New cBlock With {.Name = "B", .x = -20, .y = -20})
        pairs = Save(dxf, d)
        ' This cDXF never got InsertBlocks. The INSERT at (-20,-20) must leave the minimum at
        ' (0,0), which comes from the line.
        Assert.Equal({0.0, 0}, {After(pairs, "$EXTMIN", 10), After(pairs, "$EXTMIN", 20)})
    End Sub
End Class
