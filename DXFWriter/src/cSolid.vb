' Turns four corner points into a DXF SOLID entity, using the same layer, color and linetype
' fields and defaults as the other entity classes. Reading DxfSolid substitutes "0" and CONTINUOUS
' into empty name fields and stores them back.
Imports Microsoft.VisualBasic.Compatibility

<System.Runtime.InteropServices.ProgId("cSolid_NET.cSolid")> Public Class cSolid
#Region " SOLID "
    Public x1 As Double
    Public y1 As Double
    Public z1 As Double
    Public x2 As Double
    Public y2 As Double
    Public z2 As Double
    Public x3 As Double
    Public y3 As Double
    Public z3 As Double
    Public x4 As Double
    Public y4 As Double
    Public z4 As Double

    Public LayerName As String
    Public LineTypeName As String
    Public ColorIndex As Short

    ''' <summary>
    ''' Each read rebuilds the text from the current fields; nothing is cached.
    ''' </summary>
    Friend ReadOnly Property DxfSolid() As String
        Get
            Dim sDxf As String
            'AutoCAD solid
            sDxf = ""
            sDxf = sDxf + LibGen.Add2Strings("  0", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("SOLID", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("  8", vbCrLf)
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

            ' Corners are written in field order under 10/20/30 through 13/23/33 with no
            ' reordering, so the sequence of corners 3 and 4 in the output is entirely up to the
            ' caller.
            sDxf = sDxf + modDXF.DxfNb(10, x1)
            sDxf = sDxf + modDXF.DxfNb(20, y1)
            sDxf = sDxf + modDXF.DxfNb(30, z1)
            sDxf = sDxf + modDXF.DxfNb(11, x2)
            sDxf = sDxf + modDXF.DxfNb(21, y2)
            sDxf = sDxf + modDXF.DxfNb(31, z2)
            sDxf = sDxf + modDXF.DxfNb(12, x3)
            sDxf = sDxf + modDXF.DxfNb(22, y3)
            sDxf = sDxf + modDXF.DxfNb(32, z3)
            sDxf = sDxf + modDXF.DxfNb(13, x4)
            sDxf = sDxf + modDXF.DxfNb(23, y4)
            sDxf = sDxf + modDXF.DxfNb(33, z4)

            DxfSolid = sDxf

            sDxf = vbNullString
        End Get
    End Property
#End Region

#Region "LIFECYCLE"
    Private Sub Class_Initialize_Renamed()
        'Initialize values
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
