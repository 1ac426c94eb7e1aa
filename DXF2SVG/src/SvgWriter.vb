' Writes an SVG document line by line to a Visual Basic file channel. OpenSVG stores the page size
' and viewBox, derives a default stroke width from the primary screen's diagonal, and prints the
' header and the opening svg tag. The Add and Begin/End methods then print elements and groups,
' and CloseSVG prints the end tag and closes the channel. Drawing coordinates pass through SVGx
' and SVGy, which add the m_Dx/m_Dy shift and, unless OriginTopLeft is set, mirror y about the
' viewBox so that a y-up drawing appears upright. Styles come either from a raw caller string or
' from ShapeStyle, PolylineStyle and FontStyle, which turn Integer RGB values into SVG colour text
' through sSVGColor. Line segments can be buffered with PushPolyLineVertices and flushed with
' AddAvaxPolyline, which joins continuous or closed chains into one polyline.
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' One instance writes to one channel at a time. While m_Fr is zero, the writers that test it
''' return False without printing, so a failed OpenSVG gives no partial output from them.
''' </summary>
Friend Class SvgWriter
    '** Property Local Variables
    '**
    Private m_Fr As Short
    ''' <summary>
    ''' Unit suffix appended to numeric attributes. OpenSVG uses it for the width and height of the
    ''' svg element and then clears it, so coordinates written afterwards carry no unit and are
    ''' plain viewBox user units.
    ''' </summary>
    Private m_Unit As String
    ''' <summary>
    ''' Indent placed before each printed element: one C_Tab at top level and two inside a group
    ''' opened by a Begin method. Only one level is tracked, so after an inner End call the indent
    ''' drops back to one C_Tab even while an outer group is still open.
    ''' </summary>
    Private m_Tab As String
    ''' <summary>
    ''' Offsets added to every x and y by SVGx and SVGy and folded into the stored viewBox. OpenSVG
    ''' sets them to the size of a negative viewBox minimum only when m_MoveToAbs is True; otherwise
    ''' they keep their initial zero.
    ''' </summary>
    Private m_Dx As Double
    Private m_Dy As Double
    Private m_Index As Integer
    Private sProp() As String
    Private m_iLayer As Short
    Private m_iFontNumber As Short
    '** Property Local Variables
    Private m_x As Double
    Private m_y As Double
    Private m_z As Double
    Private m_FillRGB As Integer
    Private m_StrokeRGB As Integer
    ''' <summary>
    ''' Base stroke width in user units, computed in OpenSVG from the viewBox size and the screen
    ''' diagonal. ShapeStyle scales it by a caller factor, PolylineStyle uses it only when the
    ''' caller passes 0, and SVGStrokeWidth divides by it.
    ''' </summary>
    Private m_StrokeWidth As Double
    Private m_FontSize As Double
    '**
    Private m_WidthCM As Double
    Private m_HeightCM As Double
    ''' <summary>
    ''' ViewBox limits after the m_Dx/m_Dy shift. SVGy mirrors y against Ymin and Ymax, so OpenSVG
    ''' must have set them before any element with a y coordinate is written.
    ''' </summary>
    Private m_ViewBoxXmin As Double
    Private m_ViewBoxYmin As Double
    Private m_ViewBoxXmax As Double
    Private m_ViewBoxYmax As Double

    ''' <summary>
    ''' False, the default from the initializer, means drawing y grows upward and is mirrored by
    ''' SVGy. True passes y through unchanged and also stops AddText and SVGAngle from negating
    ''' angles.
    ''' </summary>
    Private m_OriginTopLeft As Boolean
    ''' <summary>
    ''' When True, OpenSVG moves negative viewBox minima to zero through m_Dx/m_Dy; the initializer
    ''' sets it False.
    ''' </summary>
    Private m_MoveToAbs As Boolean
    ''' <summary>
    ''' Segment buffer filled by PushPolyLineVertices. Rows 1 and 2 hold a segment's start x and y,
    ''' rows 3 and 4 hold its end x and y, and column i holds segment i counted from 1; row 0 and
    ''' column 0 stay unused.
    ''' </summary>
    Private PolyDataXYZ(,) As Double
    ''' <summary>
    ''' Number of the last segment stored in PolyDataXYZ. AddAvaxPolyline trims the buffer to this
    ''' many columns and resets the count to zero when done.
    ''' </summary>
    Private CurPolyLine As Short
    ''' <summary>
    ''' True while each pushed segment starts exactly where the previous one ended, so the buffer
    ''' can be written as one polyline. A single mismatch clears it until PushPolyLineVertices is
    ''' called again with iPolyCnt 1.
    ''' </summary>
    Private fContinuePolyline As Boolean

    ''' <summary>
    ''' One indentation step; m_Tab holds either one or two of these.
    ''' </summary>
    Private Const C_Tab As String = "   " '3 spaces
    Private Const C_FontFamily As String = "Verdana"
    ''' <summary>
    ''' Twips per centimetre: 1440 twips per inch divided by 2.54 gives about 566.9, rounded to 567.
    ''' </summary>
    Private Const C_TwipsPerCm As Integer = 567
    ''' <summary>
    ''' Used by fnCos and fnSin to turn degrees into radians.
    ''' </summary>
    Private Const pi As Double = 3.14159265358979

    ''' <summary>
    ''' Chooses between mirrored y (False) and SVG's own y-down axis (True). SVGy, SVGAngle and
    ''' AddText read it on every call, so switching it partway through a document mixes both
    ''' conventions in one file.
    ''' </summary>
    Public Property OriginTopLeft As Boolean
        Get
            Return m_OriginTopLeft
        End Get
        Set(value As Boolean)
            m_OriginTopLeft = value
        End Set
    End Property

    '*** Class Initialize ****
    Private Sub Class_Initialize_Renamed()
        ' Defaults: y is mirrored so the drawing's y axis points up on the page, and there is no
        ' viewBox shift. m_iLayer and m_iFontNumber start at 1.
        OriginTopLeft = False
        m_MoveToAbs = False
        m_iLayer = 1
        m_iFontNumber = 1
    End Sub
    ''' <summary>
    ''' Runs the initializer so that OriginTopLeft and m_MoveToAbs start False before any other
    ''' call.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    '*** Class Terminate ****
    Private Sub Class_Terminate()
        ' A non-zero m_Fr means a document is still open, so CloseSVG writes its closing tag
        ' before the channel is released.
        If m_Fr <> 0 Then
            CloseSVG()
        End If
    End Sub
    ''' <summary>
    ''' OpenSVG: Opens sSVGFile for output and writes the XML declaration, the DOCTYPE and the
    ''' opening svg tag. Returns False without opening anything when the path is empty, either size
    ''' is zero or the file cannot be created. The drawing methods write nothing and return False while no file is open.
    ''' </summary>
    Public Function OpenSVG(ByRef sSVGFile As String, ByRef WidthCm As Double, ByRef HeightCm As Double, ByVal ViewBoxXmin As Double, _
    ByVal ViewBoxYmin As Double, ByVal ViewBoxXmax As Double, ByVal ViewBoxYmax As Double, ByRef sID As String, ByRef sEntities As String, ByRef sUnit As String, ByRef fPanControls As Boolean) As Boolean
        ' Errors outside FileOpen go to ErrOpenSVG, which resumes at the next statement. A failing
        ' step after the file is open is therefore skipped, and the function can still return
        ' True.
        On Error GoTo ErrOpenSVG
        ' This Or evaluates all three tests. If any one of them fails, the result stays at the
        ' default False and no state changes, including an already open file.
        If sSVGFile = "" Or WidthCm = 0 Or HeightCm = 0 Then
            Exit Function
        End If
        m_WidthCM = WidthCm
        m_HeightCM = HeightCm
        ' With m_MoveToAbs set, a negative minimum becomes the shift. For example, ViewBoxXmin -50
        ' gives m_Dx 50, so the stored viewBox starts at 0 and every x later written through SVGx
        ' moves right by 50.
        If m_MoveToAbs Then
            If ViewBoxXmin < 0 Then
                m_Dx = Math.Abs(ViewBoxXmin)
            End If
            If ViewBoxYmin < 0 Then
                m_Dy = Math.Abs(ViewBoxYmin)
            End If
        End If
        ' The stored limits include the shift, which is why SVGy adds m_Dy to y before mirroring
        ' against them.
        m_ViewBoxXmin = ViewBoxXmin + m_Dx
        m_ViewBoxYmin = ViewBoxYmin + m_Dy
        m_ViewBoxXmax = ViewBoxXmax + m_Dx
        m_ViewBoxYmax = ViewBoxYmax + m_Dy

        '** close current svg-file
        If m_Fr <> 0 Then
            ' A previous document is finished before the channel is reused. The new sizes and
            ' viewBox are already stored at this point, but CloseSVG only prints the closing tag
            ' and reads none of them.
            CloseSVG()
        End If

        '** StrokeWidth
        Dim dScreenDiagonal As Double = Math.Sqrt((VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) / VB6.TwipsPerPixelX) ^ 2 + (VB6.PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) / VB6.TwipsPerPixelY) ^ 2)
        ' The expression above converts the primary screen size to twips and back, which gives its
        ' diagonal in pixels. The base stroke is 1.5 times the larger viewBox extent divided by
        ' that diagonal. A 1920 by 1080 screen gives about 2202.9, so a viewBox 1000 wide and 500
        ' high gives 1.5 × 1000 / 2202.9 ≈ 0.681 user units.
        If dScreenDiagonal <> 0 Then
            If m_ViewBoxXmax - m_ViewBoxXmin > m_ViewBoxYmax - m_ViewBoxYmin Then
                m_StrokeWidth = 1.5 * (m_ViewBoxXmax - m_ViewBoxXmin) / dScreenDiagonal
            Else
                m_StrokeWidth = 1.5 * (m_ViewBoxYmax - m_ViewBoxYmin) / dScreenDiagonal
            End If
        Else
            ' Fallback for a zero diagonal, so the stroke width is never derived from a division
            ' by zero.
            m_StrokeWidth = 0.001
        End If

        ' Indentation restarts at top level for each new document.
        m_Tab = C_Tab

        '** -> m_Unit
        If sUnit <> "" Then
            ' The unit is trimmed and lower-cased, then looked up by wrapping it in slashes. " PX"
            ' becomes "px" and matches "/px/", while an unlisted value such as "km" falls back to
            ' "cm".
            m_Unit = LCase(Trim(sUnit))
            If InStr("/em/ex/px/pt/pc/cm/mm/in/", "/" & m_Unit & "/") = 0 Then
                m_Unit = "cm"
            End If
        Else
            ' An empty unit leaves width and height unitless.
            m_Unit = ""
        End If

        ' Dateikanal holen
        m_Fr = FreeFile()
        ' FreeFile gives a channel number above zero. m_Fr being non-zero is the open-file flag
        ' that every writer method checks. OpenMode.Output replaces an existing file.
        ' A path that cannot be created goes to Fehler, which sets m_Fr back to 0.
        On Error GoTo Fehler
        FileOpen(m_Fr, sSVGFile, OpenMode.Output)
        ' Switches back to the resume-next handler once the file exists, so later printing errors
        ' no longer reset m_Fr.
        On Error GoTo ErrOpenSVG

        '** Kopfzeile und Entities
        Dim sVersion As String = "<?xml version='1.0' encoding='UTF-8' standalone='no'?>"
        ' sEntities is spliced verbatim just before the closing bracket of the DOCTYPE, so it must
        ' already be complete declaration text, including any brackets it needs.
        Dim sDTD As String = "<!DOCTYPE svg PUBLIC " & "'-//W3C//DTD SVG 20001102 Stylable//EN'" & " 'http://www.w3.org/TR/2000/CR-SVG-20001102/DTD/svg-20001102.dtd'" & sEntities & " > "
        Replacement(sVersion, "'", ControlChars.Quote)
        Replacement(sDTD, "'", ControlChars.Quote)
        PrintLine(m_Fr, sVersion)
        PrintLine(m_Fr, m_Tab & sDTD)

        PrintLine(m_Fr, "<!-- Created by Weldelia-Software.DXF2SVG.DLL (Weldelia Software - https://weldelia-software.example/) -->")


        '** 17.06.03
        Dim sSVG1 As String = " xmlns='http://www.w3.org/2000/svg' " & "xmlns:xlink='http://www.w3.org/1999/xlink' xmlns:ev='http://www.w3.org/2001/xml-events' version='1.1' "
        Replacement(sSVG1, "'", ControlChars.Quote)
        Dim sSVG2 As String
        Dim sSVG As String
        ' A viewBox attribute is written only when the limits differ on at least one axis. Str
        ' puts a leading space before non-negative numbers, so limits 0..1000 by 0..500 print as
        ' viewBox=" 0  0  1000  500", and width 21 with unit cm prints as width=" 21cm".
        If m_ViewBoxXmin <> m_ViewBoxXmax Or m_ViewBoxYmin <> m_ViewBoxYmax Then
            ' sID is complete attribute text inserted as is. Here it follows the trailing space of
            ' the namespace text; in the element methods it directly follows the tag name, so
            ' there it needs its own leading space.
            sSVG2 = "<svg" & sSVG1 & sID & " width=" & frIn(Str(WidthCm) & m_Unit) & " height=" & frIn(Str(HeightCm) & m_Unit)
            sSVG2 = sSVG2 & " viewBox=" & frIn(Str(m_ViewBoxXmin) & " " & Str(m_ViewBoxYmin) & " " & Str(m_ViewBoxXmax - m_ViewBoxXmin) & " " & Str(m_ViewBoxYmax - m_ViewBoxYmin))
        Else
            '** 17.06.03
            sSVG2 = "<svg" & sSVG1 & sID & " width=" & frIn(Str(WidthCm) & m_Unit) & " height=" & frIn(Str(HeightCm) & m_Unit)
        End If

        ' fPanControls becomes the enableZoomAndPanControls attribute as the literal text true or
        ' false.
        If fPanControls = False Then
            sSVG = sSVG2 & " enableZoomAndPanControls=" & frIn("false")
        Else
            sSVG = sSVG2 & " enableZoomAndPanControls=" & frIn("true")
        End If
        ' The svg element is left open here; CloseSVG prints its end tag.
        PrintLine(m_Fr, sSVG & ">")

        ' Clearing the unit after the header means every coordinate written by the element methods
        ' is a plain user-unit number.
        m_Unit = ""
        OpenSVG = True

Fehler:
        ' Reached both by falling through after success and by a failed FileOpen. Only the failure
        ' path, where OpenSVG is still False, clears m_Fr so that the writers see no open file.
        If Not OpenSVG Then m_Fr = 0
        Exit Function
ErrOpenSVG:
        ' Skips the statement that raised the error and continues with the next one.
        Resume Next
    End Function

    ''' <summary>
    ''' Finishes the document: prints the svg end tag and a blank line, closes the channel and
    ''' returns True. With no file open it prints nothing and returns False. m_Fr is zero afterwards
    ''' in both cases, so a second call also returns False and writes nothing.
    ''' </summary>
    Public Function CloseSVG() As Boolean
        On Error Resume Next
        ' A non-zero channel number converts to True in this test.
        If m_Fr Then
            '** 30.06.03
            PrintLine(m_Fr, "</svg>")
            PrintLine(m_Fr, "")
            FileClose(m_Fr)
            CloseSVG = True
        End If
        ' Reset even after an error, since On Error Resume Next carries on to this line.
        m_Fr = 0
    End Function

    ''' <summary>
    ''' Writes a desc element at the current indent. The text is inserted as is, without the
    ''' character encoding that AddText applies, so any markup characters in it must already be
    ''' escaped.
    ''' </summary>
    Public Function AddDescription(ByRef sDescription As String) As Boolean
        If m_Fr = 0 Then
            Exit Function
        Else
            PrintLine(m_Fr, m_Tab & "<desc>" & sDescription & "</desc>")
            AddDescription = True
        End If
    End Function

    ''' <summary>
    ''' Writes a rect whose x and y are mapped by SVGx and SVGy, while width and height are written
    ''' unchanged. Only the corner is mirrored, so ym is the rectangle's upper edge on the page.
    ''' With a viewBox y range of 0..100, ym 80 and height 20 give y 20, covering page rows 20..40,
    ''' which are drawing y 80 down to 60. Fill defaults to 0, which sSVGColor names black.
    ''' </summary>
    Public Function AddRect(ByRef xm As Double, ByRef ym As Double, ByRef Widthm As Double, ByRef Heightm As Double, Optional ByRef RGBFill As Integer = 0, Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Double = 0, Optional ByRef rxm As Double = 0, Optional ByRef rym As Double = 0, Optional ByRef sID As String = "", Optional ByRef sStyle As String = "") As Boolean
        If m_Fr = 0 Then
            Exit Function
        Else
            Dim sStyles As String
            ' A non-empty sStyle replaces the generated style completely, so the colour and width
            ' arguments are then ignored. Otherwise ShapeStyle builds fill, stroke and a stroke
            ' width scaled from m_StrokeWidth.
            If sStyle <> "" Then
                sStyles = ControlChars.CrLf & m_Tab & " style=" & frIn(sStyle)
            Else
                sStyles = ShapeStyle(RGBFill, RGBStroke, iStrokeWidth)
            End If
            ' Corner radii are written only when at least one is non-zero, and a missing one
            ' copies the other, so rx 0 and ry 2 write both as 2. rxm and rym are ByRef, so this
            ' copy also changes the caller's variables.
            If rxm <> 0 Or rym <> 0 Then
                If rxm = 0 Then rxm = rym
                If rym = 0 Then rym = rxm
                PrintLine(m_Fr, m_Tab & "<rect" & sID & " x=" & frIn(Str(SVGx(xm)) & m_Unit) & " y=" & frIn(Str(SVGy(ym)) & m_Unit) _
                & " width=" & frIn(Str(Widthm) & m_Unit) & " height=" & frIn(Str(Heightm) & m_Unit) & " rx=" & frIn(Str(rxm) & m_Unit) & " ry=" & frIn(Str(rym) & m_Unit) & sStyles & " />")

            Else
                PrintLine(m_Fr, m_Tab & "<rect" & sID & " x=" & frIn(Str(SVGx(xm)) & m_Unit) & " y=" & frIn(Str(SVGy(ym)) & m_Unit) & " width=" & frIn(Str(Widthm) & m_Unit) & " height=" & frIn(Str(Heightm) & m_Unit) & sStyles & " />")
            End If


            AddRect = True
        End If
    End Function

    ''' <summary>
    ''' Writes a circle. The centre goes through SVGx and SVGy, and the radius is written as given.
    ''' Fill defaults to -1, which sSVGColor turns into none, so a call without colours draws a
    ''' black outline only.
    ''' </summary>
    Public Function AddCircle(ByRef xCm As Double, ByRef yCm As Double, ByRef rm As Double, Optional ByRef RGBFill As Integer = _
     -1, Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Double = 0, Optional ByRef sID As String = "", Optional ByRef sStyle As String = "") As Boolean
        If m_Fr = 0 Then
            Exit Function
        Else
            Dim sStyles As String
            If sStyle <> "" Then
                sStyles = ControlChars.CrLf & m_Tab & " style=" & frIn(sStyle)
            Else
                sStyles = ShapeStyle(RGBFill, RGBStroke, iStrokeWidth)
            End If
            PrintLine(m_Fr, m_Tab & "<circle" & sID & " cx=" & frIn(Str(SVGx(xCm)) & m_Unit) & " cy=" & frIn(Str(SVGy(yCm)) & m_Unit) & " r=" & frIn(Str(rm) & m_Unit) & sStyles & " />")

            AddCircle = True
        End If
    End Function

    ''' <summary>
    ''' Same as AddCircle, but with separate x and y radii; it is also unfilled by default.
    ''' </summary>
    Public Function AddEllipse(ByRef xCm As Double, ByRef yCm As Double, ByRef rxm As Double, ByRef rym As Double, Optional ByRef RGBFill As _
     Integer = -1, Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Double = 0, Optional ByRef sID As String = "", Optional ByRef sStyle As String = "") As Boolean
        If m_Fr = 0 Then
            Exit Function
        Else
            Dim sStyles As String
            If sStyle <> "" Then
                sStyles = ControlChars.CrLf & m_Tab & " style=" & frIn(sStyle)
            Else
                sStyles = ShapeStyle(RGBFill, RGBStroke, iStrokeWidth)
            End If
            PrintLine(m_Fr, m_Tab & "<ellipse" & sID & " cx=" & frIn(Str(SVGx(xCm)) & m_Unit) & " cy=" & frIn(Str(SVGy(yCm)) & m_Unit) & " rx=" & frIn(Str(rxm) & m_Unit) & " ry=" & frIn(Str(rym) & m_Unit) & sStyles & " />")

            AddEllipse = True
        End If
    End Function

    ''' <summary>
    ''' Writes a point as a zero-length line from (x1m, y1m) to itself, with fill fixed at none and
    ''' the stroke taken from RGBStroke.
    ''' </summary>
    Public Function AddPoint(ByRef x1m As Double, ByRef y1m As Double, Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Double = 0, Optional ByRef sID As String = "", Optional ByRef sStyle As String = "") As Boolean
        Dim x2m, y2m As Double
        Dim sStyles As String
        If sStyle <> "" Then
            sStyles = ControlChars.CrLf & m_Tab & " style=" & frIn(sStyle)
        Else
            sStyles = ShapeStyle(-1, RGBStroke, iStrokeWidth)
        End If
        x2m = x1m
        y2m = y1m
        If m_Fr = 0 Then
            Exit Function
        Else
            '** Punkt wird Spezial zu einer Linie Start/Ende gleich
            PrintLine(m_Fr, m_Tab & "<line" & sID & " x1=" & frIn(Str(SVGx(x1m)) & m_Unit) & " y1=" & frIn(Str(SVGy(y1m)) & m_Unit) & " x2=" & frIn(Str(SVGx(x2m)) & m_Unit) & " y2=" & frIn(Str(SVGy(y2m)) & m_Unit) & sStyles & " />")

            AddPoint = True
        End If
    End Function

    ''' <summary>
    ''' Writes a line with both ends mapped through SVGx and SVGy. The fill is passed as -1, which
    ''' is written as none.
    ''' </summary>
    Public Function AddLine(ByRef x1m As Double, ByRef y1m As Double, ByRef x2m As Double, ByRef y2m As Double, Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Double = 0, Optional ByRef sID As String = "", Optional ByRef sStyle As String = "") As Boolean
        If m_Fr = 0 Then
            Exit Function
        Else
            Dim sStyles As String
            If sStyle <> "" Then
                sStyles = ControlChars.CrLf & m_Tab & " style=" & frIn(sStyle)
            Else
                sStyles = ShapeStyle(-1, RGBStroke, iStrokeWidth)
            End If


            PrintLine(m_Fr, m_Tab & "<line" & sID & " x1=" & frIn(Str(SVGx(x1m)) & m_Unit) & " y1=" & frIn(Str(SVGy(y1m)) & m_Unit) & " x2=" & frIn(Str(SVGx(x2m)) & m_Unit) & " y2=" & frIn(Str(SVGy(y2m)) & m_Unit) & sStyles & " />")

            AddLine = True
        End If
    End Function

    ''' <summary>
    ''' Approximates a circular arc, given in degrees, by a polyline. Angles run counterclockwise
    ''' from the positive x axis in drawing coordinates, which is also counterclockwise on the page
    ''' when y is mirrored. A quarter arc from 0 to 90 with radius 10 at the origin uses 5-degree
    ''' steps and yields 19 points ending at about (0, 10). The result is AddPolyLine's, and False
    ''' when fewer than two points arise, as with equal start and end angles.
    ''' </summary>
    Public Function AddArc(ByVal x1 As Double, ByVal y1 As Double, ByVal r1 As Double, ByVal thetaS As Double, ByVal thetaE As Double, Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Double = 0, Optional ByRef sID As String = "", Optional ByRef sStyle As String = "") As Boolean

        Dim angInc As Double
        ' Number of steps in a full circle; 360 / 72 gives 5 degrees per step.
        Const n As Double = 72
        Dim x2 As Double
        Dim y2 As Double
        Dim xLast As Double
        Dim yLast As Double
        Dim iCnt As Integer
        ' Indices 1 to 73 cover a full circle from 0 to 360 in 5-degree steps. Index 0 stays
        ' unused because AddPolyLine reads from 1.
        Dim x(CInt(n) + 1) As Double
        Dim y(CInt(n) + 1) As Double
        Dim theta As Double
        Dim ThetaTemp As Double

        angInc = 360 / n
        iCnt = 0
        ' An end angle below the start means the arc crosses 0 degrees. For example, 350 to 10
        ' becomes 350 to 370, a 20-degree arc rather than a 340-degree one running backwards.
        If thetaE < thetaS Then thetaE = thetaE + 360
        ' Arcs of 5 degrees or less are split into n / 4 = 18 steps instead. For example, 10 to 12
        ' degrees gives a step of 2 / 18 ≈ 0.111, so short arcs still get enough points.
        If Math.Abs(thetaE - thetaS) <= angInc Then
            angInc = Math.Abs(thetaE - thetaS) / (n / 4)
        End If
        ' A zero step, which comes from equal angles, would never advance the For loop, so the
        ' loop is skipped.
        If angInc > 0 Then
            ' Each pass stores one point, from index 1 upward. The loop stops at the last step
            ' that does not pass thetaE, so the exact end is added afterwards if needed.
            For theta = thetaS To thetaE Step angInc
                ThetaTemp = theta
                iCnt = iCnt + 1
                'openfile counterclockwise
                If ThetaTemp > 360 Then
                    ' Angles above 360 come from the crossing case. Subtracting 360 gives the same
                    ' point, since cosine and sine repeat every 360 degrees.
                    ThetaTemp = ThetaTemp - 360
                End If
                x2 = x1 + r1 * fnCos(ThetaTemp)
                y2 = y1 + r1 * fnSin(ThetaTemp)
                x(iCnt) = x2
                y(iCnt) = y2
                xLast = x2
                yLast = y2
            Next
        End If

        ' To ensure that the polyline ends at the correct point,
        ' find the ending point on a full circle.
        x2 = x1 + r1 * fnCos(thetaE)
        y2 = y1 + r1 * fnSin(thetaE)

        ' Add the last line segment if the current end point is
        ' different than the last point generated by the loop.
        If xLast <> x2 Or yLast <> y2 Then
            x2 = x2
            y2 = y2
            ' The exact end point is appended whenever it differs from the last loop point, even
            ' by rounding. It is stored only if a loop point exists; otherwise iCnt 1 is below the
            ' two points a polyline needs.
            iCnt = iCnt + 1
            If iCnt > 1 Then
                x(iCnt) = x2
                y(iCnt) = y2
            End If
        End If

        If iCnt > 1 Then
            ' Trims the arrays so that their upper bound equals the point count, which is how
            ' AddPolyLine learns how many points to write.
            ReDim Preserve x(iCnt)
            ReDim Preserve y(iCnt)
            AddArc = AddPolyLine(x, y, RGBStroke, iStrokeWidth, sID, sStyle)
        End If

    End Function

    ''' <summary>
    ''' Writes a polyline from parallel arrays, read from index 1 up to the UBound of x1m. Index 0
    ''' is ignored, and y1m must reach at least as far. An array that is Nothing gives a count of 0,
    ''' and nothing is written.
    ''' </summary>
    Public Function AddPolyLine(ByRef x1m() As Double, ByRef y1m() As Double, Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Double = 0, Optional ByRef sID As String = "", Optional ByRef sStyle As String = "") As Boolean
        Dim sPoints As String = ""
        Dim i As Integer
        Dim k As Short
        Dim iCount As Integer
        Dim sStyles As String
        If sStyle <> "" Then
            sStyles = ControlChars.CrLf & m_Tab & " style=" & frIn(sStyle)
        Else
            ' Uses PolylineStyle rather than ShapeStyle, so a non-zero iStrokeWidth is taken as
            ' the width itself and fill is none.
            sStyles = PolylineStyle(-1, RGBStroke, iStrokeWidth)
        End If
        ' UboundSngX returns the highest index, which equals the point count for arrays filled
        ' from index 1.
        iCount = UboundSngX(x1m)
        If m_Fr = 0 Or iCount = 0 Then
            Exit Function
        Else
            For i = 1 To iCount
                k = k + 1
                ' Each point prints as x, comma, y and a space, and Str adds a leading space to
                ' each number. Points (1, 3) and (2, 4) in a viewBox y range of 0..10 with y
                ' mirrored give " 1, 7  2, 6 ", and RTrim then removes the final space.
                sPoints = sPoints & Str(SVGx(x1m(i))) & "," & Str(SVGy(y1m(i))) & " "
                ' After every fourth point, unless it is the last one, the list continues on a new
                ' line.
                If k = 4 Then
                    k = 0
                    If Not i = iCount Then
                        ' 18 spaces match the width of <polyline plus a space, points= and the
                        ' opening quote (9 + 8 + 1). With an empty sID, each continuation line
                        ' therefore starts under the first point.
                        sPoints = sPoints & ControlChars.CrLf & m_Tab & Space(18)
                    End If
                End If
            Next i
            ' sID follows the tag name directly, so a non-empty one must start with a space.
            PrintLine(m_Fr, m_Tab & "<polyline" & sID & " points=" & frIn(RTrim(sPoints)) & sStyles & " />")

            AddPolyLine = True
        End If
    End Function

    ''' <summary>
    ''' Same as AddPolyLine, but writes a closed polygon styled by ShapeStyle. The fill therefore
    ''' defaults to 0 (black), and a non-zero iStrokeWidth multiplies m_StrokeWidth.
    ''' </summary>
    Public Function AddPolygon(ByRef x1m() As Double, ByRef y1m() As Double, Optional ByRef RGBFill As Integer = 0, Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Double = 0, Optional ByRef sID As String = "", Optional ByRef sStyle As String = "") As Boolean
        Dim sPoints As String = ""
        Dim i As Integer
        Dim k As Short
        Dim iCount As Integer
        Dim sStyles As String
        If sStyle <> "" Then
            sStyles = ControlChars.CrLf & m_Tab & " style=" & frIn(sStyle)
        Else
            sStyles = ShapeStyle(RGBFill, RGBStroke, iStrokeWidth)
        End If
        iCount = UboundSngX(x1m)
        If m_Fr = 0 Or iCount = 0 Then
            Exit Function
        Else

            For i = 1 To iCount
                k = k + 1
                sPoints = sPoints & Str(SVGx(x1m(i))) & "," & Str(SVGy(y1m(i))) & " "
                If k = 4 Then
                    k = 0
                    If Not i = iCount Then
                        ' 17 spaces, one fewer than in AddPolyLine, because <polygon is one
                        ' character shorter than <polyline.
                        sPoints = sPoints & ControlChars.CrLf & m_Tab & Space(17)
                    End If
                End If
            Next i
            PrintLine(m_Fr, m_Tab & "<polygon" & sID & " points=" & frIn(RTrim(sPoints)) & sStyles & " />")

            AddPolygon = True
        End If
    End Function

    ''' <summary>
    ''' Writes text at (xm, ym) in Verdana, with the size FontSizem in user units; iStrokeWidth is
    ''' not used. The text is fully encoded by sUnicodeText, so it may contain any characters. A
    ''' non-zero Angle wraps the text in a translate group to the anchor and a rotate group around
    ''' it, and the text sits at 0,0 inside them.
    ''' </summary>
    Public Function AddText(ByVal sText As String, ByRef xm As Double, ByRef ym As Double, ByRef FontSizem As Double, Optional ByRef Angle As _
     Double = 0, Optional ByRef RGBFill As Integer = 0, Optional ByRef iStrokeWidth As Double = 0, Optional ByRef sID As String = "", Optional ByRef sStyle As String = "") As Boolean
        ' Never assigned, so it is Nothing. FontStyle compares it with an empty string, which
        ' Visual Basic treats as equal, and substitutes Verdana.
        Dim sFontFamily As String
        Dim sStyles As String
        If sStyle <> "" Then
            sStyles = ControlChars.CrLf & m_Tab & " style=" & frIn(sStyle)
        Else
            ' FontSizem is passed on ByRef, so a size of 0 is replaced by 1 both in the style and
            ' in the caller's variable.
            sStyles = FontStyle(RGBFill, sFontFamily, FontSizem)
        End If
        If m_Fr = 0 Then
            Exit Function
        Else
            If Angle <> 0 Then
                BeginTransformTranslate(SVGx(xm), SVGy(ym))
                ' With mirrored y, a counterclockwise drawing angle appears clockwise in SVG's
                ' y-down system, so the angle is negated; 30 becomes rotate(-30).
                If OriginTopLeft = False Then
                    BeginTransformRotate(-Angle)
                Else
                    BeginTransformRotate(Angle)
                End If
                PrintLine(m_Fr, m_Tab & "<text" & sID & " x=" & frIn(Str(0) & m_Unit) & " y=" & frIn(Str(0) & m_Unit) & sStyles & ">" & ControlChars.CrLf & m_Tab & sUnicodeText(sText) & ControlChars.CrLf & m_Tab & "</text>")

                ' The two End calls close the rotate and translate groups in reverse order of
                ' opening; after them, m_Tab is back to one step.
                EndTransform()
                EndTransform()
            Else
                ' Without rotation, the anchor goes straight into x and y.
                PrintLine(m_Fr, m_Tab & "<text" & sID & " x=" & frIn(Str(SVGx(xm)) & m_Unit) & " y=" & frIn(Str(SVGy(ym)) & m_Unit) & sStyles & ">" & ControlChars.CrLf & m_Tab & sUnicodeText(sText) & ControlChars.CrLf & m_Tab & "</text>")
            End If
            AddText = True
        End If
    End Function

    ''' <summary>
    ''' Writes an image linked by sImageFile, which goes into xlink:href unescaped; sStyle is not
    ''' written. The y attribute is the mapped yCm minus the height, so yCm is the lower edge on the
    ''' page in both origin modes. With a mirrored viewBox y range of 0..100, yCm 10 and height 20
    ''' give SVGy 90 and y 70, so the image covers page rows 70..90.
    ''' </summary>
    Public Function AddImage(ByRef xCm As Double, ByRef yCm As Double, ByRef WidthCm As Double, ByRef HeightCm As Double, ByRef sImageFile As String, Optional ByRef sID As String = "", Optional ByRef sStyle As String = "") As Boolean

        If m_Fr = 0 Then
            Exit Function
        Else
            PrintLine(m_Fr, m_Tab & "<image" & sID & " x=" & frIn(Str(SVGx(xCm)) & m_Unit) & " y=" & frIn(Str(SVGy(yCm) - HeightCm) & m_Unit) & " width=" & frIn(Str(WidthCm) & m_Unit) & " height=" & frIn(Str(HeightCm) & m_Unit) & " xlink:href=" & frIn(sImageFile) & " />")
            AddImage = True
        End If

    End Function

    ''' <summary>
    ''' Concatenates the hexadecimal code of each character, with no padding or separators. "AB"
    ''' gives "4142", while a line feed gives just "A". Data is ByRef and is consumed one character
    ''' at a time, so the caller's variable is empty afterwards.
    ''' </summary>
    Public Function StrToHex(ByRef Data As String) As String
        Dim OutData As String = ""
        While Data.Length > 0
            OutData &= Hex(Asc(Data.Substring(0, 1)))
            Data = Data.Substring(1, Data.Length - 1)
        End While
        Return OutData
    End Function

    ''' <summary>
    ''' sUnicodeText: Writes each character as an XML numeric character reference. Example: "A&amp;"
    ''' gives "&amp;#x41;&amp;#x26;".
    ''' </summary>
    Private Function sUnicodeText(ByRef sText As String) As String
        ' AscW gives UTF-16 code units, so a character outside the Basic Multilingual Plane is
        ' written as two references, one per surrogate half. An empty string gives an empty
        ' result.
        sUnicodeText = String.Concat(sText.Select(Function(c) "&#x" & Hex(AscW(c)) & ";"))
    End Function


    '17.06.03 Neu
    Public Function UboundSngX(ByVal a() As Double) As Integer
        ' Any error, such as an array that is Nothing, is swallowed and leaves the default 0,
        ' which callers read as no elements. For a filled array it returns the highest index,
        ' which is the element count when index 0 is unused.
        On Error Resume Next
        'Gibt die Anzahl der Elemente des Arrays a() zurueck
        UboundSngX = UBound(a)
    End Function


    ''' <summary>
    ''' Draws line i from (ux1(i), uy1(i)) to (ux2(i), uy2(i)) for i from 1 to the UBound of ux1, so
    ''' the other three arrays must be at least as long. It returns True once the count is non-zero,
    ''' whatever AddLine returns, even with no file open.
    ''' </summary>
    Public Function AddExternalLines(ByRef ux1() As Double, ByRef uy1() As Double, ByRef ux2() As Double, ByRef uy2() As Double, Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Double = 0) As Boolean
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim i As Integer
        Dim iCount As Integer

        iCount = UboundSngX(ux1)
        If iCount = 0 Then
            Exit Function
        Else
            For i = 1 To iCount
                x1 = ux1(i)
                y1 = uy1(i)
                x2 = ux2(i)
                y2 = uy2(i)
                ' Each line becomes its own element, with the default empty sID and sStyle.
                AddLine(x1, y1, x2, y2, RGBStroke, iStrokeWidth)
            Next i
            AddExternalLines = True
        End If
    End Function

    ''' <summary>
    ''' Buffers segment number iPolyCnt for a later AddAvaxPolyline. Calls must number segments 1,
    ''' 2, 3 and so on. Number 1 resets the buffer and the continuity flag, and each later segment
    ''' keeps fContinuePolyline only if its start equals the previous end exactly. For example,
    ''' (0,0)-(1,0) then (1,0)-(1,1) keeps it, and a third segment (5,5)-(6,6) clears it.
    ''' </summary>
    Public Sub PushPolyLineVertices(ByRef iPolyCnt As Short, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double)
        If iPolyCnt = 1 Then
            fContinuePolyline = True
            CurPolyLine = 0
            ' Starts with room for 500 segments. ReDim without Preserve drops whatever an earlier
            ' sequence left.
            ReDim PolyDataXYZ(4, 500)
        End If
        If iPolyCnt > UBound(PolyDataXYZ, 2) Then
            ' Once the index passes the current upper bound, the buffer grows by another 500
            ' columns and keeps the stored segments.
            ReDim Preserve PolyDataXYZ(4, UBound(PolyDataXYZ, 2) + 500)
        End If


        If iPolyCnt > 1 And fContinuePolyline = True Then
            ' The comparison is exact, so coordinates that differ only by rounding break
            ' continuity; AddAvaxPolyline then tries to rebuild a chain.
            If x1 <> PolyDataXYZ(3, iPolyCnt - 1) Or y1 <> PolyDataXYZ(4, iPolyCnt - 1) Then
                fContinuePolyline = False
            End If
        End If

        PolyDataXYZ(1, iPolyCnt) = x1
        PolyDataXYZ(2, iPolyCnt) = y1
        PolyDataXYZ(3, iPolyCnt) = x2
        PolyDataXYZ(4, iPolyCnt) = y2
        ' The index of the latest call becomes the count, so skipping or repeating numbers changes
        ' what AddAvaxPolyline draws.
        CurPolyLine = iPolyCnt
    End Sub

    ''' <summary>
    ''' Flushes the buffered segments and resets the buffer. A continuous sequence becomes one
    ''' polyline. Otherwise it tries to order the segments into a closed loop starting from segment
    ''' 1 and, if that succeeds, draws the loop as one polyline. When neither works, each segment is
    ''' drawn as its own line, and the result is that of the last AddLine.
    ''' </summary>
    Public Function AddAvaxPolyline(ByRef RGBStroke As Integer, ByRef iStrokeWidth As Double) As Boolean
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim bAddLine() As Boolean
        Dim bAddline2 As Boolean
        Dim PolyDataXYZCollect(,) As Double = Nothing
        Dim iCollect As Integer
        Dim z1a, z2a, z2b, z1b As Double
        Dim i, k As Short
        Dim Phantompoints() As Double
        Dim PhantompointsY() As Double

        ' Trims the buffer to exactly CurPolyLine segments, so the chain-building copy below has
        ' the same size.
        ReDim Preserve PolyDataXYZ(4, CurPolyLine)

        ' With nothing buffered, it returns False and leaves the flags as they are.
        If CurPolyLine = 0 Then
            Exit Function
        End If
StartDraw:
        If fContinuePolyline = True Then
            ' The point arrays hold the start of every segment plus the end of the last one, so 3
            ' segments give 4 points at indices 1 to 4. The upper bound CurPolyLine + 1 is also
            ' the point count that AddPolyLine uses.
            ReDim Phantompoints(CurPolyLine + 1)
            ReDim PhantompointsY(CurPolyLine + 1)
            For i = 1 To CurPolyLine
                Phantompoints(i) = PolyDataXYZ(1, i)
                PhantompointsY(i) = PolyDataXYZ(2, i)
                If i = CurPolyLine Then
                    Phantompoints(i + 1) = PolyDataXYZ(3, i)
                    PhantompointsY(i + 1) = PolyDataXYZ(4, i)
                End If
            Next
            ' Continuous chains are drawn with PolylineStyle, so iStrokeWidth is an absolute width
            ' here. The separate-line fallback below passes it to ShapeStyle instead, which scales
            ' m_StrokeWidth by it.
            AddAvaxPolyline = AddPolyLine(Phantompoints, PhantompointsY, RGBStroke, iStrokeWidth, "", "")
            GoTo EndDraw
        ElseIf CurPolyLine > 1 Then
            ' Chain building for a broken sequence of at least two segments. bAddLine marks
            ' segments already placed in the chain, and PolyDataXYZCollect receives them in chain
            ' order from index 1.
            bAddline2 = True
            ReDim PolyDataXYZCollect(4, CurPolyLine)
            PolyDataXYZCollect = CType(VB6.CopyArray(PolyDataXYZ), Double(,))
            ReDim bAddLine(CurPolyLine)
            i = 1

            ' Only one chain is followed. The body jumps back to ContinueCollect for each
            ' successor it finds and sets bAddline2 False when none is left, which ends the loop.
            Do While (bAddline2 = True) And (iCollect < CurPolyLine)
ContinueCollect:
                If bAddLine(i) = False Then
                    z1a = PolyDataXYZ(1, i)
                    z2a = PolyDataXYZ(2, i)
                    z1b = PolyDataXYZ(3, i)
                    z2b = PolyDataXYZ(4, i)
                    For k = 1 To CurPolyLine
                        If bAddLine(k) = False And Not i = k Then
                            ' When segment k ends where segment i ends, Swap is applied to k's
                            ' start and end coordinates before the start test below.
                            If z1b = PolyDataXYZ(3, k) And z2b = PolyDataXYZ(4, k) Then
                                Swap(PolyDataXYZ(1, k), PolyDataXYZ(3, k))
                                Swap(PolyDataXYZ(2, k), PolyDataXYZ(4, k))
                            End If
                            ' Segment k starts where i ends, so i is placed in the chain and k
                            ' becomes the next segment to extend from. Segment i is collected only
                            ' once a successor is found, which means an open chain never reaches
                            ' the full count.
                            If z1b = PolyDataXYZ(1, k) And z2b = PolyDataXYZ(2, k) Then
                                iCollect = iCollect + 1
                                PolyDataXYZCollect(1, iCollect) = z1a
                                PolyDataXYZCollect(2, iCollect) = z2a
                                PolyDataXYZCollect(3, iCollect) = z1b
                                PolyDataXYZCollect(4, iCollect) = z2b
                                bAddLine(i) = True
                                i = k
                                GoTo ContinueCollect
                            End If
                        End If
                    Next
                    ' No successor is left. If every segment except the current one has been
                    ' placed, the current one is collected only if it closes the loop back to the
                    ' start of the first collected segment.
                    If (iCollect = (CurPolyLine - 1)) Then
                        If z1a = PolyDataXYZCollect(1, 1) And z2a = PolyDataXYZCollect(2, 1) Then
                            Swap(z1a, z1b)
                            Swap(z2a, z2b)
                        End If
                        If z1b = PolyDataXYZCollect(1, 1) And z2b = PolyDataXYZCollect(2, 1) Then
                            iCollect = iCollect + 1
                            PolyDataXYZCollect(1, iCollect) = z1a
                            PolyDataXYZCollect(2, iCollect) = z2a
                            PolyDataXYZCollect(3, iCollect) = z1b
                            PolyDataXYZCollect(4, iCollect) = z2b
                            bAddLine(i) = True
                        End If
                    End If

                    bAddline2 = False
                End If
            Loop
            ' A full count means a closed loop. For example, segments (0,0)-(1,0), (0,1)-(0,0) and
            ' (1,0)-(0,1) pushed in that order break continuity at the second. Chaining places 1,
            ' then 3, then 2, which ends at (0,0), where 1 starts. The buffer is replaced by the
            ' ordered chain and drawn as the polyline (0,0), (1,0), (0,1), (0,0).
            If iCollect = CurPolyLine Then
                fContinuePolyline = True
                PolyDataXYZ = CType(VB6.CopyArray(PolyDataXYZCollect), Double(,))
                GoTo StartDraw
            End If
        End If
        ' Fallback for open or branching sets: every buffered segment is drawn as a separate line,
        ' with its coordinates as left by the chaining step.
        For i = 1 To CurPolyLine
            x1 = PolyDataXYZ(1, i)
            y1 = PolyDataXYZ(2, i)
            x2 = PolyDataXYZ(3, i)
            y2 = PolyDataXYZ(4, i)
            AddAvaxPolyline = AddLine(x1, y1, x2, y2, RGBStroke, iStrokeWidth, "", "")
        Next
EndDraw:
        ' Reset, so the next sequence must start again with iPolyCnt 1. PolyDataXYZ is released,
        ' and PushPolyLineVertices recreates it on that first call.
        fContinuePolyline = False
        CurPolyLine = 0

        PolyDataXYZ = Nothing
        If PolyDataXYZCollect IsNot Nothing Then
            Array.Clear(PolyDataXYZCollect, 0, PolyDataXYZCollect.Length)
        End If
    End Function

    ''' <summary>
    ''' Opens a group with an SVG matrix transform. The six values are read from the first two rows
    ''' at column indices 1 to 3, in the order (1,1), (1,2), (1,3), (2,1), (2,2), (2,3), and fill
    ''' SVG's six matrix slots in that order. The array therefore needs upper bounds of at least 2
    ''' and 3. Close the group with EndTransform.
    ''' </summary>
    Public Function BeginTransformMatrix(ByRef mat3x3(,) As Double) As Boolean
        If m_Fr = 0 Then
            Exit Function
        Else
            m_Tab = C_Tab
            ' The group line is printed at top-level indent, and elements written after it get two
            ' steps.
            PrintLine(m_Fr, m_Tab & "<g transform=" & frIn("matrix(" & Str(mat3x3(1, 1)) & "," & Str(mat3x3(1, 2)) & "," & Str(mat3x3(1, 3)) & "," & Str(mat3x3(2, 1)) & "," & Str(mat3x3(2, 2)) & "," & Str(mat3x3(2, 3)) & ")") & ">")
            m_Tab = C_Tab & C_Tab
            BeginTransformMatrix = True
        End If
    End Function

    ''' <summary>
    ''' Opens a translated group that shifts its contents by (dx, dy) in user units; dy defaults to
    ''' 0. The values are written as given, without passing through SVGx or SVGy.
    ''' </summary>
    Public Function BeginTransformTranslate(ByRef dx As Double, Optional ByRef dy As Double = 0) As Boolean
        If m_Fr = 0 Then
            Exit Function
        Else
            m_Tab = C_Tab
            PrintLine(m_Fr, m_Tab & "<g transform=" & frIn("translate(" & Str(dx) & "," & Str(dy) & ")") & ">")
            m_Tab = C_Tab & C_Tab
            BeginTransformTranslate = True
        End If
    End Function

    ''' <summary>
    ''' Opens a scaled group. ScaleX 0 becomes 1, and ScaleY 0 copies ScaleX, so scale(2) writes
    ''' scale(2,2) and no arguments give scale(1,1). Both are ByRef, so when variables are passed
    ''' these replacements reach the caller.
    ''' </summary>
    Public Function BeginTransformScale(ByRef ScaleX As Double, Optional ByRef ScaleY As Double = 0) As Boolean
        If m_Fr = 0 Then
            Exit Function
        Else
            m_Tab = C_Tab
            If ScaleX = 0 Then ScaleX = 1
            If ScaleY = 0 Then ScaleY = ScaleX
            PrintLine(m_Fr, m_Tab & "<g transform=" & frIn("scale(" & Str(ScaleX) & "," & Str(ScaleY) & ")") & ">")
            m_Tab = C_Tab & C_Tab
            BeginTransformScale = True
        End If
    End Function

    ''' <summary>
    ''' Opens a rotated group, with the angle written as given in degrees; AddText negates it itself
    ''' for mirrored y. With both RotX and RotY left Nothing, the rotation is about the origin;
    ''' otherwise both are written as the centre.
    ''' </summary>
    Public Function BeginTransformRotate(ByRef sAngle As Double, Optional ByRef RotX As Object = Nothing, Optional ByRef RotY As Object = Nothing) As Boolean
        If m_Fr = 0 Then
            Exit Function
        Else
            m_Tab = C_Tab
            If IsNothing(RotX) = True And IsNothing(RotY) = True Then
                PrintLine(m_Fr, m_Tab & "<g transform=" & frIn("rotate(" & Str(sAngle) & ")") & ">")
            Else
                PrintLine(m_Fr, m_Tab & "<g transform=" & frIn("rotate(" & Str(sAngle) & "," & Str(RotX) & "," & Str(RotY) & ")") & ">")
            End If

            m_Tab = C_Tab & C_Tab
            BeginTransformRotate = True
        End If
    End Function

    ''' <summary>
    ''' Opens a group skewed along x by sAngle degrees, written unchanged.
    ''' </summary>
    Public Function BeginTransformSkewX(ByRef sAngle As Double) As Boolean
        If m_Fr = 0 Then
            Exit Function
        Else
            m_Tab = C_Tab
            PrintLine(m_Fr, m_Tab & "<g transform=" & frIn("skewx(" & Str(sAngle) & ")") & ">")
            m_Tab = C_Tab & C_Tab
            BeginTransformSkewX = True
        End If
    End Function

    ''' <summary>
    ''' Opens a group skewed along y by sAngle degrees, written unchanged.
    ''' </summary>
    Public Function BeginTransformSkewY(ByRef sAngle As Double) As Boolean
        If m_Fr = 0 Then
            Exit Function
        Else
            m_Tab = C_Tab
            PrintLine(m_Fr, m_Tab & "<g transform=" & frIn("skewy(" & Str(sAngle) & ")") & ">")
            m_Tab = C_Tab & C_Tab
            BeginTransformSkewY = True
        End If
    End Function

    ''' <summary>
    ''' Closes the group opened by any Begin method and drops the indent to one step. Each Begin
    ''' call needs exactly one End call, or the svg element will enclose an unclosed group when
    ''' CloseSVG runs.
    ''' </summary>
    Public Function EndTransform() As Boolean
        If m_Fr = 0 Then
            Exit Function
        Else
            m_Tab = C_Tab
            PrintLine(m_Fr, m_Tab & "</g>")
            EndTransform = True
        End If
    End Function

    ''' <summary>
    ''' Opens a group, with sG inserted after "&lt;g " as raw attribute text written by the caller.
    ''' </summary>
    Public Function BeginG(ByRef sG As String) As Boolean
        If m_Fr = 0 Then
            Exit Function
        Else
            m_Tab = C_Tab
            PrintLine(m_Fr, m_Tab & "<g " & sG & ">")
            m_Tab = C_Tab & C_Tab
            BeginG = True
        End If
    End Function

    ''' <summary>
    ''' Same output as EndTransform; either one closes a group from BeginG or from a Begin
    ''' transform.
    ''' </summary>
    Public Function EndG() As Boolean
        If m_Fr = 0 Then
            Exit Function
        Else
            m_Tab = C_Tab
            PrintLine(m_Fr, m_Tab & "</g>")
            EndG = True
        End If
    End Function

    ''' <summary>
    ''' Builds the style attribute for filled shapes, on its own line after the tag. An iStrokeWidth
    ''' of 0 uses m_StrokeWidth; any other value multiplies it and is rounded to single precision.
    ''' With a base of 0.681, a factor of 2 gives about 1.362. Colours go through sSVGColor, where
    ''' -1 gives none.
    ''' </summary>
    Private Function ShapeStyle(ByRef RGBFill As Integer, ByRef RGBStroke As Integer, ByRef iStrokeWidth As Double) As String

        '** Strichstaerke
        Dim s As Double

        If iStrokeWidth = 0 Then
            s = m_StrokeWidth
        Else
            s = CSng(iStrokeWidth * m_StrokeWidth)
        End If

        ShapeStyle = ControlChars.CrLf & m_Tab & " style=" & frIn("fill:" & sSVGColor(RGBFill) & "; " & "stroke:" & sSVGColor(RGBStroke) & "; stroke-width:" & Str(s))

    End Function

    '*** PolylineStyle
    Private Function PolylineStyle(ByRef RGBFill As Integer, ByRef RGBStroke As Integer, ByRef iStrokeWidth As Double) As String

        '** Strichstaerke
        Dim s As Double

        ' Unlike ShapeStyle, a non-zero iStrokeWidth is the width itself: 2 gives a stroke width
        ' of 2 user units, whatever the viewBox size.
        If iStrokeWidth = 0 Then
            s = m_StrokeWidth
        Else
            s = iStrokeWidth
        End If

        PolylineStyle = ControlChars.CrLf & m_Tab & " style=" & frIn("fill:" & sSVGColor(RGBFill) & "; " & "stroke:" & sSVGColor(RGBStroke) & "; stroke-width:" & Str(s))
    End Function

    ''' <summary>
    ''' Builds a text style with font family, size and fill, and no stroke. Both sFontFamily and
    ''' FontSizeS are ByRef, so an empty family becomes Verdana and a size of 0 becomes 1 in the
    ''' caller's variables too.
    ''' </summary>
    Private Function FontStyle(ByRef RGBFill As Integer, ByRef sFontFamily As String, ByRef FontSizeS As Double) As String
        If sFontFamily = "" Then sFontFamily = C_FontFamily
        If FontSizeS = 0 Then FontSizeS = 1
        FontStyle = ControlChars.CrLf & m_Tab & " style=" & frIn("font-family:" & sFontFamily & "; " & "font-size:" & Str(FontSizeS) & "; " & "fill:" & sSVGColor(RGBFill))
    End Function

    '*** lColorName
    '** Erkennt die unterstuetzten SVG Farben
    Public Function lColorByName(ByVal sColorName As String) As Integer
        ' Any runtime error jumps to Fehler, where the function ends with its default 0, the value
        ' of black.
        On Error GoTo Fehler
        Dim lClosePos, lPos, lRGBColor As Integer
        Dim sRGB() As String

        ' Names are matched after trimming and lower-casing, so " Red " finds red and returns
        ' RGB(255, 0, 0). That value is 255, since RGB puts red in the low byte.
        sColorName = Trim(LCase(sColorName))

        ' Unknown names fall through to Case Else and return 0 unless they parse as an rgb()
        ' triple, so a misspelt name comes back as black.
        Select Case sColorName
            Case "aliceblue" : lRGBColor = RGB(240, 248, 255)
            Case "antiquewhite" : lRGBColor = RGB(250, 235, 215)
            Case "aqua" : lRGBColor = RGB(0, 255, 255)
            Case "aquamarine" : lRGBColor = RGB(127, 255, 212)
            Case "azure" : lRGBColor = RGB(240, 255, 255)
            Case "beige" : lRGBColor = RGB(245, 245, 220)
            Case "bisque" : lRGBColor = RGB(255, 228, 196)
            Case "black" : lRGBColor = RGB(0, 0, 0)
            Case "blanchedalmond" : lRGBColor = RGB(255, 235, 205)
            Case "blue" : lRGBColor = RGB(0, 0, 255)
            Case "blueviolet" : lRGBColor = RGB(138, 43, 226)
            Case "brown" : lRGBColor = RGB(165, 42, 42)
            Case "burlywood" : lRGBColor = RGB(222, 184, 135)
            Case "cadetblue" : lRGBColor = RGB(95, 158, 160)
            Case "chartreuse" : lRGBColor = RGB(127, 255, 0)
            Case "chocolate" : lRGBColor = RGB(210, 105, 30)
            Case "coral" : lRGBColor = RGB(255, 127, 80)
            Case "cornflowerblue" : lRGBColor = RGB(100, 149, 237)
            Case "cornsilk" : lRGBColor = RGB(255, 248, 220)
            Case "crimson" : lRGBColor = RGB(220, 20, 60)
            Case "cyan" : lRGBColor = RGB(0, 255, 255)
            Case "darkblue" : lRGBColor = RGB(0, 0, 139)
            Case "darkcyan" : lRGBColor = RGB(0, 139, 139)
            Case "darkgoldenrod" : lRGBColor = RGB(184, 134, 11)
            Case "darkgray" : lRGBColor = RGB(169, 169, 169)
            Case "darkgreen" : lRGBColor = RGB(0, 100, 0)
            Case "darkgrey" : lRGBColor = RGB(169, 169, 169)
            Case "darkkhaki" : lRGBColor = RGB(189, 183, 107)
            Case "darkmagenta" : lRGBColor = RGB(139, 0, 139)
            Case "darkolivegreen" : lRGBColor = RGB(85, 107, 47)
            Case "darkorange" : lRGBColor = RGB(255, 140, 0)
            Case "darkorchid" : lRGBColor = RGB(153, 50, 204)
            Case "darkred" : lRGBColor = RGB(139, 0, 0)
            Case "darksalmon" : lRGBColor = RGB(233, 150, 122)
            Case "darkseagreen" : lRGBColor = RGB(143, 188, 143)
            Case "darkslateblue" : lRGBColor = RGB(72, 61, 139)
            Case "darkslategray" : lRGBColor = RGB(47, 79, 79)
            Case "darkslategrey" : lRGBColor = RGB(47, 79, 79)
            Case "darkturquoise" : lRGBColor = RGB(0, 206, 209)
            Case "darkviolet" : lRGBColor = RGB(148, 0, 211)
            Case "deeppink" : lRGBColor = RGB(255, 20, 147)
            Case "deepskyblue" : lRGBColor = RGB(0, 191, 255)
            Case "dimgray" : lRGBColor = RGB(105, 105, 105)
            Case "dimgrey" : lRGBColor = RGB(105, 105, 105)
            Case "dodgerblue" : lRGBColor = RGB(30, 144, 255)
            Case "firebrick" : lRGBColor = RGB(178, 34, 34)
            Case "floralwhite" : lRGBColor = RGB(255, 250, 240)
            Case "forestgreen" : lRGBColor = RGB(34, 139, 34)
            Case "fuchsia" : lRGBColor = RGB(255, 0, 255)
            Case "gainsboro" : lRGBColor = RGB(220, 220, 220)
            Case "ghostwhite" : lRGBColor = RGB(248, 248, 255)
            Case "gold" : lRGBColor = RGB(255, 215, 0)
            Case "goldenrod" : lRGBColor = RGB(218, 165, 32)
            Case "gray" : lRGBColor = RGB(128, 128, 128)
            Case "grey" : lRGBColor = RGB(128, 128, 128)
            Case "green" : lRGBColor = RGB(0, 128, 0)
            Case "greenyellow" : lRGBColor = RGB(173, 255, 47)
            Case "honeydew" : lRGBColor = RGB(240, 255, 240)
            Case "hotpink" : lRGBColor = RGB(255, 105, 180)
            Case "indianred" : lRGBColor = RGB(205, 92, 92)
            Case "indigo" : lRGBColor = RGB(75, 0, 130)
            Case "ivory" : lRGBColor = RGB(255, 255, 240)
            Case "khaki" : lRGBColor = RGB(240, 230, 140)
            Case "lavender" : lRGBColor = RGB(230, 230, 250)
            Case "lavenderblush" : lRGBColor = RGB(255, 240, 245)
            Case "lawngreen" : lRGBColor = RGB(124, 252, 0)
            Case "lemonchiffon" : lRGBColor = RGB(255, 250, 205)
            Case "lightblue" : lRGBColor = RGB(173, 216, 230)
            Case "lightcoral" : lRGBColor = RGB(240, 128, 128)
            Case "lightcyan" : lRGBColor = RGB(224, 255, 255)
            Case "lightgoldenrodyellow" : lRGBColor = RGB(250, 250, 210)
            Case "lightgray" : lRGBColor = RGB(211, 211, 211)
            Case "lightgreen" : lRGBColor = RGB(144, 238, 144)
            Case "lightgrey" : lRGBColor = RGB(211, 211, 211)
            Case "lightpink" : lRGBColor = RGB(255, 182, 193)
            Case "lightsalmon" : lRGBColor = RGB(255, 160, 122)
            Case "lightseagreen" : lRGBColor = RGB(32, 178, 170)
            Case "lightskyblue" : lRGBColor = RGB(135, 206, 250)
            Case "lightslategray" : lRGBColor = RGB(119, 136, 153)
            Case "lightslategrey" : lRGBColor = RGB(119, 136, 153)
            Case "lightsteelblue" : lRGBColor = RGB(176, 196, 222)
            Case "lightyellow" : lRGBColor = RGB(255, 255, 224)
            Case "lime" : lRGBColor = RGB(0, 255, 0)
            Case "limegreen" : lRGBColor = RGB(50, 205, 50)
            Case "linen" : lRGBColor = RGB(250, 240, 230)
            Case "magenta" : lRGBColor = RGB(255, 0, 255)
            Case "maroon" : lRGBColor = RGB(128, 0, 0)
            Case "mediumaquamarine" : lRGBColor = RGB(102, 205, 170)
            Case "mediumblue" : lRGBColor = RGB(0, 0, 205)
            Case "mediumorchid" : lRGBColor = RGB(186, 85, 211)
            Case "mediumpurple" : lRGBColor = RGB(147, 112, 219)
            Case "mediumseagreen" : lRGBColor = RGB(60, 179, 113)
            Case "mediumslateblue" : lRGBColor = RGB(123, 104, 238)
            Case "mediumspringgreen" : lRGBColor = RGB(0, 250, 154)
            Case "mediumturquoise" : lRGBColor = RGB(72, 209, 204)
            Case "mediumvioletred" : lRGBColor = RGB(199, 21, 133)
            Case "midnightblue" : lRGBColor = RGB(25, 25, 112)
            Case "mintcream" : lRGBColor = RGB(245, 255, 250)
            Case "mistyrose" : lRGBColor = RGB(255, 228, 225)
            Case "moccasin" : lRGBColor = RGB(255, 228, 181)
            Case "navajowhite" : lRGBColor = RGB(255, 222, 173)
            Case "navy" : lRGBColor = RGB(0, 0, 128)
            Case "oldlace" : lRGBColor = RGB(253, 245, 230)
            Case "olive" : lRGBColor = RGB(128, 128, 0)
            Case "olivedrab" : lRGBColor = RGB(107, 142, 35)
            Case "orange" : lRGBColor = RGB(255, 165, 0)
            Case "orangered" : lRGBColor = RGB(255, 69, 0)
            Case "orchid" : lRGBColor = RGB(218, 112, 214)
            Case "palegoldenrod" : lRGBColor = RGB(238, 232, 170)
            Case "palegreen" : lRGBColor = RGB(152, 251, 152)
            Case "paleturquoise" : lRGBColor = RGB(175, 238, 238)
            Case "palevioletred" : lRGBColor = RGB(219, 112, 147)
            Case "papayawhip" : lRGBColor = RGB(255, 239, 213)
            Case "peachpuff" : lRGBColor = RGB(255, 218, 185)
            Case "peru" : lRGBColor = RGB(205, 133, 63)
            Case "pink" : lRGBColor = RGB(255, 192, 203)
            Case "plum" : lRGBColor = RGB(221, 160, 221)
            Case "powderblue" : lRGBColor = RGB(176, 224, 230)
            Case "purple" : lRGBColor = RGB(128, 0, 128)
            Case "red" : lRGBColor = RGB(255, 0, 0)
            Case "rosybrown" : lRGBColor = RGB(188, 143, 143)
            Case "royalblue" : lRGBColor = RGB(65, 105, 225)
            Case "saddlebrown" : lRGBColor = RGB(139, 69, 19)
            Case "salmon" : lRGBColor = RGB(250, 128, 114)
            Case "sandybrown" : lRGBColor = RGB(244, 164, 96)
            Case "seagreen" : lRGBColor = RGB(46, 139, 87)
            Case "seashell" : lRGBColor = RGB(255, 245, 238)
            Case "sienna" : lRGBColor = RGB(160, 82, 45)
            Case "silver" : lRGBColor = RGB(192, 192, 192)
            Case "skyblue" : lRGBColor = RGB(135, 206, 235)
            Case "slateblue" : lRGBColor = RGB(106, 90, 205)
            Case "slategray" : lRGBColor = RGB(112, 128, 144)
            Case "slategrey" : lRGBColor = RGB(112, 128, 144)
            Case "snow" : lRGBColor = RGB(255, 250, 250)
            Case "springgreen" : lRGBColor = RGB(0, 255, 127)
            Case "steelblue" : lRGBColor = RGB(70, 130, 180)
            Case "tan" : lRGBColor = RGB(210, 180, 140)
            Case "teal" : lRGBColor = RGB(0, 128, 128)
            Case "thistle" : lRGBColor = RGB(216, 191, 216)
            Case "tomato" : lRGBColor = RGB(255, 99, 71)
            Case "turquoise" : lRGBColor = RGB(64, 224, 208)
            Case "violet" : lRGBColor = RGB(238, 130, 238)
            Case "wheat" : lRGBColor = RGB(245, 222, 179)
            Case "white" : lRGBColor = RGB(255, 255, 255)
            Case "whitesmoke" : lRGBColor = RGB(245, 245, 245)
            Case "yellow" : lRGBColor = RGB(255, 255, 0)
            Case "yellowgreen" : lRGBColor = RGB(154, 205, 50)
            ' none maps to -1, the value that sSVGColor turns back into none.
            Case "none" : lRGBColor = -1

            Case Else
                ' rgb( may be found anywhere, but the numbers are read from position 5, so the
                ' text must start with it. "rgb(255,0,0)" has its closing bracket at 12 and yields
                ' "255,0,0".
                If InStr(sColorName, "rgb(") <> 0 Then
                    lPos = 5
                    ' At least two characters must lie between position 5 and the bracket, so
                    ' "rgb()" and "rgb(1)" return 0.
                    lClosePos = InStr(lPos, sColorName, ")")
                    If lClosePos > lPos + 1 Then
                        '** 13.10.04
                        sColorName = Mid(sColorName, lPos, lClosePos - lPos)
                        ' The colour is set only when GetToken reports three parts, read from
                        ' sRGB(1) to sRGB(3). Val reads each part's leading number, so " 10" gives
                        ' 10 and "x" gives 0. A part above 255 makes RGB raise an error, and the
                        ' function then returns 0.
                        If GetToken(sColorName, sRGB, ",") = 3 Then
                            lRGBColor = RGB(CInt(Val(sRGB(1))), CInt(Val(sRGB(2))), CInt(Val(sRGB(3))))
                        End If
                    End If
                End If
        End Select

        ' Named colours, none and parsed triples all leave through here.
        lColorByName = lRGBColor
        Exit Function
