' Converts a DXF drawing into an SVG file, and hands SVG-to-DXF conversion to a separate importer.
' ConvertDXF2SVG reads the DXF text as pairs of group code and value. It collects each entity's
' points and attributes, and WriteObj stores each finished record in memDXF, or in memBLK when it
' lies inside a BLOCK definition; layer colours and block base points go to Layers and Blocks.
' Extents come from the header's $EXTMIN and $EXTMAX or, failing that, from CalcBorders, widened
' by the indent factors. ExportToSVG then opens the SVG writer with those extents, and
' WriteElements draws the stored records through a 2D matrix, recursing into memBLK for each
' INSERT while InsertPath stops a block from expanding itself. UnLock, My_SN and the shared
' fDemoMode flag decide whether a demo notice is drawn.
Imports System.IO
Imports System.Math
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility
''' <summary>
''' Registers the class for COM under this ProgId, so COM clients can create it by that name.
''' </summary>
<ProgId("cDXF2SVG_NET.cDXF2SVG")> _
Public Class cDXF2SVG

    ''' <summary>
    ''' One point as read from group codes 10-19, 20-29 and 30-39; drawing and extents read only x
    ''' and y.
    ''' </summary>
    Private Structure Coord
        Dim x As Double
        Dim y As Double
        Dim z As Double
    End Structure

    ''' <summary>
    ''' One parsed entity, kept whole so it can be drawn later or replayed once for each INSERT of
    ''' its block. Fields are shared between types: TextHeight holds group 40, which is also the
    ''' CIRCLE and ARC radius, Angle and EndAngle hold groups 50 and 51, and Vert runs from 0 to
    ''' VertexCount.
    ''' </summary>
    Private Structure DXFElem
        ''' <summary>
        ''' Types 25 and 26 occur only while the header extents are read, and no record of theirs is
        ''' drawn.
        ''' </summary>
        Dim Tipo As Short           ' 1 - LINE 2 - SOLID 3 - POLYLINE 4 - TEXT 5 - CIRCLE 6 - ARC 7 - INSERT 8 - BLOCK 9 - LAYER
        Dim flag As Short           ' per 1 = poligono chiuzo 66=1
        Dim Layer As String         ' nome layer
        Dim Vert() As Coord         ' vertici ed altro
        Dim VertexCount As Short    ' numero di vertici - 1
        Dim Color As Short          ' neri di acad
        Dim Text As String          ' per testo
        Dim Angle As Double         ' per testi e arc BLOCK
        Dim ScaleX As Double         ' per testi e arc BLOCK
        Dim ScaleY As Double         ' per testi e arc BLOCK
        Dim TextHeight As Double    ' per testi -- barometro se BLOCK
        ''' <summary>
        ''' Name of the BLOCK definition that holds the entity, empty for the main drawing; WriteObj
        ''' chooses memDXF or memBLK by it, and the drawing code filters memBLK by it.
        ''' </summary>
        Dim Block As String
        ''' <summary>
        ''' For INSERT and DIMENSION records, the name of the block to insert, taken from group 2.
        ''' </summary>
        Dim TextAttrib As String
        Dim EndAngle As Double
        ''' <summary>
        ''' Start and end widths from the POLYLINE header, groups 40 and 41.
        ''' </summary>
        Dim pStartW As Double
        Dim pEndW As Double
    End Structure
    ''' <summary>
    ''' A BLOCK definition's name and base point, from groups 10 and 20 of its header; the scaling
    ''' and rotation of an INSERT pivot on this point.
    ''' </summary>
    Private Structure rkBlock
        Dim Onoma As String
        Dim x As Double
        Dim y As Double
    End Structure
    ''' <summary>
    ''' Layer table entry. Color holds the colour index read in the LAYER record, whatever the field
    ''' comment says, and GetLayerColor hands it back for records whose colour is 256.
    ''' </summary>
    Private Structure rkLayer
        Dim Onoma As String
        Dim Visible As Boolean
        Dim Color As Integer            ' colore RGB
    End Structure

    ''' <summary>
    ''' Both arrays are filled from index 1 by WriteObj and index 0 stays empty, so the drawing
    ''' loops start at 1 and UBound equals the matching count.
    ''' </summary>
    Private memDXF() As DXFElem ' array di appoggio delle entit
    Private memBLK() As DXFElem ' array di appoggio DEI BLOCK
    Private DXFCount As Integer    ' indice con massimo valore del memDXF
    Private BLKCount As Integer    ' indice con massimo valore del memBLK
    ''' <summary>
    ''' Layers and Blocks are also 1-based, with nLayers and nBlocks as their last used index.
    ''' </summary>
    Private Layers() As rkLayer
    Private nLayers As Integer
    Private Blocks() As rkBlock
    Private nBlocks As Integer
    ''' <summary>
    ''' True once the drawing extents are known, either from the header or from CalcBorders.
    ''' </summary>
    Private fLim As Boolean                               ' disegnati
    ''' <summary>
    ''' Extents in drawing units; ExportToSVG hands them to OpenSVG as the area to show.
    ''' </summary>
    Private Maxx As Double
    Private Maxy As Double
    Private Minx As Double
    Private Miny As Double
    Private oMath As New cAvMath
    Private oSVG As New SvgWriter
    ''' <summary>
    ''' Names of the blocks being expanded along the current nesting chain. An INSERT whose block
    ''' name is already on it is skipped, so a block that inserts itself, directly or through other
    ''' blocks, is not expanded again.
    ''' </summary>
    Private InsertPath As New List(Of String)     ' BLOCK in corso di espansione
    ''' <summary>
    ''' Copied to the SVG writer at each export.
    ''' </summary>
    Private m_OriginTopLeft As Boolean
    ''' <summary>
    ''' Fraction of the drawing's width and height added on each side when CalcBorders computes the
    ''' extents; the constructor sets 0.2.
    ''' </summary>
    Private m_IndentXFactor As Double
    Private m_IndentYFactor As Double

    ''' <summary>
    ''' Serial accepted by UnLock; each export and each ConvertSVG2DXF check it again.
    ''' </summary>
    Private My_SN As String
    ''' <summary>
    ''' Stores the serial only when IsValidSN accepts it, and sets the shared fDemoMode flag to the
    ''' opposite result. A rejected serial leaves an earlier accepted My_SN in place but still turns
    ''' fDemoMode on.
    ''' </summary>
    Public Function UnLock(ByVal sSN As String) As Boolean
        Dim fRetVal As Boolean
        fRetVal = IsValidSN(sSN)
        If fRetVal Then My_SN = sSN
        fDemoMode = Not fRetVal
        Return fRetVal
    End Function
    ''' <summary>
    ''' Read by ExportToSVG and handed to the writer before the file is opened, so a change affects
    ''' only later exports.
    ''' </summary>
    Public Property OriginTopLeft() As Boolean
        Get
            Return m_OriginTopLeft
        End Get
        Set(ByVal Value As Boolean)
            m_OriginTopLeft = Value
        End Set
    End Property
    ''' <summary>
    ''' Used only when the DXF header gives no extents. Example: computed Minx 0 and Maxx 100 with
    ''' factor 0.2 give dx = 20, so the x range becomes -20 to 120.
    ''' </summary>
    Public Property IndentXFactor() As Double
        Get
            Return m_IndentXFactor
        End Get
        Set(ByVal Value As Double)
            m_IndentXFactor = Value
        End Set
    End Property
    ''' <summary>
    ''' Same margin rule for y, applied to Maxy - Miny.
    ''' </summary>
    Public Property IndentYFactor() As Double
        Get
            Return m_IndentYFactor
        End Get
        Set(ByVal Value As Double)
            m_IndentYFactor = Value
        End Set
    End Property
    ''' <summary>
    ''' Draws every record of Elem or, when sBlockName is set, only those whose Block equals it.
    ''' Each point goes through Transform2xy with mMat2D. An INSERT builds a combined matrix, calls
    ''' this method again on memBLK and then restores mMat2D, so the caller's matrix holds the same
    ''' values on return. With On Error Resume Next, a failing statement is skipped and the loop
    ''' carries on.
    ''' </summary>
    Private Sub WriteElements(ByRef Elem() As DXFElem, ByRef mMat2D(,) As Double, Optional ByRef sBlockName As String = "", Optional ByRef BlockColor As Short = -1)
        ' crea una pline per oggetto ( no spessore )
        On Error Resume Next
        Dim i As Integer
        Dim j As Integer
        Dim px() As Double
        Dim py() As Double
        Dim nPt As Integer
        Dim Color As Integer
        Dim Tipo As Short
        Dim x As Double
        Dim y As Double
        Dim r As Double
        Dim x1 As Double
        Dim s As String
        Dim y1 As Double
        Dim mRot2d(,) As Double
        Dim nDone As Short
        Dim mMoveTMP(,) As Double
        Dim w As Double
        Dim xlin As Double
        Dim ylin As Double
        Dim oldx As Double
        Dim oldy As Double
        Dim oldmatrix(,) As Double
        Dim scx As Double
        Dim scy As Double
        Dim BlockOK As Boolean


        ' Starts at 1 because WriteObj leaves index 0 empty.
        For i = 1 To UBound(Elem)
            w = 0
            ' disegno il layer voluto se specificato
            Color = AcadRGBColor(Elem(i).Color)
            Tipo = Elem(i).Tipo
            ' A non-empty name means this call expands one block, and memBLK holds the members of
            ' every block together.
            If (Len(sBlockName)) Then
                ' vuol dire che sto disegnando un BLOCK
                If Elem(i).Block <> sBlockName Then
                    ' se non e' lo stesso block NON disegno l'entita'
                    ' prendo il successivo
                    GoTo nextElem
                End If
                ' For names starting with '*', the members take the inserting record's colour when
                ' BlockColor is given; -1, the default, means no colour was passed.
                If Mid(sBlockName, 1, 1) = "*" Then
                    BlockOK = True
                Else
                    BlockOK = False
                End If
                If BlockOK And BlockColor <> -1 Then
                    ' prendo il colore dell'BLOCK che e' settato a ByBlock
                    Color = AcadRGBColor(BlockColor)
                End If
            End If

            ' LINE: the endpoints are Vert(0) and Vert(1), each mapped through mMat2D before
            ' AddLine.
            If Tipo = 1 Then
                ' linee
                x = Elem(i).Vert(0).x
                y = Elem(i).Vert(0).y
                x1 = Elem(i).Vert(1).x
                y1 = Elem(i).Vert(1).y
                oMath.Transform2xy(x, y, mMat2D)
                oMath.Transform2xy(x1, y1, mMat2D)
                oSVG.AddLine(x, y, x1, y1, Color, 0, "", "")
            ElseIf Tipo = 2 Then
                ' faccia *****
                nPt = Elem(i).VertexCount
                ReDim px(nPt + 1)
                ReDim py(nPt + 1)
                For j = 0 To nPt
                    x = Elem(i).Vert(j).x
                    y = Elem(i).Vert(j).y
                    oMath.Transform2xy(x, y, mMat2D)
                    px(j + 1) = x
                    py(j + 1) = y
                Next
                ' per AutoCad 2000 quando esporta le facce mi da solo 3 punti
                ' In questo caso, non chiudo il poligono ?????????
                If Elem(i).flag And 1 Then
                    ' sono due poligoni collegati insieme
                    ' e' un poligono chiuso
                    ReDim Preserve px(nPt + 2)
                    ReDim Preserve py(nPt + 2)
                    px(nPt + 2) = px(1)
                    py(nPt + 2) = py(1)
                End If
                ' per orientare nella direzione giusta
                Swap(px(3), px(4))
                Swap(py(3), py(4))
                oSVG.AddPolygon(px, py, Color, Color, 0, "", "")
            ElseIf Tipo = 3 Then
                ' The stroke width is the mean of the start and end widths only when both are
                ' non-zero. Example: 2 and 4 give 3, while 2 and 0 give 0.
                If Elem(i).pStartW <> 0 And Elem(i).pEndW <> 0 Then
                    w = (Elem(i).pStartW + Elem(i).pEndW) / 2
                Else
                    w = 0
                End If
                ' The same 1-based copy as for SOLID; the vertices of a POLYLINE or the points of
                ' a SPLINE reach AddPolyLine in the order they were read.
                nPt = Elem(i).VertexCount
                ReDim px(nPt + 1)
                ReDim py(nPt + 1)
                For j = 0 To nPt
                    x = Elem(i).Vert(j).x
                    y = Elem(i).Vert(j).y
                    oMath.Transform2xy(x, y, mMat2D)
                    px(j + 1) = x
                    py(j + 1) = y
                Next
                ' per AutoCad 2000 quando esporta le facce mi da solo 3 punti
                ' In questo caso, non chiudo il poligono ?????????
                If Elem(i).flag And 1 Then
                    ' sono due poligoni collegati insieme
                    ReDim Preserve px(nPt + 2)
                    ReDim Preserve py(nPt + 2)
                    px(nPt + 2) = px(1)
                    py(nPt + 2) = py(1)
                End If
                oSVG.AddPolyLine(px, py, Color, w, "", "")
            ElseIf Tipo = 4 Then
                ' testo
                x = Elem(i).Vert(0).x
                y = Elem(i).Vert(0).y
                oMath.Transform2xy(x, y, mMat2D)
                r = Elem(i).TextHeight
                r = oMath.TransformR(r, mMat2D)
                ' AcadText replaces the percent codes before output.
                s = Elem(i).Text
                s = AcadText(s)
                oSVG.AddText(s, x, y, r, oMath.TransformAngle(Elem(i).Angle, mMat2D), Color, 0, "", "")
            ElseIf Tipo = 5 Then
                ' CIRCLE: group 40, kept in TextHeight, is the radius, and TransformR adapts it to
                ' the matrix.
                x = Elem(i).Vert(0).x
                y = Elem(i).Vert(0).y
                oMath.Transform2xy(x, y, mMat2D)
                r = Elem(i).TextHeight
                r = oMath.TransformR(r, mMat2D)
                oSVG.AddCircle(x, y, r, -1, Color, 0, "", "")
            ElseIf Tipo = 6 Then
                ' ARC: Angle and EndAngle hold the start and end angles from groups 50 and 51,
                ' each passed through TransformAngle.
                x = Elem(i).Vert(0).x
                y = Elem(i).Vert(0).y
                oMath.Transform2xy(x, y, mMat2D)
                r = Elem(i).TextHeight
                r = oMath.TransformR(r, mMat2D)
                Dim StartAngle As Double = oMath.TransformAngle(Elem(i).Angle, mMat2D)
                Dim EndAngle As Double = oMath.TransformAngle(Elem(i).EndAngle, mMat2D)
                ' A matrix that mirrors turns the counterclockwise arc clockwise: swap its ends.
                If mMat2D(1, 1) * mMat2D(2, 2) - mMat2D(1, 2) * mMat2D(2, 1) < 0 Then Swap(StartAngle, EndAngle)
                oSVG.AddArc(x, y, r, StartAngle, EndAngle, Color, 0, "", "")
            ElseIf Tipo = 7 Then
                ' esegue il BLOCK
                If Len(Elem(i).TextAttrib) <> 0 AndAlso Not InsertPath.Contains(Elem(i).TextAttrib) Then
                    s = Elem(i).TextAttrib
                    ' se il nome del blocco inizia con * e' un blocco senza origine
                    ' e non eseguo quindi lo spostamento all'origine
                    If Mid(s, 1, 1) = "*" Then
                        BlockOK = True
                    Else
                        BlockOK = False
                    End If

                    ' ricavo lo zoom
                    ' mTraslazione trasla dal punti di inserimento
                    ' mRot2d ruota con asse su punto 098
                    ' mScale scala col punto di 098
                    ' mMirror mirror con fulcro al punto 098 inverte X 
                    ' l'origine va trasformato nel punto voluto

                    ' di rotazione e di scaling
                    ' il punto di inserimento 0,0 va trasformato nel punto voluto
                    If Elem(i).VertexCount = 0 Then
                        x = Elem(i).Vert(0).x
                        y = Elem(i).Vert(0).y
                    Else
                        x = Elem(i).Vert(2).x
                        y = Elem(i).Vert(2).y
                    End If
                    ' The steps are composed in this order: scale about the block base point,
                    ' then rotation about it, then the move from the base point to the insertion
                    ' point, and finally the combination with the current matrix. Changing the
                    ' order changes where the block contents land.
                    nDone = 0
                    ' va applicato alla trasf corrente
                    oldmatrix = VB6.CopyArray(mMat2D)
                    xlin = x
                    ylin = y
                    r = Elem(i).Angle
                    scx = Elem(i).ScaleX
                    scy = Elem(i).ScaleY
                    ' A scale of 0 means none was read and counts as 1. Example: ScaleX 2 and
                    ' ScaleY 0 as stored by WriteObj become 2 and 1 here.
                    If scx = 0 Then
                        scx = 1
                    End If
                    If scy = 0 Then
                        scy = 1
                    End If
                    ' Fills oldx and oldy with the block's base point; when the name is not
                    ' registered they keep the values they already had in this call, 0 at first.
                    GetBlockInsertionPoint(s, oldx, oldy)
                    ' mMoveTMP starts as the identity and collects the steps: each one is built in
                    ' mRot2d, combined by MATmul and followed by MATputRes, with nDone passed
                    ' along. A step is left out when it would be neutral: scale 1, angle 0, or an
                    ' insertion point equal to the base point.
                    ReDim mMoveTMP(3, 3)
                    Call oMath.MATidn(mMoveTMP)
                    If scx <> 1 Or scy <> 1 Then
                        ReDim mRot2d(3, 3)
                        oMath.Scale2dMat(scx, scy, oldx, oldy, nDone, mRot2d)
                        oMath.MATmul(mMoveTMP, mRot2d, nDone)
                        ' aggiunge alla trasf solo se MD <> MS
                        oMath.MATputRes(mMoveTMP, nDone)
                    End If
                    If r <> 0 And Not BlockOK Then
                        ' ruota il DXF intorno all'inserimento del BLOCK
                        ReDim mRot2d(3, 3)
                        oMath.Rot2dMat(r, oldx, oldy, nDone, mRot2d)
                        oMath.MATmul(mMoveTMP, mRot2d, nDone)
                        ' aggiunge alla trasf solo se MD <> MS
                        oMath.MATputRes(mMoveTMP, nDone)
                    End If
                    ' The move carries the base point to the insertion point. Example: base (5, 5)
                    ' inserted at (15, 10) moves by (10, 5).
                    If xlin <> oldx Or ylin <> oldy Then
                        ReDim mRot2d(3, 3)
                        oMath.Move2dMat(xlin - oldx, ylin - oldy, nDone, mRot2d)
                        oMath.MATmul(mMoveTMP, mRot2d, nDone)
                        ' aggiunge alla trasf solo se MD <> MS
                        oMath.MATputRes(mMoveTMP, nDone)
                    End If
                    ' Combined last with the current matrix, so a nested INSERT's steps act inside
                    ' the transformation of every enclosing INSERT.
                    oMath.MATmul(mMoveTMP, mMat2D, nDone)
                    oMath.MATputRes(mMat2D, nDone)
                    ' Pushed before the nested call and popped after it, so InsertPath always
                    ' lists the chain of blocks being expanded.
                    InsertPath.Add(s)
                    ' Recurses into memBLK with this block's name so only its members are drawn,
                    ' passing the INSERT's colour index for '*' blocks.
                    Call WriteElements(memBLK, mMat2D, s, Elem(i).Color)
                    InsertPath.RemoveAt(InsertPath.Count - 1)
                    ' ripristina la trasf
                    mMat2D = VB6.CopyArray(oldmatrix)
                End If
            End If
