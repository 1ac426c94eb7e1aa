Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Writes one ARC entity with centre (x, y, z), radius R, from StartAngle to EndAngle in degrees,
''' counter-clockwise.
''' </summary>
<System.Runtime.InteropServices.ProgId("cArc_NET.cArc")> Public Class cArc
#Region " ARC "
    Public x As Double
    Public y As Double
    Public z As Double
    Public R As Double
    Public StartAngle As Double
    Public EndAngle As Double

    ''' <summary>
    ''' Written under group code 62 after VB6.Format. The constructor sets it to 255, so an arc
    ''' whose colour is never set still writes a value.
    ''' </summary>
    Public ColorIndex As Short

    ''' <summary>
    ''' Builds the entity as group-code and value pairs, placed on layer 0 with line type
    ''' CONTINUOUS. cDrawing.InsertArc appends this text and widens its extents by R around the
    ''' centre on all three axes, ignoring the angles. So a quarter arc at (0,0,0) with R = 2 still
    ''' counts as -2..2 on each axis.
    ''' </summary>
    Friend ReadOnly Property DxfArc() As String
        Get
            Dim sDxf As String
            'AutoCAD
            sDxf = ""
            sDxf = sDxf + LibGen.Add2Strings("  0", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("ARC", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("  8", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("0", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings(" 62", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings(VB6.Format(ColorIndex), vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("  6", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("CONTINUOUS", vbCrLf)

            sDxf = sDxf + modDXF.DxfNb(10, x)
            sDxf = sDxf + modDXF.DxfNb(20, y)
            sDxf = sDxf + modDXF.DxfNb(30, z)
            sDxf = sDxf + modDXF.DxfNb(40, R)
            sDxf = sDxf + modDXF.DxfNb(50, StartAngle)
            sDxf = sDxf + modDXF.DxfNb(51, EndAngle)

            DxfArc = sDxf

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
