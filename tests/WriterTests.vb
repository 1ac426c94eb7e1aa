Imports DXFWriter

Public Class WriterTests
    <Fact>
    Public Sub SavesLineCircleArcAndBlockInsert()
        Dim dir As String = NewFolder()
        Dim dxf As New cDXF
        Dim blk As New cDrawing With {.Name = "B1"}
        blk.InsertLine(New cLine With {.x2 = 2, .y2 = 2})
        Dim blocks(1) As cDrawing
        blocks(1) = blk
        dxf.InsertBlocks(blocks)
        Dim d As New cDrawing
        d.InsertLine(New cLine With {.x1 = 0, .y1 = 0, .x2 = 10, .y2 = 0})
        d.InsertCircle(New cCircle With {.x = 5, .y = 5, .r = 3})
        d.InsertArc(New cArc With {.x = 1, .y = 1, .R = 2, .StartAngle = 0, .EndAngle = 90})
        d.InsertBlock(New cBlock With {.Name = "B1", .x = 20, .y = 20})
        dxf.InsertEntities(d)
        Dim f As String = Path.Combine(dir, "out.dxf")
        Using box As New DemoBox
            Assert.True(dxf.Save(f))
            Assert.Equal(1, box.Closed)
        End Using
        Dim t As String = File.ReadAllText(f)
        Assert.Contains("CIRCLE", t)
        Assert.Contains("BLOCKS", t)
        Assert.Contains("INSERT" & vbCrLf & "  8" & vbCrLf & "0" & vbCrLf & "  2" & vbCrLf & "B1", t)
        Assert.Contains("DEMO MODE", t)
    End Sub
End Class
