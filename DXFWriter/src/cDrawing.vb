' Collects the DXF text for one drawing or block and keeps a running bounding box. Each Insert
' method returns False for Nothing. Otherwise it appends the object's DXF text to m_Drawing and
' raises m_count. If the drawing was empty, it seeds the extents from that object, then widens
' them to cover it. cDXF reads the box through GetBorder for the header extents, and the text
' through DxfDrawing for the ENTITIES or BLOCKS section. InsertBlock also depends on the block
' borders that cDXF.InsertBlocks registers in oGlobals.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<ProgId("cDrawing_NET.cDrawing")> Public Class cDrawing
    ''' <summary>
    ''' Extents of all counted inserts. They stay at 0 until the first insert, so GetBorder on an
    ''' empty drawing reports the origin for both corners.
    ''' </summary>
    Private m_xMin As Double
    Private m_yMin As Double
    Private m_zMin As Double
    Private m_xMax As Double
    Private m_yMax As Double
    Private m_zMax As Double
    ''' <summary>
    ''' Number of inserted objects, a block of unknown border not counted. When an insert starts
    ''' from 0, that shape seeds the extents before the widening checks run.
    ''' </summary>
    Private m_count As Integer
    ''' <summary>
    ''' DXF text of every insert, in insertion order; nothing is ever removed from it.
    ''' </summary>
    Private m_Drawing As String
    ''' <summary>
    ''' Name and base point are read only when cDXF.Save writes this drawing as a block.
    ''' </summary>
    Public Name As String
    Public BaseX As Double
    Public BaseY As Double
    Public BaseZ As Double

    Private Sub Class_Initialize_Renamed()
        Name = ""
        m_count = 0
        m_Drawing = ""
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        m_Drawing = ""
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
    ''' <summary>
    ''' Returns the six extents by reference; cDXF.InitHeader copies them into the header.
    ''' </summary>
    Friend Sub GetBorder(ByRef xMin As Double, ByRef yMin As Double, ByRef zMin As Double, ByRef xMax As Double, ByRef yMax As Double, ByRef zMax As Double)
        xMin = m_xMin
        yMin = m_yMin
        zMin = m_zMin
        xMax = m_xMax
        yMax = m_yMax
        zMax = m_zMax
    End Sub
    '
    ' DRAWING OBJECTS
    '
    Public Function InsertBlock(ByRef oBlock As cBlock) As Boolean
        If (oBlock Is Nothing) Then Exit Function
        m_Drawing = m_Drawing & oBlock.dxfBlock
        m_count = m_count + 1
        Dim xMin, yMin, zMin, xMax, yMax, zMax As Double
        ' The block's own border is shifted by its insertion point. Example: a border of 0..10 in
        ' x inserted at x = 5 gives 5..15. If no border is found, the block text is still written
        ' but not counted, and the extents stay as they were.
        If oGlobals.GetBlockBorder(oBlock.Name, xMin, yMin, zMin, xMax, yMax, zMax) Then
            xMin = xMin + oBlock.x
            yMin = yMin + oBlock.y
            zMin = zMin + oBlock.z
            xMax = xMax + oBlock.x
            yMax = yMax + oBlock.y
            zMax = zMax + oBlock.z
            ' m_count is 1 here only when the drawing held nothing before. The shifted border then
            ' becomes the first extents, and the checks that follow change nothing.
            If m_count = 1 Then
                m_xMin = xMin
                m_yMin = yMin
                m_zMin = zMin
                m_xMax = xMax
                m_yMax = yMax
                m_zMax = zMax
            End If
            ' Each bound is checked against both the min and the max of the border, so the box
            ' comes out right even if the border arrives with min above max.
            If m_xMin > xMin Then m_xMin = xMin
            If m_xMin > xMax Then m_xMin = xMax
            If m_yMin > yMin Then m_yMin = yMin
            If m_yMin > yMax Then m_yMin = yMax
            If m_zMin > zMin Then m_zMin = zMin
            If m_zMin > zMax Then m_zMin = zMax
            If m_xMax < xMin Then m_xMax = xMin
            If m_xMax < xMax Then m_xMax = xMax
            If m_yMax < yMin Then m_yMax = yMin
            If m_yMax < yMax Then m_yMax = yMax
            If m_zMax < zMin Then m_zMax = zMin
            If m_zMax < zMax Then m_zMax = zMax
        Else
            m_count = m_count - 1
        End If
        ' Returns True even when no border was found, as long as the block text was appended.
        InsertBlock = True
    End Function


    Public Function InsertCircle(ByRef oCircle As cCircle) As Boolean
        If oCircle Is Nothing Then Exit Function
        m_Drawing = m_Drawing & oCircle.DxfCircle
        m_count = m_count + 1
        ' Both corners are seeded from the centre; the radius checks below move the bounds
        ' out. Example: a first circle at (10,4,0) with r = 3 gives x 7..13, y 1..7, z -3..3.
        If m_count = 1 Then
            m_xMin = oCircle.x
            m_yMin = oCircle.y
            m_zMin = oCircle.z
            m_xMax = oCircle.x
            m_yMax = oCircle.y
            m_zMax = oCircle.z
        End If
        ' The radius also widens z, so a flat circle is boxed as if it had depth r in both z
        ' directions.
        If m_xMin > oCircle.x - oCircle.r Then m_xMin = oCircle.x - oCircle.r
        If m_yMin > oCircle.y - oCircle.r Then m_yMin = oCircle.y - oCircle.r
        If m_zMin > oCircle.z - oCircle.r Then m_zMin = oCircle.z - oCircle.r
        If m_xMax < oCircle.x + oCircle.r Then m_xMax = oCircle.x + oCircle.r
        If m_yMax < oCircle.y + oCircle.r Then m_yMax = oCircle.y + oCircle.r
        If m_zMax < oCircle.z + oCircle.r Then m_zMax = oCircle.z + oCircle.r
        InsertCircle = True
    End Function

    Public Function InsertText(ByRef oText As cText) As Boolean
        If oText Is Nothing Then Exit Function
        m_Drawing = m_Drawing & oText.DxfText
        m_count = m_count + 1
        ' Seeding places both corners at the insertion point; the size d below then widens the
        ' box.
        If m_count = 1 Then
            m_xMin = oText.x
            m_yMin = oText.y
            m_zMin = oText.z
            m_xMax = oText.x
            m_yMax = oText.y
            m_zMax = oText.z
        End If
        Dim d As Double
        ' d is a rough size, height times character count, applied in every direction. Height 2
        ' and text "ABC" at (10,0,0) give d = 6, so x spans 4..16, y -6..6 and z -6..6. Empty text
        ' gives d = 0, which boxes only the insertion point.
        d = oText.Height * Len(oText.Text)
        If m_xMin > oText.x - d Then m_xMin = oText.x - d
        If m_yMin > oText.y - d Then m_yMin = oText.y - d
        If m_zMin > oText.z - d Then m_zMin = oText.z - d
        If m_xMax < oText.x + d Then m_xMax = oText.x + d
        If m_yMax < oText.y + d Then m_yMax = oText.y + d
        If m_zMax < oText.z + d Then m_zMax = oText.z + d
        InsertText = True
    End Function

    Public Function InsertPoint(ByRef oPoint As cPoint) As Boolean
        If oPoint Is Nothing Then Exit Function
        m_Drawing = m_Drawing & oPoint.dxfPoint
        m_count = m_count + 1
        ' On a first insert, the checks below find nothing to change; later points only push the
        ' bounds outward.
        If m_count = 1 Then
            m_xMin = oPoint.x
            m_yMin = oPoint.y
            m_zMin = oPoint.z
            m_xMax = oPoint.x
            m_yMax = oPoint.y
            m_zMax = oPoint.z
        End If
        If m_xMin > oPoint.x Then m_xMin = oPoint.x
        If m_yMin > oPoint.y Then m_yMin = oPoint.y
        If m_zMin > oPoint.z Then m_zMin = oPoint.z
        If m_xMax < oPoint.x Then m_xMax = oPoint.x
        If m_yMax < oPoint.y Then m_yMax = oPoint.y
        If m_zMax < oPoint.z Then m_zMax = oPoint.z
        InsertPoint = True
    End Function

    Public Function InsertLine(ByRef oLine As cLine) As Boolean
        If oLine Is Nothing Then Exit Function
        m_Drawing = m_Drawing & oLine.DxfLine
        m_count = m_count + 1
        ' Seeding takes point 1 as the min and point 2 as the max even when they are reversed; the
        ' twelve checks below put them in order. With x1 = 5 and x2 = 2, xMin is seeded as 5 and
        ' xMax as 2, then they become 2 and 5.
        If m_count = 1 Then
            m_xMin = oLine.x1
            m_yMin = oLine.y1
            m_zMin = oLine.z1
            m_xMax = oLine.x2
            m_yMax = oLine.y2
            m_zMax = oLine.z2
        End If
        If m_xMin > oLine.x1 Then m_xMin = oLine.x1
        If m_xMin > oLine.x2 Then m_xMin = oLine.x2
        If m_yMin > oLine.y1 Then m_yMin = oLine.y1
        If m_yMin > oLine.y2 Then m_yMin = oLine.y2
        If m_zMin > oLine.z1 Then m_zMin = oLine.z1
        If m_zMin > oLine.z2 Then m_zMin = oLine.z2
        If m_xMax < oLine.x1 Then m_xMax = oLine.x1
        If m_xMax < oLine.x2 Then m_xMax = oLine.x2
        If m_yMax < oLine.y1 Then m_yMax = oLine.y1
        If m_yMax < oLine.y2 Then m_yMax = oLine.y2
        If m_zMax < oLine.z1 Then m_zMax = oLine.z1
        If m_zMax < oLine.z2 Then m_zMax = oLine.z2
        InsertLine = True
    End Function

    Public Function InsertPolyLine(ByRef oPolyLine As cPolyline) As Boolean
        If oPolyLine Is Nothing Then Exit Function
        m_Drawing = m_Drawing & oPolyLine.DxfPolyline
        m_count = m_count + 1
        ' Uses the polyline's own reported extents, not its vertices. Checking both its min and
        ' max against each bound keeps the box right whichever order they come in.
        If m_count = 1 Then
            m_xMin = oPolyLine.xMin
            m_yMin = oPolyLine.yMin
            m_zMin = oPolyLine.zMin
            m_xMax = oPolyLine.xMax
            m_yMax = oPolyLine.yMax
            m_zMax = oPolyLine.zMax
        End If
        If m_xMin > oPolyLine.xMin Then m_xMin = oPolyLine.xMin
        If m_xMin > oPolyLine.xMax Then m_xMin = oPolyLine.xMax
        If m_yMin > oPolyLine.yMin Then m_yMin = oPolyLine.yMin
        If m_yMin > oPolyLine.yMax Then m_yMin = oPolyLine.yMax
        If m_zMin > oPolyLine.zMin Then m_zMin = oPolyLine.zMin
        If m_zMin > oPolyLine.zMax Then m_zMin = oPolyLine.zMax
        If m_xMax < oPolyLine.xMin Then m_xMax = oPolyLine.xMin
        If m_xMax < oPolyLine.xMax Then m_xMax = oPolyLine.xMax
        If m_yMax < oPolyLine.yMin Then m_yMax = oPolyLine.yMin
        If m_yMax < oPolyLine.yMax Then m_yMax = oPolyLine.yMax
        If m_zMax < oPolyLine.zMin Then m_zMax = oPolyLine.zMin
        If m_zMax < oPolyLine.zMax Then m_zMax = oPolyLine.zMax
        InsertPolyLine = True
    End Function

    Public Function InsertArc(ByRef oArc As cArc) As Boolean
        If oArc Is Nothing Then Exit Function
        m_Drawing = m_Drawing & oArc.DxfArc
        m_count = m_count + 1
        If m_count = 1 Then
            m_xMin = oArc.x
            m_yMin = oArc.y
            m_zMin = oArc.z
            m_xMax = oArc.x
            m_yMax = oArc.y
            m_zMax = oArc.z
        End If
        ' Boxes the whole circle of radius R around the centre on all three axes, whatever part of
        ' that circle the arc covers.
        If m_xMin > oArc.x - oArc.R Then m_xMin = oArc.x - oArc.R
        If m_yMin > oArc.y - oArc.R Then m_yMin = oArc.y - oArc.R
        If m_zMin > oArc.z - oArc.R Then m_zMin = oArc.z - oArc.R
        If m_xMax < oArc.x + oArc.R Then m_xMax = oArc.x + oArc.R
        If m_yMax < oArc.y + oArc.R Then m_yMax = oArc.y + oArc.R
        If m_zMax < oArc.z + oArc.R Then m_zMax = oArc.z + oArc.R
        InsertArc = True
    End Function

    Public Function InsertRegularPolygon(ByRef oRegularPolygon As cRegularPolygon) As Boolean
        If oRegularPolygon Is Nothing Then Exit Function
        m_Drawing = m_Drawing & oRegularPolygon.DxfRegularPolygon
        m_count = m_count + 1
        If m_count = 1 Then
            m_xMin = oRegularPolygon.x
            m_yMin = oRegularPolygon.y
            m_zMin = oRegularPolygon.z
            m_xMax = oRegularPolygon.x
            m_yMax = oRegularPolygon.y
            m_zMax = oRegularPolygon.z
        End If
        ' Only x and y widen, by R, giving a square of side 2R around the centre: centre (0,0)
        ' with R = 5 spans -5..5. The z bounds change only on a first insert, where they are set
        ' to the centre z.
        If m_xMin > oRegularPolygon.x - oRegularPolygon.R Then m_xMin = oRegularPolygon.x - oRegularPolygon.R
        If m_yMin > oRegularPolygon.y - oRegularPolygon.R Then m_yMin = oRegularPolygon.y - oRegularPolygon.R
        If m_xMax < oRegularPolygon.x + oRegularPolygon.R Then m_xMax = oRegularPolygon.x + oRegularPolygon.R
        If m_yMax < oRegularPolygon.y + oRegularPolygon.R Then m_yMax = oRegularPolygon.y + oRegularPolygon.R
        InsertRegularPolygon = True
    End Function

    Public Function InsertEllipse(ByRef oEllipse As cEllipse) As Boolean
        If oEllipse Is Nothing Then Exit Function
        m_Drawing = m_Drawing & oEllipse.DxfEllipse
        m_count = m_count + 1
        If m_count = 1 Then
            m_xMin = oEllipse.x
            m_yMin = oEllipse.y
            m_zMin = oEllipse.z
            m_xMax = oEllipse.x
            m_yMax = oEllipse.y
            m_zMax = oEllipse.z
        End If
        ' aR widens x and bR widens y: centre (10,10) with aR = 4 and bR = 2 gives x 6..14 and y
        ' 8..12. The z bounds change only when seeding.
        If m_xMin > oEllipse.x - oEllipse.aR Then m_xMin = oEllipse.x - oEllipse.aR
        If m_yMin > oEllipse.y - oEllipse.bR Then m_yMin = oEllipse.y - oEllipse.bR
        If m_xMax < oEllipse.x + oEllipse.aR Then m_xMax = oEllipse.x + oEllipse.aR
        If m_yMax < oEllipse.y + oEllipse.bR Then m_yMax = oEllipse.y + oEllipse.bR
        InsertEllipse = True
    End Function

    Public Function InsertSolid(ByRef oSolid As cSolid) As Boolean
        If oSolid Is Nothing Then Exit Function
        m_Drawing = m_Drawing & oSolid.DxfSolid

        m_count = m_count + 1
        ' Seeds from corners 1 and 2, and all four corners are then checked, so corners 3 and 4
        ' can widen the box even on a first insert.
        If m_count = 1 Then
            m_xMin = oSolid.x1
            m_yMin = oSolid.y1
            m_zMin = oSolid.z1
            m_xMax = oSolid.x2
            m_yMax = oSolid.y2
            m_zMax = oSolid.z2
        End If
        If m_xMin > oSolid.x1 Then m_xMin = oSolid.x1
        If m_xMin > oSolid.x2 Then m_xMin = oSolid.x2
        If m_yMin > oSolid.y1 Then m_yMin = oSolid.y1
        If m_yMin > oSolid.y2 Then m_yMin = oSolid.y2
        If m_zMin > oSolid.z1 Then m_zMin = oSolid.z1
        If m_zMin > oSolid.z2 Then m_zMin = oSolid.z2
        If m_xMax < oSolid.x1 Then m_xMax = oSolid.x1
        If m_xMax < oSolid.x2 Then m_xMax = oSolid.x2
        If m_yMax < oSolid.y1 Then m_yMax = oSolid.y1
        If m_yMax < oSolid.y2 Then m_yMax = oSolid.y2
        If m_zMax < oSolid.z1 Then m_zMax = oSolid.z1
        If m_zMax < oSolid.z2 Then m_zMax = oSolid.z2

        If m_xMin > oSolid.x3 Then m_xMin = oSolid.x3
        If m_xMin > oSolid.x4 Then m_xMin = oSolid.x4
        If m_yMin > oSolid.y3 Then m_yMin = oSolid.y3
        If m_yMin > oSolid.y4 Then m_yMin = oSolid.y4
        If m_zMin > oSolid.z3 Then m_zMin = oSolid.z3
        If m_zMin > oSolid.z4 Then m_zMin = oSolid.z4
        If m_xMax < oSolid.x3 Then m_xMax = oSolid.x3
        If m_xMax < oSolid.x4 Then m_xMax = oSolid.x4
        If m_yMax < oSolid.y3 Then m_yMax = oSolid.y3
        If m_yMax < oSolid.y4 Then m_yMax = oSolid.y4
        If m_zMax < oSolid.z3 Then m_zMax = oSolid.z3
        If m_zMax < oSolid.z4 Then m_zMax = oSolid.z4

        InsertSolid = True
    End Function

    Public Function InsertRectangle(ByRef oRectangle As cRectangle) As Boolean
        If oRectangle Is Nothing Then Exit Function
        m_Drawing = m_Drawing & oRectangle.DxfRectangle
        m_count = m_count + 1
        If m_count = 1 Then
            m_xMin = oRectangle.x
            m_yMin = oRectangle.y
            m_zMin = oRectangle.z
            m_xMax = oRectangle.x
            m_yMax = oRectangle.y
            m_zMax = oRectangle.z
        End If
        ' The box spans a full Width and Height on each side of (x, y): x = 10 with Width = 4
        ' gives 6..14. The z bounds are set only when seeding.
        If m_xMin > oRectangle.x - oRectangle.Width Then m_xMin = oRectangle.x - oRectangle.Width
        If m_yMin > oRectangle.y - oRectangle.Height Then m_yMin = oRectangle.y - oRectangle.Height
        If m_xMax < oRectangle.x + oRectangle.Width Then m_xMax = oRectangle.x + oRectangle.Width
        If m_yMax < oRectangle.y + oRectangle.Height Then m_yMax = oRectangle.y + oRectangle.Height
        InsertRectangle = True
    End Function

    Public Function InsertLinearHatch(ByRef oLinearHatch As cLinearHatch) As Boolean
        If oLinearHatch Is Nothing Then Exit Function
        m_Drawing = m_Drawing & oLinearHatch.DxfHatch
        ' The count grows by the number of objects the hatch reports. The seeding below runs
        ' when the hatch is the first thing inserted.
        m_count = m_count + oLinearHatch.HatchObjects
        ' If HatchObjects is 0 on an empty drawing, m_count stays 0, so the next insert seeds
        ' again and overwrites these extents.
        If m_count = oLinearHatch.HatchObjects Then
            m_xMin = oLinearHatch.xMin
            m_yMin = oLinearHatch.yMin
            m_zMin = oLinearHatch.zMin
            m_xMax = oLinearHatch.xMax
            m_yMax = oLinearHatch.yMax
            m_zMax = oLinearHatch.zMax
        End If
        If m_xMin > oLinearHatch.xMin Then m_xMin = oLinearHatch.xMin
        If m_xMin > oLinearHatch.xMax Then m_xMin = oLinearHatch.xMax
        If m_yMin > oLinearHatch.yMin Then m_yMin = oLinearHatch.yMin
        If m_yMin > oLinearHatch.yMax Then m_yMin = oLinearHatch.yMax
        If m_zMin > oLinearHatch.zMin Then m_zMin = oLinearHatch.zMin
        If m_zMin > oLinearHatch.zMax Then m_zMin = oLinearHatch.zMax
        If m_xMax < oLinearHatch.xMin Then m_xMax = oLinearHatch.xMin
        If m_xMax < oLinearHatch.xMax Then m_xMax = oLinearHatch.xMax
        If m_yMax < oLinearHatch.yMin Then m_yMax = oLinearHatch.yMin
        If m_yMax < oLinearHatch.yMax Then m_yMax = oLinearHatch.yMax
        If m_zMax < oLinearHatch.zMin Then m_zMax = oLinearHatch.zMin
        If m_zMax < oLinearHatch.zMax Then m_zMax = oLinearHatch.zMax
        InsertLinearHatch = True
    End Function

    Public Function InsertLinearDimension(ByRef oLinearDimension As cLinearDimension) As Boolean
        If oLinearDimension Is Nothing Then Exit Function
        m_Drawing = m_Drawing & oLinearDimension.DxfLinearDimension
        ' The count grows by the dimension's object count; the seeding below runs when the
        ' dimension is the first thing inserted.
        m_count = m_count + oLinearDimension.DimensionObjects
        ' A DimensionObjects of 0 leaves m_count unchanged: on an empty drawing, the next insert
        ' then seeds over these extents.
        If m_count = oLinearDimension.DimensionObjects Then
            m_xMin = oLinearDimension.xMin
            m_yMin = oLinearDimension.yMin
            m_zMin = oLinearDimension.zMin
            m_xMax = oLinearDimension.xMax
            m_yMax = oLinearDimension.yMax
            m_zMax = oLinearDimension.zMax
        End If
        If m_xMin > oLinearDimension.xMin Then m_xMin = oLinearDimension.xMin
        If m_xMin > oLinearDimension.xMax Then m_xMin = oLinearDimension.xMax
        If m_yMin > oLinearDimension.yMin Then m_yMin = oLinearDimension.yMin
        If m_yMin > oLinearDimension.yMax Then m_yMin = oLinearDimension.yMax
        If m_zMin > oLinearDimension.zMin Then m_zMin = oLinearDimension.zMin
        If m_zMin > oLinearDimension.zMax Then m_zMin = oLinearDimension.zMax
        If m_xMax < oLinearDimension.xMin Then m_xMax = oLinearDimension.xMin
        If m_xMax < oLinearDimension.xMax Then m_xMax = oLinearDimension.xMax
        If m_yMax < oLinearDimension.yMin Then m_yMax = oLinearDimension.yMin
        If m_yMax < oLinearDimension.yMax Then m_yMax = oLinearDimension.yMax
        If m_zMax < oLinearDimension.zMin Then m_zMax = oLinearDimension.zMin
        If m_zMax < oLinearDimension.zMax Then m_zMax = oLinearDimension.zMax
        InsertLinearDimension = True
    End Function

    Public Function InsertAngularDimension(ByRef oAngularDimension As cAngularDimension) As Boolean
        If oAngularDimension Is Nothing Then Exit Function
        m_Drawing = m_Drawing & oAngularDimension.DxfAngularDimension
        ' The count grows by the dimension's object count; the seeding below runs when the
        ' dimension is the first thing inserted.
        m_count = m_count + oAngularDimension.DimensionObjects
        ' As with linear dimensions, a count of 0 on an empty drawing leaves m_count at 0, so the
        ' next insert seeds over these extents.
        If m_count = oAngularDimension.DimensionObjects Then
            m_xMin = oAngularDimension.xMin
            m_yMin = oAngularDimension.yMin
            m_zMin = oAngularDimension.zMin
            m_xMax = oAngularDimension.xMax
            m_yMax = oAngularDimension.yMax
            m_zMax = oAngularDimension.zMax
        End If
        If m_xMin > oAngularDimension.xMin Then m_xMin = oAngularDimension.xMin
        If m_xMin > oAngularDimension.xMax Then m_xMin = oAngularDimension.xMax
        If m_yMin > oAngularDimension.yMin Then m_yMin = oAngularDimension.yMin
        If m_yMin > oAngularDimension.yMax Then m_yMin = oAngularDimension.yMax
        If m_zMin > oAngularDimension.zMin Then m_zMin = oAngularDimension.zMin
        If m_zMin > oAngularDimension.zMax Then m_zMin = oAngularDimension.zMax
        If m_xMax < oAngularDimension.xMin Then m_xMax = oAngularDimension.xMin
        If m_xMax < oAngularDimension.xMax Then m_xMax = oAngularDimension.xMax
        If m_yMax < oAngularDimension.yMin Then m_yMax = oAngularDimension.yMin
        If m_yMax < oAngularDimension.yMax Then m_yMax = oAngularDimension.yMax
        If m_zMax < oAngularDimension.zMin Then m_zMax = oAngularDimension.zMin
        If m_zMax < oAngularDimension.zMax Then m_zMax = oAngularDimension.zMax
        InsertAngularDimension = True
    End Function

    ''' <summary>
    ''' Reading the text does not clear it, so a drawing can be written again later with newer
    ''' inserts appended.
    ''' </summary>
    Friend ReadOnly Property DxfDrawing() As String
        Get
            DxfDrawing = m_Drawing
        End Get
    End Property

End Class
