' Reads an SVG file into an XmlDocument, derives page size, units, viewBox and a default stroke
' width from the root element, then passes the root's children to ScanSVGDocument with an identity
' matrix. Small helpers format numbers and ids and flip Y for output. The class also keeps a color
' palette and a set of line styles of the form "NAME, value, value, ...". Each is filled with
' defaults when its count is zero. Palette lookups pass through cCheckWithBackground, so a color
' equal to the current screen or paper background is swapped. Line-style changes refresh the
' complex-style flags and rewrite ltype.opt through RefreshLineStylesData.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class cSVGImport
	
	Private avIndex As Integer = 1
    Private m_Handle As Integer = 0
	
    ''' <summary>
    ''' Chooses the branch in ToSvgY: False negates Y (Y-up drawing), True keeps Y and adds m_Dy.
    ''' </summary>
    Private Property OriginTopLeft() As Boolean
        Get
            Return m_OriginTopLeft
        End Get
        Set(ByVal value As Boolean)
            m_OriginTopLeft = value
        End Set
    End Property

    ''' <summary>
    ''' When True, PrintPaperRGBColor replaces BackColor as the background in GetPalColor and
    ''' cCheckWithBackground, and GetPalColorHdc skips the ColorPaletteHdc cache.
    ''' </summary>
    Private IsPrinting As Boolean = False
    Dim c_MinCircleSectors As Short = 6
    Dim c_MaxCircleSectors As Short = 120
    Dim oMath1 As New cAvMath
    Dim ArcSegmentsLength As Single = 0

#Region "Colors"

    ''' <summary>
    ''' Both backgrounds start white, so by default palette entry 0 (white) is the color
    ''' cCheckWithBackground swaps for black.
    ''' </summary>
    Dim BackColor As Long = RGB(255, 255, 255)
    Dim PrintPaperRGBColor As Long = RGB(255, 255, 255)

#End Region

    ''' <summary>
    ''' Y is flipped by default, and layer and font counters start at 1. m_IgnoreViewbox True keeps
    ''' ImportSVGFile from setting m_Dx/m_Dy. An empty sDirOpt makes ltype.opt a path relative to
    ''' the current directory.
    ''' </summary>
    Public Sub New()
        OriginTopLeft = False
        m_iLayer = 1
        m_iFontNumber = 1
        m_IgnoreViewbox = True
        sDirOpt = ""
        sWorkDir = ModGen.GetTempDir()
    End Sub

    ''' <summary>
    ''' The static state spans calls, so only consecutive repeats get suffixes: "a","a","a" gives
    ''' id="a", id="a-1", id="a-2", while "a","b","a" gives a, b, a. An empty id returns "" and
    ''' leaves the state untouched.
    ''' </summary>
    Private Function BuildIdAttribute(ByRef sId As String) As String
        Static sLastId As String
        Static iRepeatCount As Integer
        Dim sResult As String
        If Len(sId) <> 0 Then
            If sLastId = sId Then
                iRepeatCount = iRepeatCount + 1
                sResult = " id=""" & sId & "-" & VB6.Format(iRepeatCount) & """"
            Else
                sResult = " id=""" & sId & """"
                iRepeatCount = 0
            End If
            sLastId = sId
        Else
            sResult = ""
        End If
        Return sResult
    End Function

    Private Function QuoteString(ByRef sTmp As String) As String
        Return """" & sTmp & """"
    End Function

    ''' <summary>
    ''' Formats with up to five decimals and turns a decimal comma into a point, so the output does
    ''' not depend on locale. It then patches the pattern's bare forms: "." becomes "0", ".5"
    ''' becomes "0.5", "-.25" becomes "-0.25", and "3." becomes "3".
    ''' </summary>
    Private Function fStr(ByRef v As Object) As String
        Dim sValue As String = Trim(VB6.Format(v, "##.#####"))
        ModGen.Replacement(sValue, ",", ".")
        If sValue = "." Then sValue = "0"
        If Mid(sValue, 1, 1) = " " Then sValue = Mid(sValue, 2, Len(sValue) - 1)
        If Len(sValue) > 1 Then
            If Mid(sValue, 1, 1) = "." Then sValue = "0" & sValue
        End If
        If Len(sValue) > 2 Then
            If Mid(sValue, 1, 2) = "-." Then sValue = "-0." & Mid(sValue, 3, Len(sValue) - 2)
        End If
        If Len(sValue) > 1 Then
            If VB.Right(sValue, 1) = "." Then sValue = Mid(sValue, 1, Len(sValue) - 1)
        End If
        Return sValue
    End Function

    ''' <summary>
    ''' Converts a size in drawing units to pixels. Each axis factor is centimetres per viewBox
    ''' unit, taken through twips to pixels. Example: scales 10 and 10 with size 2 give
    ''' sqrt(200)*2/2 = 14.14, truncated to 14. A zero viewBox width or height returns 0.
    ''' </summary>
    Private Function pFontSizePt(ByRef FontSizem As Double) As Integer
        Dim iSize As Integer
        If m_ViewBoxWidth = 0 Or m_ViewBoxHeight = 0 Then
        Else
            Dim dScaleY As Double
            Dim dScaleX As Double = m_WidthCM / m_ViewBoxWidth * C_TwipsPerCm / VB6.TwipsPerPixelX
            dScaleY = m_HeightCM / m_ViewBoxHeight * C_TwipsPerCm / VB6.TwipsPerPixelY
            Dim dSize As Double = Math.Sqrt(dScaleX ^ 2 + dScaleY ^ 2) * FontSizem / 2
            iSize = CInt(Int(dSize))
        End If
        Return iSize
    End Function

    ''' <summary>
    ''' Y-up example with useRelativePosition, Ymin 0, height 100 and Y 30: -30 - 100 = -130.
    ''' Without the flag the result is -30. m_Dy is set from the viewBox height only when
    ''' m_IgnoreViewbox is False.
    ''' </summary>
    Private Function ToSvgY(ByRef Y As Double, Optional ByVal useRelativePosition As Boolean = False) As Double
        If Not OriginTopLeft Then
            If useRelativePosition Then
                Return -Y - (m_ViewBoxYmin + m_ViewBoxHeight)
            Else
                Return -Y
            End If
        Else
            Return Y + m_Dy
        End If
    End Function

    Private Function ToSvgX(ByRef X As Double) As Double
        Return X + m_Dx
    End Function

    Private Function ImportSVGFile(ByVal sSVGFile As String, ByRef X As Double, ByRef Y As Double, ByRef z As Double, ByRef sProperties() As String) As Boolean
        Dim lFillRGB, lStrokeRGB As Integer
        Dim dStrokeWidth, dFontSize As Double
        Dim sTokens() As String
        ' On any error the message goes to the console and the next statement runs, so the
        ' function still reaches True after a failed step. Only a file that does not load as XML
        ' gives False.
        On Error GoTo ErrorHandler
        Dim sWidth As String
        Dim dMatrix(3, 3) As Double
        ReDim sDefsIds(0)
        ReDim sPatterns(0)
        ' Pattern definitions are scanned from the file before it is parsed, so sDefsIds/sPatterns
        ' and lMaxPatterns are ready when ScanSVGDocument runs.
        lMaxPatterns = modSVG.ScanSVGforDefPatterns(sSVGFile, sDefsIds, sPatterns)
        m_xmlDoc = New Xml.XmlDocument
        m_SvgPath = sTrimFPath(sSVGFile)
        Dim sGivenFile As String = sSVGFile
        modSVG.pRemoveDoctype(sSVGFile)
        m_xmlDoc.Load(sSVGFile)
        ' pRemoveDoctype may have pointed sSVGFile at a temporary copy, no longer needed now.
        If sSVGFile <> sGivenFile Then ModGen.DeleteFile(sSVGFile)
        If m_xmlDoc.DocumentElement Is Nothing Then Exit Function
        m_DefUnit = "px"
        ' m_DefUnit is still "px" here, so unitless width/height values are converted as pixels.
        ' The unit choice made below does not affect these two values.
        m_WidthCM = SVGValX(m_xmlDoc.DocumentElement.GetAttribute("width"))
        m_HeightCM = SVGValY(m_xmlDoc.DocumentElement.GetAttribute("height"))
        sWidth = Trim(m_xmlDoc.DocumentElement.GetAttribute("width"))
        ' Examples: "800" gives "px", "50%" gives "%", and "210mm" gives the last two characters,
        ' "mm".
        If IsNumeric(sWidth) Then
            m_InitUnit = m_DefUnit
        ElseIf VB.Right(sWidth, 1) = "%" Then
            m_InitUnit = "%"
        Else
            m_InitUnit = VB.Right(sWidth, 2)
        End If
        Dim sViewBox As String = Trim(m_xmlDoc.DocumentElement.GetAttribute("viewBox"))
        If Len(sViewBox) = 0 Then
            fNoViewBox = True
        Else
            fNoViewBox = False
        End If
        Dim dDiagCM, dDiagViewBox As Double
        ' m_DefUnit stays "px" only when width and height are both plain numbers and no viewBox
        ' exists. In every other case it is empty.
        If IsNumeric(m_xmlDoc.DocumentElement.GetAttribute("width")) And IsNumeric(m_xmlDoc.DocumentElement.GetAttribute("height")) Then
            If sViewBox = vbNullString Then
                m_DefUnit = "px"
            Else
                m_DefUnit = vbNullString
            End If
        Else
            m_DefUnit = vbNullString
        End If
        ' A first child named style, in any case, is kept as the document-wide stylesheet text.
        If UCase(m_xmlDoc.DocumentElement.ChildNodes.Item(0).Name) = "STYLE" Then
            m_sGenStyle = m_xmlDoc.DocumentElement.ChildNodes.Item(0).InnerText
        End If
        ' Falls back to the first child's viewBox. If that attribute is absent, the access raises,
        ' the handler prints and resumes after the If, and sViewBox stays empty.
        If sViewBox = vbNullString Then
            sViewBox = m_xmlDoc.DocumentElement.ChildNodes.Item(0).Attributes("viewBox").Value
        End If
        ' Builds "0 0 w h" from the raw attribute text when both sizes are nonzero and no viewBox
        ' was found.
        If m_WidthCM <> 0 And m_HeightCM <> 0 And sViewBox = vbNullString Then
            sViewBox = "0 0 " & m_xmlDoc.DocumentElement.GetAttribute("width") & " " & m_xmlDoc.DocumentElement.GetAttribute("height")
        End If
        ' A viewBox with no usable size gets an assumed 20 by 20 page.
        If m_WidthCM = 0 And m_HeightCM = 0 And sViewBox <> vbNullString Then
            m_WidthCM = 20
            m_HeightCM = 20
        End If
        If m_WidthCM <> 0 And m_HeightCM <> 0 Then
            ' Double spaces collapse and commas become spaces, so "0,0,300,400" splits into four
            ' tokens. The tokens are read from index 1.
            ModGen.Replacement(sViewBox, "  ", " ")
            ModGen.Replacement(sViewBox, ",", " ")
            If ModGen.GetToken(sViewBox, sTokens, " ") = 4 Then
                m_ViewBoxXmin = Val(sTokens(1))
                m_ViewBoxYmin = Val(sTokens(2))
                m_ViewBoxWidth = Val(sTokens(3))
                m_ViewBoxHeight = Val(sTokens(4))
                dDiagViewBox = Math.Sqrt(m_ViewBoxWidth ^ 2 + m_ViewBoxHeight ^ 2)
                dDiagCM = Math.Sqrt(m_WidthCM ^ 2 + m_HeightCM ^ 2)
                If dDiagCM <> 0 Then
                    ' The stroke width follows the ratio of the diagonals. Example: viewBox 300 by
                    ' 400 (diagonal 500) on a 3 by 4 page (diagonal 5) gives 500/5/10 = 10, times
                    ' C_PixelToMM.
                    m_DefStrokeWidth = dDiagViewBox / dDiagCM / 10 * C_PixelToMM
                Else
                    m_DefStrokeWidth = 0.02822222
                End If
            Else
                m_DefStrokeWidth = 0.02822222
                m_ViewBoxXmin = 0
                m_ViewBoxYmin = 0
                ' Without a four-value viewBox, the viewBox is derived from the page size using
                ' the inverse of the same factor.
                m_ViewBoxWidth = 10 * m_WidthCM / C_PixelToMM
                m_ViewBoxHeight = 10 * m_HeightCM / C_PixelToMM
            End If
        End If
        If Not m_IgnoreViewbox Then
            m_Dx = m_ViewBoxWidth
            m_Dy = m_ViewBoxHeight
        End If
        ' The elevation and a copy of the properties are shared state that ScanSVGDocument reads
        ' while emitting entities.
        _elevation = z
        sProp = VB6.CopyArray(sProperties)
        ' Starting from the identity matrix lets nested transforms compose from the root outward.
        oMath1.MATidn(dMatrix)
        ScanSVGDocument(m_xmlDoc.DocumentElement.ChildNodes, lFillRGB, lStrokeRGB, dStrokeWidth, dFontSize, dMatrix)
        ImportSVGFile = True
        m_xmlDoc = Nothing
        Exit Function
