Imports DXF2SVG
Imports DXFWriter

''' <summary>
''' The caller's part: example d2s IN.dxf OUT.svg | s2d IN.svg OUT.dxf | dxf OUT.dxf | about
''' </summary>
Module Program
    ''' <summary>
    ''' Returns 0 after any known command, and 2 with the usage line for a missing or unknown one,
    ''' so the exit code tells the two apart.
    ''' </summary>
    Function Main(args As String()) As Integer
        ' With no arguments cmd is empty and falls to Case Else.
        Dim cmd As String = If(args.Length > 0, args(0), "")
        Select Case cmd
            Case "d2s"
                Dim c As New cDXF2SVG
                ' The file names come from args(1) and args(2); the two numbers 12 are passed as
                ' they stand.
                Console.WriteLine("ConvertDXF2SVG: " & c.ConvertDXF2SVG(args(1), args(2), 12, 12))
            Case "s2d"
                Dim c As New cDXF2SVG
                Console.WriteLine("ConvertSVG2DXF: " & c.ConvertSVG2DXF(args(1), args(2)))
            Case "dxf"
                Dim dxf As New cDXF
                Dim d As New cDrawing
                ' One line, one circle and one text; properties left unset keep their class
                ' defaults.
                d.InsertLine(New cLine With {.x1 = 0, .y1 = 0, .x2 = 100, .y2 = 50})
                d.InsertCircle(New cCircle With {.x = 50, .y = 25, .r = 20})
                d.InsertText(New cText With {.Text = "Hello", .x = 10, .y = 60, .Height = 5})
                ' The drawing is handed to dxf before Save writes it to args(1).
                dxf.InsertEntities(d)
                Console.WriteLine("Save: " & dxf.Save(args(1)))
            Case "about"
                ' Call lets About run straight on a new cDXF, and the next line prints once it
                ' returns.
                Call New cDXF().About()
                Console.WriteLine("About: closed")
            Case Else
                Console.WriteLine("usage: example d2s IN.dxf OUT.svg | s2d IN.svg OUT.dxf | dxf OUT.dxf | about")
                Return 2
        End Select
        Return 0
    End Function
End Module
