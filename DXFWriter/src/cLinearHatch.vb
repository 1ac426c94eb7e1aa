' Fills a closed outline with parallel hatch lines and writes them as DXF text, with an optional
' outline polyline. Callers add boundary vertices with InsertVertex, which stores them 1-based and
' grows the bounding box, then read DxfHatch. DxfHatch passes the vertices and the spacing, angle,
' inside/outside, border and mask settings to cGeometry.GetHatchBlockLines. It emits each returned
' segment through one reused cLine. HatchObjects and the widened bounds only reflect the hatch
' after DxfHatch has been read.
Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.ProgId("cLinearHatch_NET.cLinearHatch")> Public Class cLinearHatch
#Region " LINEAR HATCH "
    Dim m_count As Integer
    Dim m_HatchObjects As Integer

    ''' <summary>
    ''' Vertex coordinates with index 0 unused: the first vertex goes to index 1 because
    ''' InsertVertex increments m_count before storing.
    ''' </summary>
    Dim xV() As Double
    Dim yV() As Double
    Dim zV() As Double

    'Properties
    Public LayerName As String
    Public LineTypeName As String
    Public ColorIndex As Short
    Public Distance As Double
    Public Mask As String
    Public Angle As Double
    Public Outside As Boolean
    Public Border As Boolean
    Public Αround As Boolean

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

    Friend ReadOnly Property DxfHatch() As String
        Get
            Dim sDxf As String
            Dim i As Integer, j As Integer

            Dim hLine As cLine
            Dim hPoly As cPolyline
            Dim hGeometry As cGeometry

            Dim xLines() As Double = Nothing, yLines() As Double = Nothing, zLines() As Double = Nothing, xEnds() As Double = Nothing, yEnds() As Double = Nothing, zEnds() As Double = Nothing

            ' 1 keeps the parts inside the boundary; Outside = True gives 0, the parts outside it.
            Dim InsideHatch As Short
            If Outside = False Then
                InsideHatch = 1
            End If

            Dim AddBorder As Short
            If Border = True Then
                AddBorder = 1
            End If

            ' With two or fewer vertices there is no area to hatch, so the property returns
            ' Nothing and HatchObjects keeps its previous value.
            If m_count <= 2 Then Exit Property

            ' Resizes the arrays so their upper bound equals the vertex count. After this, each
            ' later InsertVertex triggers a resize, since UBound then equals m_count.
            ReDim Preserve xV(m_count), yV(m_count), zV(m_count)

            'Call Calculator Functions
            hGeometry = New cGeometry

            'Inside-Hatch on/off = InsideHatch
            'Border/Around on/off = AddBorder
            'Draw Objects linethrough = True, actually False all conectors
            '(Not False) = True
            m_HatchObjects = hGeometry.GetHatchBlockLines(xV, yV, Distance, Angle, InsideHatch, AddBorder, Mask, xLines, yLines, zLines, xEnds, yEnds, zEnds)
            ' A result of 0 or less skips all output, so DxfHatch returns Nothing.
            If m_HatchObjects > 0 Then

                hLine = New cLine
                'AutoCAD
                sDxf = ""

                'lineweight=0.25mm 
                'color=c255     

                hLine.LineTypeName = LineTypeName
                hLine.ColorIndex = ColorIndex
                hLine.LayerName = LayerName

                ' The returned arrays are read from 1 to m_HatchObjects. One cLine is reused
                ' because DxfLine reads the fields at call time; its z1 and z2 are never set, so
                ' every hatch segment is written at z 0.
                For i = 1 To m_HatchObjects
                    hLine.x1 = xLines(i) : hLine.y1 = yLines(i)
                    hLine.x2 = xEnds(i) : hLine.y2 = yEnds(i)

                    'Build-Up Bounds
                    If m_xMin > xLines(i) Then m_xMin = xLines(i)
                    If m_yMin > yLines(i) Then m_yMin = yLines(i)

                    If m_xMax < xLines(i) Then m_xMax = xLines(i)
                    If m_yMax < yLines(i) Then m_yMax = yLines(i)

                    If m_xMin > xEnds(i) Then m_xMin = xEnds(i)
                    If m_yMin > yEnds(i) Then m_yMin = yEnds(i)

                    If m_xMax < xEnds(i) Then m_xMax = xEnds(i)
                    If m_yMax < yEnds(i) Then m_yMax = yEnds(i)

                    sDxf = sDxf & hLine.DxfLine
                Next i

                hLine = Nothing

                ' The outline counts as one more object. It runs through the stored vertices in
                ' insertion order, with no closing vertex appended here.
                If Αround = True Then
                    m_HatchObjects = m_HatchObjects + 1

                    hPoly = New cPolyline

                    hPoly.LineTypeName = LineTypeName
                    hPoly.ColorIndex = ColorIndex
                    hPoly.LayerName = LayerName

                    For j = 1 To m_count
                        hPoly.InsertVertex(xV(j), yV(j), zV(j))
                    Next
                    sDxf = sDxf & hPoly.DxfPolyline
                    hPoly = Nothing
                End If
                DxfHatch = sDxf
                sDxf = ""
            End If
            hGeometry = Nothing

        End Get
    End Property
    Friend ReadOnly Property HatchObjects() As Integer
        Get
            HatchObjects = m_HatchObjects
        End Get
    End Property

#End Region

#Region "LifeCycle"
    Private Sub Class_Initialize_Renamed()
        ' The initial capacity is 100 vertices (indices 1 to 100) before InsertVertex needs to
        ' resize.
        ReDim xV(100)
        ReDim yV(100)
        ReDim zV(100)

        'Initialize Values
        m_count = 0
        m_HatchObjects = 0

        LayerName = "0"
        LineTypeName = "CONTINUOUS"
        ColorIndex = 255
        Distance = 1
        Angle = 0
        Outside = False
        Border = False
        Αround = False
        Mask = ""
    End Sub 'Class_Initialize
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

#End Region

#Region " InsertVertex "
    ''' <summary>
    ''' Appends one boundary vertex and returns True; the first vertex seeds all six bounds.
    ''' Example: with 100 stored, the 101st sees UBound 100 &lt; 101, and ReDim Preserve grows each
    ''' array to 101. The ByRef arguments are not modified.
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

        If UBound(xV) < m_count Then
            ReDim Preserve xV(m_count), yV(m_count), zV(m_count)
        End If

        xV(m_count) = x
        yV(m_count) = y
        zV(m_count) = z

        InsertVertex = True
    End Function
#End Region

End Class
