Imports System.Math

Partial Friend Class cSVGImport

  Private Enum AvaxPolylineType
    'Line types for AvaxSimpleCurveVert_t
    Polyline_pt 'simple polyline
    CSpline1_pt 'Closed cardinal spline type 1
    CSpline2_pt 'Closed cardinal spline type 2
    OBSpline_pt 'Open b-spline
    Bezier_pt 'Bezier spline
    CBSpline_pt 'Closed b-spline
  End Enum

  Private Enum AvaxFillType
    'type of the AvaxFill_t to use
    Solid_f 'solid fill
    Pattern_f 'AutoCAD type pattern fill
    No_f 'no fill



    Vector_f 'vector pattern fill
    BMP_f 'bitmap fill
    WMF_f 'WMF fill
    PatACAD_f 'AutoCAD type patterns description (from user file)
    ExVector_f 'Vector with exploded pattern
    Text_f 'solid fill for Text entity
    Control_f 'solid fill for radiobutton and checkbox controls
    PatSVG_f 'Hatch in SVG format
    Document_f 'Fill for documents

  End Enum

  Private Structure AvaxFill_t
    Dim iType As Byte 'filling type
    'Solid_f solid color filling
    'Back_f invisible filling , iInForeColor used as back color
    'Pattern_f AutoCAD type pattern filling
    'Picture_f picture filling (not supported under CE)
    'UserPattern_f user vector pattern
    'SVGPattern_f SVG pattern or 3D SVG hatch
    Dim lHatchIndex As Integer 'for AutoCAD patterns index of the pattern,8 span for 8 hatches in single angle pattern,etc
    'for curves solid fill ,third byte used instead iInBackColor, must be set to zero is not used
    Dim iInForeColor As Short 'inner the pattern fore color
    Dim iInBackColor As Short 'inner the pattern back color
    Dim sPattern As String 'new pattern file name

    'extensions
    Dim zOrder As Integer '-1,0 - no background ,> 0 Document background
    Dim lFlags As Integer 'used by fill with internal data

  End Structure

  ''' <summary>
  ''' Combines the chosen options into a bit mask. Unset options add nothing, so no arguments give
  ''' 0. Polyline alone gives &amp;H800; stretch in both X and Y gives &amp;HC000.
  ''' </summary>
  Private Function CreatePatternFlags(Optional ByRef fStretchXOn As Boolean = False, Optional ByRef fStretchYOn As Boolean = False, Optional ByRef fBackgroundOn As Boolean = False, Optional ByRef fBorderOff As Boolean = False, Optional ByRef fPolylineOn As Boolean = False) As Integer
    'pattern flag definitions
    Const pBorderOff As Integer = &H1000 'Transparent
    Const pBackground As Integer = &H2000
    Const pStretchY As Integer = &H4000 '&O40000
    Const pStretchX As Integer = &H8000 '&O100000
    Const pPolyline As Integer = &H800 'pattern is polyline

    If fStretchXOn Then CreatePatternFlags = CreatePatternFlags Or pStretchX
    If fStretchYOn Then CreatePatternFlags = CreatePatternFlags Or pStretchY
    If fBackgroundOn Then CreatePatternFlags = CreatePatternFlags Or pBackground
    If fBorderOff Then CreatePatternFlags = CreatePatternFlags Or pBorderOff
    If fPolylineOn Then CreatePatternFlags = CreatePatternFlags Or pPolyline
  End Function

  Private Function ImportEllipseToAvax(ByVal x1 As Double, ByVal y1 As Double, ByVal r1 As Double, ByVal r2 As Double, _
                                 ByVal FillRGB As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Double, _
                                 ByVal iStyle As Short, ByRef mat2d(,) As Double) As Integer
    Dim iRV As Integer 'Function return value

    Dim iSectors As Integer
    Dim iLayer, iClr, iWidth As Short
    Dim xBez() As Double, yBez() As Double, zBez() As Double
    Dim AvxFill As AvaxFill_t
    Dim fUseVertices As Boolean
    Dim OpacityPercentage As Double

    fUseVertices = False
    OpacityPercentage = 100
    iSectors = c_CircleSectors

    'CENTER POINT
    x1 = ToAvaxX(x1)
    y1 = ToAvaxY(y1)

    iLayer = m_iLayer

    ' In px units the stroke width is used directly. Otherwise it is counted in multiples of
    ' m_DefStrokeWidth, which is forced to 0.001 when zero to avoid division by zero. A
    ' StrokeWidth of 0.5 with a default of 0.25 gives 2.
    If m_InitUnit = "px" Then
      iWidth = CShort(StrokeWidth)
    Else
      If m_DefStrokeWidth = 0 Then m_DefStrokeWidth = 0.001
      iWidth = CShort(StrokeWidth / m_DefStrokeWidth)
    End If

    ' Widths that round to zero or below, or that exceed 255, fall back to 1.
    If iWidth <= 0 Or iWidth > 255 Then iWidth = 1
    ' -1 marks a missing stroke colour: its index is black's, and a filled ellipse hands the
    ' shape import -1, "no stroke".
    iClr = NearestPaletteIndexColor(IIf(StrokeRGB = -1, 0, StrokeRGB))

    ' The incoming style is discarded, so every ellipse is drawn with style 0.
    iStyle = 0
    If FillRGB <> -1 Then
      'fill with vector pattern

      If ArcSegmentsLength <> 0 Then
        Dim dLen As Double
        dLen = 2 * PI * Sqrt((r1 ^ 2 + r2 ^ 2) / 2)
        iSectors = CInt(Int(dLen / ArcSegmentsLength))
        If iSectors < c_MinCircleSectors Then iSectors = c_MinCircleSectors
        If iSectors > c_MaxCircleSectors Then iSectors = c_MaxCircleSectors

      End If

      If oMath1.GetEllipseVertices(x1, y1, r1, r2, iSectors, xBez, yBez, zBez) Then
        iRV = ImportShapeToAvax(xBez, yBez, FillRGB, 0, StrokeRGB, StrokeWidth, iStyle, OpacityPercentage, mat2d)
      End If
    Else
      ' fUseVertices is set False above, so an unfilled ellipse always goes to Add_Ellipse as a
      ' true ellipse. Only filled ellipses become polygons.
      If fUseVertices Then

        If ArcSegmentsLength <> 0 Then
          Dim dLen As Double
          dLen = 2 * PI * Sqrt((r1 ^ 2 + r2 ^ 2) / 2)
          iSectors = CInt(Int(dLen / ArcSegmentsLength))
          If iSectors < c_MinCircleSectors Then iSectors = c_MinCircleSectors
          If iSectors > c_MaxCircleSectors Then iSectors = c_MaxCircleSectors

        End If

        If oMath1.GetEllipseVertices(x1, y1, r1, r2, iSectors, xBez, yBez, zBez) Then


          Dim fStretchXOn, fStretchYOn As Boolean
          Dim fBackgroundOn As Boolean
          Dim fBorderOff As Boolean
          Dim fPolylineOn As Boolean
          fPolylineOn = True 'Data supplied is a polyline
          AvxFill.lFlags = CreatePatternFlags(fStretchXOn, fStretchYOn, fBackgroundOn, fBorderOff, fPolylineOn)

          iRV = Add_Shape(xBez, yBez, zBez, AvxFill, sProp, iClr, iWidth, iStyle, iLayer, AvaxShapeType.Ellipse_s, mat2d)
        Else
          iRV = Add_Ellipse(x1, y1, _elevation, r1, r2, iClr, iWidth, iStyle, iLayer, sProp, mat2d)
        End If
      Else
        iRV = Add_Ellipse(x1, y1, _elevation, r1, r2, iClr, iWidth, iStyle, iLayer, sProp, mat2d)
      End If
    End If

    ' Evaluate the options
    MainExplodeStr()

    ImportEllipseToAvax = iRV
  End Function

  Private Sub MainExplodeStr()

  End Sub

  ''' <summary>
  ''' Returns 0 for an array that was never allocated, since UBound raises an error then. Loops
  ''' starting at 1 then do nothing.
  ''' </summary>
  Private Function UboundSngX(ByRef a() As Single) As Integer
    On Error GoTo L0
    UboundSngX = UBound(a)
    Exit Function