nextElem:
        Next

        ' Runs at the end of every call, nested block expansions included, and draws the notice at
        ' the origin with height 2 in the colour last resolved in the loop.
        If fDemoMode Then
            s = "DEMO MODE"
            oSVG.AddText(s, 0, 0, 2, 0, Color, 0, "", "")
        End If

    End Sub

    ''' <summary>
    ''' Grows Maxx, Minx, Maxy and Miny to cover the records, with the same block filter, matrix
    ''' steps and INSERT recursion as WriteElements. It only widens the bounds, so the caller seeds
    ''' them first, as ConvertDXF2SVG does with plus and minus BigAmount. There is no error handler
    ''' here, so errors reach the caller's handler.
    ''' </summary>
    Private Sub CalcBorders(ByRef Elem() As DXFElem, ByRef mMat2D(,) As Double, Optional ByRef sBlockName As String = "")
        ' calcola gli estremi del disegno
        Dim i As Integer
        Dim j As Integer
        Dim px() As Double
        Dim py() As Double
        Dim nPt As Integer
        Dim Tipo As Short
        Dim x As Double
        Dim y As Double
        Dim r As Double
        Dim x1 As Double
        Dim s As String
        Dim y1 As Double
        Dim mRot2d(,) As Double
        Dim nDone As Short
        Dim mMoveTMP(,) As Double
        Dim xlin As Double
        Dim ylin As Double
        Dim oldx As Double
        Dim oldy As Double
        Dim oldmatrix(,) As Double
        Dim scx As Double
        Dim scy As Double
        Dim feff As Short
        Dim BlockOK As Boolean


        For i = 1 To UBound(Elem)
            feff = 0
            Tipo = Elem(i).Tipo
            If (Len(sBlockName)) Then
                ' vuol dire che sto disegnando un BLOCK
                If Elem(i).Block <> sBlockName Then
                    ' se non e' lo stesso block NON disegno l'entita'
                    ' prendo il successivo
                    GoTo nextElem
                End If
                If Mid(sBlockName, 1, 1) = "*" Then
                    BlockOK = True
                Else
                    BlockOK = False
                End If
            End If
            ' LINE: both mapped endpoints widen the bounds.
            If Tipo = 1 Then
                ' linee
                x = Elem(i).Vert(0).x
                y = Elem(i).Vert(0).y
                x1 = Elem(i).Vert(1).x
                y1 = Elem(i).Vert(1).y
                oMath.Transform2xy(x, y, mMat2D)
                oMath.Transform2xy(x1, y1, mMat2D)
                oMath.FindMaxMinXY(x, y, Maxx, Minx, Maxy, Miny)
                oMath.FindMaxMinXY(x1, y1, Maxx, Minx, Maxy, Miny)
            ElseIf Tipo = 2 Then
                ' faccia *****
                ' il numero di vertici nei SOLID e' fisso a 4
                nPt = Elem(i).VertexCount
                ReDim px(nPt + 1)
                ReDim py(nPt + 1)
                For j = 0 To nPt
                    x = Elem(i).Vert(j).x
                    y = Elem(i).Vert(j).y
                    oMath.Transform2xy(x, y, mMat2D)
                    px(j + 1) = x
                    py(j + 1) = y
                    oMath.FindMaxMinXY(x, y, Maxx, Minx, Maxy, Miny)
                Next
                ' per AutoCad 2000 quando esporta le facce mi da solo 3 punti
                ' In questo caso, non chiudo il poligono ?????????
                If Elem(i).flag And 1 Then
                    ' sono due poligoni collegati insieme
                    ReDim Preserve px(nPt + 2)
                    ReDim Preserve py(nPt + 2)
                    px(nPt + 2) = px(1)
                    py(nPt + 2) = py(1)
                End If
            ElseIf Tipo = 3 Then
                ' faccia *****
                nPt = Elem(i).VertexCount
                ReDim px(nPt + 1)
                ReDim py(nPt + 1)
                For j = 0 To nPt
                    x = Elem(i).Vert(j).x
                    y = Elem(i).Vert(j).y
                    oMath.Transform2xy(x, y, mMat2D)
                    px(j + 1) = x
                    py(j + 1) = y
                    oMath.FindMaxMinXY(x, y, Maxx, Minx, Maxy, Miny)
                Next
                ' per AutoCad 2000 quando esporta le facce mi da solo 3 punti
                ' In questo caso, non chiudo il poligono ?????????
                If Elem(i).flag And 1 Then
                    ' sono due poligoni collegati insieme
                    ReDim Preserve px(nPt + 2)
                    ReDim Preserve py(nPt + 2)
                    px(nPt + 2) = px(1)
                    py(nPt + 2) = py(1)
                End If
            ElseIf Tipo = 4 Then
                ' disegna o calcola il max-min dei BLOCKS
                ' testo
                x = Elem(i).Vert(0).x
                y = Elem(i).Vert(0).y
                oMath.Transform2xy(x, y, mMat2D)
                r = Elem(i).TextHeight
                r = oMath.TransformR(r, mMat2D)
                s = Elem(i).Text
                s = AcadText(s)
                oMath.FindMaxMinXY(x, y, Maxx, Minx, Maxy, Miny)
                oMath.FindMaxMinXY(x + Len(s) * r, y + r, Maxx, Minx, Maxy, Miny)
            ElseIf Tipo = 5 Then
                ' The square around the full circle is used. Example: centre (0, 0) with radius 3
                ' adds (3, 3) and (-3, -3).
                x = Elem(i).Vert(0).x
                y = Elem(i).Vert(0).y
                oMath.Transform2xy(x, y, mMat2D)
                r = Elem(i).TextHeight
                r = oMath.TransformR(r, mMat2D)
                oMath.FindMaxMinXY(x + r, y + r, Maxx, Minx, Maxy, Miny)
                oMath.FindMaxMinXY(x - r, y - r, Maxx, Minx, Maxy, Miny)
            ElseIf Tipo = 6 Then
                ' An ARC is boxed like a full circle, so its bounds cover the whole circle even
                ' when the arc is short.
                x = Elem(i).Vert(0).x
                y = Elem(i).Vert(0).y
                oMath.Transform2xy(x, y, mMat2D)
                r = Elem(i).TextHeight
                r = oMath.TransformR(r, mMat2D)
                oMath.FindMaxMinXY(x + r, y + r, Maxx, Minx, Maxy, Miny)
                oMath.FindMaxMinXY(x - r, y - r, Maxx, Minx, Maxy, Miny)
            ElseIf Tipo = 7 Then
                ' esegue il BLOCK
                If Len(Elem(i).TextAttrib) <> 0 AndAlso Not InsertPath.Contains(Elem(i).TextAttrib) Then
                    s = Elem(i).TextAttrib
                    ' se il nome del blocco inizia con * e' un blocco senza origine
                    ' e non eseguo quindi lo spostamento all'origine
                    If Mid(s, 1, 1) = "*" Then
                        BlockOK = True
                    Else
                        BlockOK = False
                    End If

                    ' ricavo lo zoom

                    ' mTraslazione trasla dal punti di inserimento
                    ' mRot2d ruota con asse su punto 098
                    ' mScale scala col punto di 098
                    ' mMirror mirror con fulcro al punto 098 inverte X 
                    ' l'origine va trasformato nel punto voluto

                    ' di rotazione e di scaling
                    ' il punto di inserimento 0,0 va trasformato nel punto voluto
                    If Elem(i).VertexCount = 0 Then
                        x = Elem(i).Vert(0).x
                        y = Elem(i).Vert(0).y
                    Else
                        x = Elem(i).Vert(2).x
                        y = Elem(i).Vert(2).y
                    End If
                    ' These matrix steps repeat those in WriteElements and have to change together
                    ' with them, or the computed extents stop fitting what is drawn.
                    nDone = 0
                    oldmatrix = VB6.CopyArray(mMat2D)
                    xlin = x
                    ylin = y
                    r = Elem(i).Angle
                    scx = Elem(i).ScaleX
                    scy = Elem(i).ScaleY
                    If scx = 0 Then
                        scx = 1
                    End If
                    If scy = 0 Then
                        scy = 1
                    End If
                    GetBlockInsertionPoint(s, oldx, oldy)
                    ReDim mMoveTMP(3, 3)
                    Call oMath.MATidn(mMoveTMP)
                    If scx <> 1 Or scy <> 1 Then
                        ReDim mRot2d(3, 3)
                        oMath.Scale2dMat(scx, scy, oldx, oldy, nDone, mRot2d)
                        oMath.MATmul(mMoveTMP, mRot2d, nDone)
                        ' aggiunge alla trasf solo se MD <> MS
                        oMath.MATputRes(mMoveTMP, nDone)
                    End If
                    If r <> 0 And Not BlockOK Then
                        ' ruota il DXF intorno all'inserimento del BLOCK
                        ReDim mRot2d(3, 3)
                        oMath.Rot2dMat(r, oldx, oldy, nDone, mRot2d)
                        oMath.MATmul(mMoveTMP, mRot2d, nDone)
                        ' aggiunge alla trasf solo se MD <> MS
                        oMath.MATputRes(mMoveTMP, nDone)
                    End If
                    If xlin <> oldx Or ylin <> oldy Then
                        ReDim mRot2d(3, 3)
                        oMath.Move2dMat(xlin - oldx, ylin - oldy, nDone, mRot2d)
                        oMath.MATmul(mMoveTMP, mRot2d, nDone)
                        ' aggiunge alla trasf solo se MD <> MS
                        oMath.MATputRes(mMoveTMP, nDone)
                    End If
                    oMath.MATmul(mMoveTMP, mMat2D, nDone)
                    oMath.MATputRes(mMat2D, nDone)
                    InsertPath.Add(s)
                    ' Try/Finally pops the name even when the nested call raises, so InsertPath
                    ' holds no stale entry when the error reaches the caller's handler.
                    Try
                        Call CalcBorders(memBLK, mMat2D, s)
                    Finally
                        InsertPath.RemoveAt(InsertPath.Count - 1)
                    End Try
                    ' ripristina la trasf
                    mMat2D = VB6.CopyArray(oldmatrix)
                End If
            End If
