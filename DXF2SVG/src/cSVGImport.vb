' Holds the state for reading SVG data into DXFWriter drawing objects: page size in centimetres,
' viewBox origin and extent, unit and font settings, color and line-style tables, and references
' to a cDXF and to drawing entity objects. The unit constants share a basis of 90 pixels per inch,
' and the twips constant ties centimetres to screen pixels. sTrimFPath cuts a file name down to a
' leading part. lStrokeWidthByName turns an SVG stroke width into a multiple of m_DefStrokeWidth
' by scaling it from viewBox units to page centimetres, then to twips and pixels. The viewBox and
' page-size fields must be set before a stroke width is computed, or that method returns 0.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Xml
Imports Microsoft.VisualBasic.Compatibility.VB6

Imports DXFWriter

Partial Friend Class cSVGImport
    Private sDirOpt As String
    Private sWorkDir As String
    Private m_Fr As Short
    Private m_Unit As String
    Private m_Tab As String
    Private m_Dx, m_Dy As Double
    Private sProp() As String
    Private m_iLayer As Short ' SVG layer number
    Private m_iFontNumber As Short ' Current SVG/DXF font number
    Private m_DefStrokeWidth As Double 'Default stroke width mm
    Private m_SvgFile As String
    Private m_SvgPath As String  'in SVG (px)

    Dim _elevation As Double
    Dim m_sGenStyle As String

    Private m_DefUnit As String
    Private m_InitUnit As String


    Private fNoViewBox As Boolean
    ''' <summary>
    ''' Page extent in centimetres. In lStrokeWidthByName it is divided by the viewBox extent, which
    ''' gives centimetres per SVG user unit on each axis.
    ''' </summary>
    Private m_WidthCM, m_HeightCM As Double
    Private m_ViewBoxXmin, m_ViewBoxYmin As Double
    Private m_ViewBoxWidth, m_ViewBoxHeight As Double
    Private m_OriginTopLeft As Boolean
    Private m_FontSize As Double


    Private sDefs As String
    Private sDefsIds() As String
    Private sPatterns() As String
    Private lMaxPatterns As Integer
    Private ExtractOff As Boolean

    Private PolyDataXYZ(,) As Double
    Private CurPolyLine As Short
    Private fContinuePolyline As Boolean

    Private m_Def As String

#Region "My Const"
    Private Const C_Tab As String = "   "
    Private Const C_FontFamily As String = "Verdana"
    ''' <summary>
    ''' Equals 25.4 / 90, so one pixel is about 0.282 mm at 90 px per inch. C_MMToPixel is its
    ''' inverse, and C_CMToPixel is ten times that.
    ''' </summary>
    Private Const C_PixelToMM As Double = 0.2822222
    ''' <summary>
    ''' A point is 1/72 inch, so at 90 px per inch it spans 90 / 72 = 1.25 px.
    ''' </summary>
    Private Const C_PointToPixel As Double = 1.25
    Private Const C_MMToPixel As Double = 3.543307
    Private Const C_CMToPixel As Double = 35.43307
    Private Const C_InchToPixel As Double = 90
    ''' <summary>
    ''' About 1440 twips per inch divided by 2.54 cm per inch.
    ''' </summary>
    Private Const C_TwipsPerCm As Integer = 567

#End Region

#Region "Backward constants"
    Private Const c_MinFonts As Short = 8
    Private Const c_MaxFonts As Short = 247

    Private Const SVGTextHeightFactor As Single = 0.9

    Private Const c_MaxAvaxLineStyles As Short = 255

    Private Const c_CircleSectors As Integer = 72
    Private Const c_MinAvaxColors As Short = 15
    Private Const c_MaxAvaxColors As Short = 255
    Private Const c_TextDel As Short = 13

    Private Const c_SolidShape As Short = 0
    Private Const c_PatternHatchShape As Short = 1
    Private Const c_PolygonShape As Short = 2
    Private Const c_VectorHatchShape As Short = 3
    Private Const c_BMPHatchShape As Short = 4
    Private Const c_WMFHatchShape As Short = 5
    Private Const c_AcadPatHatchShape As Short = 6
    Private Const c_ExVectorHatchShape As Short = 7
    Private Const c_TextShape As Short = 8
    Private Const c_ControlShape As Integer = 9
    Private Const c_SVGHatchShape As Short = 10
    Private Const c_DocumentShape As Short = 11


    Private Const c_BMPShape As Short = 254
    Private Const c_BoldText As Short = 800
    Private Const c_NormalText As Short = 600
#End Region


    Private Const c_TextInitHeight As Single = 0.3
    Private Const c_SVGImportConvertToShapeOn As Boolean = False
    Private Const c_ShapeZorderOn As Boolean = False

    Private m_MaxLineStyles As Short
    Private Const D_MaxLineStyles As Short = 1
    Private sLineStylesSet() As String
    Private fIsComplexLineStyle() As Boolean

    Private m_xmlDoc As System.Xml.XmlDocument

    Private m_sTextSpan As String
    Private m_FirstTSpanX, m_FirstTSpanY As Double
    Private m_IgnoreViewbox As Boolean

