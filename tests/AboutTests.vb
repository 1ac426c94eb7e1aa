Imports DXFWriter

Public Class AboutTests
    <Fact>
    Public Sub AboutShowsNameVersionAndResellerThenClosesItself()
        ' The two files go beside the cDXF assembly, and the Finally block deletes them even when
        ' About throws.
        Dim dir As String = Path.GetDirectoryName(GetType(cDXF).Assembly.Location)
        File.WriteAllText(Path.Combine(dir, "reseler.url"), "[InternetShortcut]" & vbCrLf & "URL=https://reseller.example/" & vbCrLf)
        File.WriteAllBytes(Path.Combine(dir, "reseler.bmp"), New Byte() {66, 77})
        Dim title As String = Nothing, name As String = Nothing, reseller As String = Nothing
        ' A Windows Forms timer ticks only while a message loop runs on this thread, so the
        ' handler reads the labels while About's window is shown.
        Dim watch As New Timer With {.Interval = 200}
        AddHandler watch.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.Text = "About (nag screen)" Then
                                           title = f.Text
                                           ' Find with True also searches nested controls, and (0)
                                           ' takes the first match.
                                           name = f.Controls.Find("Label1", True)(0).Text
                                           reseller = f.Controls.Find("Label5", True)(0).Text
                                       End If
                                   Next
                               End Sub
        watch.Start()
        Dim started As Date = Now
        Try
            Call New cDXF().About()
        Finally
            watch.Dispose()
            File.Delete(Path.Combine(dir, "reseler.url"))
            File.Delete(Path.Combine(dir, "reseler.bmp"))
        End Try
        ' The handler only reads and never closes anything, so About must keep its window up at
        ' least four seconds and then close it by itself.
        Assert.True((Now - started).TotalSeconds >= 4)
        Assert.Equal("About (nag screen)", title)
        Console.WriteLine(name)
        Assert.Contains("DXFWriter v.", name)
        Assert.Equal("https://reseller.example/", reseller)
    End Sub
End Class
