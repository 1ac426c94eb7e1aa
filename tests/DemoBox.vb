<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Closes the demo-mode message box the way a user clicks OK: a Windows Forms timer on the test's
''' thread (the box's modal loop pumps it) clicks the button of each open message box.
''' </summary>
Friend NotInheritable Class DemoBox
    Implements IDisposable

    Private WithEvents m_Timer As New Timer With {.Interval = 100}
    ''' <summary>How many message boxes were closed.</summary>
    Public Closed As Integer

    Public Sub New()
        m_Timer.Start()
    End Sub

    Private Sub m_Timer_Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.GetType().FullName.Contains("MessageBox") Then
                Dim ok As Button = f.Controls.OfType(Of Button)().FirstOrDefault()
                If ok IsNot Nothing Then ok.PerformClick() Else f.Close()
                Closed += 1
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Dispose()
    End Sub
End Class

''' <summary>A folder of its own for each test's files.</summary>
Friend Module TestFiles
    Public Function NewFolder() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "dxftests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>Writes a DXF from group code/value pairs given one per line.</summary>
    Public Function WriteDxf(folder As String, ParamArray lines() As String) As String
        Dim f As String = Path.Combine(folder, "in.dxf")
        File.WriteAllText(f, String.Join(vbCrLf, lines) & vbCrLf)
        Return f
    End Function

    ''' <summary>Converts the DXF lines to SVG with c at 10 x 10 cm, closing the demo box; gives the SVG file.</summary>
    Public Function ConvertDxf(c As DXF2SVG.cDXF2SVG, lines() As String, Optional ByRef boxes As Integer = 0) As String
        Dim dir As String = NewFolder()
        Dim svg As String = Path.Combine(dir, "out.svg")
        Using box As New DemoBox
            Assert.True(c.ConvertDXF2SVG(WriteDxf(dir, lines), svg, 10, 10))
            boxes = box.Closed
        End Using
        Return svg
    End Function

    ''' <summary>Converts the SVG text to DXF, closing the demo boxes; gives the DXF text.</summary>
    Public Function ConvertSvg(svgText As String) As String
        Dim dir As String = NewFolder()
        Dim svg As String = Path.Combine(dir, "in.svg"), dxf As String = Path.Combine(dir, "out.dxf")
        File.WriteAllText(svg, svgText)
        Using New DemoBox
            Assert.True(New DXF2SVG.cDXF2SVG().ConvertSVG2DXF(svg, dxf))
        End Using
        Return File.ReadAllText(dxf)
    End Function

    ''' <summary>Saves the drawing through dxf, closing the demo box; gives the DXF text.</summary>
    Public Function SaveDxf(dxf As DXFWriter.cDXF, d As DXFWriter.cDrawing, Optional ByRef boxes As Integer = 0) As String
        Dim f As String = Path.Combine(NewFolder(), "out.dxf")
        dxf.InsertEntities(d)
        Using box As New DemoBox
            Assert.True(dxf.Save(f))
            boxes = box.Closed
        End Using
        Return File.ReadAllText(f)
    End Function

    ''' <summary>The entities of a DXF text, one for each group code 0, each as its group codes and trimmed values.</summary>
    Public Function Entities(dxfText As String) As List(Of Dictionary(Of String, String))
        Dim l() As String = dxfText.Split({vbCrLf}, StringSplitOptions.None)
        Dim ents As New List(Of Dictionary(Of String, String))
        For i As Integer = 0 To l.Length - 2 Step 2
            If l(i).Trim() = "0" Then ents.Add(New Dictionary(Of String, String))
            If ents.Count > 0 Then ents.Last()(l(i).Trim()) = l(i + 1).Trim()
        Next
        Return ents
    End Function
End Module
