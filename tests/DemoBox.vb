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
End Module