Fehler:
    End Function

    '** sSVGColor
    Public Function sSVGColor(ByVal lRGBColor As Integer) As String
        ' Select Case takes the first matching Case, so a value shared by two names returns the
        ' first one: RGB(0, 255, 255) gives aqua, never cyan, and RGB(255, 0, 255) gives fuchsia.
        ' -1 gives none, and any value not listed becomes an rgb() triple.
        Dim R, G, B, A As Byte
        Select Case lRGBColor
            Case RGB(240, 248, 255) : sSVGColor = "aliceblue"
            Case RGB(250, 235, 215) : sSVGColor = "antiquewhite"
            Case RGB(0, 255, 255) : sSVGColor = "aqua"
            Case RGB(127, 255, 212) : sSVGColor = "aquamarine"
            Case RGB(240, 255, 255) : sSVGColor = "azure"
            Case RGB(245, 245, 220) : sSVGColor = "beige"
            Case RGB(255, 228, 196) : sSVGColor = "bisque"
            Case RGB(0, 0, 0) : sSVGColor = "black"
            Case RGB(255, 235, 205) : sSVGColor = "blanchedalmond"
            Case RGB(0, 0, 255) : sSVGColor = "blue"
            Case RGB(138, 43, 226) : sSVGColor = "blueviolet"
            Case RGB(165, 42, 42) : sSVGColor = "brown"
            Case RGB(222, 184, 135) : sSVGColor = "burlywood"
            Case RGB(95, 158, 160) : sSVGColor = "cadetblue"
            Case RGB(127, 255, 0) : sSVGColor = "chartreuse"
            Case RGB(210, 105, 30) : sSVGColor = "chocolate"
            Case RGB(255, 127, 80) : sSVGColor = "coral"
            Case RGB(100, 149, 237) : sSVGColor = "cornflowerblue"
            Case RGB(255, 248, 220) : sSVGColor = "cornsilk"
            Case RGB(220, 20, 60) : sSVGColor = "crimson"
            Case RGB(0, 255, 255) : sSVGColor = "cyan"
            Case RGB(0, 0, 139) : sSVGColor = "darkblue"
            Case RGB(0, 139, 139) : sSVGColor = "darkcyan"
            Case RGB(184, 134, 11) : sSVGColor = "darkgoldenrod"
            Case RGB(169, 169, 169) : sSVGColor = "darkgray"
            Case RGB(0, 100, 0) : sSVGColor = "darkgreen"
            Case RGB(169, 169, 169) : sSVGColor = "darkgrey"
            Case RGB(189, 183, 107) : sSVGColor = "darkkhaki"
            Case RGB(139, 0, 139) : sSVGColor = "darkmagenta"
            Case RGB(85, 107, 47) : sSVGColor = "darkolivegreen"
            Case RGB(255, 140, 0) : sSVGColor = "darkorange"
            Case RGB(153, 50, 204) : sSVGColor = "darkorchid"
            Case RGB(139, 0, 0) : sSVGColor = "darkred"
            Case RGB(233, 150, 122) : sSVGColor = "darksalmon"
            Case RGB(143, 188, 143) : sSVGColor = "darkseagreen"
            Case RGB(72, 61, 139) : sSVGColor = "darkslateblue"
            Case RGB(47, 79, 79) : sSVGColor = "darkslategray"
            Case RGB(47, 79, 79) : sSVGColor = "darkslategrey"
            Case RGB(0, 206, 209) : sSVGColor = "darkturquoise"
            Case RGB(148, 0, 211) : sSVGColor = "darkviolet"
            Case RGB(255, 20, 147) : sSVGColor = "deeppink"
            Case RGB(0, 191, 255) : sSVGColor = "deepskyblue"
            Case RGB(105, 105, 105) : sSVGColor = "dimgray"
            Case RGB(105, 105, 105) : sSVGColor = "dimgrey"
            Case RGB(30, 144, 255) : sSVGColor = "dodgerblue"
            Case RGB(178, 34, 34) : sSVGColor = "firebrick"
            Case RGB(255, 250, 240) : sSVGColor = "floralwhite"
            Case RGB(34, 139, 34) : sSVGColor = "forestgreen"
            Case RGB(255, 0, 255) : sSVGColor = "fuchsia"
            Case RGB(220, 220, 220) : sSVGColor = "gainsboro"
            Case RGB(248, 248, 255) : sSVGColor = "ghostwhite"
            Case RGB(255, 215, 0) : sSVGColor = "gold"
            Case RGB(218, 165, 32) : sSVGColor = "goldenrod"
            Case RGB(128, 128, 128) : sSVGColor = "gray"
            Case RGB(128, 128, 128) : sSVGColor = "grey"
            Case RGB(0, 128, 0) : sSVGColor = "green"
            Case RGB(173, 255, 47) : sSVGColor = "greenyellow"
            Case RGB(240, 255, 240) : sSVGColor = "honeydew"
            Case RGB(255, 105, 180) : sSVGColor = "hotpink"
            Case RGB(205, 92, 92) : sSVGColor = "indianred"
            Case RGB(75, 0, 130) : sSVGColor = "indigo"
            Case RGB(255, 255, 240) : sSVGColor = "ivory"
            Case RGB(240, 230, 140) : sSVGColor = "khaki"
            Case RGB(230, 230, 250) : sSVGColor = "lavender"
            Case RGB(255, 240, 245) : sSVGColor = "lavenderblush"
            Case RGB(124, 252, 0) : sSVGColor = "lawngreen"
            Case RGB(255, 250, 205) : sSVGColor = "lemonchiffon"
            Case RGB(173, 216, 230) : sSVGColor = "lightblue"
            Case RGB(240, 128, 128) : sSVGColor = "lightcoral"
            Case RGB(224, 255, 255) : sSVGColor = "lightcyan"
            Case RGB(250, 250, 210) : sSVGColor = "lightgoldenrodyellow"
            Case RGB(211, 211, 211) : sSVGColor = "lightgray"
            Case RGB(144, 238, 144) : sSVGColor = "lightgreen"
            Case RGB(211, 211, 211) : sSVGColor = "lightgrey"
            Case RGB(255, 182, 193) : sSVGColor = "lightpink"
            Case RGB(255, 160, 122) : sSVGColor = "lightsalmon"
            Case RGB(32, 178, 170) : sSVGColor = "lightseagreen"
            Case RGB(135, 206, 250) : sSVGColor = "lightskyblue"
            Case RGB(119, 136, 153) : sSVGColor = "lightslategray"
            Case RGB(119, 136, 153) : sSVGColor = "lightslategrey"
            Case RGB(176, 196, 222) : sSVGColor = "lightsteelblue"
            Case RGB(255, 255, 224) : sSVGColor = "lightyellow"
            Case RGB(0, 255, 0) : sSVGColor = "lime"
            Case RGB(50, 205, 50) : sSVGColor = "limegreen"
            Case RGB(250, 240, 230) : sSVGColor = "linen"
            Case RGB(255, 0, 255) : sSVGColor = "magenta"
            Case RGB(128, 0, 0) : sSVGColor = "maroon"
            Case RGB(102, 205, 170) : sSVGColor = "mediumaquamarine"
            Case RGB(0, 0, 205) : sSVGColor = "mediumblue"
            Case RGB(186, 85, 211) : sSVGColor = "mediumorchid"
            Case RGB(147, 112, 219) : sSVGColor = "mediumpurple"
            Case RGB(60, 179, 113) : sSVGColor = "mediumseagreen"
            Case RGB(123, 104, 238) : sSVGColor = "mediumslateblue"
            Case RGB(0, 250, 154) : sSVGColor = "mediumspringgreen"
            Case RGB(72, 209, 204) : sSVGColor = "mediumturquoise"
            Case RGB(199, 21, 133) : sSVGColor = "mediumvioletred"
            Case RGB(25, 25, 112) : sSVGColor = "midnightblue"
            Case RGB(245, 255, 250) : sSVGColor = "mintcream"
            Case RGB(255, 228, 225) : sSVGColor = "mistyrose"
            Case RGB(255, 228, 181) : sSVGColor = "moccasin"
            Case RGB(255, 222, 173) : sSVGColor = "navajowhite"
            Case RGB(0, 0, 128) : sSVGColor = "navy"
            Case RGB(253, 245, 230) : sSVGColor = "oldlace"
            Case RGB(128, 128, 0) : sSVGColor = "olive"
            Case RGB(107, 142, 35) : sSVGColor = "olivedrab"
            Case RGB(255, 165, 0) : sSVGColor = "orange"
            Case RGB(255, 69, 0) : sSVGColor = "orangered"
            Case RGB(218, 112, 214) : sSVGColor = "orchid"
            Case RGB(238, 232, 170) : sSVGColor = "palegoldenrod"
            Case RGB(152, 251, 152) : sSVGColor = "palegreen"
            Case RGB(175, 238, 238) : sSVGColor = "paleturquoise"
            Case RGB(219, 112, 147) : sSVGColor = "palevioletred"
            Case RGB(255, 239, 213) : sSVGColor = "papayawhip"
            Case RGB(255, 218, 185) : sSVGColor = "peachpuff"
            Case RGB(205, 133, 63) : sSVGColor = "peru"
            Case RGB(255, 192, 203) : sSVGColor = "pink"
            Case RGB(221, 160, 221) : sSVGColor = "plum"
            Case RGB(176, 224, 230) : sSVGColor = "powderblue"
            Case RGB(128, 0, 128) : sSVGColor = "purple"
            Case RGB(255, 0, 0) : sSVGColor = "red"
            Case RGB(188, 143, 143) : sSVGColor = "rosybrown"
            Case RGB(65, 105, 225) : sSVGColor = "royalblue"
            Case RGB(139, 69, 19) : sSVGColor = "saddlebrown"
            Case RGB(250, 128, 114) : sSVGColor = "salmon"
            Case RGB(244, 164, 96) : sSVGColor = "sandybrown"
            Case RGB(46, 139, 87) : sSVGColor = "seagreen"
            Case RGB(255, 245, 238) : sSVGColor = "seashell"
            Case RGB(160, 82, 45) : sSVGColor = "sienna"
            Case RGB(192, 192, 192) : sSVGColor = "silver"
            Case RGB(135, 206, 235) : sSVGColor = "skyblue"
            Case RGB(106, 90, 205) : sSVGColor = "slateblue"
            Case RGB(112, 128, 144) : sSVGColor = "slategray"
            Case RGB(112, 128, 144) : sSVGColor = "slategrey"
            Case RGB(255, 250, 250) : sSVGColor = "snow"
            Case RGB(0, 255, 127) : sSVGColor = "springgreen"
            Case RGB(70, 130, 180) : sSVGColor = "steelblue"
            Case RGB(210, 180, 140) : sSVGColor = "tan"
            Case RGB(0, 128, 128) : sSVGColor = "teal"
            Case RGB(216, 191, 216) : sSVGColor = "thistle"
            Case RGB(255, 99, 71) : sSVGColor = "tomato"
            Case RGB(64, 224, 208) : sSVGColor = "turquoise"
            Case RGB(238, 130, 238) : sSVGColor = "violet"
            Case RGB(245, 222, 179) : sSVGColor = "wheat"
            Case RGB(255, 255, 255) : sSVGColor = "black"
            Case RGB(245, 245, 245) : sSVGColor = "whitesmoke"
            Case RGB(255, 255, 0) : sSVGColor = "yellow"
            Case RGB(154, 205, 50) : sSVGColor = "yellowgreen"
            Case -1 : sSVGColor = "none"
            Case Else
                ' Splits the value into its bytes, low byte first, which is the byte RGB filled
                ' with red.
                LongToBytes(lRGBColor, R, G, B, A)
                ' Str adds a leading space to each byte, so RGB(1, 2, 3), which is 197121, prints
                ' as rgb( 1, 2, 3).
                sSVGColor = "rgb(" & Str(R) & "," & Str(G) & "," & Str(B) & ")"
        End Select
    End Function

    '*** LongToBytes
    '** zerlegt einen RGB Stream in seine Parts
    Public Function LongToBytes(ByVal RGB As Integer, ByRef Red As Byte, ByRef Green As Byte, ByRef Blue As Byte, ByRef Alpha As Byte) As System.Drawing.Color
        ' Fills Red, Green and Blue from bytes 0, 1 and 2 of the Integer, and Alpha from byte 3.
        ' This matches the layout RGB produces on a little-endian machine, where BitConverter
        ' returns the low byte first.
        Dim b() As Byte
        b = BitConverter.GetBytes(RGB)
        Alpha = b(3)
        Red = b(0)
        Green = b(1)
        Blue = b(2)
    End Function

    ''' <summary>
    ''' Fills RGBColors with the palette colours at indices 1 to 147 and returns 147; index 0 is
    ''' left 0. Names sharing a value, such as gray and grey, appear twice.
    ''' </summary>
    Public Function GetPalette(ByRef RGBColors() As Integer) As Integer
        Dim NoColors As Integer = 147
        Dim iColor As Integer = 0
        ' ReDim replaces the caller's array through the ByRef parameter, dropping any earlier
        ' contents.
        ReDim RGBColors(NoColors)
        iColor = iColor + 1 : RGBColors(iColor) = RGB(240, 248, 255) 'aliceblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(250, 235, 215) 'antiquewhite
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 255, 255) 'aqua
        iColor = iColor + 1 : RGBColors(iColor) = RGB(127, 255, 212) 'aquamarine
        iColor = iColor + 1 : RGBColors(iColor) = RGB(240, 255, 255) 'azure
        iColor = iColor + 1 : RGBColors(iColor) = RGB(245, 245, 220) 'beige
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 228, 196) 'bisque
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 0, 0) 'black
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 235, 205) 'blanchedalmond
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 0, 255) 'blue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(138, 43, 226) 'blueviolet
        iColor = iColor + 1 : RGBColors(iColor) = RGB(165, 42, 42) 'brown
        iColor = iColor + 1 : RGBColors(iColor) = RGB(222, 184, 135) 'burlywood
        iColor = iColor + 1 : RGBColors(iColor) = RGB(95, 158, 160) 'cadetblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(127, 255, 0) 'chartreuse
        iColor = iColor + 1 : RGBColors(iColor) = RGB(210, 105, 30) 'chocolate
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 127, 80) 'coral
        iColor = iColor + 1 : RGBColors(iColor) = RGB(100, 149, 237) 'cornflowerblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 248, 220) 'cornsilk
        iColor = iColor + 1 : RGBColors(iColor) = RGB(220, 20, 60) 'crimson
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 255, 255) 'cyan
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 0, 139) 'darkblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 139, 139) 'darkcyan
        iColor = iColor + 1 : RGBColors(iColor) = RGB(184, 134, 11) 'darkgoldenrod
        iColor = iColor + 1 : RGBColors(iColor) = RGB(169, 169, 169) 'darkgray
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 100, 0) 'darkgreen
        iColor = iColor + 1 : RGBColors(iColor) = RGB(169, 169, 169) 'darkgrey
        iColor = iColor + 1 : RGBColors(iColor) = RGB(189, 183, 107) 'darkkhaki
        iColor = iColor + 1 : RGBColors(iColor) = RGB(139, 0, 139) 'darkmagenta
        iColor = iColor + 1 : RGBColors(iColor) = RGB(85, 107, 47) 'darkolivegreen
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 140, 0) 'darkorange
        iColor = iColor + 1 : RGBColors(iColor) = RGB(153, 50, 204) 'darkorchid
        iColor = iColor + 1 : RGBColors(iColor) = RGB(139, 0, 0) 'darkred
        iColor = iColor + 1 : RGBColors(iColor) = RGB(233, 150, 122) 'darksalmon
        iColor = iColor + 1 : RGBColors(iColor) = RGB(143, 188, 143) 'darkseagreen
        iColor = iColor + 1 : RGBColors(iColor) = RGB(72, 61, 139) 'darkslateblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(47, 79, 79) 'darkslategray
        iColor = iColor + 1 : RGBColors(iColor) = RGB(47, 79, 79) 'darkslategrey
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 206, 209) 'darkturquoise
        iColor = iColor + 1 : RGBColors(iColor) = RGB(148, 0, 211) 'darkviolet
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 20, 147) 'deeppink
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 191, 255) 'deepskyblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(105, 105, 105) 'dimgray
        iColor = iColor + 1 : RGBColors(iColor) = RGB(105, 105, 105) 'dimgrey
        iColor = iColor + 1 : RGBColors(iColor) = RGB(30, 144, 255) 'dodgerblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(178, 34, 34) 'firebrick
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 250, 240) 'floralwhite
        iColor = iColor + 1 : RGBColors(iColor) = RGB(34, 139, 34) 'forestgreen
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 0, 255) 'fuchsia
        iColor = iColor + 1 : RGBColors(iColor) = RGB(220, 220, 220) 'gainsboro
        iColor = iColor + 1 : RGBColors(iColor) = RGB(248, 248, 255) 'ghostwhite
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 215, 0) 'gold
        iColor = iColor + 1 : RGBColors(iColor) = RGB(218, 165, 32) 'goldenrod
        iColor = iColor + 1 : RGBColors(iColor) = RGB(128, 128, 128) 'gray
        iColor = iColor + 1 : RGBColors(iColor) = RGB(128, 128, 128) 'grey
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 128, 0) 'green
        iColor = iColor + 1 : RGBColors(iColor) = RGB(173, 255, 47) 'greenyellow
        iColor = iColor + 1 : RGBColors(iColor) = RGB(240, 255, 240) 'honeydew
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 105, 180) 'hotpink
        iColor = iColor + 1 : RGBColors(iColor) = RGB(205, 92, 92) 'indianred
        iColor = iColor + 1 : RGBColors(iColor) = RGB(75, 0, 130) 'indigo
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 255, 240) 'ivory
        iColor = iColor + 1 : RGBColors(iColor) = RGB(240, 230, 140) 'khaki
        iColor = iColor + 1 : RGBColors(iColor) = RGB(230, 230, 250) 'lavender
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 240, 245) 'lavenderblush
        iColor = iColor + 1 : RGBColors(iColor) = RGB(124, 252, 0) 'lawngreen
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 250, 205) 'lemonchiffon
        iColor = iColor + 1 : RGBColors(iColor) = RGB(173, 216, 230) 'lightblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(240, 128, 128) 'lightcoral
        iColor = iColor + 1 : RGBColors(iColor) = RGB(224, 255, 255) 'lightcyan
        iColor = iColor + 1 : RGBColors(iColor) = RGB(250, 250, 210) 'lightgoldenrodyellow
        iColor = iColor + 1 : RGBColors(iColor) = RGB(211, 211, 211) 'lightgray
        iColor = iColor + 1 : RGBColors(iColor) = RGB(144, 238, 144) 'lightgreen
        iColor = iColor + 1 : RGBColors(iColor) = RGB(211, 211, 211) 'lightgrey
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 182, 193) 'lightpink
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 160, 122) 'lightsalmon
        iColor = iColor + 1 : RGBColors(iColor) = RGB(32, 178, 170) 'lightseagreen
        iColor = iColor + 1 : RGBColors(iColor) = RGB(135, 206, 250) 'lightskyblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(119, 136, 153) 'lightslategray
        iColor = iColor + 1 : RGBColors(iColor) = RGB(119, 136, 153) 'lightslategrey
        iColor = iColor + 1 : RGBColors(iColor) = RGB(176, 196, 222) 'lightsteelblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 255, 224) 'lightyellow
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 255, 0) 'lime
        iColor = iColor + 1 : RGBColors(iColor) = RGB(50, 205, 50) 'limegreen
        iColor = iColor + 1 : RGBColors(iColor) = RGB(250, 240, 230) 'linen
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 0, 255) 'magenta
        iColor = iColor + 1 : RGBColors(iColor) = RGB(128, 0, 0) 'maroon
        iColor = iColor + 1 : RGBColors(iColor) = RGB(102, 205, 170) 'mediumaquamarine
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 0, 205) 'mediumblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(186, 85, 211) 'mediumorchid
        iColor = iColor + 1 : RGBColors(iColor) = RGB(147, 112, 219) 'mediumpurple
        iColor = iColor + 1 : RGBColors(iColor) = RGB(60, 179, 113) 'mediumseagreen
        iColor = iColor + 1 : RGBColors(iColor) = RGB(123, 104, 238) 'mediumslateblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 250, 154) 'mediumspringgreen
        iColor = iColor + 1 : RGBColors(iColor) = RGB(72, 209, 204) 'mediumturquoise
        iColor = iColor + 1 : RGBColors(iColor) = RGB(199, 21, 133) 'mediumvioletred
        iColor = iColor + 1 : RGBColors(iColor) = RGB(25, 25, 112) 'midnightblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(245, 255, 250) 'mintcream
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 228, 225) 'mistyrose
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 228, 181) 'moccasin
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 222, 173) 'navajowhite
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 0, 128) 'navy
        iColor = iColor + 1 : RGBColors(iColor) = RGB(253, 245, 230) 'oldlace
        iColor = iColor + 1 : RGBColors(iColor) = RGB(128, 128, 0) 'olive
        iColor = iColor + 1 : RGBColors(iColor) = RGB(107, 142, 35) 'olivedrab
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 165, 0) 'orange
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 69, 0) 'orangered
        iColor = iColor + 1 : RGBColors(iColor) = RGB(218, 112, 214) 'orchid
        iColor = iColor + 1 : RGBColors(iColor) = RGB(238, 232, 170) 'palegoldenrod
        iColor = iColor + 1 : RGBColors(iColor) = RGB(152, 251, 152) 'palegreen
        iColor = iColor + 1 : RGBColors(iColor) = RGB(175, 238, 238) 'paleturquoise
        iColor = iColor + 1 : RGBColors(iColor) = RGB(219, 112, 147) 'palevioletred
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 239, 213) 'papayawhip
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 218, 185) 'peachpuff
        iColor = iColor + 1 : RGBColors(iColor) = RGB(205, 133, 63) 'peru
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 192, 203) 'pink
        iColor = iColor + 1 : RGBColors(iColor) = RGB(221, 160, 221) 'plum
        iColor = iColor + 1 : RGBColors(iColor) = RGB(176, 224, 230) 'powderblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(128, 0, 128) 'purple
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 0, 0) 'red
        iColor = iColor + 1 : RGBColors(iColor) = RGB(188, 143, 143) 'rosybrown
        iColor = iColor + 1 : RGBColors(iColor) = RGB(65, 105, 225) 'royalblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(139, 69, 19) 'saddlebrown
        iColor = iColor + 1 : RGBColors(iColor) = RGB(250, 128, 114) 'salmon
        iColor = iColor + 1 : RGBColors(iColor) = RGB(244, 164, 96) 'sandybrown
        iColor = iColor + 1 : RGBColors(iColor) = RGB(46, 139, 87) 'seagreen
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 245, 238) 'seashell
        iColor = iColor + 1 : RGBColors(iColor) = RGB(160, 82, 45) 'sienna
        iColor = iColor + 1 : RGBColors(iColor) = RGB(192, 192, 192) 'silver
        iColor = iColor + 1 : RGBColors(iColor) = RGB(135, 206, 235) 'skyblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(106, 90, 205) 'slateblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(112, 128, 144) 'slategray
        iColor = iColor + 1 : RGBColors(iColor) = RGB(112, 128, 144) 'slategrey
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 250, 250) 'snow
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 255, 127) 'springgreen
        iColor = iColor + 1 : RGBColors(iColor) = RGB(70, 130, 180) 'steelblue
        iColor = iColor + 1 : RGBColors(iColor) = RGB(210, 180, 140) 'tan
        iColor = iColor + 1 : RGBColors(iColor) = RGB(0, 128, 128) 'teal
        iColor = iColor + 1 : RGBColors(iColor) = RGB(216, 191, 216) 'thistle
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 99, 71) 'tomato
        iColor = iColor + 1 : RGBColors(iColor) = RGB(64, 224, 208) 'turquoise
        iColor = iColor + 1 : RGBColors(iColor) = RGB(238, 130, 238) 'violet
        iColor = iColor + 1 : RGBColors(iColor) = RGB(245, 222, 179) 'wheat
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 255, 255) 'white
        iColor = iColor + 1 : RGBColors(iColor) = RGB(245, 245, 245) 'whitesmoke
        iColor = iColor + 1 : RGBColors(iColor) = RGB(255, 255, 0) 'yellow
        iColor = iColor + 1 : RGBColors(iColor) = RGB(154, 205, 50) 'yellowgreen
        GetPalette = NoColors
    End Function


    ''' <summary>
    ''' Wraps a value in double quotes for an attribute. Quotes inside the value are not escaped, so
    ''' a value must not contain one.
    ''' </summary>
    Private Function frIn(ByRef sTmp As String) As String
        frIn = ControlChars.Quote & sTmp & ControlChars.Quote
    End Function

    '*** fStr
    Private Function fStr(ByRef v As Object) As String
        '17.06.03 Begin
        fStr = Trim(VB6.Format(v, "##.#####"))

        Replacement(fStr, ",", ".")
        If fStr = "." Then
            fStr = "0"
        End If
        If Mid(fStr, 1, 1) = " " Then
            fStr = Mid(fStr, 2, Len(fStr) - 1)
        End If
        If Len(fStr) > 1 Then
            If Mid(fStr, 1, 1) = "." Then
                fStr = "0" & fStr
            End If
        End If
        If Len(fStr) > 2 Then
            If Mid(fStr, 1, 2) = "-." Then
                fStr = "-0." & Mid(fStr, 3, Len(fStr) - 2)
            End If
        End If
        If Len(fStr) > 1 Then
            If Right(fStr, 1) = "." Then
                fStr = Mid(fStr, 1, Len(fStr) - 1)
            End If
        End If
        '17.06.03 End
    End Function

    Private Function pFontSizePt(ByRef FontSizem As Double) As Integer

        '*** reale Schriftgroesse
        '** Breiten- und Hoehenentsprechung
        Dim CharSize As Double
        Dim CharWidth, CharHeight As Double

        If m_Fr = 0 Then
            Exit Function
        Else

            If (m_ViewBoxXmax - m_ViewBoxXmin = 0 Or m_ViewBoxYmax - m_ViewBoxYmin = 0) Then Exit Function

            CharWidth = (m_WidthCM / (m_ViewBoxXmax - m_ViewBoxXmin)) * C_TwipsPerCm / VB6.TwipsPerPixelX
            CharHeight = (m_HeightCM / (m_ViewBoxYmax - m_ViewBoxYmin)) * C_TwipsPerCm / VB6.TwipsPerPixelY

            CharSize = Math.Sqrt(CharWidth ^ 2 + CharHeight ^ 2) * FontSizem / 2
            pFontSizePt = Int(CharSize)
        End If
    End Function

    ''' <summary>
    ''' Maps a drawing y to SVG. With OriginTopLeft False, it mirrors y about the stored viewBox:
    ''' limits 20..120 turn y 30 into 120 + 20 - 30 = 110, so the lowest drawing y lands at the
    ''' bottom of the picture. The m_Dy shift is added first, matching the shifted limits.
    ''' </summary>
    Public Function SVGy(ByRef y As Double) As Double
        If OriginTopLeft = False Then
            SVGy = m_ViewBoxYmax + m_ViewBoxYmin - (y + m_Dy)
        Else
            ' Top-left mode only applies the shift.
            SVGy = (y + m_Dy)
        End If
    End Function

    ''' <summary>
    ''' Converts an angle for SVG's y-down rotation: negated when y is mirrored, unchanged
    ''' otherwise.
    ''' </summary>
    Public Function SVGAngle(ByRef sAngle As Double) As Double
        If OriginTopLeft = False Then
            SVGAngle = -sAngle
        Else
            SVGAngle = sAngle
        End If
    End Function

    ''' <summary>
    ''' x is never mirrored, only shifted by m_Dx.
    ''' </summary>
    Public Function SVGx(ByRef x As Double) As Double
        SVGx = x + m_Dx
    End Function

    ''' <summary>
    ''' Converts degrees to radians. The results are floating point, so the cosine of 90 is a tiny
    ''' non-zero number rather than 0.
    ''' </summary>
    Private Function fnCos(ByRef A As Double) As Double
        fnCos = Math.Cos((A / 180) * pi)
    End Function

    Private Function fnSin(ByRef A As Double) As Double
        fnSin = Math.Sin((A / 180) * pi)
    End Function


    '*** SVGStrokeWidth
    Public Function SVGStrokeWidth(ByRef w As Double) As Short

        ' Converts a width into a whole-number factor relative to the base stroke. The centimetres
        ' per user unit on each axis are combined as a diagonal, multiplied by w, divided by 1.5 ×
        ' m_StrokeWidth, and truncated by Int. For example, with a 20 by 10 cm page, a 1000 by 500
        ' viewBox and a base of 0.681, both scales are 0.02 and the diagonal is about 0.0283. Then
        ' w = 1 gives 0.0283 / 1.0215, which truncates to 0. With no file open or a zero extent,
        ' it returns 0.
        Dim dScaleX, dScaleY As Double

        If m_Fr = 0 Then
            Exit Function
        Else
            '** Verkleinerung oder Vergrösserung

            If (m_ViewBoxXmax - m_ViewBoxXmin = 0 Or m_ViewBoxYmax - m_ViewBoxYmin = 0) Then Exit Function

            dScaleX = m_WidthCM / (m_ViewBoxXmax - m_ViewBoxXmin)

            dScaleY = m_HeightCM / (m_ViewBoxYmax - m_ViewBoxYmin)

            SVGStrokeWidth = Int(Math.Sqrt(dScaleX ^ 2 + dScaleY ^ 2) * w / (1.5 * m_StrokeWidth))
        End If
    End Function


End Class