L0:
    UboundSngX = 0 'empty array
  End Function

  Private Function ImportRectToAvax(ByVal x1 As Double, ByVal y1 As Double, ByVal Width1 As Double, ByVal Height1 As Double, _
         ByVal r1 As Double, ByVal r2 As Double, ByVal FillRGB As Integer, _
         ByVal StrokeRGB As Integer, ByVal StrokeWidth As Double, _
         ByVal iStyle As Short, _
         ByRef mat2d(,) As Double) As Integer

    Dim iRV As Integer 'Function return value

    Dim OpacityPercentage As Double
    Dim i As Integer

    OpacityPercentage = 100

    '-----draw the circle

    'checking if its a circle , which will be done only if both the rX and rY are equal
    'RH checks to see if either rx or ry are zero. If that is the case assign the opposite value to
    ' them.
    r1 = 2 * r1 / 3
    r2 = 2 * r2 / 3
    If r1 <> 0 And r2 = 0 Then r2 = r1
    If r2 <> 0 And r1 = 0 Then r1 = r2

    Dim xBez1() As Double, yBez1() As Double, zBez1() As Double
    Dim xBez() As Double, yBez() As Double, zBez() As Double

    If r1 <> 0 And r2 <> 0 Then

      ' The rounded outline fills indices 1 to 77 exactly (19 + 1 + 19 + 1 + 18 + 1 + 17 + 1
      ' vertices). Index 0 stays unused, because every loop that reads it starts at 1. The fixed
      ' index ranges below expect source vertices up to 73, so changing c_CircleSectors from 72
      ' breaks them.
      ReDim xBez(77), yBez(77), zBez(77)

      ' One ellipse is built at the corner next to (x1, y1). The other corners reuse its arcs
      ' shifted by Width1 - 2*r1 and Height1 - 2*r2. With x1=0, Width1=100 and r1=10, the centre
      ' is at x=10 and the shifted copy at x=90, which is x1 + Width1 - r1.
      Dim xCenter As Double = x1 + r1
      Dim yCenter As Double = y1 + r2

      i = 0
      If oMath1.GetEllipseVertices(xCenter, yCenter, r1, r2, c_CircleSectors, xBez1, yBez1, zBez1) Then

        'now the inverse procedure for the arc is drawn , the use is to get the righr semi circle
        For ib = 36 To 54
          i = i + 1
          xBez(i) = xBez1(ib)
          yBez(i) = yBez1(ib)
        Next ib
        ' The single vertex between two arc runs moves to the shifted copy and so forms a straight
        ' edge.
        i = i + 1
        xBez(i) = xBez1(54) + Width1 - 2 * r1
        yBez(i) = yBez1(54)
        For ib = 55 To 73
          i = i + 1
          xBez(i) = xBez1(ib) + Width1 - 2 * r1
          yBez(i) = yBez1(ib)
        Next ib
        'draw 2 semi circles on right
        i = i + 1
        xBez(i) = xBez1(73) + Width1 - 2 * r1
        yBez(i) = yBez1(73) + Height1 - 2 * r2
        For ib = 1 To 18
          i = i + 1
          xBez(i) = xBez1(ib) + Width1 - 2 * r1
          yBez(i) = yBez1(ib) + Height1 - 2 * r2
        Next ib
        'draw sem circle on left
        i = i + 1
        xBez(i) = x1 + r1
        yBez(i) = yBez1(18) + Height1 - 2 * r2
        For ib = 19 To 35
          i = i + 1
          xBez(i) = xBez1(ib)
          yBez(i) = yBez1(ib) + Height1 - 2 * r2
        Next ib
        ' Repeats the first vertex so the outline is closed.
        i = i + 1
        xBez(i) = xBez1(36)
        yBez(i) = yBez1(36)
      Else
        ' Draw a Box
        If Not oMath1.GetBoxVertices(x1, y1, Width1, Height1, xBez, yBez, zBez) Then
          Exit Function
        End If
      End If

    Else

      ' Draw a Box
      If Not oMath1.GetBoxVertices(x1, y1, Width1, Height1, xBez, yBez, zBez) Then
        Exit Function
      End If
    End If
    Dim uB As Integer
    uB = UboundDblX(xBez)

    ' The rectangle is built in SVG coordinates and converted only here, from index 1. The ellipse
    ' import instead converts its centre before generating vertices.
    For i = 1 To uB
      xBez(i) = ToAvaxX(xBez(i))
      yBez(i) = ToAvaxY(yBez(i))
    Next i
    iRV = ImportShapeToAvax(xBez, yBez, FillRGB, 0, StrokeRGB, StrokeWidth, iStyle, OpacityPercentage, mat2d)
    ' Evaluate the options
    MainExplodeStr()

    ImportRectToAvax = iRV
  End Function

  Private Function ToAvaxY(ByRef Y As Double) As Double
    'Convert y to AutoCad coordinates
    If OriginTopLeft = False Then
      ToAvaxY = -Y
    Else
      ToAvaxY = Y
    End If
  End Function

  Private Function ToAvaxX(ByRef X As Double) As Double
    'Convert x to AutoCad coordinates
      ToAvaxX = X
  End Function

  Private Function AVXDistX(ByRef X As Double) As Double
    ' ToAvaxX is the identity, so this returns the absolute value of X.
    AVXDistX = Sign(X) * (ToAvaxX(X) - ToAvaxX(0))
  End Function
  Private Function AVXDistY(ByRef Y As Double) As Double
    ' Like AVXDistX, the absolute value of Y under either origin.
    If OriginTopLeft = False Then
      AVXDistY = Sign(Y) * (ToAvaxY(0) - ToAvaxY(Y))
    Else
      AVXDistY = Sign(Y) * (ToAvaxY(Y) - ToAvaxY(0))
    End If
  End Function


  Private Function pFontSize(ByRef pFontSizePt As Double) As Double
    ' Devive Independent Font Size
    ' [Font size in points] * (1/72) * (one inch in pixels)
    If m_ViewBoxWidth = 0 Or m_ViewBoxHeight = 0 Then
      Exit Function
    End If
    Dim uX, uY As Double

    ' Centimetres per view box unit, times 567 twips per centimetre, divided by twips per pixel,
    ' gives pixels per view box unit. With uX = uY = 1, a 12 pt font gives 2*12/1.414, about 17.
    uX = m_WidthCM / m_ViewBoxWidth * C_TwipsPerCm / Microsoft.VisualBasic.Compatibility.VB6.TwipsPerPixelX
    uY = m_HeightCM / m_ViewBoxHeight * C_TwipsPerCm / Microsoft.VisualBasic.Compatibility.VB6.TwipsPerPixelY
    pFontSize = 2 * (pFontSizePt) / Sqrt(uX ^ 2 + uY ^ 2)
  End Function


  Private Function MakeDirectory(ByRef myDir As String) As Boolean
    ' MkDir errors, such as the folder already existing, are ignored. The result comes from
    ' checking the folder afterwards.
    On Error Resume Next
    Dim s As String
    s = Trim(myDir)
    ' A trailing backslash is removed before MkDir is called.
    If Right(s, 1) = "\" Then
      s = Mid(s, 1, Len(s) - 1)
    End If
    MkDir(s)
    MakeDirectory = ModGen.IsDirectory(s)
  End Function

  ''' <summary>
  ''' Strips the folder part up to the last backslash and the extension from the last dot. A name
  ''' whose only dot is its first character, such as ".svg", becomes empty.
  ''' </summary>
  Private Function sTrimFileName(ByVal sFile As String) As String
    Dim s As String, lSSI As Single, lSSL1 As Single, sSubStr As String
    s = Trim(sFile)
    If Len(s) = 0 Then
      sTrimFileName = ""
      Exit Function
    End If
    lSSI = 0
    lSSL1 = 1
    sSubStr = "\"
    Call findinstrlast(lSSL1, s, sSubStr, lSSI)
    If lSSI <> 0 Then
      s = Mid(s, CInt(lSSI + 1), CInt(Len(s) - lSSI))
    End If

    lSSI = 0
    lSSL1 = 1
    sSubStr = "."
    Call findinstrlast(lSSL1, s, sSubStr, lSSI)
    If lSSI <> 0 Then
      If lSSI = 1 Then
        s = vbNullString
      Else
        s = Mid(s, 1, CInt(lSSI - 1))
      End If
    End If
    sTrimFileName = s
  End Function