#Region "Blocks definitions"
    Private LtypeN() As String

    Private maxStyle As Short
    Private maxswp As Short
    Private SwpStr() As String

    Private ObjectStr As String
    Private DxfDir As String 'Dxf file folder
    Private objbytes As Single
    Private fNoBlock As Boolean
    Private fNoText As Boolean
    Private fNoDimension As Boolean
    Private fNo3D As Boolean
#End Region

#Region "Color declarations"
    Private m_MaxClr As Short
    Private Const D_MaxClr As Short = 15

    Private ColorPaletteHdc() As Integer
    Private Const c_BackgroundColorIndex As Short = 256
    Private Const c_GridColorIndex As Short = 257
    Private Const c_SelectionColorIndex As Short = 258
    Private Const c_CrossHairColorIndex As Short = 259
    Private Const GridRGBColor As Integer = &HC0C0C0
    Private Const SelectionRGBColor As Integer = &HFF0000
    Private Const CrossHairRGBColor As Integer = &H0
    Private Const SelectionColorOn As Boolean = False
    Private Const c_CheckBackColorOn As Boolean = True
    Private Const D_ColorPenIndex As Short = 0
    Private CurrentColor As Short
#End Region

#Region "Font declarations"
    Private m_MaxFont As Short
    Private Const D_MaxFonts As Short = 247 'Max number of drawing fonts
    Private Const D_MinFonts As Short = 8 'Min number of drawing fonts
    Private ColorPalette() As Integer
    Private m_Fonts() As String
    Private m_FontsSet() As Integer
    Private FontName As String
    Private FontBold As Boolean
    Private FontItalic As Boolean
    Private FontUnderline As Boolean
    Private FontStrikethrough As Boolean
    Private FontCharset As Integer
    Private FontNumber As Short
#End Region

#Region "Drawing objects"
    Private _dxf As cDXF
    Private Blocks() As cDrawing
    Private oDrawing As cDrawing
    Private oLine As cLine
    Private oPoint As cPoint
    Private oCircle As cCircle
    Private oEllipse As cEllipse
    Private oBlock As cBlock
    Private oText As cText
    Private oPolyline As cPolyline
    Private _arc As cArc
    Private oRegularPolygon As cRegularPolygon
    Private oSolid As cSolid
    Private oRectangle As cRectangle
    Private oHatch As cLinearHatch
    Private oLinearDimension As cLinearDimension
    Private oAngularDimension As cAngularDimension
#End Region

    ''' <summary>
    ''' Returns "" for an empty name, or one with neither a backslash nor a dot; otherwise it
    ''' returns the first lLastSlash characters found by findinstrlast.
    ''' </summary>
    Private Function sTrimFPath(ByRef sFile As String) As String
        Dim lLastSlash As Double

        sTrimFPath = ""
        If Len(sFile) = 0 Then Exit Function
        If InStr(sFile, "\") = 0 And InStr(sFile, ".") = 0 Then Exit Function

        ' lLastSlash is handed to findinstrlast to fill. Whatever value it leaves there serves
        ' both as the truth test and as the count of leading characters kept.
        Call findinstrlast(1, sFile, "\", lLastSlash)

        ' lLastSlash is a Double tested as a Boolean, so any nonzero value counts; at zero the result
        ' stays "".
        If lLastSlash Then sTrimFPath = Mid$(sFile, 1, lLastSlash)
    End Function


    Private Function lStrokeWidthByName(ByRef sStrokeWidth As String) As Double
        Dim dScaleX, dScaleY, l As Double

        ' A zero viewBox extent would divide by zero below, so the function leaves early and
        ' returns the Double default of 0.
        If m_ViewBoxWidth = 0 Or m_ViewBoxHeight = 0 Then Exit Function
        dScaleX = (m_WidthCM / m_ViewBoxWidth)
        dScaleY = (m_HeightCM / m_ViewBoxHeight)
        ' Combines both axis scales, so a uniform scale s becomes s times 1.414.
        l = Sqrt(dScaleX ^ 2 + dScaleY ^ 2) * SVGValX(sStrokeWidth) * C_TwipsPerCm / TwipsPerPixelX

        ' Halves the pixel count and floors it. Example: a page of 20 cm over a viewBox of 200 on
        ' both axes gives scales of 0.1 and a combined 0.1414. A stroke value of 10 from SVGValX
        ' then yields 1.414 cm. Times 567 that is about 802 twips, and over a TwipsPerPixelX of 15
        ' about 53.5. Halved that is 26.7, and Int gives 26.
        l = Int(l / 2)
        ' Int floors small or negative widths to 0 or below. Clamping to 1 keeps every stroke at
        ' least one m_DefStrokeWidth wide.
        If l <= 0 Then l = 1
        ' The result is a count of default stroke widths scaled by m_DefStrokeWidth, not a length
        ' in SVG units. The 26 from the example above returns 26 times m_DefStrokeWidth.
        lStrokeWidthByName = l * m_DefStrokeWidth
    End Function


End Class
