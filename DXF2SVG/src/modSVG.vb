' Builds and parses SVG pattern elements used for hatches, and reads the patterns declared in an
' SVG file's defs. Before loading a file, pRemoveDoctype may write a temporary copy without its
' DOCTYPE so that XmlDocument can load it; ScanSVGforDefPatterns deletes that copy once the file
' is read. XmlString and StringFromXML escape and unescape text in matching order. GetSVGBlockName
' and CleanSVGBlockFiles share the counter SVGBlockCnt: names are handed out by incrementing it,
' and cleanup deletes the ".BLK" file for every number up to its current value.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.IO

Module modSVG

    Public Const c_KeepSVGBlockKeys As Boolean = True ' default
    Public Const c_KeyStartFrace As String = "@SVGKEY="
    Public SVGBlockCnt As Integer = 0
    Public Function CreateSVGPatternHatchString(ByVal sPatternName As String, ByVal x As Single, ByVal y As Single, ByVal pWidth As Single, ByVal pHeight As Single, ByVal SvgPattern As String) As String
        Dim sSVGHatchPatternString As String

        ' Str writes a "." decimal point and a leading space for non-negative values, which Trim
        ' removes. The id and inner markup are inserted unescaped.
        sSVGHatchPatternString = "<pattern id='" & Trim(sPatternName) & "' x='" & Trim(Str(x)) & "' y='" & Trim(Str(y)) & "' width='" & Trim(Str(pWidth)) & "' height='" & Trim(Str(pHeight)) & "'>"
        sSVGHatchPatternString = sSVGHatchPatternString & SvgPattern
        sSVGHatchPatternString = sSVGHatchPatternString & "</pattern>"
        Return sSVGHatchPatternString
    End Function

    Public Function ReadSVGPatternHatchString(ByVal SVGPattern As String, ByRef sPatternName As String, ByRef x As Single, ByRef y As Single, ByRef pWidth As Single, ByRef pHeight As Single, ByRef sSvgPat As String) As Boolean
        On Error GoTo ErrExit

        Dim DocXML As New XmlDocument

        ' Comparing a string to Nothing is also true for "", so an empty input returns False as
        ' well.
        If SVGPattern = Nothing Then
            Return False
        End If

        ' The wrapper gives the fragment a single root and declares the SVG and xlink namespaces,
        ' so prefixed attributes such as xlink:href parse.
        SVGPattern = "<svg xmlns='http://www.w3.org/2000/svg' xmlns:xlink='http://www.w3.org/1999/xlink'>" & SVGPattern & "</svg>"
        DocXML.LoadXml(SVGPattern)
        Dim elements As XmlNodeList = DocXML.GetElementsByTagName("pattern")
        If elements.Count > 0 Then
            Dim patternElement As XmlElement
            patternElement = CType(elements(0), XmlElement)
            sPatternName = patternElement.GetAttribute("id")
            ' Val reads a leading number and ignores what follows, so "10px" gives 10, while a
            ' missing or non-numeric attribute gives 0.
            x = Val(patternElement.GetAttribute("x"))
            y = Val(patternElement.GetAttribute("y"))
            pWidth = Val(patternElement.GetAttribute("width"))
            pHeight = Val(patternElement.GetAttribute("height"))
            ' Only the first child of the pattern is returned; a pattern without children gives "".
            Dim patternNode As XmlNode = patternElement.ChildNodes(0)
            If patternNode Is Nothing Then sSvgPat = "" Else sSvgPat = patternNode.OuterXml
            Return True
        Else
            Return False
        End If

ErrExit:
        ' Resume Next continues after the failing statement. For example, if LoadXml fails, the
        ' search finds no pattern on the empty document and the function returns False.
        Resume Next
    End Function

    Public Function ScanSVGforDefPatterns(ByVal sSVGFile As String, ByRef sDefsIds() As String, ByRef sPatterns() As String) As Integer
        On Error GoTo ErrExit

        Dim DocXML As New XmlDocument
        ' With no resolver, external DTDs and entities are not fetched while loading.
        DocXML.XmlResolver = Nothing
        If sSVGFile = vbNullString Then Return 0

        ' May point sSVGFile at a temporary copy without the DOCTYPE, deleted once loaded. The file
        ' passed in is not changed.
        Dim sGivenFile As String = sSVGFile
        pRemoveDoctype(sSVGFile)

        DocXML.Load(sSVGFile)
        If sSVGFile <> sGivenFile Then DeleteFile(sSVGFile)
        ' Only the first svg element and the first defs inside it are used. GetElementsByTagName
        ' searches every descendant, so nested patterns in that defs are also counted.
        Dim svgList As XmlNodeList = DocXML.GetElementsByTagName("svg")
        If svgList.Count > 0 Then
            Dim element As XmlElement = CType(svgList(0), XmlElement)
            svgList = element.GetElementsByTagName("defs")
            If svgList.Count > 0 Then
                element = CType(svgList(0), XmlElement)
                svgList = element.GetElementsByTagName("pattern")
                Dim i As Integer
                For i = 1 To svgList.Count
                    ' The arrays are 1-based, with index 0 left unused. When
                    ' ReadSVGPatternHatchString fails, the id at that index stays Nothing while
                    ' the pattern markup is still stored.
                    ReDim Preserve sDefsIds(i)
                    ReDim Preserve sPatterns(i)
                    sPatterns(i) = svgList(i - 1).OuterXml
                    Dim sPatternName As String = Nothing
                    Dim X As Single, Y As Single, pWidth As Single, pHeight As Single, sSvgPat As String = Nothing
                    If ReadSVGPatternHatchString(sPatterns(i), sPatternName, X, Y, pWidth, pHeight, sSvgPat) Then
                        sDefsIds(i) = sPatternName
                    End If
                Next
                ' With no svg or defs element, execution reaches Exit Function and returns 0.
                Return svgList.Count
            End If
        End If

        Exit Function
