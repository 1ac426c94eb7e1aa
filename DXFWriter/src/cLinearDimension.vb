''' <summary>
''' Collects the settings of a linear dimension between two points and turns them into DXF text by
''' handing every value to cGeometry.PutDimension. Reading DxfLinearDimension creates a fresh
''' cGeometry and passes layer, linetype and color through its fields and the rest as arguments. It
''' then copies the helper's object count and bounding box into this instance. DimensionObjects and
''' the xMin to zMax properties therefore only hold meaningful values after DxfLinearDimension has
''' been read, and each read replaces them.
''' </summary>
<System.Runtime.InteropServices.ProgId("cLinearDimension_NET.cLinearDimension")> Public Class cLinearDimension
#Region " LINEAR DIMENSION "
    Private m_count As Integer
    ''' <summary>
    ''' Filled from the helper's m_count on each read of DxfLinearDimension and exposed through
    ''' DimensionObjects.
    ''' </summary>
    Private m_DimensionObjects As Integer

    'Properties
    Public LayerName As String
    Public LineTypeName As String
    Public ColorIndex As Short
    Public x1, y1, z1, x2, y2, z2 As Double
    Public DirX, DirY, DirZ As Double
    Public Distance As Double
    Public DimDist As Double ' For Dim line placement
    Public DimTextAbove As Boolean
    Public DimTextHorizontal As Boolean
    Public DimTextVerticalToLine As Boolean
    Public DimArrowSize As Double
    Public DimTickSize As Double
    Public DimOutExtLines As Double
    Public DimInExtLines As Double
    Public DimFontIndex As Short
    Public DimTextHeight As Double
    Public DimDecimalNum As Short
    Public DimDefText As String
    Public DimFactor As Double
    Public DimArrowType As Short

    'Internal Scale
    Private DimScale As Double

#Region " XminMaxMin "
    'Minimum x of Bounding Box
    Private m_xMin As Double
    ''' <summary>
    ''' Bounding-box accessors: any value set here is overwritten by the next read of
    ''' DxfLinearDimension, which copies the box from the cGeometry helper.
    ''' </summary>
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

    Friend ReadOnly Property DxfLinearDimension() As String
        Get
            Dim sDxf As String
            ' LineType is never assigned here, so PutDimension always receives 0 for it; tDist,
            ' tDimDist, DtAngle and tPts also start at 0 when passed.
            Dim LineType As Short
            Dim DtAbove, DtHorizontal, DtVertical As Short
            Dim DtAngle As Double
            Dim DtFont As Short
            Dim tPts As Double, tDist As Double, tDimDist As Double
            Dim dasz, dtsz, doff, diff As Double
            Dim dtextheight, ddecimal, dfactor As Double
            Dim dtext As String
            Dim darrowtype As Short

            ' A new helper is created on each read, so no dimension state carries over between
            ' reads; its style fields mirror this object's.
            Dim hDim As New cGeometry
            hDim.LayerName = LayerName
            hDim.LineTypeName = LineTypeName
            hDim.ColorIndex = ColorIndex

            ' The three Boolean text options are converted to 1/0 Short flags before being passed.
            If (DimTextAbove) Then
                DtAbove = 1
            Else
                DtAbove = 0
            End If
            If (DimTextHorizontal) Then
                DtHorizontal = 1
            Else
                DtHorizontal = 0
            End If
            If (DimTextVerticalToLine) Then
                DtVertical = 1
            Else
                DtVertical = 0
            End If
            ' Settings are copied into locals before the call; ddecimal and dtextheight are
            ' Doubles, so for example a DimDecimalNum of 2 is passed as 2.0.
            dasz = DimArrowSize
            dtsz = DimTickSize
            doff = DimOutExtLines
            diff = DimInExtLines
            DtFont = DimFontIndex
            dtextheight = DimTextHeight
            ddecimal = DimDecimalNum
            dtext = DimDefText
            dfactor = DimFactor
            darrowtype = DimArrowType

            ' PutDimension returns the DXF text and also leaves its object count and bounds in the
            ' helper's public fields, which the following lines read.
            sDxf = hDim.PutDimension(LineType, x1, y1, x2, y2, Distance, DirX, DirY, tDist, tDimDist, DtAngle, tPts, DimScale, DtAbove, DtHorizontal, dasz, dtsz, doff, diff, dtextheight, ddecimal, dtext, dfactor, darrowtype, DtVertical, DtFont)

            'Build-up Bounds
            m_DimensionObjects = hDim.m_count
            ' The box is copied wholesale rather than merged, so values from an earlier read are
            ' discarded.
            m_xMin = hDim.m_xMin
            m_yMin = hDim.m_yMin
            m_zMin = hDim.m_zMin
            m_xMax = hDim.m_xMax
            m_yMax = hDim.m_yMax
            m_zMax = hDim.m_zMax

            hDim = Nothing

            DxfLinearDimension = sDxf

            sDxf = ""
        End Get
    End Property

    Friend ReadOnly Property DimensionObjects() As Integer
        Get
            DimensionObjects = m_DimensionObjects
        End Get
    End Property
#End Region

#Region " LIFECYCLE "
    ''' <summary>
    ''' DimScale is set only here, so every dimension is generated at scale 1; the other defaults
    ''' apply until a caller overrides the public fields.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        'Initialize Values
        m_count = 0
        m_DimensionObjects = 0

        LayerName = "0"
        LineTypeName = "CONTINUOUS"
        ColorIndex = 255
        DimTextAbove = False
        DimTextHorizontal = False
        DimTextVerticalToLine = False
        DimArrowSize = 0.2
        DimTickSize = 0.1
        DimOutExtLines = 0.1
        DimInExtLines = 0.2
        DimFontIndex = 0
        DimTextHeight = 0.2
        DimDecimalNum = 2
        DimDefText = ""
        DimFactor = 1
        DimScale = 1
        DimArrowType = 0

    End Sub 'Class_Initialize
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

#End Region

End Class
