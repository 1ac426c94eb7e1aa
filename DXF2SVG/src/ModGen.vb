' General helpers for file checks, path backslashes, string substitution and splitting,
' conversions that swallow errors, 16-bit signed/unsigned reinterpretation, decimal rounding and
' temporary-file bookkeeping. Many routines return results through ByRef arguments and so
' overwrite the caller's variables. GetTempFile records paths in TempFilePaths through
' AddToTempFiles, and DeleteProgramTempFiles deletes every recorded path and empties the list. The
' InStr overloads take a Single start so routines here that keep positions in Single variables can
' pass them directly.
Option Explicit On


Module ModGen

    Public fDemoMode As Boolean
    ''' <summary>
    ''' Holds temp-file paths from index 1 upward; it is shared by AddToTempFiles and
    ''' DeleteProgramTempFiles.
    ''' </summary>
    Private TempFilePaths(0) As String

#Region "FILE SYSTEM GENERAL"
    ''' <summary>
    ''' Returns 0 when the path exists and 1 when it does not. In the plain-path branch, any GetAttr
    ''' call that succeeds leaves the default 0, and only the error handler sets 1.
    ''' </summary>
    Public Function Fnexist(ByRef sFile As String) As Single

        On Error GoTo errFnexist
        Dim sAttr As Integer
        If InStr(UCase$(sFile), "\NUL") > 1 Then
            ' folder\NUL demands existence of folder
            If IsDirectory(Mid$(sFile, 1, Len(sFile) - 4)) Then
                Fnexist = 0
            Else
                Fnexist = 1
            End If
        ElseIf InStr(sFile, "*.") <> 0 Then
            ' A wildcard pattern counts as existing when Dir$ finds at least one match.
            If Dir$(sFile) <> "" Then
                Fnexist = 0
            Else
                Fnexist = 1
            End If
        Else
            sAttr = GetAttr(sFile)
            If sAttr = 0 Then
                Fnexist = 0
            End If
        End If
        Exit Function
errFnexist:
        Fnexist = 1
    End Function
    ''' <summary>
    ''' An empty or blank name gives False without touching the file system.
    ''' </summary>
    Public Function IsDirectory(ByRef myDir As String) As Boolean
        Dim sDir As String, sAttr As Integer
        sDir = Trim$(myDir)
        If sDir = "" Then
            Exit Function
        End If
        ' A lone "\" becomes the current drive root, for example "C:\", and the next line strips
        ' that to "C:".
        If sDir = "\" Then sDir = Mid$(CurDir$, 1, 3)
        If Right$(sDir, 1) = "\" Then sDir = Mid$(sDir, 1, Len(sDir) - 1)
        IsDirectory = False
        If sDir = "" Then
            Exit Function
        End If

        On Error GoTo errIsDirectory
        sAttr = GetAttr(sDir)
        ' Any error from GetAttr, such as a missing path, reaches the handler and gives False.
        If (sAttr And FileAttribute.Directory) = FileAttribute.Directory Then
            IsDirectory = True
        End If
        Exit Function

errIsDirectory:
        IsDirectory = False
    End Function

    ''' <summary>
    ''' Appends a single backslash unless one is already there; an empty path stays empty so it
    ''' never becomes the root "\".
    ''' </summary>
    Public Function NormalizePath(ByRef sPath As String) As String
        NormalizePath = sPath
        If sPath = "" Then Exit Function
        If Right$(sPath, 1) <> "\" Then NormalizePath = sPath & "\"
    End Function
    ''' <summary>
    ''' Removes one trailing backslash at most, so "C:\Out\" becomes "C:\Out".
    ''' </summary>
    Public Function DeNormalizePath(ByRef sPath As String) As String
        DeNormalizePath = sPath
        If sPath = "" Then
        ElseIf Right$(sPath, 1) = "\" Then
            DeNormalizePath = Mid$(sPath, 1, Len(sPath) - 1)
        End If
    End Function

