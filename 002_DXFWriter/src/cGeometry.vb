Option Strict Off
Option Explicit On
''' <summary>
''' The geometry helpers (cAvMath) under the name that DXFWriter's classes use. It adds only what
''' cAvMath lacks: the layer, line type and colour that the dimension entities are written with,
''' the count and box that the callers read back, the hatch lines and the dimensions.
''' </summary>
Friend Class cGeometry
    Inherits cAvMath

    Public LayerName As String
    Public LineTypeName As String
    Public ColorIndex As Short
    Public m_count As Integer
    Public m_xMin, m_yMin, m_zMin, m_xMax, m_yMax, m_zMax As Double

#Region " LINEAR HATCH "
    Public Function GetHatchBlockLines(ByRef xV() As Double, ByRef yV() As Double, ByVal Distance As Double, ByVal Angle As Double, ByVal AddOutsideHatch As Short, ByVal AddBorder As Short, ByVal Mask As String, ByRef xLines() As Double, ByRef yLines() As Double, ByRef zLines() As Double, ByRef xEnds() As Double, ByRef yEnds() As Double, ByRef zEnds() As Double) As Integer
    End Function
#End Region

#Region " LINEAR DIMENSION "
    Public Function PutDimension(ByVal LineType As Short, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Distance As Double, ByVal DirX As Double, ByVal DirY As Double, ByRef tDist As Double, ByRef tDimDist As Double, ByRef DtAngle As Double, ByRef tPts As Double, ByVal DimScale As Double, ByVal DtAbove As Short, ByVal DtHorizontal As Short, ByVal dasz As Double, ByVal dtsz As Double, ByVal doff As Double, ByVal diff As Double, ByVal dtextheight As Double, ByVal ddecimal As Double, ByVal dtext As String, ByVal dfactor As Double, ByVal darrowtype As Short, ByVal DtVertical As Short, ByVal dtfont As Short) As String
        PutDimension = ""
    End Function
#End Region

#Region " ANGULAR DIMENSION "
    Public Function PutAngularDimension(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Distance As Double, ByVal dasz As Double, ByVal dtextheight As Double, ByVal ddecimal As Short, ByVal dtext As String, ByVal dtfont As Short) As String
        PutAngularDimension = ""
    End Function
#End Region

End Class
