' Turns a single-line DXF TEXT entity into group-code text: position, height, rotation angle and
' the string itself, plus layer, color and a text style chosen from FontIndex. A set of private
' style flags is initialized in the constructor, including four underline variants that switch
' each other off. Callers set the public fields and then read DxfText.
Imports Microsoft.VisualBasic.Compatibility

<System.Runtime.InteropServices.ProgId("cText_NET.cText")> Public Class cText
#Region " TEXT "

    Public Text As String
    Public x, y, z As Double
    Public Height, Angle As Double
    Public LayerName As String
    Public FontIndex As Short
    Private FontName As String
    Public ColorIndex As Short


    Private Bold As Boolean
    Private Italic As Boolean
    Private Strike As Boolean
    Private m_Underline As Boolean
    Private m_UnderlineDot As Boolean
    Private m_UnderlineDouble As Boolean
    Private m_UnderlineWords As Boolean
    ''' <summary>
    ''' Setting Underline to True clears the three other underline variants; setting it to False
    ''' clears nothing. The cascades only ever assign False, so they cannot recurse indefinitely.
    ''' </summary>
    Private Property Underline() As Boolean
        Get
            Underline = m_Underline
        End Get
        Set(ByVal Value As Boolean)
            m_Underline = Value

            If Value = True Then
                UnderlineWords = False
                UnderlineDot = False
                UnderlineDouble = False
            End If
        End Set
    End Property
    ''' <summary>
    ''' Dot clears Underline and Double but not Words, so Words and Dot can both be True; the same
    ''' holds for Double.
    ''' </summary>
    Private Property UnderlineDot() As Boolean
        Get
            UnderlineDot = m_UnderlineDot
        End Get
        Set(ByVal Value As Boolean)
            m_UnderlineDot = Value
            If Value = True Then
                Underline = False
                UnderlineDouble = False
            End If
        End Set
    End Property
    Private Property UnderlineDouble() As Boolean
        Get
            UnderlineDouble = m_UnderlineDouble
        End Get
        Set(ByVal Value As Boolean)
            m_UnderlineDouble = Value
            If Value = True Then
                Underline = False
                UnderlineDot = False
            End If
        End Set
    End Property
    ''' <summary>
    ''' Words clears only Underline, leaving Dot and Double as they were.
    ''' </summary>
    Private Property UnderlineWords() As Boolean
        Get
            UnderlineWords = m_UnderlineWords
        End Get
        Set(ByVal Value As Boolean)
            m_UnderlineWords = Value
            If Value = True Then
                Underline = False
            End If
        End Set
    End Property

    Friend ReadOnly Property DxfText() As String
        Get
            Dim sDxf As String
            'AutoCAD
            sDxf = ""
            sDxf = sDxf & LibGen.Add2Strings("  0", vbCrLf)
            sDxf = sDxf & LibGen.Add2Strings("TEXT", vbCrLf)
            sDxf = sDxf & LibGen.Add2Strings("  8", vbCrLf)
            If (LayerName = "") Then
                LayerName = "0"
            End If
            sDxf = sDxf + LibGen.Add2Strings(LayerName, vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings(" 62", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings(VB6.Format(ColorIndex), vbCrLf)

            ' Unlike the other entities here, no linetype group is written; the insertion point
            ' follows straight after color.
            sDxf = sDxf + DxfNb(10, x)
            sDxf = sDxf + DxfNb(20, y)
            sDxf = sDxf + DxfNb(30, z)

            ' Height is group 40, the string is group 1 and the rotation is group 50; the 41 pair
            ' written next always carries 1.
            sDxf = sDxf + DxfNb(40, Height)
            sDxf = sDxf + LibGen.Add2Strings("  1", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings(Text, vbCrLf)

            sDxf = sDxf + DxfNb(50, Angle)

            sDxf = sDxf + LibGen.Add2Strings("  41", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("1", vbCrLf)

            'Ignore font except FontIndex =0
            sDxf = sDxf + LibGen.Add2Strings("  7", vbCrLf)
            ' Example: FontIndex 0 writes style STANDARD and FontIndex 3 writes FONT3 via
            ' VB6.Format.
            If FontIndex = 0 Then
                sDxf = sDxf + LibGen.Add2Strings("STANDARD", vbCrLf)
            Else
                sDxf = sDxf + LibGen.Add2Strings("FONT" & VB6.Format(FontIndex), vbCrLf)
            End If

            DxfText = sDxf

            sDxf = vbNullString
        End Get
    End Property

#End Region
#Region " LIFECYCLE "
    Private Sub Class_Initialize_Renamed()
        'Initialize values
        Text = ""
        Height = 0.2
        Bold = False
        Italic = False
        ' Assigning False runs the setters but triggers no cascade, so the order of these four
        ' lines does not matter.
        Underline = False
        UnderlineDot = False
        UnderlineDouble = False
        UnderlineWords = False
        Strike = False
        LayerName = "0"
        ColorIndex = 255
        FontIndex = 0
        FontName = "STANDARD"
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

#End Region

End Class
