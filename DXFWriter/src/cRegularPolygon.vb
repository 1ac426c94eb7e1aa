''' <summary>
''' Writes a regular polygon as a closed DXF polyline. cGeometry.GetRegularPolygonVertices computes
''' Apexes vertices from the x, y position and R. Each vertex is inserted into a styled cPolyline,
''' and the first is repeated at the end. Example: the default Apexes of 3 yields 4 inserted
''' vertices.
''' </summary>
<System.Runtime.InteropServices.ProgId("cRegularPolygon_NET.cRegularPolygon")> Public Class cRegularPolygon
#Region " REGULAR POLYGON "
    Public x, y, z As Double
    Public R As Double
    Public Apexes As Integer

    Public LayerName As String
    Public LineTypeName As String
    Public ColorIndex As Short

    Friend ReadOnly Property DxfRegularPolygon() As String
        Get
            ' A zero or negative count returns Nothing; counts of 1 or 2 are not rejected.
            If Apexes <= 0 Then Exit Property

            Dim sDxf As String
            'AutoCAD polyline
            Dim i As Integer
            Dim p As cPolyline
            Dim hGeometry As cGeometry
            Dim cX() As Double = Nothing, cY() As Double = Nothing, cZ() As Double = Nothing

            p = New cPolyline
            hGeometry = New cGeometry
            hGeometry.GetRegularPolygonVertices(x, y, R, Apexes, cX, cY, cZ)

            p.LineTypeName = LineTypeName
            p.ColorIndex = ColorIndex
            p.LayerName = LayerName

            For i = 1 To Apexes
                p.InsertVertex(cX(i), cY(i), cZ(i))
            Next
            p.InsertVertex(cX(1), cY(1), cZ(1)) 'closed

            sDxf = p.DxfPolyline

            p = Nothing
            hGeometry = Nothing

            DxfRegularPolygon = sDxf

            sDxf = ""
        End Get
    End Property
#End Region

#Region " LIFECYCLE "
    Private Sub Class_Initialize_Renamed()
        'Initialize Values
        LayerName = "0"
        LineTypeName = "CONTINUOUS"
        ColorIndex = 255
        Apexes = 3
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

#End Region

End Class