ErrorHandler:
        Console.WriteLine(Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' Fills the first 16 entries and leaves any higher entries at 0. Returns the upper bound
    ''' D_MaxClr, not a count. RGB packs red into the low byte.
    ''' </summary>
    Private Function GetDefaultColors(ByRef RGBColors() As Integer) As Integer
        Dim iMax As Integer = D_MaxClr
        ReDim RGBColors(iMax)
        RGBColors(0) = RGB(255, 255, 255)
        RGBColors(1) = RGB(255, 0, 0)
        RGBColors(2) = RGB(255, 255, 0)
        RGBColors(3) = RGB(0, 255, 0)
        RGBColors(4) = RGB(0, 255, 255)
        RGBColors(5) = RGB(0, 0, 255)
        RGBColors(6) = RGB(255, 0, 255)
        RGBColors(7) = RGB(0, 0, 0)
        RGBColors(8) = RGB(128, 128, 128)
        RGBColors(9) = RGB(192, 192, 192)
        RGBColors(10) = RGB(76, 0, 0)
        RGBColors(11) = RGB(76, 19, 0)
        RGBColors(12) = RGB(76, 38, 0)
        RGBColors(13) = RGB(76, 57, 0)
        RGBColors(14) = RGB(76, 76, 0)
        RGBColors(15) = RGB(57, 76, 0)
        Return iMax
    End Function

    Private Sub InitPalette()
        ' m_MaxClr holds the upper bound. A nonzero value is the marker that the palette exists,
        ' which every lazy check tests.
        m_MaxClr = CShort(GetDefaultColors(ColorPalette))
        ReDim ColorPaletteHdc(m_MaxClr)
        ' This copies raw colors. The background-checked cache is built only by PrepareColors.
        ColorPaletteHdc = VB6.CopyArray(ColorPalette)
    End Sub

    Private Function GetPalette(ByRef ClrPalette0() As Integer) As Short
        If m_MaxClr = 0 Then InitPalette()
        ReDim ClrPalette0(m_MaxClr)
        ClrPalette0 = VB6.CopyArray(ColorPalette)
        ' Returns a count, one more than the upper bound, because index 0 is a real color.
        Return CShort(m_MaxClr + 1)
    End Function

    Private Function SetPalette(ByRef ClrPalette0() As Integer) As Boolean
        Dim fResult As Boolean
        Dim lUpper As Integer = UboundLngX(ClrPalette0)
        ' An out-of-range bound resets to the defaults and returns False. A Nothing array counts
        ' as bound 0 through UboundLngX.
        If lUpper < c_MinAvaxColors Or lUpper > c_MaxAvaxColors Then
            InitPalette()
        Else
            m_MaxClr = CShort(UboundLngX(ClrPalette0))
            ReDim ColorPalette(m_MaxClr)
            ColorPalette = VB6.CopyArray(ClrPalette0)
            fResult = True
            ' Rebuilds ColorPaletteHdc so cached screen colors match the new palette.
            PrepareColors()
        End If
        Return fResult
    End Function

    ''' <summary>
    ''' Gives 0 instead of raising when the array is Nothing.
    ''' </summary>
    Private Function UboundLngX(ByRef lArray() As Integer) As Integer
        On Error GoTo ErrorHandler
        UboundLngX = UBound(lArray, 1)
        Exit Function
ErrorHandler:
        UboundLngX = 0
    End Function

    ''' <summary>
    ''' Caches the background-checked color of each index for GetPalColorHdc.
    ''' </summary>
    Private Function PrepareColors() As Boolean
        If m_MaxClr = 0 Then InitPalette()
        ReDim ColorPaletteHdc(m_MaxClr)
        Dim i As Integer
        For i = 0 To m_MaxClr
            ColorPaletteHdc(i) = GetPalColor(CShort(i))
        Next
        Return True
    End Function

    Private Function GetPalColorHdc(ByVal index0 As Short) As Integer
        ' The cache is used only on screen and for in-range indices. Printing and the special
        ' negative or out-of-range indices are recomputed by GetPalColor.
        If Not IsPrinting And index0 >= 0 And index0 <= m_MaxClr Then
            Return ColorPaletteHdc(index0)
        Else
            Return GetPalColor(index0)
        End If
    End Function

    Private Function GetPalColor(ByVal index0 As Short) As Integer
        If m_MaxClr = 0 Then InitPalette()
        Dim lClr, lBack As Integer
        If Not IsPrinting Then
            lBack = CInt(BackColor)
        Else
            lBack = CInt(PrintPaperRGBColor)
        End If
        ' Special indices are tested before the range check. -1 and the background index return
        ' the background itself, with no swap.
        If index0 = -1 Or index0 = c_BackgroundColorIndex Then
            lClr = lBack
        ElseIf index0 = c_GridColorIndex Then
            lClr = cCheckWithBackground(GridRGBColor, True)
        ElseIf index0 = c_SelectionColorIndex Then
            ' The selection uses the current palette color when it is in range, otherwise
            ' SelectionRGBColor.
            If Not (CurrentColor > m_MaxClr) Then
                lClr = ColorPalette(CurrentColor)
                lClr = cCheckWithBackground(lClr, True)
            Else
                lClr = cCheckWithBackground(SelectionRGBColor, True)
            End If
        ElseIf index0 = c_CrossHairColorIndex Then
            ' On a black background (0) the crosshair gets -1 negated to 1. Any other background
            ' gives 0.
            If lBack = 0 Then
                lClr = -1
                If lClr < 0 Then lClr = 0 - lClr
            Else
                lClr = 0
            End If
        Else
            ' An unknown ordinary index falls back to palette entry 0.
            If index0 < 0 Or index0 > m_MaxClr Then
                index0 = 0
                lClr = ColorPalette(0)
            Else
                lClr = ColorPalette(index0)
            End If
            lClr = cCheckWithBackground(lClr, True)
        End If
        Return lClr
    End Function

    ''' <summary>
    ''' A color equal to the background is replaced so it stays visible: black and white swap, and
    ''' other colors become their bitwise Not, made positive. Example: gray &amp;H808080 (8421504)
    ''' becomes -8421505 and then 8421505 (&amp;H808081).
    ''' </summary>
    Private Function cCheckWithBackground(ByVal lClr As Integer, ByRef fCheckBackColor As Boolean) As Integer
        Dim lBack As Integer
        If Not IsPrinting Then
            lBack = CInt(BackColor)
        Else
            lBack = CInt(PrintPaperRGBColor)
        End If
        If fCheckBackColor Or IsPrinting Then
            If lClr = lBack Then
                If lClr = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black) Then
                    lClr = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White)
                ElseIf lClr = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White) Then
                    lClr = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black)
                Else
                    lClr = Not lClr
                    If lClr < 0 Then lClr = 0 - lClr
                End If
            End If
        End If
        Return lClr
    End Function

    ''' <summary>
    ''' Writes only ColorPalette. ColorPaletteHdc keeps the old value until PrepareColors runs, and
    ''' an out-of-range index returns False.
    ''' </summary>
    Private Function SetPalColor(ByVal index0 As Short, ByVal clr As Integer) As Boolean
        If m_MaxClr = 0 Then InitPalette()
        Dim fResult As Boolean
        If index0 < 0 Or index0 > m_MaxClr Then
        Else
            ColorPalette(index0) = clr
            fResult = True
        End If
        Return fResult
    End Function

    ''' <summary>
    ''' Splits at the first comma and requires a non-empty name before it. "DOT, 0, -0.25" gives
    ''' name "DOT" and rest " 0, -0.25", keeping the leading space. "X," gives an empty rest, and
    ''' ",1" fails.
    ''' </summary>
    Private Function GetLineStyleName(ByRef sLineStyleStr As String, ByRef sName As String, ByRef sRestData As String) As Boolean
        Dim fResult As Boolean
        Dim iPos As Short = CShort(ModGen.InStr(sLineStyleStr, ","))
        If iPos > 1 Then
            fResult = True
            sName = Mid(sLineStyleStr, 1, iPos - 1)
            If Len(sLineStyleStr) - iPos > 0 Then
                sRestData = Mid(sLineStyleStr, iPos + 1, Len(sLineStyleStr) - iPos)
            Else
                sRestData = vbNullString
            End If
        Else
            sName = vbNullString
            sRestData = vbNullString
        End If
        Return fResult
    End Function

    ''' <summary>
    ''' Names go to slots 1..max and slot 0 stays empty. A style without a name leaves its slot
    ''' unset.
    ''' </summary>
    Private Function GetLineStyleNames(ByRef sLineStyleNames() As String) As Short
        Dim i As Short
        Dim sName As String = ""
        Dim sRest As String = ""
        If m_MaxLineStyles = 0 Then InitLineStyles()
        ReDim sLineStyleNames(m_MaxLineStyles)
        For i = 1 To m_MaxLineStyles
            If GetLineStyleName(sLineStylesSet(i), sName, sRest) Then sLineStyleNames(i) = sName
        Next
        Return m_MaxLineStyles
    End Function

    ''' <summary>
    ''' The only test is that a comma is present.
    ''' </summary>
    Private Function isValidLineStyle(ByRef sLineStyle As String) As Boolean
        Dim fResult As Boolean
        If ModGen.InStr(sLineStyle, ",") <> 0 Then fResult = True
        Return fResult
    End Function

    ''' <summary>
    ''' Matching ignores case and surrounding spaces. Returns 0, the unused slot, when no style
    ''' matches.
    ''' </summary>
    Private Function LineStyleIndexByName(ByVal sLineStyleName As String) As Short
        Dim iIndex, i As Short
        Dim sName As String = ""
        Dim sRest As String = ""
        If m_MaxLineStyles = 0 Then InitLineStyles()
        sLineStyleName = UCase(Trim(sLineStyleName))
        For i = 1 To m_MaxLineStyles
            If GetLineStyleName(sLineStylesSet(i), sName, sRest) Then
                If sLineStyleName = UCase(Trim(sName)) Then
                    iIndex = i
                    Exit For
                End If
            End If
        Next
        Return iIndex
    End Function

    ''' <summary>
    ''' Returns the upper bound, or -1 when UBound raises, as it does for Nothing.
    ''' </summary>
    Private Function ALen(ByRef aArray As Object) As Short
        On Error GoTo ErrorHandler
        ALen = CShort(UBound(aArray, 1))
        Exit Function
ErrorHandler:
        Err.Clear()
        ALen = -1
    End Function

    Private Function SetLineStyle(ByVal Index As Short, ByVal sLineStyle As String) As Boolean
        If m_MaxLineStyles = 0 Then
            InitLineStyles()
        End If
        ' Nothing changes while the flags array has upper bound 0.
        If ALen(fIsComplexLineStyle) = 0 Then
        Else
            If Index <= 0 Or Index > m_MaxLineStyles Then
                Exit Function
            End If
            If isValidLineStyle(sLineStyle) Then
                sLineStylesSet(Index) = sLineStyle
                ' A "[" marks a complex style. The flag is kept in step with the string before the
                ' data file is rewritten.
                fIsComplexLineStyle(Index) = ModGen.InStr(sLineStyle, "[") <> 0
                SetLineStyle = True
                RefreshLineStylesData()
            End If
        End If
    End Function

    Private Function GetLineStyle(ByVal Index As Short) As String
        If m_MaxLineStyles = 0 Then InitLineStyles()
        If Index <= 0 Or Index > m_MaxLineStyles Then
            Return Nothing
        Else
            Return sLineStylesSet(Index)
        End If
    End Function

    ''' <summary>
    ''' The bound must be 1..c_MaxAvaxLineStyles, otherwise the defaults are restored and False
    ''' returned. Slot 0 is copied but never read.
    ''' </summary>
    Private Function SetLineStyles(ByRef sLineStyles() As String) As Boolean
        If m_MaxLineStyles = 0 Then InitLineStyles()
        Dim fResult As Boolean
        Dim lUpper As Integer = UboundStrX(sLineStyles)
        If lUpper < 1 Or lUpper > c_MaxAvaxLineStyles Then
            InitLineStyles()
        Else
            m_MaxLineStyles = CShort(lUpper)
            ReDim sLineStylesSet(lUpper)
            sLineStylesSet = VB6.CopyArray(sLineStyles)
            ReDim fIsComplexLineStyle(lUpper)
            Dim i As Integer
            For i = 1 To lUpper
                fIsComplexLineStyle(i) = ModGen.InStr(sLineStyles(i), "[") <> 0
            Next
            fResult = True
            RefreshLineStylesData()
        End If
        Return fResult
    End Function

    Private Function GetLineStyles(ByRef sLineStyles() As String) As Integer
        If m_MaxLineStyles = 0 Then InitLineStyles()
        ReDim sLineStyles(m_MaxLineStyles)
        sLineStyles = VB6.CopyArray(sLineStylesSet)
        Return m_MaxLineStyles
    End Function

    ''' <summary>
    ''' Binary layout: the count as Short, then for each style a Short length followed by the text
    ''' when the length is nonzero. LoadLineStyles reads the same order. Any file error returns
    ''' False.
    ''' </summary>
    Private Function SaveLineStyles(ByRef iFr As Short) As Boolean
        On Error GoTo ErrorHandler
        If m_MaxLineStyles = 0 Then
            InitLineStyles()
        End If
        FilePut(iFr, m_MaxLineStyles)
        If m_MaxLineStyles <> 0 Then
            Dim i As Integer
            Dim iLen As Short
            For i = 1 To m_MaxLineStyles
                iLen = CShort(Len(sLineStylesSet(i)))
                FilePut(iFr, iLen)
                If iLen <> 0 Then
                    FilePut(iFr, sLineStylesSet(i))
                End If
            Next
        End If
        SaveLineStyles = True
        Exit Function
ErrorHandler:
        SaveLineStyles = False
    End Function

    Private Function IsComplexLineStyle(ByRef Index As Short) As Boolean
        If ALen(fIsComplexLineStyle) = 0 Then
        Else
            If m_MaxLineStyles = 0 Then
                InitLineStyles()
            End If
            If Index <= 0 Or Index > m_MaxLineStyles Then
                Exit Function
            End If
            IsComplexLineStyle = fIsComplexLineStyle(Index)
        End If
    End Function

    Private Function LoadLineStyles(ByRef iFr As Short) As Boolean
        Dim iCount, iLen As Short
        On Error GoTo ErrorHandler
        ' A stored count of 0 keeps the current styles but still reports success and refreshes the
        ' data file.
        FileGet(iFr, iCount)
        If iCount <> 0 Then
            m_MaxLineStyles = iCount
            ReDim sLineStylesSet(m_MaxLineStyles)
            ReDim fIsComplexLineStyle(m_MaxLineStyles)
            Dim i As Short
            For i = 1 To m_MaxLineStyles
                FileGet(iFr, iLen)
                ' Pre-sizing to iLen spaces makes FileGet read exactly iLen characters, matching
                ' what SaveLineStyles wrote.
                sLineStylesSet(i) = Space(iLen)
                If iLen <> 0 Then
                    FileGet(iFr, sLineStylesSet(i))
                End If
                fIsComplexLineStyle(i) = ModGen.InStr(sLineStylesSet(i), "[") <> 0
            Next
        End If
        LoadLineStyles = True
        RefreshLineStylesData()
        Exit Function
ErrorHandler:
        ' An error part-way through returns False, and the styles already read stay in place.
        LoadLineStyles = False
    End Function

    ''' <summary>
    ''' Flags start False because no default style contains "[". The ltype.opt file is not rewritten
    ''' here.
    ''' </summary>
    Private Sub InitLineStyles()
        m_MaxLineStyles = CShort(GetDefaultLineStyles(sLineStylesSet))
        ReDim fIsComplexLineStyle(m_MaxLineStyles)
    End Sub

    ''' <summary>
    ''' Slot 0 is left unused. Each entry is a name followed by numeric values, which
    ''' RefreshLineStylesData sums by absolute value.
    ''' </summary>
    Private Function GetDefaultLineStyles(ByRef sLinStyle() As String) As Integer
        Dim nStyles As Single = 8
        ReDim sLinStyle(CInt(nStyles))
        sLinStyle(1) = "DASHED, 0.5, -0.25"
        sLinStyle(2) = "HIDDEN, 0.25, -0.125"
        sLinStyle(3) = "CENTER, 1.25, -0.25, 0.25, -0.25"
        sLinStyle(4) = "PHANTOM, 1.25, -0.25, 0.25, -0.25, 0.25, -0.25"
        sLinStyle(5) = "DOT, 0, -0.25"
        sLinStyle(6) = "DASHDOT, 0.5, -0.25, 0, -0.25"
        sLinStyle(7) = "BORDER, 0.5, -0.25, 0.5, -0.25, 0, -0.25"
        sLinStyle(8) = "DIVIDE, 0.5, -0.25, 0, -0.25, 0, -0.25"
        Return CInt(nStyles)
    End Function

    ''' <summary>
    ''' Parses every style into per-style value rows, counts and total lengths. Example: "CENTER,
    ''' 1.25, -0.25, 0.25, -0.25" gives a count of 4 and a length of 2.0. Only names and rest text
    ''' reach the file.
    ''' </summary>
    Private Sub RefreshLineStylesData()
        Dim sName As String = ""
        Dim sRest As String = ""
        Dim iCount, i, j, iMaxStyle, iMaxRow As Short
        Dim sStyleData(,) As String
        Dim iTypes() As Short
        Dim sngValues(,) As Single
        Dim sngLengths() As Single
        Dim sngData() As Single
        Dim sNames() As String
        iMaxStyle = m_MaxLineStyles
        iMaxRow = 1
        ReDim iTypes(iMaxStyle)
        ReDim sngValues(iMaxStyle, iMaxRow)
        ReDim sngLengths(iMaxStyle)
        ReDim sStyleData(2, iMaxStyle)
        ReDim sNames(iMaxStyle)
        For i = 1 To iMaxStyle
            If GetLineStyleName(sLineStylesSet(i), sName, sRest) Then
                sStyleData(1, i) = sName
                sNames(i) = sName
                sStyleData(2, i) = sRest
                iCount = CShort(AnalyzeLineStyle(sLineStylesSet(i), sName, sngData))
                If iMaxRow < iCount Then
                    iMaxRow = iCount
                    ' Only the last dimension can be preserved by ReDim Preserve, which is why
                    ' values are indexed by style and then by column.
                    ReDim Preserve sngValues(iMaxStyle, iMaxRow)
                End If
                For j = 1 To iCount
                    sngValues(i, j) = sngData(j)
                    sngLengths(i) = sngLengths(i) + Math.Abs(sngValues(i, j))
                Next
                iTypes(i) = iCount
            End If
        Next
        SetLineStylesData(iMaxStyle, iMaxRow, sStyleData, iTypes, sngValues, sngLengths, sNames)
    End Sub

    ''' <summary>
    ''' Sets maxStyle and overwrites ltype.opt as text: the style count, the widest value row, then
    ''' a name line and a rest line for each style.
    ''' </summary>
    Private Sub SetLineStylesData(ByRef maxStyle1 As Short, ByRef maxrw1 As Short, ByRef sStyleData(,) As String, ByRef lType1() As Short, ByRef LtypNum1(,) As Single, ByRef LLn1() As Single, ByRef StyleNames() As String)
        maxStyle = maxStyle1
        Dim iFile As Short = CShort(FreeFile())
        FileOpen(iFile, sDirOpt & "ltype.opt", OpenMode.Output)
        PrintLine(iFile, maxStyle1)
        PrintLine(iFile, maxrw1)
        Dim i As Short
        For i = 1 To maxStyle1
            PrintLine(iFile, sStyleData(1, i))
            PrintLine(iFile, sStyleData(2, i))
        Next
        FileClose(iFile)
    End Sub

    ''' <summary>
    ''' Strips complex-style info, then tokenizes on commas. The first token becomes the upper-cased
    ''' name, and the others go through Val into 1-based StyleData. "DASHED, 0.5, -0.25" returns 2
    ''' with values 0.5 and -0.25. An empty string or a name alone returns 0.
    ''' </summary>
    Private Function AnalyzeLineStyle(ByRef sLineStyleStr As String, ByRef sName As String, ByRef StyleData() As Single) As Integer
        On Error GoTo ErrorHandler
        Dim iCount, i As Integer
        Dim sSep As String
        Dim sTokens() As String
        If sLineStyleStr = vbNullString Then
            Exit Function
        End If
        sSep = ","
        iCount = TokenTextLines(RemoveLineStyleComplexInfo(sLineStyleStr), sSep, sTokens)
        If iCount > 1 Then
            sName = UCase(Trim(sTokens(1)))
            iCount = iCount - 1
            AnalyzeLineStyle = iCount
            ReDim StyleData(iCount)
            For i = 1 To iCount
                StyleData(i) = CSng(Val(sTokens(i + 1)))
            Next
        End If
        Exit Function
ErrorHandler:
        Resume Next
    End Function

End Class
