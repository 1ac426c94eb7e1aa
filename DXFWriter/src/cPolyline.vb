' Builds a DXF POLYLINE from vertices added one at a time. InsertVertex grows the bounding box and
' immediately appends a complete VERTEX entity to the m_Vert buffer. Reading DxfPolyline wraps
' that buffer in a POLYLINE header and a SEQEND terminator. Because each vertex is formatted when
' inserted, LayerName, ColorIndex and LineTypeName must be set before the first InsertVertex to
' apply to the vertices; later changes reach only the header.
Imports Microsoft.VisualBasic.Compatibility

<System.Runtime.InteropServices.ProgId("cPolyline_NET.cPolyline")> Public Class cPolyline
#Region " POLYLINE "
    Private m_count As Integer

    Public LayerName As String
    Public LineTypeName As String
    Public ColorIndex As Short

    Private m_Polyline As String
    ''' <summary>
    ''' Accumulated VERTEX text. It only grows, and each read of DxfPolyline re-emits every vertex
    ''' inserted so far.
    ''' </summary>
    Private m_Vert As String

#Region " XminMaxMin "
    'Minimum x of Bounding Box
    Private m_xMin As Double
    Friend Property xMin() As Double
        Get
            xMin = m_xMin
        End Get
        Set(ByVal Value As Double)
            m_xMin = Value
        End Set
    End Property
    'Minimum y of Bounding Box
    Private m_yMin As Double
    Friend Property yMin() As Double
        Get
            yMin = m_yMin
        End Get
        Set(ByVal Value As Double)
            m_yMin = Value
        End Set
    End Property
    'Minimum z of Bounding Box
    Private m_zMin As Double
    Friend Property zMin() As Double
        Get
            zMin = m_zMin
        End Get
        Set(ByVal Value As Double)
            m_zMin = Value
        End Set
    End Property
    'Maximum x of Bounding Box
    Private m_xMax As Double
    Friend Property xMax() As Double
        Get
            xMax = m_xMax
        End Get
        Set(ByVal Value As Double)
            m_xMax = Value
        End Set
    End Property
    'Maximum y of Bounding Box
    Private m_yMax As Double
    Friend Property yMax() As Double
        Get
            yMax = m_yMax
        End Get
        Set(ByVal Value As Double)
            m_yMax = Value
        End Set
    End Property
    'Maximum z of Bounding Box
    Private m_zMax As Double
    Friend Property zMax() As Double
        Get
            zMax = m_zMax
        End Get
        Set(ByVal Value As Double)
            m_zMax = Value
        End Set
    End Property
#End Region

    Friend ReadOnly Property DxfPolyline() As String
        Get
            ' No vertices means no entity: the property returns Nothing rather than an empty
            ' POLYLINE.
            If m_count = 0 Then Exit Property

            Dim sDxf As String
            'AutoCAD
            sDxf = ""
            sDxf = sDxf + LibGen.Add2Strings("  0", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("POLYLINE", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("  8", vbCrLf)
            If (LayerName = "") Then
                LayerName = "0"
            End If
            ' The header carries layer and color but no linetype group; LineTypeName reaches the
            ' output only through each VERTEX.
            sDxf = sDxf + LibGen.Add2Strings(LayerName, vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings(" 62", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings(VB6.Format(ColorIndex), vbCrLf)
            ' Flag 70 is written as 0 whatever the shape, so callers such as cRectangle close an
            ' outline by inserting the first point again.
            sDxf = sDxf + LibGen.Add2Strings(" 70", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("    0", vbCrLf) 'Closed
            ' Group 66 set to 1 announces the VERTEX entities that follow, and the SEQEND written
            ' after them ends the sequence.
            sDxf = sDxf + LibGen.Add2Strings(" 66", vbCrLf) 'VERTICES-FOLLOW
            sDxf = sDxf + LibGen.Add2Strings("    1", vbCrLf)
            sDxf = sDxf + m_Vert
            sDxf = sDxf + LibGen.Add2Strings("  0", vbCrLf)
            sDxf = sDxf + LibGen.Add2Strings("SEQEND", vbCrLf)

            DxfPolyline = sDxf

            sDxf = vbNullString
        End Get
    End Property

#End Region

#Region " LIFECYCLE "
    Private Sub Class_Initialize_Renamed()
        'Initialize values
        m_Vert = ""
        m_count = 0
        LayerName = "0"
        LineTypeName = "CONTINUOUS"
        ColorIndex = 255
    End Sub 'Class_Initialize
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

#End Region

#Region " InsertVertex "
    ''' <summary>
    ''' Returns True after adding the vertex. Example: inserting (0,0,0) and then (2,-1,5) seeds the
    ''' box at the first point, then widens it to x 0..2, y -1..0, z 0..5.
    ''' </summary>
    Public Function InsertVertex(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Boolean
        m_count = m_count + 1

        'Initialize Bounds
        If m_count = 1 Then
            xMin = x
            yMin = y
            zMin = z
            xMax = x
            yMax = y
            zMax = z
        End If
        'Build-Up Bounds
        If m_xMin > x Then m_xMin = x
        If m_yMin > y Then m_yMin = y
        If m_zMin > z Then m_zMin = z

        If m_xMax < x Then m_xMax = x
        If m_yMax < y Then m_yMax = y
        If m_zMax < z Then m_zMax = z

        'Initialize buffer string for transfer at terminate
        m_Vert = m_Vert & LibGen.Add2Strings("  0", vbCrLf)
        m_Vert = m_Vert & LibGen.Add2Strings("VERTEX", vbCrLf)
        m_Vert = m_Vert & LibGen.Add2Strings("  8", vbCrLf)
        ' These empty-name fallbacks also update the fields, so the header written later uses the
        ' same values.
        If (LayerName = "") Then
            LayerName = "0"
        End If
        m_Vert = m_Vert & LibGen.Add2Strings(LayerName, vbCrLf)
        m_Vert = m_Vert & LibGen.Add2Strings(" 62", vbCrLf)
        m_Vert = m_Vert & LibGen.Add2Strings(VB6.Format(ColorIndex), vbCrLf)
        m_Vert = m_Vert + LibGen.Add2Strings("  6", vbCrLf)
        If (LineTypeName = "") Then
            LineTypeName = "CONTINUOUS"
        End If
        m_Vert = m_Vert + LibGen.Add2Strings(LineTypeName, vbCrLf)

        m_Vert = m_Vert & DxfNb(10, x)
        m_Vert = m_Vert & DxfNb(20, y)
        m_Vert = m_Vert & DxfNb(30, z)

        InsertVertex = True
    End Function

#End Region

#Region " TERMINATE "
    Private Sub Class_Terminate_Renamed()
        m_Vert = vbNullString
    End Sub 'Class_Terminate
    ''' <summary>
    ''' Finalize only clears the vertex buffer; it has no effect on text already returned by
    ''' DxfPolyline.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
#End Region

End Class
