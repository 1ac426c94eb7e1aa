' Turns a single 3D point into a DXF POINT entity from its public coordinate and style fields. The
' constructor defaults are layer "0", linetype CONTINUOUS and color 255.
Imports Microsoft.VisualBasic.Compatibility

<System.Runtime.InteropServices.ProgId("cPoint_NET.cPoint")> Public Class cPoint
#Region " POINT "
    'Geometry
    Public x As Double
    Public y As Double
    Public z As Double

    Public LayerName As String
    Public LineTypeName As String
    Public ColorIndex As Short

    Friend ReadOnly Property dxfPoint() As String
        Get
            Dim sDxf As String
            'AutoCAD
            sDxf = ""
            sDxf = sDxf & LibGen.Add2Strings("  0", vbCrLf)
            sDxf = sDxf & LibGen.Add2Strings("POINT", vbCrLf)
            sDxf = sDxf & LibGen.Add2Strings("  8", vbCrLf)
            ' Reading dxfPoint writes "0" back into an empty or Nothing LayerName and CONTINUOUS
            ' into an empty LineTypeName, so the getter changes the object.
            If (LayerName = "") Then
                LayerName = "0"
            End If
            sDxf = sDxf & LibGen.Add2Strings(LayerName, vbCrLf)
            sDxf = sDxf & LibGen.Add2Strings(" 62", vbCrLf)
            sDxf = sDxf & LibGen.Add2Strings(VB6.Format(ColorIndex), vbCrLf)

            sDxf = sDxf + LibGen.Add2Strings("  6", vbCrLf)
            If (LineTypeName = "") Then
                LineTypeName = "CONTINUOUS"
            End If
            sDxf = sDxf + LibGen.Add2Strings(LineTypeName, vbCrLf)

            ' The position uses group codes 10, 20 and 30, the same codes cLine uses for its start
            ' point.
            sDxf = sDxf + modDXF.DxfNb(10, x)
            sDxf = sDxf + modDXF.DxfNb(20, y)
            sDxf = sDxf + modDXF.DxfNb(30, z)


            dxfPoint = sDxf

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
    End Sub 'Class_Initialize
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
#End Region

End Class
