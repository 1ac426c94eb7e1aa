' Turns parsed SVG geometry and text into drawing entities: point lists, lines, polylines, filled
' shapes, circles, plain text and multi-span text. Each import maps SVG coordinates through
' ToAvaxX/ToAvaxY, maps the stroke width to a 1–255 step count using m_InitUnit and
' m_DefStrokeWidth, and maps RGB values to palette indexes with NearestPaletteIndexColor. It then
' adds the entity through an Add_* call on layer m_iLayer with sProp and mat2d, and calls
' MainExplodeStr afterwards. Polyline and shape imports take vertices that GetPoints or
' GetCircleVertices have already converted. The text helpers measure glyph outlines for ascent and
' size.
Option Strict Off
Option Explicit On
Imports System.Xml

Partial Friend Class cSVGImport

	''' <summary>
	''' Parses an SVG point list into 1-based coordinate arrays that are already in drawing
	''' coordinates, and returns the number of points. Index 0 of each array is left unused.
	''' </summary>
	Private Function GetPoints(ByVal sPoints As String, ByRef xV() As Double, ByRef yV() As Double) As Integer
		Dim vPoints() As String
		Dim i As Integer
		Dim j As Integer
		Dim lPoints As Integer
		On Error GoTo ErrGetPoints
		' An empty string returns 0 before the arrays are resized, so the caller's arrays keep
		' whatever they held.
		If Len(sPoints) = 0 Then GetPoints = 0 : Exit Function
		vPoints = Nothing
		Replacement(sPoints, vbCrLf, " ")
		Replacement(sPoints, vbCr, " ")
		Replacement(sPoints, vbLf, " ")
		Replacement(sPoints, Chr(9), " ")
		Replacement(sPoints, ",", " ")
		Replacement(sPoints, "  ", " ")
		' Commas and whitespace all become single spaces and the numbers are read in pairs, so
		' "10,20 30,40" and "10 20 30 40" give the same points. An odd last number is skipped.
		i = GetToken(Trim(sPoints), vPoints, " ")
		' The arrays are first sized for the token count, which is more than the point count, and
		' then cut back to lPoints once the pairs are read. With 4 tokens they are sized 4 and
		' trimmed to 2.
		ReDim xV(i) : ReDim yV(i)
		If i = 0 Then GetPoints = 0 : Exit Function
		For j = 1 To i - 1 Step 2
			lPoints = lPoints + 1
			' Each value is read as an SVG length on its own axis first, and then mapped to
			' drawing space.
			xV(lPoints) = SVGValX(vPoints(j))
			yV(lPoints) = SVGValY(vPoints(j + 1))
			xV(lPoints) = ToAvaxX(xV(lPoints))
			yV(lPoints) = ToAvaxY(yV(lPoints))
		Next j
		ReDim Preserve xV(lPoints) : ReDim Preserve yV(lPoints)
		GetPoints = lPoints
		Exit Function