#End Region

    ''' <summary>
    ''' Writes a remainder in the range 1..platos instead of 0..platos-1: for tesi=7 and platos=3,
    ''' 7-2*3 gives 1, while tesi=6 gives 0 and is reported as 3. A zero platos yields 0.
    ''' </summary>
    Public Sub PoiaSthlh(ByRef tesi As Integer, ByRef platos As Integer, ByRef sthlh As Integer)


        If platos = 0 Then
            sthlh = 0
            Exit Sub
        End If


        sthlh = tesi - Int(tesi / platos) * platos
        If sthlh = 0 Then sthlh = platos
    End Sub

    ''' <summary>
    ''' Gives tesi/platos rounded up, with a minimum of 1: 7 and 3 give 2+1=3, and 6 and 3 give 2
    ''' because PoiaSthlh reports the exact multiple as 3.
    ''' </summary>
    Public Sub PoiaGrammi(ByRef tesi As Integer, ByRef platos As Integer, ByRef grammi As Integer)
        Dim tilei As Integer, sthlh As Integer

        ' Any tesi up to platos, including zero or negative values, counts as a single group.
        If tesi <= platos Then
            grammi = 1
            Exit Sub
        End If

        tilei = Int(tesi / platos)
        PoiaSthlh(tesi, platos, sthlh)

        If sthlh <> platos Then
            grammi = tilei + 1
            Exit Sub
        End If

        grammi = tilei

    End Sub


    Public Sub DeleteFile(ByRef sFile As String)

        ' Errors are ignored, so a missing or locked file is skipped silently.
        On Error Resume Next
        Kill(sFile)

    End Sub
    Public Function IsFile(ByRef sFile As String) As Boolean
        On Error Resume Next
        Dim i As Integer
        ' True only when FileLen succeeds with a non-zero length; a missing or empty file leaves i
        ' at 0.
        i = FileLen(sFile)
        If i Then IsFile = True
    End Function


    ''' <summary>
    ''' Replaces every occurrence in place, because k is ByRef.
    ''' </summary>
    Public Sub Replacement(ByRef k As String, ByRef apo As String, ByRef se As String)

        'αντικατάσταση ακολουθίας χαρακτήρων

        ' k      string προς αλλαγή
        ' apo    χαρακτήρες προς αντικατάσταση
        ' se     χαρακτήρες αντικατάστασης
        Dim i As Integer, Start As Integer
        Dim s1 As String, s2 As String, Flag As Short

        If (Len(k) = 0 Or Len(apo) = 0) Then Exit Sub

        Flag = 0

        If Len(se) <> 0 Then
            ' Flag marks text whose replacement contains the search text. The search then resumes
            ' after each inserted piece so it does not loop forever: k="a", apo="a", se="aa" gives
            ' "aa".
            If InStr(se, apo) <> 0 Then Flag = 1
        End If

        i = 1
        Start = 1
        ' Equal lengths allow Mid to overwrite in place without rebuilding the string.
        If Len(se) = Len(apo) And Flag = 0 Then
            ' a simple replacement
            Do While i <> 0
                i = InStr(Start, k, apo)
                If i > 0 Then
                    Mid(k, i, Len(se)) = se
                    Start = i + Len(se)
                End If
            Loop
        Else
            ' When Flag is 0, Start stays at 1, so matches formed by joining text are replaced
            ' too: "aabb" with apo "ab" and se "" becomes "ab", then "".
            Do While i <> 0
                i = InStr(Start, k, apo)
                If i > 0 Then
                    If i > 1 Then s1 = Left(k, i - 1)

                    Dim iMatchEnd As Integer
                    iMatchEnd = i + Len(apo) - 1
                    If iMatchEnd < Len(k) Then s2 = Right$(k, Len(k) - iMatchEnd)

                    k = s1 & se & s2
                    ' s1 and s2 are cleared because the next match may skip setting them.
                    s1 = vbNullString
                    s2 = vbNullString
                    ' απο εκεί και πέρα δεν χρειάζεται να ψάξει από την αρχή
                    ' αφού έγινε αντικατάσταση...
                    If Flag = 1 Then
                        Start = i + Len(se)
                    End If
                End If
            Loop
        End If

    End Sub
    ''' <summary>
    ''' Only one character is overwritten at each match position. Start then moves past it, so a
    ''' replacement equal to A1 cannot loop.
    ''' </summary>
    Public Sub AllagiCha(ByRef kh As String, ByRef A1 As String, ByRef A2 As String)

        ' αλλαγή χαρακτήρα kh το A1 με το A2
        ' αλλαγή του A1 με το A2...

        Dim i As Integer
        Dim Start As Integer

        i = 1
        Start = 1

        Do While i <> 0
            i = InStr(Start, kh, A1)
            If i Then
                Mid(kh, i, 1) = A2
                Start = i + 1
            End If
        Loop
        ' The caller's A1 and A2 arguments are emptied.
        A1 = ""
        A2 = ""
    End Sub

    ''' <summary>
    ''' Fills sArr from index 1 and returns the token count. "a,,b" with "," gives "a", "" and "b"
    ''' and returns 3, and an empty string gives a one-slot array and returns 0.
    ''' </summary>
    Public Function GetToken(ByRef sString As String, ByRef sArr() As String, ByRef sDel As String) As Integer

        Dim Ari As Integer, i As Integer, Start As Integer
        Dim k As String


        k = sString

        If k = "" Then
            ReDim sArr(0)
        Else
            ' A delimiter is added at the end so the last token is captured. The check, like Start
            ' = i + 1 below, treats sDel as a single character.
            If Right$(k, 1) <> sDel Then k = k & sDel

            i = 1
            Start = 1


            Do While i <> 0
                i = InStr(Start, k, sDel)
                If i <> 0 Then
                    Ari = Ari + 1
                    ReDim Preserve sArr(Ari)
                    If i > Start Then
                        sArr(Ari) = Mid(k, Start, i - Start)
                    Else
                        sArr(Ari) = ""
                    End If
                    Start = i + 1
                End If
            Loop
        End If

        GetToken = Ari

    End Function

    Public Sub Swap(ByRef A As Object, ByRef B As Object)
        Dim C As Object

        C = B ' Assign B to variable C.
        B = A ' Assign A to B
        A = C ' Assign C to A
    End Sub

#Region "PROGR.TEMP FILES"

    ''' <summary>
    ''' Zero is written explicitly as "0" after the Format call.
    ''' </summary>
    Public Function ShortToText(ByRef x As Short) As String
        Dim s1 As String
        s1 = Microsoft.VisualBasic.Compatibility.VB6.Support.Format(x, "")
        If x = 0 Then s1 = "0"
        ShortToText = s1
    End Function

    Public Function IntToText(ByRef x As Integer) As String
        Dim s1 As String
        s1 = Microsoft.VisualBasic.Compatibility.VB6.Support.Format(x, "")
        If x = 0 Then s1 = "0"
        IntToText = s1
    End Function

    ''' <summary>
    ''' On a failed conversion, this and the other Safe helpers return the type's default of 0.
    ''' </summary>
    Public Function ToDoubleSafe(ByRef var1 As Object) As Double
        On Error Resume Next
        ToDoubleSafe = CDbl(var1)
    End Function
    ''' <summary>
    ''' Keeps the low 16 bits and reads them as signed: 40000 gives -25536 and 65536 gives 0.
    ''' </summary>
    Public Function LongToInteger(ByRef x As Integer) As Short
        Dim j1 As Integer
        j1 = x And &HFFFF&

        If j1 > 32767 Then
            j1 = j1 - 65536
        End If
        LongToInteger = CShort(j1)

    End Function

    Public Function ToIntegerSafe(ByRef var1 As Object) As Integer
        On Error Resume Next
        ToIntegerSafe = CInt(var1)
    End Function

    Public Function ToSingleSafe(ByRef var1 As Object) As Single
        On Error Resume Next
        ToSingleSafe = CSng(var1)
    End Function

    Public Function CIntx(ByRef var1 As Object) As Short
        On Error Resume Next
        CIntx = CShort(var1)
    End Function

    ''' <summary>
    ''' Maps 16-bit unsigned values to signed ones, so 65535 gives -1. ToUnsignedSingle does the
    ''' reverse, turning -1 into 65535.
    ''' </summary>
    Public Function ToSignedSingle(ByRef x As Object) As Single
        If x > 32767 Then
            ToSignedSingle = x - 65536
        Else
            ToSignedSingle = CSng(x)
        End If
    End Function

    ''' <summary>
    ''' Clamps num and also writes the clamped value back to the caller: num=12 with range 0..10
    ''' sets num to 10.
    ''' </summary>
    Public Function fnINrange(ByRef num As Double, ByRef min As Double, ByRef max As Double) As Double
        If num < min Then
            num = min
        ElseIf num > max Then
            num = max
        End If
        fnINrange = num
    End Function

    Public Function ToUnsignedSingle(ByRef int1 As Object) As Single
        If int1 < 0 Then
            ToUnsignedSingle = &H10000 + int1
        Else
            ToUnsignedSingle = CSng(int1)
        End If
    End Function

    ''' <summary>
    ''' Str's leading sign space is removed for positive values, and a "0" is prefixed for positive
    ''' values below 1. Zero gives a single space instead of "0", and negative values keep Str's
    ''' text unchanged.
    ''' </summary>
    Public Function SingleToString(ByRef A As Single) As String

        Dim s As String, s1 As String

        If A > 0 Then
            s1 = Str(A)
            s = Mid$(s1, 2, Len(s1) - 1)
            If A < 1 Then s = "0" & Mid$(s1, 2, Len(s1) - 1)
        ElseIf A = 0 Then
            s = Space(1)
        Else
            s = Str(A)
        End If
        s1 = ""
        SingleToString = s
    End Function

    Public Function fnsti(ByRef A As Short) As String
        Dim s As String, s1 As String
        If A > 0 Then
            s1 = Str(A)
            s = Mid$(s1, 2, Len(s1) - 1)
        ElseIf A = 0 Then
            s = Space(1)
        Else
            s = Str(A)
        End If
        s1 = ""
        fnsti = s
    End Function

    Public Function DoubleToString(ByRef A As Double) As String

        Dim s As String, s1 As String

        If A > 0 Then
            s1 = Str(A)
            s = Mid$(s1, 2, Len(s1) - 1)
            If A < 1 Then s = "0" & Mid$(s1, 2, Len(s1) - 1)
        ElseIf A = 0 Then
            s = Space(1)
        Else
            s = Str(A)
        End If
        s1 = ""
        DoubleToString = s

    End Function


#End Region

    ''' <summary>
    ''' Applies only when ss contains "D". It then parses ss with Val, rounds to akrv1+1 decimals
    ''' and replaces ss with Str's text.
    ''' </summary>
    Sub ifdinstr(ByRef ss As String, ByRef akrv1 As Single)

        Dim k1!, a#

        k1 = InStr(ss, "D")

        If k1 <> 0 Then
            a = Val(ss)
            Strogil(a, akrv1 + 1)
            ss = Str(a)
        End If
    End Sub

    ''' <summary>
    ''' Sets aplast to the last position of fCh at or after apo, where 0 means 1, or to 0 if none:
    ''' "a.b.c" with "." gives 4.
    ''' </summary>
    Sub findinstrlast(ByRef apo As Single, ByRef keim As String, ByRef fCh As String, ByRef aplast As Single)

        Dim i!, Start!

        aplast = 0
        If Len(keim) = 0 Or Len(fCh) = 0 Then Exit Sub

        i = 1
        Start = apo
        If Start = 0 Then Start = 1

        Do While i <> 0
            i = InStr(Start, keim, fCh)
            If i <> 0 Then
                aplast = i
                Start = i + 1
            End If
        Loop

    End Sub

    Public Function InStr(ByVal Start As Single, ByVal String1 As String, ByVal String2 As String) As Integer
        ' CInt rounds a fractional start to the nearest integer, with ties going to even.
        Return Microsoft.VisualBasic.InStr(CInt(Start), String1, String2)
    End Function

    Public Function InStr(ByVal Start As Single, ByVal String1 As String, ByVal String2 As String, ByVal Compare As Microsoft.VisualBasic.CompareMethod) As Integer
        Return Microsoft.VisualBasic.InStr(CInt(Start), String1, String2, Compare)
    End Function

    Public Function InStr(ByVal String1 As String, ByVal String2 As String) As Integer
        Return Microsoft.VisualBasic.InStr(String1, String2)
    End Function

    Public Function InStr(ByVal String1 As String, ByVal String2 As String, ByVal Compare As Microsoft.VisualBasic.CompareMethod) As Integer
        Return Microsoft.VisualBasic.InStr(String1, String2, Compare)
    End Function

    ''' <summary>
    ''' Rounds the magnitude to an integer. Assigning the fraction to the Short rounds it to 0 or 1,
    ''' and ties go to even, so .5 always becomes 0: 2.5 gives 2, 2.6 gives 3 and -2.7 gives -3.
    ''' </summary>
    Sub Strog(ByRef k As Double)
        Dim ipsos As Double, ts As Short

        ipsos = Math.Sign(k)
        k = k * ipsos
        ts = k - Int(k)
        k = Int(k) + ts
        k = k * ipsos
    End Sub
    ''' <summary>
    ''' Rounds to akrv1 decimals by scaling: 2.346 with akrv1=2 gives 234.6, then 235, then 2.35. A
    ''' negative akrv1 rounds to tens or more: 1234 with akrv1=-1 gives 1230.
    ''' </summary>
    Sub Strogil(ByRef bs As Double, ByRef akrv1 As Single)

        Dim dynami As Double
        Dim ipsos As Double

        ipsos = Math.Sign(bs)
        bs = bs * ipsos

        If akrv1 <> 0 Then
            dynami = 10 ^ akrv1
            Dim a As Double
            a = bs * dynami
            Strog(a)
            bs = a / dynami
        Else
            Strog(bs)
        End If

        bs = bs * ipsos

    End Sub
    ''' <summary>
    ''' Rounds positive values up at akrv1 decimals, so 1.231 with akrv1=2 gives 1.24. Zero and
    ''' negative values are left unchanged.
    ''' </summary>
    Sub StrogilUp(ByRef bs As Double, ByRef akrv1 As Single)

        If bs > 0 Then
            If akrv1 <> 0 Then
                Dim dynami As Double
                dynami = 10 ^ akrv1
                Dim a As Double
                a = bs * dynami
                StrogUp(a)
                bs = a / dynami
            Else
                StrogUp(bs)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Ceiling for positive values only; whole numbers stay as they are.
    ''' </summary>
    Sub StrogUp(ByRef k As Double)
        If k > 0 Then
            If k > Int(k) Then k = Int(k) + 1
        End If

    End Sub
    Public Sub Main()

    End Sub
    Public Sub AddToTempFiles(ByVal sFile As String)

        On Error Resume Next


        ' Slot 0 is never used; DeleteProgramTempFiles deletes from index 1.
        ReDim Preserve TempFilePaths(UBound(TempFilePaths) + 1)
        TempFilePaths(UBound(TempFilePaths)) = sFile


    End Sub

    ''' <summary>
    ''' Errors are ignored, so files already gone or still open do not stop the loop.
    ''' </summary>
    Public Sub DeleteProgramTempFiles()

        On Error Resume Next
        Dim ubd As Integer
        Dim i As Integer

        ubd = UBound(TempFilePaths)
        For i = 1 To ubd
            DeleteFile(TempFilePaths(i))
        Next

        ' The list is reset to just the unused slot 0, ready for new entries.
        ReDim TempFilePaths(0)


    End Sub

    ''' <summary>
    ''' Empty Prefix and PathName are replaced by defaults, which are written back to the caller's
    ''' variables.
    ''' </summary>
    Public Function GetTempFile(Optional ByRef Prefix As String = "", Optional ByRef PathName As String = "") As String

        If Prefix = String.Empty Then Prefix = "~gs2"
        If PathName = String.Empty Then PathName = GetTempDir()
        ' GetTempFileName creates an empty file in the system temp folder. The path built below is
        ' only a name and is not created here.
        Dim sFile As String = System.IO.Path.GetTempFileName()
        Dim FileName As String = System.IO.Path.GetFileName(sFile)
        ' The file created here and the name returned, in PathName, are both kept for
        ' DeleteProgramTempFiles.
        AddToTempFiles(sFile)
        sFile = System.IO.Path.Combine(DeNormalizePath(PathName), FileName)
        If Prefix <> String.Empty Then
            ' The first three characters of the generated name are replaced by Prefix:
            ' "tmpAB12.tmp" with "~gs2" becomes "~gs2AB12.tmp".
            sFile = sFile.Replace(FileName, (Prefix & Microsoft.VisualBasic.Right(FileName, FileName.Length - 3)))
        End If
        AddToTempFiles(sFile)
        Return sFile

    End Function
    Public Function GetTempDir() As String

        Dim Buffer As String = New String(ControlChars.NullChar, 260)
        Dim temp$ = System.IO.Path.GetTempPath()

        ' The system temp path is returned with a trailing backslash.
        Return NormalizePath(temp)

    End Function

    Public Sub CreateEmptyFile(ByVal PathName As String)
        Dim FileNum As Integer

        On Error Resume Next

        If PathName = "" Then Exit Sub
        FileNum = FreeFile()
        ' Output mode creates the file or truncates an existing one to zero length; errors, such
        ' as a bad folder, are ignored.
        FileOpen(FileNum, PathName, OpenMode.Output)
        FileClose(FileNum)
    End Sub

End Module
