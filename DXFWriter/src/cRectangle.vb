''' <summary>
''' Draws a rectangle as a closed DXF polyline. cGeometry.GetBoxVertices turns the x, y position
''' plus Width and Height into four vertices, read at indices 1 to 4. These go into a fresh
''' cPolyline after its style is set, followed by the first vertex again to close the outline,
''' because the polyline's flag 70 stays 0. The z field is not passed, so vertex heights come from
''' whatever the helper puts in cZ.
''' </summary>
<System.Runtime.InteropServices.ProgId("cRectangle_NET.cRectangle")> Public Class cRectangle
#Region " RECTANGLE "
    Public x, y, z As Double
    Public Width, Height As Double

    Public LayerName As String
    Public LineTypeName As String
    Public ColorIndex As Short

    Friend ReadOnly Property DxfRectangle() As String
        Get
            Dim sDxf As String
            'AutoCAD polyline
            Dim i As Integer
            Dim r As cPolyline
            Dim hGeometry As cGeometry
            Dim cX() As Double = Nothing, cY() As Double = Nothing, cZ() As Double = Nothing

            r = New cPolyline
            hGeometry = New cGeometry
            hGeometry.GetBoxVertices(x, y, Width, Height, cX, cY, cZ)

            r.LineTypeName = LineTypeName
            r.ColorIndex = ColorIndex
            r.LayerName = LayerName

            For i = 1 To 4
                r.InsertVertex(cX(i), cY(i), cZ(i))
            Next
            r.InsertVertex(cX(1), cY(1), cZ(1)) 'closed

            sDxf = r.DxfPolyline

            r = Nothing
            hGeometry = Nothing

            DxfRectangle = sDxf

            sDxf = ""
        End Get
    End Property
#End Region

#Region "LIFECYCLE"

    Private Sub Class_Initialize_Renamed()
        'Initialize Values
        LayerName = "0"
        LineTypeName = "CONTINUOUS"
        ColorIndex = 255
    End Sub 'Class_Initialize
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

#End Region

End Class
