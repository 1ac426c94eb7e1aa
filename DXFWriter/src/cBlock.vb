''' <summary>
''' Writes one INSERT entity of the block Name at the insertion point (x, y, z).
''' </summary>
<System.Runtime.InteropServices.ProgId("cBlock_NET.cBlock")> Public Class cBlock
#Region " INSERT "
    ''' <summary>
    ''' Written under group code 2, and also used by cDrawing.InsertBlock to look up the block's
    ''' border. If no border is found for the name, the INSERT text is still written but the
    ''' drawing's extents stay unchanged.
    ''' </summary>
    Public Name As String
    Public x As Double
    Public y As Double
    Public z As Double

    ''' <summary>
    ''' Unlike arcs and circles, no colour or line type is written here. The insertion point goes
    ''' out as group codes 10, 20 and 30.
    ''' </summary>
    Friend ReadOnly Property dxfBlock() As String
        Get
            Dim sDxf As String
            'AutoCAD
            sDxf = ""
            sDxf = sDxf + LibGen.Add2Strings("  0", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("INSERT", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("  8", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("0", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("  2", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings(Name, vbCrLf)

            sDxf = sDxf + modDXF.DxfNb(10, x)
            sDxf = sDxf + modDXF.DxfNb(20, y)
            sDxf = sDxf + modDXF.DxfNb(30, z)

            dxfBlock = sDxf

            sDxf = vbNullString
        End Get
    End Property

#End Region
#Region " LIFECYCLE "
    Private Sub Class_Initialize_Renamed()
        'Initialize Values
        Name = ""
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

#End Region

End Class
