''' <summary>
''' Holds the angular dimension settings and passes them to cGeometry.PutAngularDimension, which
''' builds the DXF text. The object count and bounding box are copied back from that helper.
''' </summary>
<System.Runtime.InteropServices.ProgId("cAngularDimension_NET.cAngularDimension")> Public Class cAngularDimension
#Region " ANGULAR DIMENSION "
    Private m_DimensionObjects As Integer

    'Properties
    Public LayerName As String
    Public LineTypeName As String
    Public ColorIndex As Short
    Public x, y, z As Double ' vertex
    Public x1, y1, x2, y2 As Double ' a point on each arm
    Public Distance As Double ' radius of the dimension arc
    Public DimArrowSize As Double
    Public DimTextHeight As Double
    Public DimDecimalNum As Short
    Public DimDefText As String
    Public DimFontIndex As Short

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

    Friend ReadOnly Property DxfAngularDimension() As String
        Get
            Dim sDxf As String
            Dim hDim As New cGeometry
            hDim.LayerName = LayerName
            hDim.LineTypeName = LineTypeName
            hDim.ColorIndex = ColorIndex

            sDxf = hDim.PutAngularDimension(x, y, z, x1, y1, x2, y2, Distance, DimArrowSize, DimTextHeight, DimDecimalNum, DimDefText, DimFontIndex)

            'Build-up Bounds
            m_DimensionObjects = hDim.m_count
            m_xMin = hDim.m_xMin
            m_yMin = hDim.m_yMin
            m_zMin = hDim.m_zMin
            m_xMax = hDim.m_xMax
            m_yMax = hDim.m_yMax
            m_zMax = hDim.m_zMax

            hDim = Nothing

            DxfAngularDimension = sDxf
        End Get
    End Property

    Friend ReadOnly Property DimensionObjects() As Integer
        Get
            DimensionObjects = m_DimensionObjects
        End Get
    End Property
#End Region

#Region " LIFECYCLE "
    Private Sub Class_Initialize_Renamed()
        'Initialize Values
        m_DimensionObjects = 0

        LayerName = "0"
        LineTypeName = "CONTINUOUS"
        ColorIndex = 255
        DimArrowSize = 0.2
        DimTextHeight = 0.2
        DimDecimalNum = 2
        DimDefText = ""
        DimFontIndex = 0
    End Sub 'Class_Initialize
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

#End Region

End Class
