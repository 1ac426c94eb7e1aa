Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Writes one CIRCLE entity with centre (x, y, z) and radius r.
''' </summary>
<System.Runtime.InteropServices.ProgId("cCircle_NET.cCircle")> Public Class cCircle
#Region " CIRCLE "
    Public x As Double
    Public y As Double
    Public z As Double
    Public r As Double

    ''' <summary>
    ''' Goes out under group code 62. The constructor presets 255, so a caller must set it after New
    ''' to get another colour.
    ''' </summary>
    Public ColorIndex As Short

    ''' <summary>
    ''' Emits the entity on layer 0 with line type CONTINUOUS, then the centre and radius under
    ''' codes 10, 20, 30 and 40. cDrawing.InsertCircle appends this text and widens its box by r on
    ''' every axis, z included. So a circle at (0,0,5) with r = 2 spans z 3..7.
    ''' </summary>
    Friend ReadOnly Property DxfCircle() As String
        Get
            Dim sDxf As String
            'AutoCAD
            sDxf = ""
            sDxf = sDxf + LibGen.Add2Strings("  0", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("CIRCLE", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("  8", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("0", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings(" 62", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings(VB6.Format(ColorIndex), vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("  6", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("CONTINUOUS", vbCrLf)

            sDxf = sDxf + modDXF.DxfNb(10, x)
            sDxf = sDxf + modDXF.DxfNb(20, y)
            sDxf = sDxf + modDXF.DxfNb(30, z)
            sDxf = sDxf + modDXF.DxfNb(40, r)

            DxfCircle = sDxf

            sDxf = vbNullString
        End Get
    End Property

#End Region
#Region " LIFECYCLE "
    Private Sub Class_Initialize_Renamed()
        'Initialize Values
        ColorIndex = 255
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

#End Region

End Class
