' Builds a DXF text file from a header, optional block definitions and one entity drawing. Layer,
' font, line type and line type scale settings pass straight through to the cHeader held in
' oHeader. The caller then hands over the entity cDrawing and any block cDrawings. Save builds the
' header and tables from oHeader, then a BLOCKS section and the ENTITIES section, and writes
' everything at once. InsertEntities must come before Save, or Save returns False. The constructor
' replaces the module-level oGlobals, through which InsertBlocks shares block definitions with
' cDrawing.InsertBlock.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<ProgId("cDXF_NET.cDXF")> Public Class cDXF

    Dim oHeader As cHeader

    Dim m_Entities As cDrawing
    ''' <summary>
    ''' Block drawings, used from index 1; index 0 stays empty. The array stays unallocated until
    ''' InsertBlocks runs, and both Save and Class_Terminate cope with that.
    ''' </summary>
    Dim m_Blocks() As cDrawing

    ''' <summary>
    ''' The char set is held only here: SetFonts stores it and GetFonts hands it back, and oHeader
    ''' never receives it.
    ''' </summary>
    Dim m_FontCharSet As Integer

    ''' <summary>
    ''' Set only when UnLock accepts a string; Save checks it again on every call.
    ''' </summary>
    Private My_SN As String
    '
    ' SERIAL NUMBER
    '
    Public Function UnLock(ByVal sSN As String) As Boolean
        ' On failure My_SN is left unchanged, so a value accepted earlier stays in force.
        UnLock = IsValidSN(sSN)
        If UnLock Then
            My_SN = sSN
        End If
    End Function
    '
    ' ABOUT
    '
    Public Sub About()
        Using f As New frmAbout
            f.ShowDialog()
        End Using
    End Sub
    '
    ' LAYERS
    '
    Public Function SetLayers(ByRef LayerNames() As String, ByRef LayerFlags() As Short, ByRef LayerColorIndex() As Short, ByRef LayerLineTypeName() As String) As Boolean
        SetLayers = oHeader.SetLayers(LayerNames, LayerFlags, LayerColorIndex, LayerLineTypeName)
    End Function

    Public Function GetLayers(ByRef LayerNames() As String, ByRef LayerFlags() As Short, ByRef LayerColorIndex() As Short, ByRef LayerLineTypeName() As String) As Integer
        GetLayers = oHeader.GetLayers(LayerNames, LayerFlags, LayerColorIndex, LayerLineTypeName)
    End Function
    '
    ' FONTS
    '
    Public Function SetFonts(ByRef Fonts() As String, ByRef FontCharSet As Integer) As Boolean
        SetFonts = oHeader.SetFonts(Fonts)
        m_FontCharSet = FontCharSet
    End Function

    Public Function GetFonts(ByRef Fonts() As String, ByRef FontCharSet As Integer) As Integer
        GetFonts = oHeader.GetFonts(Fonts)
        FontCharSet = m_FontCharSet
    End Function
    '
    ' LINE TYPES
    '
    Public Function SetLineTypes(ByRef LineTypes() As String) As Boolean
        SetLineTypes = oHeader.SetLineTypes(LineTypes)
    End Function

    Public Function GetLineTypes(ByRef LineTypes() As String) As Integer
        GetLineTypes = oHeader.GetLineTypes(LineTypes)
    End Function
    '
    ' LINE TYPE SCALE
    '
    Public Property LineTypeScale() As Double
        Get
            LineTypeScale = oHeader.LineTypeScale
        End Get
        Set(ByVal value As Double)
            ' Zero or negative scales become 1, which is also the value the constructor sets.
            If value <= 0 Then value = 1
            oHeader.LineTypeScale = value
        End Set
    End Property
    '
    ' DRAWING
    '
    Public Function InsertEntities(ByRef Entities As cDrawing) As Boolean
        If Entities Is Nothing Then Exit Function
        ' Keeps the caller's reference, not a copy, so anything inserted into that cDrawing later,
        ' by the caller or by Save, appears in the next Save.
        m_Entities = Entities
        InsertEntities = True
    End Function

    Public Function InsertBlocks(ByRef Blocks() As cDrawing) As Boolean
        ' UBound fails on an unallocated array; with Resume Next, n stays 0 and the function
        ' returns False.
        On Error Resume Next
        Dim i, n As Integer
        n = UBound(Blocks)
        If n = 0 Then Exit Function
        ' ReDim drops blocks from any earlier call, and slot 0 is never read, so one block needs
        ' an array such as Blocks(0 To 1) with the block at index 1.
        ReDim m_Blocks(n)
        For i = 1 To n
            If Not (Blocks(i) Is Nothing) Then
                m_Blocks(i) = Blocks(i)
                ' Becomes True once any slot holds a drawing; an array of only Nothing returns
                ' False but still reaches SetBlocks.
                InsertBlocks = True
            End If
        Next
        ' The whole array, empty slots included, goes to oGlobals, where cDrawing.InsertBlock
        ' looks up block borders by name at insert time, so it sees only blocks registered before
        ' that insert.
        Call oGlobals.SetBlocks(Blocks)
    End Function

    ''' <summary>
    ''' Copies the entity drawing's extents into the header. It must run after InsertEntities, since
    ''' m_Entities is dereferenced, and before InsertDemo, which places its entities from these
    ''' values.
    ''' </summary>
    Private Sub InitHeader()
        Dim xMin, yMin, zMin As Double
        Dim xMax, yMax, zMax As Double

        Call m_Entities.GetBorder(xMin, yMin, zMin, xMax, yMax, zMax)
        oHeader.EXTMIN_x = xMin
        oHeader.EXTMIN_y = yMin
        oHeader.EXTMIN_z = zMin
        oHeader.EXTMAX_x = xMax
        oHeader.EXTMAX_y = yMax
        oHeader.EXTMAX_z = zMax
    End Sub

    ''' <summary>
    ''' When LibGen.fDemoMode is set, adds a line and a message sized from the header extents. It
    ''' runs after InitHeader, so these entities widen m_Entities but not the extents already in the
    ''' header.
    ''' </summary>
    Private Sub InsertDemo()
        If LibGen.fDemoMode Then
            Dim l As cLine, t As cText
            Dim d As Double
            l = New cLine
            t = New cText
            l.x1 = oHeader.EXTMIN_x
            l.y1 = oHeader.EXTMIN_y
            l.z1 = oHeader.EXTMIN_z
            l.x2 = oHeader.EXTMAX_x
            l.y2 = oHeader.EXTMIN_y
            ' The line runs along the bottom edge at EXTMIN_y, from the left to the right extent,
            ' with z going from EXTMIN_z to EXTMAX_z.
            l.z2 = oHeader.EXTMAX_z
            l.ColorIndex = 1
            m_Entities.InsertLine(l)
            d = oHeader.EXTMAX_x - oHeader.EXTMIN_x
            t.Text = D_DemoMSG
            ' The height spreads the message across the drawing width: a width of 100 and a
            ' 25-character message give a height of 4.
            t.Height = d / Len(D_DemoMSG)
            t.x = oHeader.EXTMIN_x
            ' The baseline sits 1.1 heights below the bottom edge (4.4 in that example), so the
            ' message lies under the drawing.
            t.y = oHeader.EXTMIN_y - 1.1 * t.Height
            t.z = oHeader.EXTMIN_z
            t.ColorIndex = 1
            m_Entities.InsertText(t)
            l = Nothing
            t = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns True only if the file exists after writing. An empty path or a missing entity
    ''' drawing returns False before any text is built.
    ''' </summary>
    Public Function Save(ByRef sDXFFile As String) As Boolean
        Dim hFile As Short
        Dim sData As String
        Dim iBlocks, iLoopBlocks As Integer
        Dim bDemoMode As Boolean

        If sDXFFile = "" Then Exit Function
        If (m_Entities Is Nothing) Then Exit Function
        ' Without an accepted serial number, a message box appears and a DEMO MODE text is added
        ' further down; the file is still written.
        If Not IsValidSN(My_SN) Then
            MsgBox("DEMO MODE" & vbCrLf & "Please use the 'UnLock' Function")
            bDemoMode = True
        End If

        sData = ""
        '
        ' write header
        '
        Call InitHeader()
        ' The header and tables come from oHeader only after InitHeader has filled in the extents.
        sData = sData & oHeader.DxfHeader()
        sData = sData & oHeader.DxfTables()
        '
        ' write blocks
        '
        On Error Resume Next
        iBlocks = UBound(m_Blocks)
        ' Only a missing block list is skipped; any later error ends Save with False.
        On Error GoTo L0
        ' When the block list is empty or missing, no BLOCKS section is written at all.
        If iBlocks <> 0 Then
            ' DXF text is written as pairs of lines: a group code, then its value. Code 0 opens
            ' SECTION and code 2 names it.
            sData = sData & Add2Strings("  0", vbCrLf)
            sData = sData & Add2Strings("SECTION", vbCrLf)
            sData = sData & Add2Strings("  2", vbCrLf)
            sData = sData & Add2Strings("BLOCKS", vbCrLf)

            For iLoopBlocks = 1 To iBlocks
                ' Empty slots are skipped, so gaps in the array produce no BLOCK entry.
                If Not m_Blocks(iLoopBlocks) Is Nothing Then
                    sData = sData & Add2Strings("  0", vbCrLf)
                    sData = sData & Add2Strings("BLOCK", vbCrLf)
                    sData = sData & Add2Strings("  2", vbCrLf)
                    ' Group codes 2 and 3 both carry the block name, and code 70 with value 0
                    ' gives the block flags.
                    sData = sData & Add2Strings(m_Blocks(iLoopBlocks).Name, vbCrLf)
                    sData = sData & Add2Strings("  3", vbCrLf)
                    sData = sData & Add2Strings(m_Blocks(iLoopBlocks).Name, vbCrLf)
                    sData = sData & Add2Strings("  70", vbCrLf)
                    sData = sData & Add2Strings("    0", vbCrLf)

                    ' The block's base point is written under group codes 10, 20 and 30.
                    sData = sData & DxfNb(10, m_Blocks(iLoopBlocks).BaseX)
                    sData = sData & DxfNb(20, m_Blocks(iLoopBlocks).BaseY)
                    sData = sData & DxfNb(30, m_Blocks(iLoopBlocks).BaseZ)

                    sData = sData & m_Blocks(iLoopBlocks).DxfDrawing
                    sData = sData & Add2Strings("  0", vbCrLf)
                    sData = sData & Add2Strings("ENDBLK", vbCrLf)
                End If
            Next

            sData = sData & Add2Strings("  0", vbCrLf)
            sData = sData & Add2Strings("ENDSEC", vbCrLf)
        End If
        '
        ' write ENTITIES
        '
        Call InsertDemo()
        sData = sData & Add2Strings("  0", vbCrLf)
        sData = sData & Add2Strings("SECTION", vbCrLf)
        sData = sData & Add2Strings("  2", vbCrLf)
        sData = sData & Add2Strings("ENTITIES", vbCrLf)

        ' This text uses the default cText position with height 5. It is inserted after
        ' InitHeader, so the header extents ignore it, and it stays in m_Entities afterwards.
        If bDemoMode Then
            Dim oDEMO As cText
            oDEMO = New cText
            oDEMO.Text = "DEMO MODE"
            oDEMO.Height = 5
            Call m_Entities.InsertText(oDEMO)
        End If

        sData = sData & m_Entities.DxfDrawing

        sData = sData & Add2Strings("  0", vbCrLf)
        sData = sData & Add2Strings("ENDSEC", vbCrLf)
        sData = sData & Add2Strings("  0", vbCrLf)
        ' EOF ends the text; PrintLine adds the final line break.
        sData = sData & "EOF"
        '
        ' save file
        '
        Call DeleteFile(sDXFFile)
        hFile = FreeFile()
        FileOpen(hFile, sDXFFile, OpenMode.Output)
        PrintLine(hFile, sData)
        FileClose(hFile)
        Save = IsFile(sDXFFile)

        sData = Nothing
L0:
    End Function

    ''' <summary>
    ''' Each new cDXF replaces oGlobals, which drops the blocks registered through any earlier
    ''' instance.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        oGlobals = New cGlobals
        oHeader = New cHeader
        LineTypeScale = 1
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate()
        ' Resume Next lets the loop below be skipped without an error when m_Blocks was never
        ' allocated.
        On Error Resume Next
        Dim i As Integer
        oHeader = Nothing
        m_Entities = Nothing
        For i = 1 To UBound(m_Blocks)
            m_Blocks(i) = Nothing
        Next
        ' oGlobals is shared with the newest cDXF, so a finalizer must not clear it.
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate()
        MyBase.Finalize()
    End Sub

End Class