nextElem:
        Next

    End Sub
    ''' <summary>
    ''' Needs the extents to be set first, which ConvertDXF2SVG does. Returns False when no record
    ''' of the main drawing was stored, otherwise the result of CloseSVG.
    ''' </summary>
    Private Function ExportToSVG(ByRef sSVGFile As String, ByRef WidthCm As Double, ByRef HeightCm As Double) As Boolean
        On Error GoTo L0
        Dim ne As Integer
        ' When nothing was stored, the array is empty after Erase and UBound raises; the handler
        ' resumes at the next line with ne still 0, and the function returns False.
        ne = UBound(memDXF)
        If ne = 0 Then
            Return False
        End If
        ' Checked on every export: an invalid or empty serial shows a modal message box and turns
        ' fDemoMode on, which makes WriteElements add the demo notice.
        If Not IsValidSN(My_SN) Then
            MsgBox("DEMO MODE" & vbCrLf & "Please use the 'UnLock' Function")
            fDemoMode = True
        End If
        ' OriginTopLeft has to reach the writer before OpenSVG, which receives the page size in
        ' centimetres and the drawing extents.
        oSVG.OriginTopLeft = OriginTopLeft
        oSVG.OpenSVG(sSVGFile, WidthCm, HeightCm, Minx, Miny, Maxx, Maxy, "", "", "cm", True)

        ' The main drawing starts from the identity matrix; only INSERTs build other matrices.
        Dim mMat2D(3, 3) As Double
        Call oMath.MATidn(mMat2D)
        ' disegna solo le normali entita, un'entita' per oggetto
        Call WriteElements(memDXF, mMat2D)
        ExportToSVG = oSVG.CloseSVG
        Exit Function