ErrExit:
        Resume Next
    End Function


    Public Sub pRemoveDoctype(ByRef sFile As String)
        Dim sTmp As String, sOut As String
        Dim rStream As StreamReader
        Dim wStream As StreamWriter

        Try
            rStream = File.OpenText(sFile)
            sTmp = rStream.ReadToEnd ' converts the file contents into a single long string

            ' Only the first DOCTYPE is removed, up to the first ">" after it. Of one with an
            ' internal subset ("[" before that ">"), only the external identifier before the subset
            ' goes, so the entities it declares still resolve.
            Dim indexPos As Integer = sTmp.IndexOf("<!DOCTYPE") ' find the doctype tag
            ' The Return still runs the Finally block, so the reader is closed and sFile keeps the
            ' original path.
            If indexPos = -1 Then Return ' end of function if there is no doctype found
            Dim indexEnd As Integer = sTmp.IndexOf(">", indexPos) ' find the closing bracket of the doctype tag
            Dim indexSubset As Integer = sTmp.IndexOf("[", indexPos)
            sOut = sTmp.Substring(0, indexPos) ' takes out everything before the "<!DOCTYPE"
            ' The kept "[" and its internal subset follow "<!DOCTYPE svg ", so the declaration
            ' stays well-formed.
            If indexSubset <> -1 And indexSubset < indexEnd Then sOut += "<!DOCTYPE svg " : indexEnd = indexSubset - 1
            sOut += sTmp.Substring(indexEnd + 1) ' adds back in everything after the closing bracket

            ' GetTempFileName creates an empty file, so OpenWrite starts from an empty stream. The
            ' copy keeps the encoding the reader detected.
            Dim sTempFile As String = System.IO.Path.GetTempFileName
            wStream = New StreamWriter(File.OpenWrite(sTempFile), rStream.CurrentEncoding)
            wStream.Write(sOut)
            sFile = sTempFile
        Finally
            ' Closing the writer in this block flushes the text to disk before the caller loads
            ' the temporary file.
            If Not rStream Is Nothing Then
                rStream.Close()
                rStream.Dispose()
            End If
            If Not wStream Is Nothing Then
                wStream.Close()
                wStream.Dispose()
            End If
        End Try

    End Sub

    Public Function StringFromXML(ByVal sString As String) As String
        ' "&amp;" must go last, or "&amp;lt;" would become "&lt;" and then "<".
        Replacement(sString, "&gt;", ">")
        Replacement(sString, "&lt;", "<")
        Replacement(sString, "&apos;", "'")

        Replacement(sString, "&euro;", "€")
        Replacement(sString, "&quot;", ControlChars.Quote)
        Replacement(sString, "&amp;", "&")

        Return sString
    End Function

    Public Function XmlString(ByVal sString As String) As String
        ' "&" must be replaced first, or the "&" of each entity added below would be escaped
        ' again. For example, "a<b" becomes "a&lt;b".
        Replacement(sString, "&", "&amp;")
        Replacement(sString, ">", "&gt;")
        Replacement(sString, "<", "&lt;")
        Replacement(sString, "'", "&apos;")

        ' "&euro;" is not a predefined XML entity, and StringFromXML is the only place here that
        ' turns it back into the euro sign.
        Replacement(sString, "€", "&euro;")
        Replacement(sString, ControlChars.Quote, "&quot;")

        Return sString
    End Function

    Public Function GetSVGBlockName() As String
        Dim sNr As String
        Dim i As Integer
        Const MaxDig As Integer = 7
        ' The counter is incremented before use, so the first name is "@0000001". Numbers with
        ' more than seven digits keep only their first seven.
        SVGBlockCnt += 1
        sNr = Trim(Str(SVGBlockCnt))
        If Len(sNr) > MaxDig Then
            sNr = Mid(sNr, 1, MaxDig)
        Else
            For i = 1 To MaxDig - Len(sNr) : sNr = "0" + sNr : Next
        End If
        GetSVGBlockName = "@" + sNr
    End Function
    Public Sub CleanSVGBlockFiles(ByVal sDirBlock As String)
        Dim i As Integer
        Dim S As String
        Dim j As Integer
        Const MaxDig As Integer = 7
        ' Rebuilds each name that GetSVGBlockName has handed out. sDirBlock is joined directly to
        ' the name, so it must end with a path separator. The counter is not reset here.
        For i = 1 To SVGBlockCnt
            S = Trim(Str(i))
            If Len(S) > MaxDig Then
                S = Mid(S, 1, MaxDig)
            Else
                For j = 1 To MaxDig - Len(S) : S = "0" + S : Next
            End If
            S = "@" + S
            DeleteFile(sDirBlock + S + ".BLK")
        Next
    End Sub
    Public Function HasLink(ByVal slink As String) As Boolean
        ' InStr returns 1 only when the text starts with "xlink:href=", ignoring case. Leading
        ' spaces or a later occurrence give False.
        If InStr(LCase(slink), "xlink:href=") = 1 Then HasLink = True
    End Function


End Module
