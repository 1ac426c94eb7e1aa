' Describes one straight segment between two 3D points and turns it into a DXF LINE entity.
' Callers set the public coordinate and style fields, then read DxfLine to get the
' group-code/value text. The constructor gives the defaults: layer "0", linetype CONTINUOUS and
' color index 255.
Imports Microsoft.VisualBasic.Compatibility

<System.Runtime.InteropServices.ProgId("cLine_NET.cLine")> Public Class cLine
#Region " LINE "
    Public x1 As Double
    Public y1 As Double
    Public z1 As Double
    Public x2 As Double
    Public y2 As Double
    Public z2 As Double

    Public LayerName As String
    Public LineTypeName As String
    Public ColorIndex As Short

    Friend ReadOnly Property DxfLine() As String
        Get
            Dim sDxf As String
            'AutoCAD
            sDxf = ""
            sDxf = sDxf + LibGen.Add2Strings("  0", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("LINE", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("  8", vbCrLf)
            ' An empty or Nothing layer name is written back to the field as "0", and an empty
            ' linetype becomes CONTINUOUS the same way, so reading DxfLine can change the object.
            If (LayerName = "") Then
                LayerName = "0"
            End If
            sDxf = sDxf + LibGen.Add2Strings(LayerName, vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings(" 62", vbCrLf)

            sDxf = sDxf + LibGen.Add2Strings(VB6.Format(ColorIndex), vbCrLf)

            sDxf = sDxf + LibGen.Add2Strings("  6", vbCrLf)
            If (LineTypeName = "") Then
                LineTypeName = "CONTINUOUS"
            End If
            sDxf = sDxf + LibGen.Add2Strings(LineTypeName, vbCrLf)

            ' The start point is written under group codes 10/20/30 and the end point under
            ' 11/21/31, each through modDXF.DxfNb.
            sDxf = sDxf + modDXF.DxfNb(10, x1)
            sDxf = sDxf + modDXF.DxfNb(20, y1)
            sDxf = sDxf + modDXF.DxfNb(30, z1)
            sDxf = sDxf + modDXF.DxfNb(11, x2)
            sDxf = sDxf + modDXF.DxfNb(21, y2)
            sDxf = sDxf + modDXF.DxfNb(31, z2)

            DxfLine = sDxf

            sDxf = vbNullString
        End Get
    End Property

#End Region
#Region " LIFECYCLE "
    Private Sub Class_Initialize_Renamed()
        'Initialize Values
        LayerName = "0"
        LineTypeName = "CONTINUOUS"
        ColorIndex = 255
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

#End Region

End Class