' Resume Next sends any failing step on to the following line, so a bad token leaves a default
' value in that slot rather than stopping the parse.
ErrGetPoints:
		Resume Next
	End Function

	''' <summary>
	''' Adds a single line entity between two SVG points at the shared _elevation, and returns the
	''' result of Add_Line. The endpoints are converted here, unlike the vertex arrays of the
	''' polyline and shape imports.
	''' </summary>
	Private Function ImportLineToAvax(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal FillRGB As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Double, ByVal iStyle As Short, ByRef mat2d(,) As Double) As Integer

		Dim iEntityType As Short

		Dim lIndex As Integer

		Dim iFillType As Short
		Dim iStrokeColor As Short
		Dim iStrokeWidth As Short
		Dim iLayer As Short

		Dim FillPattern As AvaxFill_t
		Dim OnlyVisible As Boolean
		Dim iShowFlags As Integer
		Dim lGroupCode_Renamed As Integer
		Dim lInside As Integer
		Dim lBackColor As Integer
		Dim lForeColor As Integer
		Dim lTypeFill As Integer
		Dim lMaxVertices As Integer
		Dim xShape(), yShape() As Double 'Vertices
		Dim ShapeMat(,) As Double
		Dim Closed As Boolean

		FillPattern = Nothing

		x1 = ToAvaxX(x1) : y1 = ToAvaxY(y1) : x2 = ToAvaxX(x2) : y2 = ToAvaxY(y2)
		iLayer = m_iLayer
		' In "px" units the width is taken as is. Otherwise it is expressed in steps of
		' m_DefStrokeWidth. For example, 0.5 with a default of 0.25 gives 2. CShort rounds to the
		' nearest whole number, ties to even, and throws if the quotient does not fit a Short.
		If m_InitUnit = "px" Then
			iStrokeWidth = CShort(StrokeWidth)
		Else
			' A zero default is written back to the shared field as 0.001, so the other imports
			' that divide by it see the same value from then on.
			If m_DefStrokeWidth = 0 Then m_DefStrokeWidth = 0.001
			iStrokeWidth = CShort(StrokeWidth / m_DefStrokeWidth)
		End If
		' Out-of-range results fall back to 1 and are not clamped to 255. So 0.4 rounds to 0 and
		' becomes 1, and 300 also becomes 1.
		If iStrokeWidth <= 0 Or iStrokeWidth > 255 Then iStrokeWidth = 1
		' -1 means no stroke. A line must still be drawn, so it is drawn in black.
		If StrokeRGB = -1 Then StrokeRGB = 0
		iStrokeColor = NearestPaletteIndexColor(StrokeRGB)
		'Add the line
		ImportLineToAvax = Add_Line(x1, y1, _elevation, x2, y2, _elevation, iStrokeColor, iStrokeWidth, iStyle, iLayer, sProp, mat2d)
		' MainExplodeStr runs after every entity is added in this file.
		MainExplodeStr()
	End Function

	''' <summary>
	''' Returns the upper bound of a Double array, or 0 when the array has never been dimensioned,
	''' because UBound then raises an error that the handler turns into 0.
	''' </summary>
	Private Function UboundDblX(ByRef a() As Double) As Integer
		On Error GoTo GetBound
		UboundDblX = UBound(a)
		Exit Function
GetBound:
		UboundDblX = 0
	End Function

	''' <summary>
	''' Adds an open polyline from 1-based vertex arrays that are already in drawing coordinates.
	''' Stroke width and colour follow the same rules as ImportLineToAvax.
	''' </summary>
	Private Function ImportPolylineToAvax(ByRef xp() As Double, ByRef yp() As Double, ByVal FillRGB As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Double, ByVal iStyle As Short, ByRef mat2d(,) As Double) As Integer
		Dim iEntityType As Short
		Dim lIndex, b As Integer
		Dim iFillType As Short
		Dim iStrokeColor As Short
		Dim iStrokeWidth As Short
		Dim iLayer As Short
		Dim v2(,) As Double
		Dim FillPattern As AvaxFill_t
		Dim OnlyVisible As Boolean
		Dim iShowFlags As Integer
		Dim lGroupCode_Renamed As Integer
		Dim lInside As Integer
		Dim lBackColor As Integer
		Dim lForeColor As Integer
		Dim lTypeFill As Integer
		Dim lMaxVertices As Integer
		Dim zShape() As Double
		Dim yShape() As Double
		Dim ShapeMat(,) As Double
		Dim Closed As Boolean

		' The z array matches xp in size and holds only zeros, so polyline vertices sit at z = 0
		' rather than at _elevation.
		ReDim zShape(UboundDblX(xp))
		FillPattern = Nothing

		iLayer = m_iLayer
		If m_InitUnit = "px" Then
			iStrokeWidth = CShort(StrokeWidth)
		Else
			If m_DefStrokeWidth = 0 Then m_DefStrokeWidth = 0.001
			iStrokeWidth = CShort(StrokeWidth / m_DefStrokeWidth)
		End If
		If iStrokeWidth <= 0 Or iStrokeWidth > 255 Then iStrokeWidth = 1
		If StrokeRGB = -1 Then StrokeRGB = 0
		iStrokeColor = NearestPaletteIndexColor(StrokeRGB)
		'Add the line
		ImportPolylineToAvax = Add_PolyLine(xp, yp, zShape, iStrokeColor, iStrokeWidth, iStyle, iLayer, sProp, mat2d)
		MainExplodeStr()
	End Function

	''' <summary>
	''' Adds a closed shape whose fill comes from FillRGB, an optional hatch index into sPatterns
	''' and an opacity percentage. The stroke is switched off when StrokeRGB is -1 or when the
	''' opacity is not 100. Vertices must already be in drawing coordinates.
	''' </summary>
	Private Function ImportShapeToAvax(ByRef xp() As Double, ByRef yp() As Double, ByVal FillRGB As Integer, ByVal FillPattern As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Double, ByVal iStyle As Short, ByVal OpacityPercentage As Double, ByRef mat2d(,) As Double) As Integer

		Dim iEntityType As Short
		Dim lIndex As Integer
		Dim iFillType As Short
		Dim iStrokeColor As Short
		Dim iStrokeWidth As Short
		Dim iLayer As Short
		Dim iMaterial As Short
		Dim FillPatt As AvaxFill_t
		Dim OnlyVisible As Boolean
		Dim iShowFlags As Integer
		Dim lGroupCode_Renamed As Integer
		Dim lInside As Integer
		Dim lBackColor As Integer
		Dim lForeColor As Integer
		Dim lTypeFill As Integer
		Dim lMaxVertices As Integer

		Dim zShape() As Double 'Vertices
		ReDim zShape(UboundDblX(xp)) 'save the vertices here
		'Filling Flags
		Dim fNoFill As Boolean 'fill color
		' FillRGB of -1 means no fill. Any other value sets the fill foreground to the nearest
		' palette index, whatever the opacity.
		If FillRGB = -1 Then
			fNoFill = True
		ElseIf OpacityPercentage <> 100 Then
			FillPatt.iInForeColor = NearestPaletteIndexColor(FillRGB)
		Else
			FillPatt.iInForeColor = NearestPaletteIndexColor(FillRGB)
		End If

		Dim ShapeFlags As Integer

		'added check for shape flag
		Dim fBorderOff As Boolean 'StrokeColor
		' A translucent shape is drawn without a border, so only its fill is shown.
		If StrokeRGB = -1 Or OpacityPercentage <> 100 Then fBorderOff = True

		'added check for pattern flag
		Dim patternPresent As Boolean
		Dim patternScaled As Boolean
		Dim FillPattNoScale As Boolean

		' The three pattern flags are always False here. Only the border and fill flags vary in
		' the lFlags word.
		FillPatt.lFlags = CreatePatternFlags(patternPresent, patternScaled, FillPattNoScale, fBorderOff, fNoFill)

		iLayer = m_iLayer
		If m_InitUnit = "px" Then
			iStrokeWidth = CShort(StrokeWidth)
		Else
			If m_DefStrokeWidth = 0 Then m_DefStrokeWidth = 0.001
			iStrokeWidth = CShort(StrokeWidth / m_DefStrokeWidth)
		End If
		' The comparison uses the raw values before -1 is mapped to black, so two equal colours,
		' including both being -1, make the fill type solid.
		If StrokeRGB = FillRGB Then FillPatt.iType = AvaxFillType.Solid_f
		If iStrokeWidth <= 0 Or iStrokeWidth > 255 Then iStrokeWidth = 1
		If StrokeRGB = -1 Then StrokeRGB = 0
		iStrokeColor = NearestPaletteIndexColor(StrokeRGB)
		' ExtractOff is a shared flag that stays True only for the duration of Add_Shape, and it
		' is cleared straight after the call.
		ExtractOff = True
		If FillPatt.iType = AvaxFillType.Solid_f Then
			If OpacityPercentage <> 100 Then 'Support for opacity percentage for solids
				' The opacity travels inside the pattern string. For example, 50 gives
				' "<OpacityPercent50>", with Trim removing the leading space that Str adds to
				' positive numbers.
				FillPatt.sPattern = "<OpacityPercent" & Trim(Str(OpacityPercentage)) & ">"
			End If
		End If
		' A non-zero pattern number replaces any opacity string with the hatch from sPatterns and
		' switches the type to PatSVG_f. The number must be a valid index into sPatterns.
		If FillPattern <> 0 Then
			FillPatt.iType = AvaxFillType.PatSVG_f
			FillPatt.sPattern = sPatterns(FillPattern)
		End If
		' Both the stroke index and the fill descriptor go to Add_Shape, and its return value
		' becomes this function's result.
		ImportShapeToAvax = Add_Shape(xp, yp, zShape, FillPatt, sProp, iStrokeColor, iStrokeWidth, iStyle, iLayer, AvaxShapeType.Any_s, mat2d)
		ExtractOff = False
		MainExplodeStr()
	End Function

	''' <summary>
	''' Adds one text entity at an SVG point, with an optional rotation and per-call font flags. It
	''' temporarily replaces the shared font settings and restores them afterwards. lCharSet is
	''' ByRef and is set to -1 for the caller.
	''' </summary>
	Private Function ImportTextToAvax(ByVal sText As String, ByVal X As Double, ByVal Y As Double, ByVal sHeight As Double, ByVal sAngle As Double, ByVal FillRGB As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Double, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef TextFontNumber As Short, ByRef lCharSet As Integer, ByRef mat2d(,) As Double) As Integer

		Dim iStyle As Short
		Dim lIndex As Integer
		Dim iRotFlags As Short
		Dim iFillType As Short
		Dim iStrokeColor As Short
		Dim iStrokeWidth As Short
		Dim iLayer As Short
		'Font variables
		Dim fSavedBold As Boolean
		Dim fSavedItalic As Boolean
		Dim fSavedUnderline As Boolean
		Dim fSavedStrikeOut As Boolean
		Dim lSavedCharset As Integer
		Dim iSavedFontNumber As Short
		Dim iFontNumber As Short
		Dim nDone As Short
		Dim TextSizeH As Double
		Dim TextSizeW As Double
		Dim lHeight As Double
		Dim ScaleH As Double
		Dim TRANSFMat_Renamed(,) As Double
		iStyle = 0
		sText = RTrim(sText)
		X = ToAvaxX(X) : Y = ToAvaxY(Y)
		' A font number of 0 means "use the importer's default font" m_iFontNumber.
		If TextFontNumber = 0 Then
			iFontNumber = m_iFontNumber
		Else
			iFontNumber = TextFontNumber
		End If
		ScaleH = c_TextInitHeight
		If ScaleH <= 0 Then ScaleH = 0.3
		' The SVG height is divided by the initial text height. For example, 6 with
		' c_TextInitHeight 0.3 gives 20. A non-positive constant falls back to 0.3.
		lHeight = sHeight / ScaleH
		lCharSet = -1
		If iFontNumber <= 0 Or iFontNumber > 255 Then iFontNumber = 1
		Replacement(sText, vbCrLf, vbCr)
		iLayer = m_iLayer
		If m_InitUnit = "px" Then
			iStrokeWidth = CShort(StrokeWidth)
		Else
			If m_DefStrokeWidth = 0 Then m_DefStrokeWidth = 0.001
			iStrokeWidth = CShort(StrokeWidth / m_DefStrokeWidth)
		End If
		If iStrokeWidth <= 0 Or iStrokeWidth > 255 Then iStrokeWidth = 1
		If FillRGB = -1 Then FillRGB = 0
		iStrokeColor = NearestPaletteIndexColor(FillRGB) 'Strokecolor is used as text color
		iRotFlags = 0
		' A 4×4 identity matrix, indexed 0 to 3, is used unless an angle is given. In that case it
		' becomes a rotation about the already converted insertion point, and iRotFlags tells
		' Add_Text to apply it.
		ReDim TRANSFMat_Renamed(3, 3)
		oMath1.MATidn(TRANSFMat_Renamed)
		If sAngle <> 0 Then
			nDone = 0
			oMath1.Rot2dMat(sAngle, X, Y, nDone, TRANSFMat_Renamed)
			iRotFlags = 1
		End If
		If lHeight <= 0 Then lHeight = 1
		' Width equals height, so the glyphs are not stretched.
		TextSizeH = lHeight : TextSizeW = lHeight
		If iFontNumber = 0 Then iFontNumber = 1
		'Save the current font settings
		iSavedFontNumber = FontNumber
		fSavedBold = FontBold
		fSavedItalic = FontItalic
		fSavedUnderline = FontUnderline
		fSavedStrikeOut = FontStrikethrough
		lSavedCharset = FontCharset
		' The caller's flags and the chosen font go into the shared font properties so that
		' Add_Text sees them. The saved values above are put back once the entity is added.
		FontBold = fBold
		FontItalic = fItalic
		FontUnderline = fUnderline
		FontStrikethrough = fStrikeOut
		FontCharset = lCharSet
		FontNumber = iFontNumber
		'Add the text
		ImportTextToAvax = Add_Text(sText, X, Y, _elevation, TextSizeH, TextSizeW, iRotFlags, TRANSFMat_Renamed, iFontNumber, iStrokeColor, iStrokeWidth, iStyle, iLayer, sProp, mat2d)
		' The font restore that follows runs after MainExplodeStr, so any processing inside
		' MainExplodeStr still sees this text's font.
		MainExplodeStr()
		'Restore the font settings
		FontBold = fSavedBold
		FontItalic = fSavedItalic
		FontUnderline = fSavedUnderline
		FontStrikethrough = fSavedStrikeOut
		FontCharset = lSavedCharset
		FontNumber = iSavedFontNumber
	End Function

	''' <summary>
	''' Builds one formatted text entity from a &lt;text&gt; element's &lt;tspan&gt; children. Each
	''' span is encoded into an inline tag string: &lt;b&gt;, &lt;i&gt;, &lt;u&gt; and &lt;st&gt;
	''' for styles, &lt;cN&gt; for colour, &lt;fN&gt; for font, &lt;sN&gt; for size, &lt;x&gt;,
	''' &lt;dx&gt; and &lt;dy&gt; for position, and &lt;super&gt;, &lt;sub&gt; or &lt;baseline&gt;
	''' for baseline shift. The result goes to Add_ShapeDocument. The ByRef style flags are changed
	''' per span by GetStyle and restored at the end.
	''' </summary>
	Private Function ImportDocumentToAvax(ByVal xmlItem As XmlElement, ByVal x As Double, ByVal y As Double, ByVal sFontHeight As Double, ByVal sAngle As Double, ByVal FillRGB As Integer, ByVal StrokeWidth As Double, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikethrough As Boolean, ByRef TextFontNumber As Short, ByVal preserveWhiteSpaces As Boolean, ByRef mat2d(,) As Double) As Integer
		'Imports a (possibly formatted) text
		Dim iRotFlags As Short
		Dim iFillColor As Short
		Dim iStrokeColor As Short
		Dim iStrokeWidth As Short
		Dim iLayer As Short
		Dim sTextH As String
		Dim sAttrValue As String
		Dim TextWidth As Double
		Dim TextSizeW As Double
		Dim iStyle As Short
		Dim iSpanFont As Short
		Dim lFillPattern As Integer
		Dim nDone As Short
		Dim TextSizeH As Double
		Dim AscentText As Double
		Dim zOrder As Integer = 0
		Dim ScaleH As Double
		Dim AfterHeight As Double
		Dim dAscent As Double
		Dim dDeltaX As Double
		Dim dDeltaY As Double
		Dim sFinalDocumentItem As String
		Dim sNoFormatText As String
		Dim TRANSFMat_Renamed(,) As Double
		Dim sDocument As String
		Dim oItem As XmlElement
		Dim lCount As Integer
		Dim sFontFamilyList As String = ""
		Dim spanX As Double
		Dim spanY As Double
		Dim firstspanx As Double
		Dim firstspany As Double
		Dim fFirstSpanXSet As Boolean
		Dim fFirstSpanYSet As Boolean
		Dim firstspanAscent As Double
		Dim curBaselineY As Double
		Dim bBoldShadow As Boolean
		Dim bItalicShadow As Boolean
		Dim bUnderlineShadow As Boolean
		Dim bStrikethroughShadow As Boolean
		Dim nSavedFillRGB As Integer
		Dim bBoldSet As Boolean
		Dim bItalicSet As Boolean
		Dim bUnderlineSet As Boolean
		Dim bStrikethroughSet As Boolean
		Dim sSpanStyle As String
		Dim sBaselineShift As String

		' TextWidth is taken from the view box width.
		ScaleH = c_TextInitHeight
		If ScaleH <= 0 Then ScaleH = 0.3
		TextWidth = m_ViewBoxWidth
		iLayer = m_iLayer
		If m_InitUnit = "px" Then
			iStrokeWidth = CShort(StrokeWidth)
		Else
			If m_DefStrokeWidth = 0 Then m_DefStrokeWidth = 0.001
			iStrokeWidth = CShort(StrokeWidth / m_DefStrokeWidth)
		End If
		If iStrokeWidth <= 0 Or iStrokeWidth > 255 Then iStrokeWidth = 1
		If FillRGB = -1 Then FillRGB = 0
		iStrokeColor = NearestPaletteIndexColor(FillRGB)
		iRotFlags = 0
		ReDim TRANSFMat_Renamed(3, 3)
		oMath1.MATidn(TRANSFMat_Renamed)
		' The matrix is rotated about the raw SVG point, before the conversion below. Only the
		' angle is read back from it later, through GetTransformationAngle.
		If sAngle <> 0 Then
			nDone = 0
			oMath1.Rot2dMat(sAngle, x, y, nDone, TRANSFMat_Renamed)
			iRotFlags = 1
		End If
		If TextFontNumber <= 0 Or TextFontNumber > 255 Then TextFontNumber = 1 'Regular font
		' curBaselineY starts at the converted insertion y and is updated by each span that gives
		' an absolute y, so that each vertical offset is relative to the previous line.
		x = ToAvaxX(x) : y = ToAvaxY(y)
		curBaselineY = y

		'set initial flag values
		bBoldShadow = fBold
		bItalicShadow = fItalic
		bUnderlineShadow = fUnderline
		bStrikethroughShadow = fStrikethrough
		' The base flags and colour are copied before GetStyle can change them. Each span's tags
		' are written relative to these copies.
		nSavedFillRGB = FillRGB

		' The document opens with tags for the base styles and the base colour, so every span
		' starts from the <text> element's own formatting.
		sFinalDocumentItem = Nothing

		'does this text have bold, italic or whatever?
		If (fBold = True) Then sFinalDocumentItem = sFinalDocumentItem & "<b>"
		If (fItalic = True) Then sFinalDocumentItem = sFinalDocumentItem & "<i>"
		If (fUnderline = True) Then sFinalDocumentItem = sFinalDocumentItem & "<u>"
		If (fStrikethrough = True) Then sFinalDocumentItem = sFinalDocumentItem & "<st>"

		' scan the <tspan> elements of the current <text> element
		' for the leftmost column and the lowest baseline
		firstspanx = x
		' firstspany starts at 0 and keeps the smallest negated span y, so it only moves when a
		' span's negated y is below 0.
		firstspany = 0
		fFirstSpanXSet = True
		fFirstSpanYSet = True

		iFillColor = NearestPaletteIndexColor(FillRGB)
		sFinalDocumentItem = sFinalDocumentItem & "<c" & CStr(iStrokeColor) & ">"

		' First pass, over tspans with non-empty text only. It finds the leftmost x, which the
		' second pass uses as the origin for the "<x…>" offsets. fFirstSpanXSet is always True here,
		' so only the comparison decides.
		For lCount = 0 To xmlItem.ChildNodes.Count - 1
			' Text nodes directly under <text> are skipped in both passes. Only non-empty <tspan>
			' elements contribute text.
			If (xmlItem.ChildNodes(lCount).NodeType = XmlNodeType.Text) Then
				'this is a text node attached to the <text>
				Continue For
			ElseIf (xmlItem.ChildNodes(lCount).NodeType = XmlNodeType.Element) Then
				oItem = xmlItem.ChildNodes(lCount)
				If (preserveWhiteSpaces = True) Then
					sDocument = oItem.InnerText
				Else
					sDocument = oItem.InnerText.Trim()
				End If
				' GetAttribute returns an empty string for a missing attribute, and VB treats an
				' empty string as equal to Nothing. So these tests skip spans that are empty and
				' attributes that are absent or empty alike.
				If (sDocument <> Nothing And UCase(oItem.Name) = "TSPAN") Then
					If oItem.GetAttribute("x") <> Nothing Then
						spanX = ToAvaxX(SVGValX(oItem.GetAttribute("x")))
						'is this leftmost column?
						If ((firstspanx >= spanX) Or (fFirstSpanXSet = False)) Then
							fFirstSpanXSet = True
							firstspanx = spanX
						End If
					End If
					If oItem.GetAttribute("y") <> Nothing Then
						' The converted y is negated before it is compared.
						spanY = -ToAvaxY(SVGValY(oItem.GetAttribute("y")))
						'new line?
						If ((firstspany > spanY) Or (fFirstSpanYSet = False)) Then
							fFirstSpanYSet = True
							firstspany = spanY
						End If
					End If
				End If
			End If
		Next lCount

		' The flag is reset so that firstspanAscent is captured from the first span in this pass
		' that has an absolute y.
		fFirstSpanYSet = False
		For lCount = 0 To xmlItem.ChildNodes.Count - 1
			sNoFormatText = Nothing
			If (xmlItem.ChildNodes(lCount).NodeType = XmlNodeType.Text) Then
				Continue For
			ElseIf (xmlItem.ChildNodes(lCount).NodeType = XmlNodeType.Element) Then
				oItem = xmlItem.ChildNodes(lCount)
				If (preserveWhiteSpaces = True) Then
					sDocument = oItem.InnerText
				Else
					sDocument = oItem.InnerText.Trim()
				End If
				' Literal angle brackets in the span text are doubled, so "a<b" becomes "a<<b" and
				' is not read as a formatting tag.
				Replacement(sDocument, "<", "<<")
				Replacement(sDocument, ">", ">>")
				If (sDocument <> Nothing And UCase(oItem.Name) = "TSPAN") Then
					Replacement(sDocument, vbCrLf, vbCr)
					sSpanStyle = oItem.GetAttribute("style")
					' Without a style attribute, a style string is assembled from the presentation
					' attributes. For example, fill="red" and font-size="12" give
					' style="fill:red;font-size:12" once the trailing semicolon is dropped.
					If (Len(sSpanStyle) = 0) Then
						' Directly extract all important attributes in <tspan>
						sAttrValue = oItem.GetAttribute("fill")
						If (sAttrValue = Nothing) = False Then
							sSpanStyle &= "fill:" & sAttrValue & ";"
						End If
						sAttrValue = oItem.GetAttribute("font-size")
						If (sAttrValue = Nothing) = False Then
							sSpanStyle &= "font-size:" & sAttrValue & ";"
						End If
						sAttrValue = oItem.GetAttribute("font-weight")
						If (sAttrValue = Nothing) = False Then
							sSpanStyle &= "font-weight:" & sAttrValue & ";"
						End If
						sAttrValue = oItem.GetAttribute("font-style")
						If (sAttrValue = Nothing) = False Then
							sSpanStyle &= "font-style:" & sAttrValue & ";"
						End If
						sAttrValue = oItem.GetAttribute("font-family")
						If (sAttrValue = Nothing) = False Then
							' sFontFamilyList is declared outside the loop, so a family set by one
							' span stays in effect for later spans that do not name one.
							sFontFamilyList = sAttrValue
							sSpanStyle &= "font-family:" & sAttrValue & ";"
						End If
						sAttrValue = oItem.GetAttribute("text-decoration")
						If (sAttrValue = Nothing) = False Then
							sSpanStyle &= "text-decoration:" & sAttrValue & ";"
						End If

						If sSpanStyle <> Nothing Then
							sSpanStyle = "style=""" & Left(sSpanStyle, Len(sSpanStyle) - 1) & """"
						End If
					End If
					sBaselineShift = oItem.GetAttribute("baseline-shift")
					If (Len(sSpanStyle) <> 0) Then
						' GetStyle writes the span's colour, pattern, size and style flags into
						' these variables. It also writes the bBoldSet to bStrikethroughSet flags,
						' which record whether the style named each property, so that only named
						' properties produce tags below.
						GetStyle(sSpanStyle, FillRGB, lFillPattern, 0, 0, AfterHeight, fBold, fItalic, fUnderline, fStrikethrough, iSpanFont, bBoldSet, bItalicSet, bUnderlineSet, bStrikethroughSet, True)
						GetFontName(iSpanFont, sFontFamilyList, 0)
					End If
					dDeltaX = SVGValX(oItem.GetAttribute("dx"))
					' A zero dx lets an absolute x be written as an offset from the leftmost
					' column. For example, a leftmost x of 100 and a span x of 130 give "<x30>". A
					' non-zero dx is passed on as written.
					If dDeltaX = 0 Then
						If oItem.GetAttribute("x") <> Nothing Then
							spanX = ToAvaxX(SVGValX(oItem.GetAttribute("x")))
							sFinalDocumentItem = sFinalDocumentItem & "<x" & Trim(Str(spanX - firstspanx)) & ">"
						End If
					Else
						sFinalDocumentItem = sFinalDocumentItem & "<dx" & Trim(Str(dDeltaX)) & ">"
					End If
					If (AscentText = 0) Then
						AscentText = TextAscent(sFontFamilyList, AfterHeight, fBold, fItalic, fUnderline, fStrikethrough) / 0.3
					Else
						AscentText = 0
					End If
					dDeltaY = SVGValY(oItem.GetAttribute("dy"))
					If dDeltaY = 0 Then
						If oItem.GetAttribute("y") <> Nothing Then
							spanY = ToAvaxY(SVGValY(oItem.GetAttribute("y")))
							dAscent = TextAscent(sFontFamilyList, AfterHeight, fBold, fItalic, fUnderline, fStrikethrough)
							If (fFirstSpanYSet = False) Then
								firstspanAscent = dAscent
								fFirstSpanYSet = True
							End If
							' The baseline gap comes from the drop in y less the new ascent. From
							' curBaselineY 0, a span at y -20 with ascent 3 gives dy 17 and a
							' baseline of -17. A next span at -40 with ascent 3 then gives dy 20.
							dDeltaY = curBaselineY - spanY - dAscent
							curBaselineY = spanY + dAscent
						End If
					End If
					' Every span gets a <dy> tag. It is "<dy0>" when it has neither dy nor y.
					sFinalDocumentItem = sFinalDocumentItem & "<dy" & Trim(Str(dDeltaY)) & ">"

					'Apply text properties
					If (Len(sSpanStyle) <> 0) Then
						'color change?
						If (FillRGB > -1) Then
							' sNoFormatText collects the tags that undo this span's formatting,
							' and it is appended after the span text. For example, a bold span
							' inside non-bold text becomes "<b>text</b>", so the next span starts
							' from the base format again. The colour is reset to the base fill
							' index iFillColor.
							sNoFormatText = sNoFormatText & "<c" & CStr(iFillColor) & ">"
							iStrokeColor = NearestPaletteIndexColor(FillRGB)
							sFinalDocumentItem = sFinalDocumentItem & "<c" & CStr(iStrokeColor) & ">"
						End If
						' A tag is written only when the span's flag differs from the base flag.
						' The opposite tag is queued in sNoFormatText, so after the span the style
						' returns to the base state.
						If bBoldSet Then
							If (bBoldShadow = True And fBold = False) Then
								sFinalDocumentItem = sFinalDocumentItem & "</b>"
								sNoFormatText = sNoFormatText & "<b>"
							ElseIf (bBoldShadow = False And fBold = True) Then
								sFinalDocumentItem = sFinalDocumentItem & "<b>"
								sNoFormatText = sNoFormatText & "</b>"
							End If
						End If
						If bItalicSet Then
							If (bItalicShadow = True And fItalic = False) Then
								sFinalDocumentItem = sFinalDocumentItem & "</i>"
								sNoFormatText = sNoFormatText & "<i>"
							ElseIf (bItalicShadow = False And fItalic = True) Then
								sFinalDocumentItem = sFinalDocumentItem & "<i>"
								sNoFormatText = sNoFormatText & "</i>"
							End If
						End If
						If bUnderlineSet Then
							If (bUnderlineShadow = True And fUnderline = False) Then
								sFinalDocumentItem = sFinalDocumentItem & "</u>"
								sNoFormatText = sNoFormatText & "<u>"
							ElseIf (bUnderlineShadow = False And fUnderline = True) Then
								sFinalDocumentItem = sFinalDocumentItem & "<u>"
								sNoFormatText = sNoFormatText & "</u>"
							End If
						End If
						If bStrikethroughSet Then
							If (bStrikethroughShadow = True And fStrikethrough = False) Then
								sFinalDocumentItem = sFinalDocumentItem & "</st>"
								sNoFormatText = sNoFormatText & "<st>"
							ElseIf (bStrikethroughShadow = False And fStrikethrough = True) Then
								sFinalDocumentItem = sFinalDocumentItem & "<st>"
								sNoFormatText = sNoFormatText & "</st>"
							End If
						End If
						' Font numbers outside 1–255 fall back to the base font, so they produce
						' no font tag.
						If (iSpanFont <= 0 Or iSpanFont > 255) Then iSpanFont = TextFontNumber

						'font change?
						If (iSpanFont <> TextFontNumber) Then
							' change to new font for just this item
							sFinalDocumentItem = sFinalDocumentItem & "<f" & CStr(iSpanFont) & ">"
							' change back to original font
							sNoFormatText = sNoFormatText & "<f" & CStr(TextFontNumber) & ">"
						End If
						If (AfterHeight > 0) Then
							If (sFontHeight <> AfterHeight) Then
								' The first span whose size differs sets TextSizeH to its ratio to
								' the base height and is written as "<s1>". Later sizes are
								' written relative to that ratio. With base 10 and a first span of
								' 20, the ratio is 2, and a later span of 30 gives "<s15>".
								If (TextSizeH = 0) Then
									TextSizeH = AfterHeight / sFontHeight
									sTextH = "1"
								Else
									sTextH = Trim(Str(AfterHeight / TextSizeH))
								End If
								sFinalDocumentItem = sFinalDocumentItem & "<s" & sTextH & ">"
								sNoFormatText = sNoFormatText & "<s1>"
							End If
						End If
					End If
					'is it a super or sub part of the text?
					If (sBaselineShift <> Nothing) Then
						' The match ignores case. Values other than "super" and "sub" add no tag,
						' and either shift is undone with "<baseline>" after the span.
						Select Case LCase(sBaselineShift)
							Case "super"
								sFinalDocumentItem = sFinalDocumentItem & "<super>"
								sNoFormatText = sNoFormatText & "<baseline>"
							Case "sub"
								sFinalDocumentItem = sFinalDocumentItem & "<sub>"
								sNoFormatText = sNoFormatText & "<baseline>"
						End Select
					End If
					' Span text is followed by its undo tags, which restore the colour, styles,
					' font, size and baseline before the next span.
					sFinalDocumentItem = sFinalDocumentItem & sDocument & sNoFormatText
				End If
			End If
		Next lCount
		iStyle = 0
		' The base height is scaled by the same initial text height as in ImportTextToAvax, and it
		' is passed as the document height.
		sFontHeight = sFontHeight / ScaleH
		If iRotFlags = 1 Then
			' Only the rotation angle of the matrix is passed on, or 0 when no rotation was
			' applied.
			sAngle = oMath1.GetTransformationAngle(TRANSFMat_Renamed)
		Else
			sAngle = 0
		End If
		TextSizeW = 0
		' The document is anchored at the leftmost span column and the converted insertion y, with
		' width 0 and the base fill colour index.
		ImportDocumentToAvax = Add_ShapeDocument(sFinalDocumentItem, firstspanx, y, _elevation, TextSizeW, sFontHeight, sAngle, sProp, TextFontNumber, iFillColor, iStrokeWidth, iStyle, iLayer, zOrder, mat2d)
		' The lines after this call put the caller's ByRef style flags back, undoing any changes
		' GetStyle made while the spans were processed.
		MainExplodeStr()

		'restore saved flag values
		fBold = bBoldShadow
		fItalic = bItalicShadow
		fUnderline = bUnderlineShadow
		fStrikethrough = bStrikethroughShadow
		FillRGB = nSavedFillRGB

	End Function

	''' <summary>
	''' Measures a font's ascent at the given scale. It takes the bounds of "f" and of "$" and
	''' returns the top of "$" minus the bottom of "f". Min0x and Max0x are overwritten by both
	''' calls and are not used.
	''' </summary>
	Private Function TextAscent(ByRef sFontName As String, ByRef TextScale As Double, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean) As Double
		Dim Min1x As Double
		Dim Min1y As Double
		Dim Max1x As Double
		Dim Max1y As Double
		Dim Min0x As Double
		Dim Min0y As Double
		Dim Max0x As Double
		Dim Max0y As Double
		Dim sTextAscent As String

		'The string to detect top height of letters is "f"
		sTextAscent = "f"
		GetTextBorder(sTextAscent, Min0x, Min1y, Max0x, Max1y, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut)
		'The string to detect the font's baseline is "$"
		sTextAscent = "$"
		GetTextBorder(sTextAscent, Min0x, Min0y, Max0x, Max0y, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut)
		TextAscent = Max0y - Min1y
	End Function

	''' <summary>
	''' Returns the height of "@$" in the given font, enlarged by a factor of 1.17.
	''' </summary>
	Private Function TextMaxHeight(ByRef sFontName As String, ByRef TextScale As Double, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean) As Double
		Dim sTextHeight As String
		sTextHeight = "@$"
		TextMaxHeight = 1.17 * TextHeight(sTextHeight, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut)
	End Function

	''' <summary>
	''' Returns only the height part of TextSize, discarding the width.
	''' </summary>
	Private Function TextHeight(ByRef sText As String, ByRef sFontName As String, ByRef TextScale As Double, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean) As Double
		'Returns the height of a string of text
		Dim Width As Double
		Dim Height As Double

		TextSize(sText, Width, Height, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut)
		TextHeight = Height
	End Function

	''' <summary>
	''' Returns the outline bounds of a string, with the width padded. Leading and trailing blanks
	''' add the measured width of a space for each blank. Otherwise the width grows by one and a
	''' half times the width of ".".
	''' </summary>
	Private Sub TextSize(ByVal sText As String, ByRef Width As Double, ByRef Height As Double, ByRef sFontName As String, ByRef TextScale As Double, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean)
		'Calculates the width and height of a given text in a given font
		Dim Maxx As Double
		Dim Minx As Double
		Dim Maxy As Double
		Dim Miny As Double
		Dim Maxxt As Double
		Dim Minxt As Double
		Dim Minyt As Double
		Dim Maxyt As Double
		Dim ExtensionLength As Double
		Dim ExtensionStart As Double
		Dim ExtensionEnd As Double
		Dim BlankCharsNumber As Short

		GetTextBorder(sText, Minx, Miny, Maxx, Maxy, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut)
		Width = Maxx - Minx
		Height = Maxy - Miny
		' Trim removes only leading and trailing spaces, so only those are counted. The space
		' width is the extent of "a a" minus twice that of "a". For example, 2.5 − 2 × 1.0 = 0.5,
		' so " hi " gains 2 × 0.5 = 1.0.
		If Len(sText) > Len(Trim(sText)) Then
			GetTextBorder("a a", Minxt, Minyt, Maxxt, Maxyt, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut)

			GetTextBorder("a", ExtensionStart, Minyt, ExtensionEnd, Maxyt, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut)
			ExtensionLength = Maxxt - Minxt - 2 * (ExtensionEnd - ExtensionStart)
			BlankCharsNumber = CShort(Len(sText) - Len(Trim(sText)))
			Width = Width + BlankCharsNumber * ExtensionLength
		Else

			GetTextBorder(".", Minxt, Minyt, Maxxt, Maxyt, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut)
			Width = Width + 1.5 * (Maxxt - Minxt)
		End If
	End Sub

	''' <summary>
	''' Gets a string's outline segments and returns the box that contains all of their endpoints.
	''' </summary>
	Private Sub GetTextBorder(ByVal sText As String, ByRef Minx As Double, ByRef Miny As Double, ByRef Maxx As Double, ByRef Maxy As Double, ByRef sFontName As String, ByRef TextScale As Double, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean)
		Dim xl1() As Double
		Dim yl1() As Double
		Dim xl2() As Double
		Dim yl2() As Double
		GetTextVectors(sText, sFontName, TextScale, fBold, fItalic, fUnderline, fStrikeOut, xl1, yl1, xl2, yl2)
		GetLinesBorder(xl1, yl1, xl2, yl2, Minx, Miny, Maxx, Maxy)
	End Sub

	''' <summary>
	''' Takes the bounds of the segment start points and of the end points separately through
	''' VerticesBorder, then merges the two boxes.
	''' </summary>
	Private Sub GetLinesBorder(ByRef x1() As Double, ByRef y1() As Double, ByRef x2() As Double, ByRef y2() As Double, ByRef Minx As Double, ByRef Miny As Double, ByRef Maxx As Double, ByRef Maxy As Double)
		Dim Min1x As Double
		Dim Min1y As Double
		Dim Max1x As Double
		Dim Max1y As Double
		Dim Min2x As Double
		Dim Min2y As Double
		Dim Max2x As Double
		Dim Max2y As Double
		oMath1.VerticesBorder(x1, y1, Min1x, Min1y, Max1x, Max1y)
		oMath1.VerticesBorder(x2, y2, Min2x, Min2y, Max2x, Max2y)

		If Min1x < Min2x Then Minx = Min1x Else Minx = Min2x
		If Max1x > Max2x Then Maxx = Max1x Else Maxx = Max2x
		If Min1y < Min2y Then Miny = Min1y Else Miny = Min2y
		If Max1y > Max2y Then Maxy = Max1y Else Maxy = Max2y
	End Sub

	Private Function GetTextVectors(ByRef sText As String, ByRef sFontName As String, ByRef TextScale As Double, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef x1() As Double, ByRef y1() As Double, ByRef x2() As Double, ByRef y2() As Double) As Integer
		Dim Txtscale2 As Double
		' Empty text or a non-positive scale returns 0 and leaves the output arrays as they were
		' passed in.
		If Len(sText) = 0 Or TextScale <= 0 Then Exit Function

		Txtscale2 = TextScale * 0.6 'Convert the text to be 0.6 of the original

		If Txtscale2 <= 0 Then Exit Function
		GetTextVectors = GetTextVectorsAPI(sText, sFontName, Txtscale2, fBold, fItalic, fUnderline, fStrikeOut, x1, y1, x2, y2, avIndex)
	End Function

	''' <summary>
	''' Fills four 1-based arrays with the start and end points of atotphrase segments, unpacked
	''' from the integer buffer Hi, and returns the segment count. sFontName is ByVal, so the
	''' default font substituted below does not reach the caller.
	''' </summary>
	Public Function GetTextVectorsAPI(ByVal sText As String, ByVal sFontName As String, ByRef TxtHeight As Double, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikethrough As Boolean, ByRef x1() As Double, ByRef y1() As Double, ByRef x2() As Double, ByRef y2() As Double, ByRef mIndex As Integer) As Integer
		'pass a string of text to the function along with a font type
		'pass back 2 floating point arrays
		Dim a1 As Integer
		Dim a2 As Integer
		Dim Hi() As Integer
		Dim atotphrase As Integer
		Dim ilalength As Integer
		Dim iCount As Integer
		Dim TextScale As Double
		Dim iSlant As Integer
		Dim iUline As Integer
		Dim ilnthru As Integer
		Dim iOutline As Integer
		Dim lWeight As Integer
		Dim iFontStyle As Integer
		Dim i As Integer

		' check for a carriage return at the end of the text
		If (Right(sText, 1) = vbCr) Then
			' A single trailing carriage return is removed, so a text ending in a line break
			' measures like the same text without it.
			sText = Mid(sText, 1, Len(sText) - 1)
		End If
		' check if the font is blank
		If sFontName = Nothing Then
			sFontName = FontName
		End If
		TextScale = 1.04
		If fItalic Then iSlant = 1 Else iSlant = 0
		If fUnderline Then iUline = 1 Else iUline = 0
		If fStrikethrough Then ilnthru = 1 Else ilnthru = 0
		iFontStyle = 1
		If (iFontStyle < 0 Or iFontStyle > 2) Then iFontStyle = 1
		iOutline = 0
		If (fBold = True) Then
			lWeight = c_BoldText
		Else
			lWeight = c_NormalText
		End If
		' The height is expressed in ten-thousandths, the same fixed-point scale that the segment
		' values in Hi are divided by below.
		ilalength = CInt(TxtHeight * 10000)
		If atotphrase = 0 Then
			atotphrase = 4
			ReDim Hi(atotphrase)
			Hi(1) = a1
			Hi(2) = a2
			Hi(3) = a1
			Hi(4) = a2
		End If
		If (atotphrase <> 0) Then
			ReDim Hi(atotphrase * 4 - 1)
		End If

		ReDim x1(atotphrase)
		ReDim y1(atotphrase)
		ReDim x2(atotphrase)
		ReDim y2(atotphrase)
		iCount = 0
		' Segment n reads four consecutive integers starting at index 4(n−1). With atotphrase 4, i
		' runs 1, 5, 9 and 13, and the last read is Hi(15), the upper bound of the buffer.
		For i = 1 To atotphrase * 4 Step 4
			iCount = iCount + 1
			x1(iCount) = CSng(Hi(i - 1)) / 10000.0
			y1(iCount) = CSng(Hi(i)) / 10000.0
			x2(iCount) = CSng(Hi(i + 1)) / 10000.0
			y2(iCount) = CSng(Hi(i + 2)) / 10000.0
		Next
		GetTextVectorsAPI = atotphrase
	End Function

	''' <summary>
	''' Draws an SVG circle. An unfilled circle becomes a native circle entity. A filled one is
	''' approximated by a polygon and passed to ImportShapeToAvax. The centre is converted to
	''' drawing coordinates, but the radius is used as given.
	''' </summary>
	Private Function ImportCircleToAvax(ByVal x1 As Double, ByVal y1 As Double, ByVal r1 As Double, ByVal FillRGB As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Double, ByVal iStyle As Short, ByRef mat2d(,) As Double) As Integer
		Dim iEntityType As Short
		Dim lIndex As Integer
		Dim iFillType As Short
		Dim iStrokeColor As Short
		Dim iStrokeWidth As Short
		Dim iLayer As Short
		Dim iMaterial As Short
		Dim xShape() As Double
		Dim yShape() As Double
		Dim zShape() As Double
		Dim FillPattern As Integer
		Dim FillPatt As AvaxFill_t
		Dim NumArcSegments As Integer
		Dim OpacityPercent As Double

		NumArcSegments = c_CircleSectors
		x1 = ToAvaxX(x1) : y1 = ToAvaxY(y1)
		iLayer = m_iLayer
		If m_InitUnit = "px" Then
			iStrokeWidth = CShort(StrokeWidth)
		Else
			If m_DefStrokeWidth = 0 Then m_DefStrokeWidth = 0.001
			iStrokeWidth = CShort(StrokeWidth / m_DefStrokeWidth)
		End If
		If iStrokeWidth <= 0 Or iStrokeWidth > 255 Then iStrokeWidth = 1
		' Only the native-circle path uses this index. The shape path receives the raw StrokeRGB
		' and resolves its own colour.
		iStrokeColor = NearestPaletteIndexColor(IIf(StrokeRGB = -1, 0, StrokeRGB))
		FillPatt = Nothing
		OpacityPercent = 100
		If FillRGB <> -1 Then
			Dim ArcSegmentsLength2 As Double
			' With a segment length set, the count is the circumference divided by it, rounded
			' down and then clamped. For example, r = 10 and a length of 2 give 62.8 / 2 = 31.4,
			' so 31 before clamping. With length 0, c_CircleSectors is used.
			If ArcSegmentsLength <> 0 Then
				ArcSegmentsLength2 = 2 * Math.PI * r1
				NumArcSegments = CInt(Int(ArcSegmentsLength2 / ArcSegmentsLength))
				If NumArcSegments < c_MinCircleSectors Then NumArcSegments = c_MinCircleSectors
				If NumArcSegments > c_MaxCircleSectors Then NumArcSegments = c_MaxCircleSectors
			End If
			' If GetCircleVertices reports failure, nothing is added and the function returns 0.
			' FillPattern is 0 and the opacity is 100 here, so the shape gets a plain fill.
			If oMath1.GetCircleVertices(x1, y1, r1, NumArcSegments, xShape, yShape, zShape) Then
				' A StrokeRGB of -1 reaches the shape import as "no stroke".
				ImportCircleToAvax = ImportShapeToAvax(xShape, yShape, FillRGB, FillPattern, StrokeRGB, StrokeWidth, iStyle, OpacityPercent, mat2d)
			End If
		Else 'not filled
			Dim lForced As Boolean
			lForced = False
			' The native circle keeps the shared _elevation, like the line import.
			ImportCircleToAvax = Add_Circle(x1, y1, _elevation, r1, iStrokeColor, iStrokeWidth, iStyle, iLayer, sProp, mat2d)
		End If
		' On the filled path MainExplodeStr runs twice: once inside ImportShapeToAvax and once
		' more here.
		MainExplodeStr()
	End Function
End Class
