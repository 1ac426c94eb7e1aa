Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Xml

Partial Friend Class cSVGImport

    Private PathSource As String

    ''' <summary>
    ''' Splits sKeimeno on the delimiter pDel into the 1-based array vText and returns the number of
    ''' pieces; slot 0 is never filled. AnalyzeLineStyle relies on it to break a line style into its
    ''' name and pattern values. For example, "DOT, 0, -0.25" split on "," gives "DOT", " 0" and "
    ''' -0.25" and returns 3. It makes two passes over the text: the first counts the delimiters so
    ''' the array can be sized once, and the second copies the pieces.
    ''' </summary>
    Private Function TokenTextLines(ByRef sKeimeno As String, ByRef pDel As String, ByRef vText() As String) As Integer

        Dim sLine As String

        ' RTrim removes only trailing spaces, so leading spaces stay part of the first piece.
        sLine = RTrim(sKeimeno)

        ' Blank text, or text that is only the delimiter, counts as one piece with vText(1) left
        ' Nothing, so a caller that expects at least one slot can still index 1.
        If (sLine = vbNullString) Or (sLine = pDel) Then
            TokenTextLines = 1
            ReDim vText(1)
            Exit Function
        End If

        ' Text shorter than the delimiter cannot contain it, so the whole text is returned as the
        ' single piece.
        If Len(sLine) < Len(pDel) Then
            TokenTextLines = 1
            ReDim vText(1)
            vText(1) = sLine
            Exit Function
        End If

        ' Ending the text with a delimiter closes the last piece, so "a,b" is scanned as "a,b,"
        ' and both pieces are counted by the same loop.
        If Right(sLine, Len(pDel)) <> pDel Then
            sLine = sLine & pDel
        End If

        Dim sPosDelim As Integer
        Dim sStart As Integer = 1

        sPosDelim = 1

        Dim i As Integer = 0

        ' First pass: each delimiter found ends one piece, so i ends up as the piece count. The
        ' search restarts just past the delimiter, so multi-character delimiters are not matched
        ' twice.
        Do While sPosDelim <> 0
            sPosDelim = InStr(sStart, sLine, pDel)
            If sPosDelim <> 0 Then
                i = i + 1
                sStart = sPosDelim + Len(pDel)
            End If
        Loop

        If i = 0 Then
            TokenTextLines = 1
            ReDim vText(1)
            Exit Function
        End If

        ' Sized to the count from the first pass, so the second pass fills exactly slots 1..i.
        ReDim vText(i)
        sPosDelim = 1
        sStart = 1
        i = 0

        Do While sPosDelim <> 0
            sPosDelim = InStr(sStart, sLine, pDel)
            If sPosDelim <> 0 Then
                i = i + 1
                ' Two adjacent delimiters give an empty piece, stored as Nothing. For example,
                ' "a,,b" gives "a", Nothing and "b", with a count of 3.
                If sPosDelim - sStart > 0 Then
                    vText(i) = Mid(sLine, sStart, sPosDelim - sStart)
                Else
                    vText(i) = Nothing
                End If
                sStart = sPosDelim + Len(pDel)
            End If
        Loop

        ' Returns the number of slots filled, which equals the upper bound of vText.
        TokenTextLines = i

    End Function

    ''' <summary>
    ''' Removes every bracketed "[...]" section from a line-style definition, so only the name and
    ''' numeric pattern values remain for AnalyzeLineStyle to split. Each pass pairs the first "["
    ''' with the first "]" in the current string, and Replace drops all copies of that exact
    ''' bracketed text. Collapsing ",," then closes the gap, so "X,0.5,[T],-0.25" becomes
    ''' "X,0.5,-0.25".
    ''' </summary>
    Private Function RemoveLineStyleComplexInfo(ByVal sLineStyleStr As String) As String

        RemoveLineStyleComplexInfo = sLineStyleStr

        Dim lPos As Short
        Dim MPos As Short

        lPos = InStr(1, RemoveLineStyleComplexInfo, "[")

        ' Loops until no "[" is left. lPos is searched again from the start after each removal
        ' because the string has shrunk.
        While lPos
            MPos = InStr(1, RemoveLineStyleComplexInfo, "]")
            RemoveLineStyleComplexInfo = Replace(RemoveLineStyleComplexInfo, Mid(RemoveLineStyleComplexInfo, lPos,
                                MPos - lPos + 1), vbNullString)
            RemoveLineStyleComplexInfo = Replace(RemoveLineStyleComplexInfo, ",,", ",")
            lPos = InStr(1, RemoveLineStyleComplexInfo, "[")
        End While

    End Function

    ''' <summary>
    ''' Returns the upper bound of a string array, or 0 when UBound raises an error on an
    ''' unallocated array. An unallocated array therefore looks the same as a one-element array to
    ''' SetFonts and SetLineStyles.
    ''' </summary>
    Private Function UboundStrX(ByRef sArray As String()) As Short

        On Error GoTo ErrHndl


        UboundStrX = UBound(sArray)
        Exit Function

ErrHndl:
        UboundStrX = 0
        Exit Function


    End Function

    ''' <summary>
    ''' Builds the default font table with slots 1..8, where a Nothing name and a charset of -1 mean
    ''' "use FontName and FontCharset", as GetFontName reads them. A non-zero m_MaxFont afterwards
    ''' is how the other font methods know the table exists.
    ''' </summary>
    Private Sub InitFonts()

        m_MaxFont = 8
        ReDim m_Fonts(m_MaxFont)
        ReDim m_FontsSet(m_MaxFont)

        For i As Short = 1 To m_MaxFont
            m_Fonts(i) = Nothing
            m_FontsSet(i) = -1
        Next

    End Sub

    ''' <summary>
    ''' Hands out the font names and charsets through the ByRef arrays and returns the upper bound
    ''' m_MaxFont, not the count. The table is created first if it does not exist yet.
    ''' </summary>
    Private Function GetFonts(ByRef sFonts As String(), ByRef lFontsSet As Integer()) As Short

        If m_MaxFont = 0 Then
            InitFonts()
        End If

        ReDim sFonts(m_MaxFont)
        sFonts = CType(Support.CopyArray(m_Fonts), String())

        lFontsSet = CType(Support.CopyArray(m_FontsSet), Integer())

        GetFonts = m_MaxFont

    End Function

    ''' <summary>
    ''' Replaces the font table only when the upper bound of sFonts lies between D_MinFonts and
    ''' D_MaxFonts. Otherwise it keeps the current table, creating the defaults if none exist, and
    ''' returns False. GetFontNumber calls this to append a newly found font.
    ''' </summary>
    Private Function SetFonts(ByRef sFonts As String(), ByRef lFontsSet As Integer()) As Boolean

        Dim lUpper As Integer

        lUpper = UboundStrX(sFonts)

        If lUpper < D_MinFonts Or lUpper > D_MaxFonts Then
            If m_MaxFont = 0 Then
                InitFonts()
            End If
            Exit Function
        End If

        ' The table size follows sFonts. The charset array is taken as passed, without a separate
        ' bound check.
        m_MaxFont = lUpper
        ReDim m_Fonts(m_MaxFont)
        ReDim m_FontsSet(m_MaxFont)

        m_Fonts = CType(Support.CopyArray(sFonts), String())
        m_FontsSet = CType(Support.CopyArray(lFontsSet), Integer())

        SetFonts = True

    End Function

    ''' <summary>
    ''' Resolves a font slot to a usable name and charset. Indices outside 1..m_MaxFont, including
    ''' 0, give the defaults FontName and FontCharset. A stored charset of -1 or a blank name is
    ''' also replaced by the default, so a slot can inherit one value and override the other.
    ''' </summary>
    Private Sub GetFontName(ByVal Index As Short, ByRef sFontName As String, ByRef lFontSet As Integer)

        If m_MaxFont = 0 Then
            InitFonts()
        End If

        If Index <= 0 Or Index > m_MaxFont Then
            sFontName = FontName
            lFontSet = FontCharset
            Exit Sub
        End If

        sFontName = m_Fonts(Index)
        lFontSet = m_FontsSet(Index)

        If lFontSet = -1 Then
            lFontSet = FontCharset
        End If

        If Trim(sFontName) = vbNullString Then
            sFontName = FontName
        End If

    End Sub

    ''' <summary>
    ''' Stores a font slot, mirroring GetFontName. A name or charset equal to the current default is
    ''' stored as empty or -1, so the slot resolves to whatever FontName and FontCharset are when it
    ''' is read. Out-of-range indices are ignored silently.
    ''' </summary>
    Private Sub SetFontName(ByVal Index As Short, ByVal sFontNm As String, ByVal lFontSet As Integer)

        If m_MaxFont = 0 Then
            InitFonts()
        End If

        If Index <= 0 Or Index > m_MaxFont Then
            Exit Sub
        End If

        If sFontNm = FontName Then
            sFontNm = vbNullString
        End If

        If lFontSet = FontCharset Then
            lFontSet = -1
        End If

        m_Fonts(Index) = sFontNm
        m_FontsSet(Index) = lFontSet

    End Sub

    ''' <summary>
    ''' Maps a CSS-style font-family list to a slot in the font table. Each table entry, with blank
    ''' entries compared as FontName, is checked against every listed family, trimmed and
    ''' case-insensitive, and the first matching table slot is returned. The table order wins over
    ''' the list order: with "SANS-SERIF" in slot 2 and "Arial" in slot 5, "Arial, sans-serif" gives
    ''' 2. When there is no match, the first family is looked up among the installed families and
    ''' appended as a new slot.
    ''' </summary>
    Private Function GetFontNumber(ByRef sTmp As String) As Short

        On Error GoTo ErrHndl

        Dim lCnt As Integer
        Dim i As Integer
        Dim lFontCount As Integer
        Dim sFontNames() As String = Nothing
        Dim sFont As String
        Dim lSetFont() As Integer = Nothing
        Dim sFontFamily() As String = Nothing
        Dim lFamilyCount As Integer
        Dim iLoop As Integer

        ' When the list yields no tokens, the function returns 0, which the import treats as "no
        ' font chosen".
        lFamilyCount = GetToken(sTmp, sFontFamily, ",")

        If lFamilyCount = 0 Then
            Exit Function
        End If

        lFontCount = GetFonts(sFontNames, lSetFont)

        For lCnt = 1 To lFontCount
            For i = 1 To lFamilyCount
                sFont = Trim(UCase(sFontNames(lCnt)))
                If sFont = vbNullString Then
                    sFont = Trim(UCase(FontName))
                End If
                If Trim(UCase(sFontFamily(i))) = sFont Then
                    GetFontNumber = lCnt
                    Exit Function
                End If
            Next i
        Next lCnt

        ' A full table cannot take another font, so 0 is returned.
        If lFontCount >= D_MaxFonts Then
            Exit Function
        End If

        ' Only the first family in the list is searched among the installed fonts. The stored name
        ' uses the installed family's own spelling, and its charset -1 means the default charset.
        For iLoop = 0 To FontFamily.Families.Length - 1
            With FontFamily.Families(iLoop)
                If UCase(Trim(sFontFamily(1))) = UCase(Trim(.Name)) Then
                    ReDim Preserve sFontNames(lFontCount + 1)
                    ReDim Preserve lSetFont(lFontCount + 1)
                    sFontNames(lFontCount + 1) = .Name
                    lSetFont(lFontCount + 1) = -1
                    SetFonts(sFontNames, lSetFont)
                    GetFontNumber = lFontCount + 1
                    Exit Function
                End If
            End With
        Next

        Exit Function

' Any error moves on to the next statement, so a failed lookup usually ends with 0 returned.
ErrHndl:
        Resume Next

    End Function

    ''' <summary>
    ''' Walks a list of SVG nodes recursively and imports each supported element. Style values
    ''' arrive ByVal, so changes made for one element or inside a group never reach the caller.
    ''' mat2d is ByRef, so nested calls share and update the caller's transform. For each element
    ''' the order is: stylesheet rule, then the style attribute, then the transform, then
    ''' presentation attributes, with later sources overriding earlier ones. The inherited values
    ''' are restored before the next sibling.
    ''' </summary>
    Private Sub ScanSVGDocument(ByVal xmlList As XmlNodeList, _
                                ByVal FillRGB As Integer, _
                                ByVal StrokeRGB As Integer, _
                                ByVal StrokeWidth As Double, _
                                ByVal FontSize As Double, _
                                ByRef mat2d As Double(,))

        On Error GoTo ErrHndl

        Dim oXmlElm As XmlElement
        Dim sElementName As String
        Dim sStyle As String
        Dim sx1 As Double, sy1 As Double, sx2 As Double, sy2 As Double
        Dim rx As Double, ry As Double
        Dim swidth As Double, sheight As Double
        Dim sID As String, sClass As String
        Dim sFill As String, sStroke As String
        Dim sThickness As String
        Dim sFontSize As String
        Dim sHref As String, sD As String, sPoints As String
        Dim dX() As Double = Nothing, dY() As Double = Nothing
        Dim sClassNames() As String = Nothing
        Dim sContent As String
        Dim bIsContainer As Boolean

        Dim OrigFillRGB As Integer, OrigStrokeRGB As Integer
        Dim OrigStrokeWidth As Double, OrigFontSize As Double
        Dim lObjects As Integer
        Dim lObject As Integer
        Dim iCounter As Integer
        Dim i As Integer
        Dim sTrans As String
        Dim bHasTransform As Boolean
        Dim dMatrix(3, 3) As Double
        Dim IDs() As Integer
        Dim iCol(0) As Integer
        Dim lColCnt As Integer = 0
        Dim lOpenPos As Integer
        Dim lClosePos As Integer
        Dim lCnt As Integer
        Dim bHasTSpan As Boolean
        Dim lCharSet As Integer
        Dim dTextSize As Double
        Dim lTextAngle As Double
        Dim dOpacity As Double
        Dim lPattern As Integer
        Dim bBold As Boolean
        Dim bItalic As Boolean
        Dim bUnderline As Boolean
        Dim bStrikeOut As Boolean
        Dim sTmp As String
        Dim iFontNom As Short
        Dim bHadText As Boolean
        Dim lLineStIn As Short
        Dim bPreserve As Boolean

        ' Non-element nodes such as text and comments are skipped by the TypeOf test below.
        If xmlList Is Nothing Then
            Exit Sub
        End If

        For iCounter = 0 To xmlList.Count - 1

            If TypeOf xmlList.ItemOf(iCounter) Is XmlElement Then

                oXmlElm = CType(xmlList.ItemOf(iCounter), XmlElement)

                sElementName = oXmlElm.Name

                If Len(sElementName) = 0 Then
                    Continue For
                End If

                bIsContainer = False
                ' IDs(1) receives the handle of a single imported object. PATH replaces the whole
                ' array because one path can produce several objects.
                ReDim IDs(1)

                ' These copies are put back at the end of the iteration, so one sibling's colours,
                ' width and size do not carry over to the next.
                OrigFillRGB = FillRGB
                OrigStrokeRGB = StrokeRGB
                OrigStrokeWidth = StrokeWidth
                OrigFontSize = FontSize

                sClass = oXmlElm.GetAttribute("class")

                ' The root-level style text that ImportSVGFile stores in m_sGenStyle becomes the
                ' stylesheet only when no DEFS style has been read and an element with a class is
                ' met.
                If m_sGenStyle <> vbNullString And m_Def = vbNullString And sClass <> vbNullString Then
                    m_Def = m_sGenStyle
                End If

                ' For each space-separated class name, the stylesheet is searched
                ' case-insensitively for ".name " or ".name{", and the text between the next "{"
                ' and "}" is applied. With ".st0{fill:red}.st1 {stroke:blue}" and class="st1",
                ' ".ST1 " is found and "stroke:blue" goes to GetStyle. Requiring the space or "{"
                ' keeps ".st1" from matching ".st10".
                If Len(m_Def) Then
                    If Len(sClass) Then
                        lCnt = GetToken(sClass, sClassNames, " ")
                        For i = 1 To lCnt
                            sClassNames(i) = Trim(sClassNames(i))
                            lOpenPos = InStr(UCase(m_Def), "." & UCase(sClassNames(i)) & " ")
                            If lOpenPos = 0 Then
                                lOpenPos = InStr(UCase(m_Def), "." & UCase(sClassNames(i)) & "{")
                            End If
                            If lOpenPos Then
                                lOpenPos = InStr(lOpenPos, UCase(m_Def), "{")
                                If lOpenPos Then
                                    lClosePos = InStr(lOpenPos, UCase(m_Def), "}")
                                    If lClosePos Then
                                        If lClosePos - lOpenPos - 1 > 0 Then
                                            sStyle = Mid(m_Def, lOpenPos + 1, lClosePos - lOpenPos - 1)
                                            If Len(sStyle) Then
                                                Call GetStyle(sStyle, FillRGB, lPattern, StrokeRGB,
                                                    StrokeWidth, FontSize, bBold, bItalic, bUnderline, bStrikeOut, _
                                                              iFontNom, False, False, False, False, False)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Else
                        ' Without a class attribute, the element name followed by a space or "{"
                        ' selects the rule, again taking the first occurrence in the stylesheet.
                        lOpenPos = InStr(UCase(m_Def), UCase(oXmlElm.Name) & " ")
                        If lOpenPos = 0 Then
                            lOpenPos = InStr(UCase(m_Def), UCase(oXmlElm.Name) & "{")
                        End If
                        If lOpenPos Then
                            lOpenPos = InStr(lOpenPos, UCase(m_Def), "{")
                            If lOpenPos Then
                                lClosePos = InStr(lOpenPos, UCase(m_Def), "}")
                                If lClosePos Then
                                    If lClosePos - lOpenPos - 1 > 0 Then
                                        sStyle = Mid(m_Def, lOpenPos + 1, lClosePos - lOpenPos - 1)
                                        If Len(sStyle) Then
                                            Call GetStyle(sStyle, FillRGB, lPattern, StrokeRGB,
                                                StrokeWidth, FontSize, bBold, bItalic, bUnderline, bStrikeOut, _
                                                          iFontNom, False, False, False, False, False)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' The inline style is applied after the stylesheet rule, so its values win.
                sStyle = oXmlElm.GetAttribute("style")
                If Len(sStyle) Then
                    Call GetStyle(sStyle, FillRGB, lPattern, StrokeRGB, StrokeWidth,
                        FontSize, bBold, bItalic, _
                                  bUnderline, bStrikeOut, iFontNom, _
                                  False, False, False, False, False)
                End If

                ' GS_Lab_Trans is called with the ids collected so far, while mat2d is still the
                ' parent's matrix. The parent's matrix is then saved in dMatrix before
                ' AnalyzeTransform combines the new transform into mat2d. The save is what allows
                ' the parent's matrix to be restored at the end of the iteration.
                sTrans = oXmlElm.GetAttribute("transform")
                If Len(sTrans) Then
                    GS_Lab_Trans(lColCnt, iCol, mat2d)
                    dMatrix = CType(Support.CopyArray(mat2d), Double(,))
                    bHasTransform = AnalyzeTransform(sTrans, mat2d)
                End If

                ' Presentation attributes are read after the style attribute, so fill, stroke and
                ' stroke-width here override values set by style.
                sFill = oXmlElm.GetAttribute("fill")
                If Len(sFill) Then
                    FillRGB = lColorByName(sFill)
                End If

                sStroke = oXmlElm.GetAttribute("stroke")
                If Len(sStroke) Then
                    StrokeRGB = lColorByName(sStroke)
                End If

                sThickness = oXmlElm.GetAttribute("stroke-width")
                If Len(sThickness) Then
                    StrokeWidth = lStrokeWidthByName(sThickness)
                End If

                sFontSize = oXmlElm.GetAttribute("font-size")
                If Len(sFontSize) Then
                    ' Sizes containing "pt" go through pFontSize on their leading number. Any
                    ' other size is converted like a y-coordinate by SVGValY.
                    If InStr(sFontSize, "pt") Then
                        FontSize = pFontSize(Val(sFontSize))
                    Else
                        FontSize = SVGValY(sFontSize)
                    End If
                End If
                ' m_FontSize keeps the size of the last element scanned, including the restored
                ' inherited value's source element.
                m_FontSize = FontSize

                ' The comparison is exact and case-sensitive: only "bold" turns bold on, and any
                ' other non-empty value, such as "700", turns it off.
                If oXmlElm.GetAttribute("font-weight") <> vbNullString Then
                    If oXmlElm.GetAttribute("font-weight") = "bold" Then
                        bBold = True
                    Else
                        bBold = False
                    End If
                End If

                If oXmlElm.GetAttribute("font-style") <> vbNullString Then
                    If oXmlElm.GetAttribute("font-style") = "italic" Then
                        bItalic = True
                    Else
                        bItalic = False
                    End If
                End If

                If oXmlElm.GetAttribute("font-family") <> vbNullString Then
                    sTmp = oXmlElm.GetAttribute("font-family")
                    iFontNom = GetFontNumber(sTmp)
                End If

                ' Exact string tests, so only "underline" alone or "line-through" alone sets a
                ' flag. A combined value such as "underline line-through" clears both.
                If oXmlElm.GetAttribute("text-decoration") <> vbNullString Then
                    If oXmlElm.GetAttribute("text-decoration") = "underline" Then
                        bUnderline = True
                    Else
                        bUnderline = False
                    End If
                    If oXmlElm.GetAttribute("text-decoration") = "line-through" Then
                        bStrikeOut = True
                    Else
                        bStrikeOut = False
                    End If
                End If

                ' xml:space is read per element and is not inherited. It decides below whether
                ' TEXT content keeps its surrounding spaces.
                sTmp = oXmlElm.GetAttribute("xml:space")
                If sTmp = "preserve" Then
                    bPreserve = True
                Else
                    bPreserve = False
                End If

                If oXmlElm.GetAttribute("stroke-dasharray") <> vbNullString Then
                    sTmp = oXmlElm.GetAttribute("stroke-dasharray")
                    lLineStIn = GetLineStyle(sTmp)
                Else
                    lLineStIn = 0
                End If

                If oXmlElm.GetAttribute("id") <> vbNullString Then
                    sID = oXmlElm.GetAttribute("id")
                Else
                    sID = vbNullString
                End If

                ' Reset so that an element which imports nothing leaves 0 in IDs(1).
                IDs(1) = 0

                ' The element name is matched trimmed and upper-cased. A prefixed name such as
                ' "svg:rect" matches no case and is ignored.
                Select Case Trim(UCase(sElementName))

                    Case "LINE"
                        sx1 = SVGValX(oXmlElm.GetAttribute("x1"))
                        sy1 = SVGValY(oXmlElm.GetAttribute("y1"))
                        sx2 = SVGValX(oXmlElm.GetAttribute("x2"))
                        sy2 = SVGValY(oXmlElm.GetAttribute("y2"))
                        IDs(1) = ImportLineToAvax(sx1, sy1, sx2, sy2, _
                            FillRGB, StrokeRGB, StrokeWidth, lLineStIn, mat2d)

                    Case "POLYLINE"
                        sPoints = oXmlElm.GetAttribute("points")
                        If GetPoints(sPoints, dX, dY) Then
                            IDs(1) = ImportPolylineToAvax(dX, dY, FillRGB, StrokeRGB,
                                StrokeWidth, lLineStIn, mat2d)
                        End If

                    Case "POLYGON"
                        ' Opacity from 0 to 1 is scaled to a percentage, so "0.4" gives 40.
                        ' fill-opacity takes precedence over opacity, and 100 is used when neither
                        ' is present.
                        If oXmlElm.GetAttribute("fill-opacity") <> vbNullString Then
                            dOpacity = 100 * Val(oXmlElm.GetAttribute("fill-opacity"))
                        ElseIf oXmlElm.GetAttribute("opacity") <> vbNullString Then
                            dOpacity = 100 * Val(oXmlElm.GetAttribute("opacity"))
                        Else
                            dOpacity = 100
                        End If
                        sPoints = oXmlElm.GetAttribute("points")
                        If GetPoints(sPoints, dX, dY) Then
                            ' The first point is repeated at the end, so the polygon is closed.
                            ReDim Preserve dX(UBound(dX) + 1) : ReDim Preserve dY(UBound(dY) + 1)
                            dX(UBound(dX)) = dX(1) : dY(UBound(dY)) = dY(1)
                            IDs(1) = ImportShapeToAvax(dX, dY, FillRGB, lPattern, StrokeRGB,
                                StrokeWidth, lLineStIn, dOpacity, mat2d)
                        End If

                    ' InnerText joins the text of all descendants, tspans included. Line breaks
                    ' are removed before any trimming.
                    Case "TEXT"
                        bHadText = True
                        sContent = oXmlElm.InnerText

                        Replacement(sContent, vbCr, "")
                        Replacement(sContent, vbLf, "")

                        If Not bPreserve Then
                            sContent = sContent.Trim()
                        End If

                        lCharSet = -1

                        If oXmlElm.NodeType <> XmlNodeType.Attribute Then
                            sx1 = SVGValX(oXmlElm.GetAttribute("x"))
                            sy1 = SVGValY(oXmlElm.GetAttribute("y"))
                            dTextSize = FontSize
                            bHasTSpan = False
                            ' Only element children are tested, so a TEXT element with plain text
                            ' alone goes to ImportTextToAvax. Any tspan child sends the whole
                            ' element to ImportDocumentToAvax instead.
                            For i = 0 To oXmlElm.ChildNodes.Count - 1
                                If oXmlElm.ChildNodes.Item(i).NodeType = XmlNodeType.Element Then
                                    If UCase(oXmlElm.ChildNodes.Item(i).Name) = "TSPAN" Then
                                        bHasTSpan = True
                                        Exit For
                                    End If
                                End If
                            Next i
                            If Not bHasTSpan Then
                                IDs(1) = ImportTextToAvax(sContent, sx1, sy1, dTextSize,
                                     lTextAngle, FillRGB, StrokeRGB, StrokeWidth, _
                                     bBold, bItalic, bUnderline, bStrikeOut, iFontNom, _
                                           lCharSet, mat2d)

                            Else
                                ' For the tspan path, the size is divided by SVGTextHeightFactor,
                                ' and a size of 0 becomes 1 instead.
                                If dTextSize = 0 Then dTextSize = 1 Else dTextSize = dTextSize / SVGTextHeightFactor
                                IDs(1) = ImportDocumentToAvax(oXmlElm, sx1, sy1, dTextSize,
                                    lTextAngle, FillRGB, StrokeWidth, bBold, bItalic, _
                                                  bUnderline, bStrikeOut, iFontNom, _
                                              bPreserve, mat2d)

                            End If
                        End If

                    Case "RECT"
                        sx1 = SVGValX(oXmlElm.GetAttribute("x"))
                        sy1 = SVGValY(oXmlElm.GetAttribute("y"))
                        swidth = SVGValX(oXmlElm.GetAttribute("width"))
                        sheight = SVGValY(oXmlElm.GetAttribute("height"))
                        rx = SVGValX(oXmlElm.GetAttribute("rx"))
                        ry = SVGValY(oXmlElm.GetAttribute("ry"))
                        IDs(1) = ImportRectToAvax(sx1, sy1, swidth, sheight,
                            rx, ry, FillRGB, StrokeRGB, StrokeWidth, lLineStIn, mat2d)

                    Case "CIRCLE"
                        sx1 = SVGValX(oXmlElm.GetAttribute("cx"))
                        sy1 = SVGValY(oXmlElm.GetAttribute("cy"))
                        rx = SVGValX(oXmlElm.GetAttribute("r"))
                        IDs(1) = ImportCircleToAvax(sx1, sy1, rx, _
                            FillRGB, StrokeRGB, StrokeWidth, lLineStIn, mat2d)

                    Case "ELLIPSE"
                        sx1 = SVGValX(oXmlElm.GetAttribute("cx"))
                        sy1 = SVGValY(oXmlElm.GetAttribute("cy"))
                        rx = SVGValX(oXmlElm.GetAttribute("rx"))
                        ry = SVGValY(oXmlElm.GetAttribute("ry"))
                        IDs(1) = ImportEllipseToAvax(sx1, sy1, rx, ry,
                             FillRGB, StrokeRGB, StrokeWidth, lLineStIn, mat2d)

                    ' ImportPathToAvax returns the whole id array, and its upper bound later tells
                    ' how many handles to collect.
                    Case "PATH"
                        sD = oXmlElm.GetAttribute("d")
                        IDs = ImportPathToAvax(sD, FillRGB, StrokeRGB,
                            StrokeWidth, lLineStIn, mat2d)

                    ' Every attribute whose name starts with "xlink:" is appended to sProp as
                    ' name="value", for example xlink:href="page.html", so objects imported from
                    ' the link's children carry it. The first entry goes into slot 1, and each
                    ' later entry extends the array by one.
                    Case "A"
                        For i = 0 To oXmlElm.Attributes.Count - 1
                            If oXmlElm.Attributes(i).Name.IndexOf("xlink:") = 0 Then
                                If sProp Is Nothing Then
                                    ReDim sProp(1)
                                Else
                                    ReDim Preserve sProp(sProp.Length)
                                End If
                                sHref = oXmlElm.GetAttribute(oXmlElm.Attributes(i).Name)
                                sProp(sProp.Length - 1) = oXmlElm.Attributes(i).Name & "=" & QuoteString(sHref)
                                bIsContainer = True
                            End If
                        Next

                        ' Children inherit the link element's computed style and the shared
                        ' matrix.
                        ScanSVGDocument(oXmlElm.ChildNodes, FillRGB, StrokeRGB, _
                                        StrokeWidth, FontSize, mat2d)

                        ' After the children have been imported, sProp is cut back to one empty
                        ' slot, so the link attributes apply only inside this element.
                        ReDim sProp(0)

                    Case "G"
                        bIsContainer = True

                        ' The handle counter is read before and after the recursion, bracketing
                        ' the objects created by the group's children.
                        lObjects = m_Handle
                        ScanSVGDocument(oXmlElm.ChildNodes, FillRGB, _
                                        StrokeRGB, StrokeWidth, FontSize, mat2d)
                        lObject = m_Handle
                        If lObject - lObjects > 1 Then
                        End If

                    ' Only the first STYLE child of DEFS is used. Its text replaces the
                    ' stylesheet, with CR, CRLF and tabs stripped so the rule searches above see a
                    ' single line. Because elements are scanned in document order, only elements
                    ' after this DEFS see its rules.
                    Case "DEFS"
                        If oXmlElm.ChildNodes.Count > 0 Then
                            For i = 0 To oXmlElm.ChildNodes.Count - 1
                                If UCase(oXmlElm.ChildNodes.Item(i).Name) = "STYLE" Then
                                    m_Def = oXmlElm.ChildNodes.Item(i).InnerText
                                    Replacement(m_Def, vbCrLf, vbNullString)
                                    Replacement(m_Def, vbTab, vbNullString)
                                    Replacement(m_Def, vbCr, vbNullString)
                                    Exit For
                                End If
                            Next
                        End If


                    ' The href comes from xlink:href or, failing that, d2p1:href. Forward slashes
                    ' become backslashes. A name without a backslash, or one starting ".\", is
                    ' taken relative to the SVG file's folder m_SvgPath. Any other path is tried
                    ' as given first and then under m_SvgPath. For example, "img/a.png" becomes
                    ' "img\a.png" and, if that is not found, m_SvgPath & "img\a.png". The image is
                    ' imported only if the final path is an existing file.
                    Case "IMAGE"
                        sx1 = SVGValX(oXmlElm.GetAttribute("x"))
                        sy1 = SVGValY(oXmlElm.GetAttribute("y"))
                        swidth = SVGValX(oXmlElm.GetAttribute("width"))
                        sheight = SVGValY(oXmlElm.GetAttribute("height"))
                        sHref = oXmlElm.GetAttribute("xlink:href")
                        If sHref = String.Empty Then sHref = oXmlElm.GetAttribute("d2p1:href")
                        If InStr(sHref, "/") Then
                            sHref = sHref.Replace("/", "\")
                        End If
                        If InStr(sHref, "\") = 0 Or InStr(sHref, ".\") = 1 Then
                            sHref = m_SvgPath & sHref
                        Else
                            If Not IsFile(sHref) Then
                                If IsFile(m_SvgPath & sHref) Then sHref = m_SvgPath & sHref
                            End If
                        End If

                        If IsFile(sHref) Then
                            IDs(1) = ImportImageToAvax(sHref, sx1, sy1, _
                                                     swidth, sheight, FillRGB, _
                                                     StrokeRGB, StrokeWidth)
                        End If

                    ' A nested svg element is treated as a plain container; its own viewBox and
                    ' size are not read here.
                    Case "SVG"
                        bIsContainer = True
                        ScanSVGDocument(oXmlElm.ChildNodes, FillRGB, StrokeRGB,
                                        StrokeWidth, FontSize, mat2d)

                End Select

                If IDs(1) <> 0 And sID <> vbNullString Then
                End If

                ' The handles of leaf elements are collected in iCol only while mat2d holds a
                ' transform. iCol grows by the number of ids, starting at slot 1, and lColCnt
                ' tracks how many slots are filled, for the next GS_Lab_Trans call.
                If Not bIsContainer And UBound(IDs) <> 0 Then
                    If ArrayHasTrans(mat2d) Then
                        ReDim Preserve iCol(lColCnt + UBound(IDs))
                        For i = 1 To UBound(IDs)
                            iCol(lColCnt + i) = IDs(i)
                        Next
                        lColCnt = lColCnt + UBound(IDs)
                    End If
                End If
                ' Restoring the inherited values keeps one element's styling out of its siblings.
                FillRGB = OrigFillRGB
                StrokeRGB = OrigStrokeRGB
                StrokeWidth = OrigStrokeWidth
                FontSize = OrigFontSize
                ' Font and pattern settings hold for their own element only.
                bBold = False : bItalic = False : bUnderline = False : bStrikeOut = False
                iFontNom = 0 : lPattern = 0
                ' The objects collected under the element's matrix are handed to GS_Lab_Trans
                ' before the saved parent matrix is copied back into mat2d.
                If bHasTransform Then
                    GS_Lab_Trans(lColCnt, iCol, mat2d)
                    mat2d = CType(Support.CopyArray(dMatrix), Double(,))
                End If
            End If

        Next iCounter

        ' Hands any handles still collected at this level to GS_Lab_Trans with the current matrix.
        GS_Lab_Trans(lColCnt, iCol, mat2d)

        If bHadText Then
        End If

        Exit Sub

ErrHndl:
        ' An error anywhere in an element resumes at the next statement, so the scan continues
        ' with partial values rather than stopping.
        Resume Next

    End Sub

    ''' <summary>
    ''' Returns 1 when the value is within 0.0001 of zero and 0 otherwise, so 0.00005 gives 1 and
    ''' -0.001 gives 0.
    ''' </summary>
    Private Function FnZero(ByRef fValue As Single) As Single
        If Math.Abs(fValue) < 0.0001 Then
            FnZero = 1
        Else
            FnZero = 0
        End If
    End Function

End Class