' Any failing statement is skipped, and execution resumes right after it.
L0:
        Resume Next
    End Function

    ''' <summary>
    ''' Appends one finished record, growing memDXF or memBLK by one slot with ReDim Preserve:
    ''' records with an empty Block go to memDXF and all others go to memBLK. Only points 0 to iv
    ''' are copied, so Vert may be longer than the record. ScaleX and ScaleY are ByRef, so the
    ''' fallback below also changes the caller's variables, which the caller resets right
    ''' afterwards.
    ''' </summary>
    Private Sub WriteObj(ByRef Tipo As Short, ByRef iv As Short, ByRef Vert() As Coord, ByRef flag As Short, ByRef Layer As String, ByRef Col As Short, ByRef Text As String, ByRef Angle As Double, ByRef TextHeight As Double, ByRef Block As String, ByRef TextAttrib As String, ByRef Ang2 As Double, ByRef ScaleX As Double, ByRef ScaleY As Double, ByRef pStartW As Double, ByRef pEndW As Double)
        Dim index As Integer
        Dim ix As Integer
        If Len(Block) = 0 Then
            DXFCount = DXFCount + 1
            index = DXFCount
            ReDim Preserve memDXF(index)
            ReDim memDXF(index).Vert(iv)
            memDXF(index).VertexCount = iv
            memDXF(index).Tipo = Tipo
            memDXF(index).flag = flag
            memDXF(index).Layer = Layer
            memDXF(index).Text = Text
            memDXF(index).Angle = Angle
            memDXF(index).TextHeight = TextHeight
            memDXF(index).Block = Block
            memDXF(index).TextAttrib = TextAttrib
            memDXF(index).EndAngle = Ang2
            memDXF(index).Color = Col
            ' When only the Y scale was read (ScaleX 0, ScaleY 2), ScaleX takes 2 as well.
            If ScaleX = 0 And ScaleY <> 0 Then
                ScaleX = ScaleY
            End If
            If ScaleY = 0 And ScaleX <> 0 Then
                ScaleY = ScaleY
            End If
            memDXF(index).ScaleX = ScaleX
            memDXF(index).ScaleY = ScaleY

            ' Coord is a structure, so each point is copied by value and the caller can recreate
            ' Ptmp for the next record.
            For ix = 0 To iv
                memDXF(index).Vert(ix) = Vert(ix)
            Next
            memDXF(index).pStartW = pStartW
            memDXF(index).pEndW = pEndW
        Else
            BLKCount = BLKCount + 1
            index = BLKCount
            ReDim Preserve memBLK(index)
            ReDim memBLK(index).Vert(iv)
            memBLK(index).VertexCount = iv
            memBLK(index).Tipo = Tipo
            memBLK(index).flag = flag
            memBLK(index).Layer = Layer
            memBLK(index).Text = Text
            memBLK(index).Angle = Angle
            memBLK(index).TextHeight = TextHeight
            memBLK(index).Block = Block
            memBLK(index).TextAttrib = TextAttrib
            memBLK(index).EndAngle = Ang2
            memBLK(index).Color = Col
            If ScaleX = 0 And ScaleY <> 0 Then
                ScaleX = ScaleY
            End If
            If ScaleY = 0 And ScaleX <> 0 Then
                ScaleY = ScaleY
            End If
            memBLK(index).ScaleX = ScaleX
            memBLK(index).ScaleY = ScaleY

            For ix = 0 To iv
                memBLK(index).Vert(ix) = Vert(ix)
            Next
            memBLK(index).pStartW = pStartW
            memBLK(index).pEndW = pEndW
        End If
    End Sub

    ''' <summary>
    ''' Holds the last line read; Readkey overwrites it twice for each pair.
    ''' </summary>
    Private lastnum As String
    ''' <summary>
    ''' Reads one group as two lines, the code and then the value. Val turns the code line into a
    ''' number and skips leading spaces, so '  10' gives 10; a non-numeric code line gives 0, which
    ''' the parser takes as a record start.
    ''' </summary>
    Private Sub Readkey(ByRef FINP As Short, ByRef dxfgroup As Short, ByRef dxfvalue As String)
        ' legge un Blocco
        lastnum = LineInput(FINP)
        dxfgroup = Val(lastnum)
        lastnum = LineInput(FINP)
        dxfvalue = lastnum
    End Sub

    ''' <summary>
    ''' Looks up an index from 0 to 255 in a fixed table. Any other value falls through the Select
    ''' and returns 0, the default of an Integer function.
    ''' </summary>
    Private Function AcadRGBColor(ByRef mColor As Short) As Integer
        Select Case mColor
            Case 0
                AcadRGBColor = 0
            Case 1
                AcadRGBColor = 255
            Case 2
                AcadRGBColor = 65535
            Case 3
                AcadRGBColor = 65280
            Case 4
                AcadRGBColor = 16776960
            Case 5
                AcadRGBColor = 16711680
            Case 6
                AcadRGBColor = 16711935
            Case 7
                AcadRGBColor = 16777215
            Case 8
                AcadRGBColor = 4276545
            Case 9
                AcadRGBColor = 8421504
            Case 10
                AcadRGBColor = 255
            Case 11
                AcadRGBColor = 11184895
            Case 12
                AcadRGBColor = 189
            Case 13
                AcadRGBColor = 8289981
            Case 14
                AcadRGBColor = 129
            Case 15
                AcadRGBColor = 5658241
            Case 16
                AcadRGBColor = 104
            Case 17
                AcadRGBColor = 4539752
            Case 18
                AcadRGBColor = 79
            Case 19
                AcadRGBColor = 3487055
            Case 20
                AcadRGBColor = 16383
            Case 21
                AcadRGBColor = 11190271
            Case 22
                AcadRGBColor = 11965
            Case 23
                AcadRGBColor = 8293821
            Case 24
                AcadRGBColor = 8065
            Case 25
                AcadRGBColor = 5660801
            Case 26
                AcadRGBColor = 6504
            Case 27
                AcadRGBColor = 4542056
            Case 28
                AcadRGBColor = 4943
            Case 29
                AcadRGBColor = 3488591
            Case 30
                AcadRGBColor = 32767
            Case 31
                AcadRGBColor = 11195647
            Case 32
                AcadRGBColor = 24253
            Case 33
                AcadRGBColor = 8297917
            Case 34
                AcadRGBColor = 16513
            Case 35
                AcadRGBColor = 5663617
            Case 36
                AcadRGBColor = 13416
            Case 37
                AcadRGBColor = 4544104
            Case 38
                AcadRGBColor = 10063
            Case 39
                AcadRGBColor = 3490383
            Case 40
                AcadRGBColor = 49151
            Case 41
                AcadRGBColor = 11201279
            Case 42
                AcadRGBColor = 36285
            Case 43
                AcadRGBColor = 8302013
            Case 44
                AcadRGBColor = 24705
            Case 45
                AcadRGBColor = 5666433
            Case 46
                AcadRGBColor = 20072
            Case 47
                AcadRGBColor = 4546408
            Case 48
                AcadRGBColor = 15183
            Case 49
                AcadRGBColor = 3492175
            Case 50
                AcadRGBColor = 65535
            Case 51
                AcadRGBColor = 11206655
            Case 52
                AcadRGBColor = 48573
            Case 53
                AcadRGBColor = 8306109
            Case 54
                AcadRGBColor = 33153
            Case 55
                AcadRGBColor = 5669249
            Case 56
                AcadRGBColor = 26728
            Case 57
                AcadRGBColor = 4548712
            Case 58
                AcadRGBColor = 20303
            Case 59
                AcadRGBColor = 3493711
            Case 60
                AcadRGBColor = 65471
            Case 61
                AcadRGBColor = 11206634
            Case 62
                AcadRGBColor = 48525
            Case 63
                AcadRGBColor = 8306093
            Case 64
                AcadRGBColor = 33120
            Case 65
                AcadRGBColor = 5669238
            Case 66
                AcadRGBColor = 26702
            Case 67
                AcadRGBColor = 4548703
            Case 68
                AcadRGBColor = 20283
            Case 69
                AcadRGBColor = 3493705
            Case 70
                AcadRGBColor = 65407
            Case 71
                AcadRGBColor = 11206612
            Case 72
                AcadRGBColor = 48478
            Case 73
                AcadRGBColor = 8306077
            Case 74
                AcadRGBColor = 33088
            Case 75
                AcadRGBColor = 5669227
            Case 76
                AcadRGBColor = 26676
            Case 77
                AcadRGBColor = 4548694
            Case 78
                AcadRGBColor = 20263
            Case 79
                AcadRGBColor = 3493698
            Case 80
                AcadRGBColor = 65343
            Case 81
                AcadRGBColor = 11206591
            Case 82
                AcadRGBColor = 48430
            Case 83
                AcadRGBColor = 8306061
            Case 84
                AcadRGBColor = 33055
            Case 85
                AcadRGBColor = 5669216
            Case 86
                AcadRGBColor = 26649
            Case 87
                AcadRGBColor = 4548686
            Case 88
                AcadRGBColor = 20243
            Case 89
                AcadRGBColor = 3493691
            Case 90
                AcadRGBColor = 65280
            Case 91
                AcadRGBColor = 11206570
            Case 92
                AcadRGBColor = 48384
            Case 93
                AcadRGBColor = 8306046
            Case 94
                AcadRGBColor = 33024
            Case 95
                AcadRGBColor = 5669206
            Case 96
                AcadRGBColor = 26624
            Case 97
                AcadRGBColor = 4548677
            Case 98
                AcadRGBColor = 20224
            Case 99
                AcadRGBColor = 3493685
            Case 100
                AcadRGBColor = 4194048
            Case 101
                AcadRGBColor = 12582826
            Case 102
                AcadRGBColor = 3063040
            Case 103
                AcadRGBColor = 9289086
            Case 104
                AcadRGBColor = 2064640
            Case 105
                AcadRGBColor = 6324566
            Case 106
                AcadRGBColor = 1665024
            Case 107
                AcadRGBColor = 5138501
            Case 108
                AcadRGBColor = 1265408
            Case 109
                AcadRGBColor = 3886901
            Case 110
                AcadRGBColor = 8388352
            Case 111
                AcadRGBColor = 13959082
            Case 112
                AcadRGBColor = 6208768
            Case 113
                AcadRGBColor = 10337662
            Case 114
                AcadRGBColor = 4227328
            Case 115
                AcadRGBColor = 7045462
            Case 116
                AcadRGBColor = 3434496
            Case 117
                AcadRGBColor = 5662789
            Case 118
                AcadRGBColor = 2576128
            Case 119
                AcadRGBColor = 4345653
            Case 120
                AcadRGBColor = 12582656
            Case 121
                AcadRGBColor = 15400874
            Case 122
                AcadRGBColor = 9288960
            Case 123
                AcadRGBColor = 11386238
            Case 124
                AcadRGBColor = 6324480
            Case 125
                AcadRGBColor = 7766358
            Case 126
                AcadRGBColor = 5138432
            Case 127
                AcadRGBColor = 6252613
            Case 128
                AcadRGBColor = 3886848
            Case 129
                AcadRGBColor = 4804405
            Case 130
                AcadRGBColor = 16776960
            Case 131
                AcadRGBColor = 16777130
            Case 132
                AcadRGBColor = 12434688
            Case 133
                AcadRGBColor = 12434814
            Case 134
                AcadRGBColor = 8487168
            Case 135
                AcadRGBColor = 8487254
            Case 136
                AcadRGBColor = 6842368
            Case 137
                AcadRGBColor = 6842437
            Case 138
                AcadRGBColor = 5197568
            Case 139
                AcadRGBColor = 5197621
            Case 140
                AcadRGBColor = 16760576
            Case 141
                AcadRGBColor = 16771754
            Case 142
                AcadRGBColor = 12422400
            Case 143
                AcadRGBColor = 12430718
            Case 144
                AcadRGBColor = 8478720
            Case 145
                AcadRGBColor = 8484438
            Case 146
                AcadRGBColor = 6835712
            Case 147
                AcadRGBColor = 6840133
            Case 148
                AcadRGBColor = 5192448
            Case 149
                AcadRGBColor = 5196085
            Case 150
                AcadRGBColor = 16744192
            Case 151
                AcadRGBColor = 16766122
            Case 152
                AcadRGBColor = 12410368
            Case 153
                AcadRGBColor = 12426622
            Case 154
                AcadRGBColor = 8470528
            Case 155
                AcadRGBColor = 8481622
            Case 156
                AcadRGBColor = 6829056
            Case 157
                AcadRGBColor = 6837829
            Case 158
                AcadRGBColor = 5187328
            Case 159
                AcadRGBColor = 5194293
            Case 160
                AcadRGBColor = 16727808
            Case 161
                AcadRGBColor = 16760746
            Case 162
                AcadRGBColor = 12398080
            Case 163
                AcadRGBColor = 12422526
            Case 164
                AcadRGBColor = 8462080
            Case 165
                AcadRGBColor = 8478806
            Case 166
                AcadRGBColor = 6822144
            Case 167
                AcadRGBColor = 6835781
            Case 168
                AcadRGBColor = 5182208
            Case 169
                AcadRGBColor = 5192501
            Case 170
                AcadRGBColor = 16711680
            Case 171
                AcadRGBColor = 16755370
            Case 172
                AcadRGBColor = 12386304
            Case 173
                AcadRGBColor = 12418686
            Case 174
                AcadRGBColor = 8454144
            Case 175
                AcadRGBColor = 8476246
            Case 176
                AcadRGBColor = 6815744
            Case 177
                AcadRGBColor = 6833477
            Case 178
                AcadRGBColor = 5177344
            Case 179
                AcadRGBColor = 5190965
            Case 180
                AcadRGBColor = 16711743
            Case 181
                AcadRGBColor = 16755391
            Case 182
                AcadRGBColor = 12386350
            Case 183
                AcadRGBColor = 12418701
            Case 184
                AcadRGBColor = 8454175
            Case 185
                AcadRGBColor = 8476256
            Case 186
                AcadRGBColor = 6815769
            Case 187
                AcadRGBColor = 6833486
            Case 188
                AcadRGBColor = 5177363
            Case 189
                AcadRGBColor = 5190971
            Case 190
                AcadRGBColor = 16711807
            Case 191
                AcadRGBColor = 16755412
            Case 192
                AcadRGBColor = 12386398
            Case 193
                AcadRGBColor = 12418717
            Case 194
                AcadRGBColor = 8454208
            Case 195
                AcadRGBColor = 8476267
            Case 196
                AcadRGBColor = 6815796
            Case 197
                AcadRGBColor = 6833494
            Case 198
                AcadRGBColor = 5177383
            Case 199
                AcadRGBColor = 5190978
            Case 200
                AcadRGBColor = 16711871
            Case 201
                AcadRGBColor = 16755434
            Case 202
                AcadRGBColor = 12386445
            Case 203
                AcadRGBColor = 12418733
            Case 204
                AcadRGBColor = 8454240
            Case 205
                AcadRGBColor = 8476278
            Case 206
                AcadRGBColor = 6815822
            Case 207
                AcadRGBColor = 6833503
            Case 208
                AcadRGBColor = 5177403
            Case 209
                AcadRGBColor = 5190985
            Case 210
                AcadRGBColor = 16711935
            Case 211
                AcadRGBColor = 16755455
            Case 212
                AcadRGBColor = 12386493
            Case 213
                AcadRGBColor = 12418749
            Case 214
                AcadRGBColor = 8454273
            Case 215
                AcadRGBColor = 8476289
            Case 216
                AcadRGBColor = 6815848
            Case 217
                AcadRGBColor = 6833512
            Case 218
                AcadRGBColor = 5177423
            Case 219
                AcadRGBColor = 5190991
            Case 220
                AcadRGBColor = 12517631
            Case 221
                AcadRGBColor = 15379199
            Case 222
                AcadRGBColor = 9240765
            Case 223
                AcadRGBColor = 11370173
            Case 224
                AcadRGBColor = 6291585
            Case 225
                AcadRGBColor = 7755393
            Case 226
                AcadRGBColor = 5111912
            Case 227
                AcadRGBColor = 6243688
            Case 228
                AcadRGBColor = 3866703
            Case 229
                AcadRGBColor = 4797775
            Case 230
                AcadRGBColor = 8323327
            Case 231
                AcadRGBColor = 13937407
            Case 232
                AcadRGBColor = 6160573
            Case 233
                AcadRGBColor = 10321597
            Case 234
                AcadRGBColor = 4194433
            Case 235
                AcadRGBColor = 7034497
            Case 236
                AcadRGBColor = 3407976
            Case 237
                AcadRGBColor = 5653864
            Case 238
                AcadRGBColor = 2555983
            Case 239
                AcadRGBColor = 4339023
            Case 240
                AcadRGBColor = 4129023
            Case 241
                AcadRGBColor = 12561151
            Case 242
                AcadRGBColor = 3014845
            Case 243
                AcadRGBColor = 9273021
            Case 244
                AcadRGBColor = 2031745
            Case 245
                AcadRGBColor = 6313601
            Case 246
                AcadRGBColor = 1638504
            Case 247
                AcadRGBColor = 5129576
            Case 248
                AcadRGBColor = 1245263
            Case 249
                AcadRGBColor = 3880271
            Case 250
                AcadRGBColor = 3355443
            Case 251
                AcadRGBColor = 5263440
            Case 252
                AcadRGBColor = 6908265
            Case 253
                AcadRGBColor = 8553090
            Case 254
                AcadRGBColor = 12500670
            Case 255
                AcadRGBColor = 16777215
        End Select
    End Function


    ''' <summary>
    ''' Returns False without work when the SVG file is missing or the DXF path is empty. Otherwise
    ''' the serial check runs as it does for export, and cSVGImport performs the conversion and
    ''' supplies the result.
    ''' </summary>
    Public Function ConvertSVG2DXF(ByVal sSVGFile As String, ByVal sDXFFile As String) As Boolean
        If Not IsFile(sSVGFile) Or sDXFFile = "" Then
            Return False
        Else
            Dim oSvgImp As New cSVGImport
            If Not IsValidSN(My_SN) Then
                MsgBox("DEMO MODE" & vbCrLf & "Please use the 'UnLock' Function")
                fDemoMode = True
            End If
            ConvertSVG2DXF = oSvgImp.ConvertSVG2DXF(sSVGFile, sDXFFile)
            oSvgImp = Nothing
        End If

    End Function
    ''' <summary>
    ''' Deletes any existing output first, then returns False, the default, for an empty or missing
    ''' input path or a zero page size. Parsing is a single pass that keeps one pending record in
    ''' local variables: each group 0 first writes the record collected so far and then sets the new
    ''' type in Tipo, and the later codes fill the pending fields. Afterwards the extents are
    ''' computed when the header gave none, and ExportToSVG writes the file.
    ''' </summary>
    Public Function ConvertDXF2SVG(ByRef sDXFFile As String, ByRef sSVGFile As String, Optional ByRef WidthCm As Double = 12, Optional ByRef HeightCm As Double = 12) As Boolean
        '** legge un file DXF e poi lo salva SVG
        Dim FI As Short
        Dim FinOp As Short
        Dim flag As Short
        Dim cod As Short
        Dim Tipo As Short
        Dim iv As Short
        Dim sVal As String = ""
        Dim Layer As String = ""
        Dim Ptmp() As Coord
        Dim fClosed As Boolean
        Dim TextHeight As Double
        ' variabili per le Block
        Dim Text As String = ""
        Dim Angle As Double
        Dim ScaleX As Double
        Dim ScaleY As Double
        Dim Block As String = ""
        Dim TextAttrib As String = ""
        Dim Ang2 As Double
        Dim Col As Short
        Dim pStartW As Double
        Dim pEndW As Double

        ' DeleteFile runs before any check, even when the input is then rejected.
        Call DeleteFile(sSVGFile)
        If sDXFFile = "" Then
            Exit Function
        End If
        If Not IsFile(sDXFFile) Then
            Exit Function
        End If
        If WidthCm = 0 Or HeightCm = 0 Then
            Exit Function
        End If
        Const BigAmount As Double = 1000000000
        ' Ptmp starts with 51 slots and is recreated at that size after every written record.
        ReDim Ptmp(50)

        ' From here on, the handler at L0 skips a failing statement and reading continues with the
        ' next one.
        On Error GoTo L0
        ' Clearing all stored state lets the same instance convert several files in turn.
        Erase memDXF, memBLK, Blocks, Layers


        DXFCount = 0
        BLKCount = 0 : nBlocks = 0 : nLayers = 0 : fLim = False
        InsertPath.Clear()
        ' apre il  file
        FI = FreeFile()
        FileOpen(FI, sDXFFile, OpenMode.Input)
        FinOp = 0
        fClosed = False
        ' The loop ends at the end of the file or at the EOF marker value.
        Do While Not EOF(FI)
            ' legge la linea successiva
            Call Readkey(FI, cod, sVal)
            If sVal = "EOF" Then
                Exit Do
            End If
            ' $EXTMIN leaves iv at -1, so its point goes to Ptmp(0). $EXTMAX does not reset iv, so
            ' its point lands in Ptmp(1). When the $EXTMAX Y value arrives, both points become the
            ' drawing extents and fLim skips CalcBorders.
            If cod = 9 And sVal = "$EXTMIN" Then
                iv = -1
                Tipo = 25
                GoTo nextline
            ElseIf cod = 9 And sVal = "$EXTMAX" Then
                Tipo = 26
                GoTo nextline
            End If

            ' SEQEND ends the wait for vertices that a code 66 started, so the write test below
            ' can fire.
            If fClosed And sVal = "SEQEND" Then
                fClosed = False
            End If
            If Tipo <> 9 Then
                ' The record collected since the previous group 0 is written here, before the new
                ' group 0 below changes Tipo. Nothing is written while vertices are still expected
                ' (fClosed), while no record type is pending (0), inside a BLOCK header (8), at a
                ' VERTEX record, or before any coordinate has been read (iv = -1). SEQEND always
                ' writes once at least one point exists.
                If (Not fClosed And (cod = 0 And Tipo <> 0 And Tipo <> 8 And sVal <> "VERTEX" And iv >= 0)) Or (sVal = "SEQEND" And iv >= 0) Then
                    ' Colour 256 is replaced by the colour stored for the record's layer; an
                    ' unregistered layer gives 0.
                    If Col = 256 Then
                        Col = GetLayerColor(Layer)
                    End If
                    Call WriteObj(Tipo, iv, Ptmp, flag, Layer, Col, Text, Angle, TextHeight, Block, TextAttrib, Ang2, ScaleX, ScaleY, pStartW, pEndW)

                    ' Every pending field is reset so nothing from this record leaks into the
                    ' next; Block is kept, since it stays set until ENDBLK.
                    ReDim Ptmp(50)
                    iv = -1
                    Tipo = 0
                    flag = 0
                    Col = 0
                    Text = ""
                    Layer = ""
                    Angle = 0
                    Ang2 = 0
                    TextHeight = 0
                    ScaleX = 0
                    ScaleY = 0
                    TextAttrib = ""
                    pStartW = 0
                    pEndW = 0
                End If
            Else
                ' In the layer table each group 0 closes one LAYER entry, whose name and colour
                ' are registered and then cleared for the next entry.
                If cod = 0 Then
                    Call SetLayer(Layer, Col)
                    Col = 0
                    Layer = ""
                End If
            End If

            If cod = 0 Then
                ' Each type word sets Tipo and clears iv, so the coming 10-19 codes start again at
                ' Ptmp(0).
                If sVal = "LINE" Then
                    iv = -1
                    Tipo = 1
                ElseIf sVal = "SOLID" Then
                    iv = -1
                    Tipo = 2
                ElseIf sVal = "POLYLINE" Then
                    ' This loop reads the POLYLINE header straight through to the first VERTEX. It
                    ' keeps widths (40, 41), flags (70), colour (62) and layer (8) and drops every
                    ' other code in between. GoTo nextline then skips the write test for that VERTEX,
                    ' so each vertex's 10/20 pair is added to Ptmp until SEQEND writes the polyline.
                    Do
                        Call Readkey(FI, cod, sVal)
                        If sVal = "EOF" Then
                            Exit Do
                        End If
                        If cod = 40 Then
                            ' larghezza iniziale
                            pStartW = Val(sVal)
                        ElseIf cod = 41 Then
                            pEndW = Val(sVal)
                        ElseIf cod = 62 Then
                            Col = Val(sVal)
                        ElseIf cod = 8 Then
                            Layer = sVal
                        End If
                        If cod = 70 Then
                            flag = Val(sVal)
                        End If
                    Loop Until sVal = "VERTEX"
                    Tipo = 3
                    ' Resetting iv makes the vertices start at Ptmp(0).
                    iv = -1
                    GoTo nextline
                ElseIf sVal = "SPLINE" Then
                    ' SPLINE uses the POLYLINE type, so its points are drawn as a polyline; like
                    ' POLYLINE it skips the value chain for this pair, and its points are written
                    ' at the next group 0.
                    Tipo = 3
                    iv = -1
                    GoTo nextline
                ElseIf sVal = "TEXT" Then
                    iv = -1
                    Tipo = 4
                ElseIf sVal = "CIRCLE" Then
                    Tipo = 5
                    iv = -1
                ElseIf sVal = "ARC" Then
                    Tipo = 6
                    iv = -1
                ElseIf sVal = "LAYER" Then
                    ' Tipo 9 switches on the SetLayer branch above for every following group 0.
                    Tipo = 9
                    iv = -1
                ElseIf sVal = "BLOCK" Then
                    ' BLOCK starts a definition; its header's 10 and 20 codes go to Blocks, not to
                    ' Ptmp.
                    Tipo = 8
                ElseIf sVal = "INSERT" Or sVal = "DIMENSION" Then
                    ' DIMENSION is read like INSERT, so the block named in its group 2 is drawn
                    ' for it.
                    Tipo = 7
                ElseIf sVal = "ENDBLK" Then
                    ' Clearing Block sends later records to memDXF again.
                    Block = ""
                    Tipo = 0
                End If
            End If
            ' Values are ignored while no record type is pending, for group 0 itself, and for any
            ' code above 80.
            If Tipo = 0 Or cod = 0 Or cod > 80 Then
            ElseIf cod = 1 Then
                ' testo dell'oggetto
                Text = sVal
            ElseIf cod = 2 Then
                ' Group 2 is the block name in a BLOCK header, the inserted block for INSERT or
                ' DIMENSION, and the layer name in a LAYER entry.
                If Tipo = 8 Then
                    Block = sVal
                    ' Each BLOCK header appends an entry, so a repeated name is stored twice and
                    ' the lookup finds the first.
                    nBlocks = nBlocks + 1
                    ReDim Preserve Blocks(nBlocks)
                    Blocks(nBlocks).Onoma = Block
                ElseIf Tipo = 7 Then
                    TextAttrib = sVal

                ElseIf Tipo = 9 Then
                    Layer = sVal
                End If
            ElseIf cod = 8 Then
                Layer = sVal
            ElseIf cod >= 10 And cod <= 19 Then
                ' In a BLOCK header the coordinates are the base point of the newest entry.
                If Tipo = 8 And nBlocks <> 0 Then
                    Blocks(nBlocks).x = Val(sVal)
                Else
                    ' Each X code (10 to 19) opens a new point, and the Y and Z codes fill the
                    ' newest one. Example: LINE with 10, 20, 11, 21 fills Ptmp(0) and Ptmp(1) and
                    ' leaves iv = 1. Ptmp grows past its first 51 slots when needed.
                    iv = iv + 1
                    If UBound(Ptmp) < iv Then ReDim Preserve Ptmp(iv)
                    Ptmp(iv).x = Val(sVal)
                End If
            ElseIf cod >= 20 And cod <= 29 Then
                ' y
                If Tipo = 8 And nBlocks <> 0 Then
                    Blocks(nBlocks).y = Val(sVal)
                Else
                    ' Y fills the point opened by the latest X code.
                    Ptmp(iv).y = Val(sVal)
                    If Tipo = 26 Then
                        fLim = True
                        Minx = Ptmp(0).x
                        Miny = Ptmp(0).y
                        Maxx = Ptmp(1).x
                        Maxy = Ptmp(1).y
                        Tipo = 0
                        iv = -1
                        GoTo nextline
                    End If
                End If
            ElseIf cod >= 30 And cod <= 39 Then
                ' z
                If iv <> -1 Then
                    ' Z is kept only when a point is open, since iv is -1 before the first X code
                    ' of a record.
                    Ptmp(iv).z = Val(sVal)
                End If

            ElseIf cod = 62 Then
                ' A colour read here replaces any colour from the POLYLINE header; 256 is resolved
                ' when the record is written.
                Col = Val(sVal)
            ElseIf cod = 66 And Tipo = 3 Then
                ' vertex follows flag (POLYLINE only)
                fClosed = (Val(sVal) = 1)
                If fClosed Then
                    iv = -1
                End If
            ElseIf cod = 40 Then
                ' Group 40 is stored as TextHeight for every type: the text height, or the CIRCLE
                ' or ARC radius.
                TextHeight = Val(sVal)
            ElseIf cod = 41 Then
                ' 41 and 42 are the INSERT scale factors; a missing one stays 0 and counts as 1
                ' when drawing.
                ScaleX = Val(sVal)
            ElseIf cod = 42 Then
                ScaleY = Val(sVal)
            ElseIf cod = 50 Then
                ' 50 is the TEXT or INSERT rotation and the ARC start angle; 51 is the ARC end
                ' angle.
                Angle = Val(sVal)
            ElseIf cod = 51 Then
                Ang2 = Val(sVal)
            End If
nextline:
        Loop
        ' The file is closed before the extents are computed and the export runs.
        FileClose(FI)
        ' calcola gli estremi se non presenti nel file
        If Not fLim Then
            Maxx = -BigAmount
            Minx = +BigAmount
            Maxy = -BigAmount
            Miny = +BigAmount
            Dim mMat2D(3, 3) As Double
            Call oMath.MATidn(mMat2D)
            Call CalcBorders(memDXF, mMat2D)
            ' The margins go on both sides, so each range grows by twice dx or dy.
            Dim dx As Double = IndentXFactor * (Maxx - Minx), dy As Double = IndentYFactor * (Maxy - Miny)
            Minx = Minx - dx
            Maxx = Maxx + dx
            Miny = Miny - dy
            Maxy = Maxy + dy
            fLim = True
        End If
        ' The whole conversion returns whatever ExportToSVG returns.
        ConvertDXF2SVG = ExportToSVG(sSVGFile, WidthCm, HeightCm)
        Exit Function
L0:
        Resume Next
    End Function

    ''' <summary>
    ''' Registers a layer only when no entry has that name, so the first definition keeps its colour
    ''' and later ones with the same name are ignored; an empty name is registered like any other.
    ''' Every new entry is marked visible.
    ''' </summary>
    Private Sub SetLayer(ByRef Layer As String, ByRef Col As Short)
        Dim i As Integer
        Dim f As Boolean
        f = True
        For i = 1 To nLayers
            If Layers(i).Onoma = Layer Then
                f = False
                Exit For
            End If
        Next

        If f Then
            nLayers = nLayers + 1
            ReDim Preserve Layers(nLayers)
            Layers(nLayers).Color = Col
            Layers(nLayers).Onoma = Layer
            Layers(nLayers).Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Linear search by name; returns 0, the Integer default, when the layer is unknown.
    ''' </summary>
    Private Function GetLayerColor(ByRef Layer As String) As Integer
        Dim i As Integer
        For i = 1 To nLayers
            If Layers(i).Onoma = Layer Then
                GetLayerColor = Layers(i).Color
                Exit For
            End If
        Next

    End Function
    ''' <summary>
    ''' Copies the base point of the first block with a matching name and returns True; with no
    ''' match it returns False and leaves x and y unchanged. Both callers ignore the result.
    ''' </summary>
    Private Function GetBlockInsertionPoint(ByRef Block As String, ByRef x As Double, ByRef y As Double) As Boolean
        ' CALCOLA IL PUNTO DI INSERIMENTO DI UN BLOCK
        Dim i As Integer
        For i = 1 To nBlocks
            If Blocks(i).Onoma = Block Then
                x = Blocks(i).x
                y = Blocks(i).y
                GetBlockInsertionPoint = True
                Exit For
            End If
        Next

    End Function
    ''' <summary>
    ''' Returns a copy with the percent codes replaced: %%% by '%', %%d by a degree sign and %%p by
    ''' a plus-minus sign. The %%% replacement runs first, so in '%%%d' the leading three characters
    ''' become '%' and the rest no longer forms %%d.
    ''' </summary>
    Private Function AcadText(ByRef sText As String) As String
        ' copia il testo ., aggiustando %% % spazio
        Dim s As String
        s = sText
        Replacement(s, "%%%", "%")
        Replacement(s, "%%d", "°")
        Replacement(s, "%%p", "±")
        AcadText = s
    End Function


    ''' <summary>
    ''' Sets the defaults: a margin of 0.2 on each axis and the origin not at the top left.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        IndentXFactor = 0.2
        IndentYFactor = 0.2
        m_OriginTopLeft = False

    End Sub
    ''' <summary>
    ''' Public parameterless constructor, used by .NET callers and by COM clients through the ProgId
    ''' alike.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()

    End Sub

End Class