#Region "DXF Conversion SVG to DXF"

  Public Function ConvertSVG2DXF(ByVal sSVGFile As String, ByVal sDXFFile As String) As Boolean
    ' Returns False without writing anything when the source file is missing or no target name is
    ' given.
    If Not ModGen.IsFile(sSVGFile) Then
      Return False
    ElseIf sDXFFile = "" Then
      Return False
    End If

    _dxf = New DXFWriter.cDXF
    oDrawing = New DXFWriter.cDrawing
    Dim fUnlocked As Boolean
    fUnlocked = _dxf.UnLock("YOUR-DXFWRITER-UNLOCK-KEY")

    Dim iTot As Long
    Dim Fonts(2) As String
    Dim xMin, yMin, zMin As Double
    Dim iResult() As String
    ' An SVG that does not load gives False, and no DXF is written.
    If Not ImportSVGFile(sSVGFile, xMin, yMin, zMin, iResult) Then Return False

    ' The importer's font table (fonts the SVG names are numbered from 9 up) becomes the STYLE
    ' table written at Save, so each FONTn a TEXT names stands in it. Slots 1 and 2 are Arial and
    ' Times New Roman; slot 0 is left empty.
    GetFonts(Fonts, Nothing)
    Fonts(1) = "Arial"
    Fonts(2) = "Times New Roman"
    _dxf.SetFonts(Fonts, iTot)

    ' The watermark is added after the import, so it is the last entity placed in the drawing.
    If ModGen.fDemoMode = True Then
      oText = New DXFWriter.cText
      oText.Text = "DEMO MODE"
      oText.Height = 5
      oDrawing.InsertText(oText)
    End If

    ' Entities collect in oDrawing and reach the writer only here, so this call must come before
    ' Save.
    _dxf.InsertEntities(oDrawing)


    Dim Result As Boolean
    Result = _dxf.Save(sDXFFile)

    ' The writer objects are instance fields shared by all the Add_ methods, so two conversions on
    ' one instance would overwrite each other. They are released once the file is saved.
    oCircle = Nothing
    oLine = Nothing
    oPoint = Nothing
    oDrawing = Nothing
    oText = Nothing
    oPolyline = Nothing
    oRegularPolygon = Nothing
    oEllipse = Nothing
    oSolid = Nothing
    _arc = Nothing
    oRectangle = Nothing
    oHatch = Nothing
    oLinearDimension = Nothing
    oAngularDimension = Nothing
    _dxf = Nothing
    Return Result
  End Function

  Private Function Add_ShapeText(ByVal sText As String, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal pHeight As Double, ByVal sProp() As String, ByVal p1 As Short, ByVal iFontNumber As Short, ByVal iClr As Short, ByVal iWidth As Short, ByVal iStyle As Short, ByVal iLayer As Short, ByVal fBold As Boolean, ByVal fItalic As Boolean, ByVal fUnderline As Boolean, ByVal fStrikeOut As Boolean, ByVal lCharSet As Integer, ByVal p2 As Short, ByVal b As Boolean, ByRef mat2d(,) As Double) As Integer

    oText = New DXFWriter.cText
    oMath1.Transform2xy(X, Y, mat2d)

    oText.Text = sText
    oText.x = X
    oText.y = Y
    oText.z = Z
    oText.Height = pHeight
    oText.Angle = 0
    oText.FontIndex = iFontNumber
    oDrawing.InsertText(oText)
    m_Handle = m_Handle + 1

    Add_ShapeText = m_Handle
  End Function
  Private Function Add_Text(ByVal sText As String, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal scalX As Double, ByVal scalY As Double, ByVal iTrns As Short, ByVal trns33(,) As Double, ByVal iFontNumber As Short, ByVal iClr As Short, ByVal iWidth As Short, ByVal iStyle As Short, ByVal iLayer As Short, ByVal sProp() As String, ByRef mat2d(,) As Double) As Integer

    oText = New DXFWriter.cText
    oMath1.Transform2xy(X, Y, mat2d)
    oText.Text = sText
    oText.x = X
    oText.y = Y
    oText.z = Z
    oText.Height = scalY * c_TextInitHeight
    If iTrns = 1 Then oText.Angle = oMath1.GetTransformationAngle(trns33)
    oText.Angle = oMath1.TransformAngle(oText.Angle, mat2d)
    oText.FontIndex = iFontNumber
    oText.ColorIndex = iClr
    oDrawing.InsertText(oText)
    m_Handle = m_Handle + 1
    Add_Text = m_Handle
  End Function
  Private Function Add_Arc(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal r As Double, ByVal StartAngle As Double, ByVal EndAngle As Double, ByVal iClr As Short, ByVal iWidth As Short, ByVal iStyle As Short, ByVal iLayer As Short, ByVal sProp() As String, ByRef mat2d(,) As Double)
    _arc = New DXFWriter.cArc
    oMath1.Transform2xy(x, y, mat2d)
    _arc.x = x
    _arc.y = y
    _arc.z = z
    _arc.R = r
    _arc.ColorIndex = iClr
    _arc.StartAngle = StartAngle
    _arc.EndAngle = EndAngle
    oDrawing.InsertArc(_arc)
    m_Handle = m_Handle + 1
    Add_Arc = m_Handle
  End Function

  Private Function Add_PolyLine(ByVal xp() As Double, ByVal yp() As Double, ByVal zp() As Double, ByVal iClr As Short, ByVal iWidth As Short, ByVal iStyle As Short, ByVal iLayer As Short, ByVal sProp() As String, ByRef mat2d(,) As Double) As Integer
    oPolyline = New DXFWriter.cPolyline
    Dim i, iTot As Integer

    iTot = UBound(xp)
    oPolyline.ColorIndex = iClr

    ' Vertices are read from index 1 to UBound(xp). Index 0 is skipped, and yp and zp need at
    ' least as many elements as xp.
    For i = 1 To iTot
      oMath1.Transform2xy(xp(i), yp(i), mat2d)
      oPolyline.InsertVertex(xp(i), yp(i), zp(i))
    Next i
    oDrawing.InsertPolyLine(oPolyline)

    m_Handle = m_Handle + 1

    Add_PolyLine = m_Handle
  End Function

  Private Function Add_Shape(ByVal xV() As Double, ByVal yV() As Double, ByVal zV() As Double, ByVal mShape As AvaxFill_t, _
                   ByVal sProp() As String, ByVal iClr As Short, ByVal iWidth As Short, _
                   ByVal iStyle As Short, ByVal iLayer As Short, ByVal mAvaxShapeType As AvaxShapeType, ByRef mat2d(,) As Double) As Integer
    oPolyline = New DXFWriter.cPolyline
    Dim i, iTot As Integer

    iTot = UBound(xV)
    oPolyline.ColorIndex = iClr

    For i = 1 To iTot
      oMath1.Transform2xy(xV(i), yV(i), mat2d)
      oPolyline.InsertVertex(xV(i), yV(i), zV(i))
    Next i
    oDrawing.InsertPolyLine(oPolyline)
    m_Handle = m_Handle + 1

    Add_Shape = m_Handle
  End Function

  Private Function Add_Line(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByVal iClr As Short, ByVal iWidth As Short, ByVal iStyle As Short, ByVal iLayer As Short, ByVal sProp() As String, ByRef mat2d(,) As Double) As Integer
    oLine = New DXFWriter.cLine
    oMath1.Transform2xy(x1, y1, mat2d)
    oMath1.Transform2xy(x2, y2, mat2d)
    oLine.x1 = x1
    oLine.y1 = y1
    oLine.z1 = z1
    oLine.x2 = x2
    oLine.y2 = y2
    oLine.z2 = z2
    oLine.ColorIndex = iClr
    oDrawing.InsertLine(oLine)
    m_Handle = m_Handle + 1

    Add_Line = m_Handle
  End Function

  Private Function Add_Circle(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal r As Double, ByVal iClr As Short, ByVal iWidth As Short, ByVal iStyle As Short, ByVal iLayer As Short, ByVal sProp() As String, ByRef mat2d(,) As Double) As Integer
    oCircle = New DXFWriter.cCircle
    oMath1.Transform2xy(x, y, mat2d)
    oCircle.x = x
    oCircle.y = y
    oCircle.z = z
    oCircle.r = oMath1.TransformR(r, mat2d)
    oCircle.ColorIndex = iClr
    oDrawing.InsertCircle(oCircle)
    m_Handle = m_Handle + 1

    Add_Circle = m_Handle
  End Function

  Private Function Add_Ellipse(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal aR As Double, ByVal bR As Double, ByVal iClr As Short, ByVal iWidth As Short, ByVal iStyle As Short, ByVal iLayer As Short, ByVal sProp() As String, ByRef mat2d(,) As Double) As Integer
    oEllipse = New DXFWriter.cEllipse
    oMath1.Transform2xy(x, y, mat2d)
    oEllipse.x = x
    oEllipse.y = y
    oEllipse.z = z
    oEllipse.aR = oMath1.TransformR(aR, mat2d)
    oEllipse.bR = oMath1.TransformR(bR, mat2d)
    oEllipse.ColorIndex = iClr
    oDrawing.InsertEllipse(oEllipse)
    m_Handle = m_Handle + 1

    Add_Ellipse = m_Handle
  End Function

  Private Function Add_ShapeDocument(ByVal sRichText As String, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal DocumentWidth As Double, ByVal sFontHeight As Double, ByVal Angle As Double, ByVal sProp() As String, ByVal TextFontNumber As Integer, ByVal iParentClr As Short, ByVal iWidth As Short, ByVal iStyle As Short, ByVal iLayer As Short, ByVal zOrder As Integer, ByRef mat2d(,) As Double) As Integer
    Dim i, j As Integer
    Dim sTag As String
    Dim sRun As String = ""
    Dim xOff, yBase, px, py As Double
    ' Each <x..> or <dy..> tag starts a run at x1 plus the x offset and at the baseline moved
    ' down by dy. Other tags are dropped, and << and >> stand for < and >. The height comes
    ' divided by ScaleH (0.3) and by the caller's SVGTextHeightFactor (0.9).
    sRichText = sRichText & "<dy0>"
    yBase = y1
    i = 1
    Do While i <= Len(sRichText)
      sTag = Mid(sRichText, i, 2)
      If sTag = "<<" Or sTag = ">>" Then
        sRun = sRun & Left(sTag, 1) : i = i + 2
      ElseIf Left(sTag, 1) = "<" Then
        j = InStr(i, sRichText, ">")
        sTag = Mid(sRichText, i + 1, j - i - 1)
        If (Left(sTag, 1) = "x" Or Left(sTag, 2) = "dy") And sRun <> "" Then
          oText = New DXFWriter.cText
          px = x1 + xOff : py = yBase
          oMath1.Transform2xy(px, py, mat2d)
          oText.Text = sRun
          oText.x = px
          oText.y = py
          oText.z = z1
          oText.Height = sFontHeight * c_TextInitHeight * SVGTextHeightFactor
          oText.Angle = oMath1.TransformAngle(Angle, mat2d)
          oText.FontIndex = TextFontNumber
          oText.ColorIndex = iParentClr
          oDrawing.InsertText(oText)
          sRun = ""
        End If
        If Left(sTag, 1) = "x" Then xOff = Val(Mid(sTag, 2))
        If Left(sTag, 2) = "dy" Then yBase = yBase - Val(Mid(sTag, 3))
        i = j + 1
      Else
        sRun = sRun & Left(sTag, 1) : i = i + 1
      End If
    Loop
    m_Handle = m_Handle + 1

    Add_ShapeDocument = m_Handle
  End Function

  Private Enum AvaxItemType
    'type of the Avax object
    'defined as Byte value in the start of each object structure
    Any_i = &H0
    Point_i = &H1
    Line_i = &H2
    Polyline_i = &H3
    Block_i = &H4
    Ellipse_i = &H5
    Text_i = &H6
    Shape_i = &H7
    ExLines_i = &H8
    Data_i = &H9
    Curve_i = &HB
    Document_i = &HD
  End Enum

  Private Structure AvaxMove_t
    'distance in logical units from the previous point
    Dim xDist As Double
    Dim yDist As Double
  End Structure


  Private Enum AvaxShapeType
    'used in the run time
    Any_s = 0
    Rectangle_s = 1
    Circle_s = 2
    Ellipse_s = 3
    RegularPolygon_s = 4
    Arc_s = 5
    Line_s = 6
    Polyline_s = 7
    Text_s = 8
    Point_s = 9
    Document_s = 10
  End Enum

  Private Enum m_CharSets
    ANSI_CHARSET = 0
    DEFAULT_CHARSET = 1
    SYMBOL_CHARSET = 2
    MAC_CHARSET = 77
    SHIFTJIS_CHARSET = 128
    HANGEUL_CHARSET = 129
    HANGUL_CHARSET = 129
    JOHAB_CHARSET = 130
    GB2312_CHARSET = 134
    CHINESEBIG5_CHARSET = 136
    GREEK_CHARSET = 161
    TURKISH_CHARSET = 162
    VIETNAMESE_CHARSET = 163
    HEBREW_CHARSET = 177
    ARABIC_CHARSET = 178
    BALTIC_CHARSET = 186
    RUSSIAN_CHARSET = 204
    THAI_CHARSET = 222
    EASTEUROPE_CHARSET = 238
    OEM_CHARSET = 255
  End Enum
#End Region
End Class
