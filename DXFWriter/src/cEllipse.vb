' Writes an ellipse to DXF as a polyline. DxfEllipse asks cGeometry.GetEllipseVertices for Apexes
' vertices from the centre and the two radii, copies layer, line type and colour onto a cPolyline,
' and returns that polyline's DXF text.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<ProgId("cEllipse_NET.cEllipse")> Public Class cEllipse
    Public x As Double
    Public y As Double
    Public z As Double
    Public aR As Double
    Public bR As Double
    Public Apexes As Integer
    Public LayerName As String
    Public LineTypeName As String
    Public ColorIndex As Short

    Friend ReadOnly Property DxfEllipse() As String
        Get
            Dim i As Integer
            Dim o As cPolyline
            Dim og As cGeometry
            Dim xApex() As Double
            Dim yApex() As Double
            Dim zApex() As Double

            ' With zero or fewer vertices, the property returns Nothing, which
            ' cDrawing.InsertEllipse appends as an empty string.
            If Apexes <= 0 Then Exit Property
            o = New cPolyline
            og = New cGeometry

            ' The centre z is not passed in; the vertex z values come back in zApex.
            Call og.GetEllipseVertices(x, y, aR, bR, Apexes, xApex, yApex, zApex)
            o.LineTypeName = LineTypeName
            o.ColorIndex = ColorIndex
            o.LayerName = LayerName

            ' The vertex arrays are read from index 1 up to Apexes.
            For i = 1 To Apexes
                o.InsertVertex(xApex(i), yApex(i), zApex(i))
            Next
            DxfEllipse = o.DxfPolyline
            o = Nothing
            og = Nothing
        End Get
    End Property
    Private Sub Class_Initialize_Renamed()
        LayerName = "0"
        LineTypeName = "CONTINUOUS"
        ColorIndex = 255
        Apexes = 60
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
