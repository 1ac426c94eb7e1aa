' Validates 29-character serial numbers and can build the 19-character middle part of one from a
' number. IsValidSN checks the dash layout, the copied characters and the digit-sum check
' characters of the middle part. It then derives two numbers from that part and the company-name
' constant through GetSNNumbers, and requires the outer four-character groups to be the leading
' hex digits of those numbers plus a value read from the third middle group. Each group is read by
' reversing four hex characters and widening the signed result with FnrHex. DigitSum and DigitSumX
' fold a string down to one character, and sCreate writes dashes, copied characters and check
' digits that meet the structural checks in IsValidSN.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Module modKey
    ''' <summary>
    ''' Changing this text changes lDigC in GetSNNumbers and therefore which serial numbers pass
    ''' IsValidSN.
    ''' </summary>
    Private Const c_CompanyName As String = "Weldelia Software"
    Private Const lVersion As Integer = 3 ' 3 words
    '------------------------------------------------------------
    'Input:
    'sSN: string
    'Output:
    'n1, n2:  integer, are valid only if GetSNNumbers = true, they are the return values from the sn-string
    'Return False if the company name or sSN is empty
    'Else return True
    Private Function GetSNNumbers(ByRef sSN As String, ByRef n1 As Integer, ByRef n2 As Integer) As Boolean
        Dim lDig As Integer
        Dim lDig2 As Integer
        Dim lDigX As Integer
        Dim lDigY As Integer
        Dim lDigZ As Integer
        Dim lDigC As Integer

        Dim sTmp As String
        Dim S As String
        Dim s2 As String

        ' The name is uppercased and passed to Replacement with space, dash, dot, comma and
        ' underscore each paired with an empty string, so punctuation and spacing in the constant
        ' do not affect the digit sums.
        S = UCase(c_CompanyName)
        sTmp = " "
        s2 = ""
        Replacement(S, sTmp, s2)
        s2 = "-"
        sTmp = ""
        Replacement(S, s2, sTmp)
        sTmp = "."
        s2 = ""
        Replacement(S, sTmp, s2)
        s2 = ","
        sTmp = ""
        Replacement(S, s2, sTmp)
        sTmp = "_"
        s2 = ""
        Replacement(S, sTmp, s2)

        S = Trim(S)
        ' Leaving here keeps the default return value of False, and n1 and n2 are left untouched.
        If S = "" Or sSN = "" Then
            Exit Function
        Else
            ' Under Option Strict Off the "/" is floating division and the Integer assignment
            ' rounds half to even, so a DigitSum of 5 adds 2, not 3.
            lDigC = DigitSumX(S) * DigitSum(S) + (DigitSum(sSN) / 2)   ' modulation register for the next step
            ' sSN is the 19-character middle part, so its groups start at 1, 6, 11 and 16. Each
            ' group is reversed and read as hex, and Val of four hex digits is signed, so "FFFF"
            ' gives -1 and FnrHex turns it into 65535.
            lDig = CInt(Val("&H" & fReverseStr(Mid(sSN, 1, 4))))
            lDigX = CInt(FnrHex(lDig))   ' as decimal

            lDig = CInt(Val("&H" & fReverseStr(Mid(sSN, 6, 4))))
            lDigY = CInt(FnrHex(lDig))

            lDig = CInt(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))
            lDigZ = CInt(FnrHex(lDig))

            lDig = CInt(Val("&H" & fReverseStr(Mid(sSN, 16, 4))))
            lDig2 = CInt(FnrHex(lDig))

            ' the calculation of the first number
            n1 = lDigX Mod 256 + lDigY Mod 128 + lDigZ Mod 64 + lDig2 Mod 32
            n1 = n1 + (lDigX Mod 3) * (lDigY Mod 4) + (lDigZ Mod 5) * (lDig2 Mod 6)
            ' The "^" and Sqrt results are Double, and CInt rounds the whole expression once at
            ' the end.
            n1 = CInt(lDigX + System.Math.Sqrt(n1) * 12 + 45 + ((lDigC Mod 500) ^ 2) - lDigC - 3)

            n2 = lDig2 Mod 256 + lDigZ Mod 128 + lDigY Mod 64 + lDigX Mod 32
            n2 = n2 + (lDig2 Mod 3) * (lDigZ Mod 4) + (lDigY Mod 5) * (lDigX Mod 9)
            n2 = CInt(lDigY + System.Math.Sqrt(n1) * 21 + 54 + ((lDigC Mod 600) ^ 2) - lDigC + 3) 'the calculation of the second number

            ' to check up the right sn-number
            n1 = CInt(2 * Val(fReverseStr(VB6.Format(n1))) / 3 + 3)

            n2 = CInt(4 * Val(fReverseStr(VB6.Format(n2))) / 5 + 3)

            ' A result of at most four characters is negated and offset by a group value, which is
            ' why IsValidSN compares only Abs of the sums.
            If Not (Len(VB6.Format(n2)) > 4) Then
                n2 = 0 - (n2 + lDigX)
            End If

            If Not (Len(VB6.Format(n1)) > 4) Then
                n1 = 0 - (n1 + lDigY)
            End If

            GetSNNumbers = True

        End If
    End Function

    'Return True if a String sSN is a valid sn
    'Return False if a String sSN is not a valid sn
    Public Function IsValidSN(ByVal sSN As String) As Boolean
        Dim n1 As Integer, n2 As Integer
        Dim sRegNr As String
        Dim sClient As String
        ' Expected layout: four characters, a dash, the 19-character middle part, a dash and four
        ' characters, giving dashes at positions 5 and 25.
        If Len(sSN) <> 29 Then
            Exit Function
        Else
            If Mid(sSN, 5, 1) <> "-" Then Exit Function
            If Mid(sSN, Len(sSN) - 4, 1) <> "-" Then Exit Function

            sRegNr = Left(sSN, 4)
            sClient = Right(sSN, 4)
            ' From here on sSN holds only the middle part, and every position below is relative to
            ' it.
            sSN = Mid(sSN, 6, 19)
            Dim iMod As Single = 64000
            ' iRegNr and iClient are built from the same third group in the same way, so they
            ' always hold equal values.
            Dim iRegNr As Integer = CInt(iMod - FnrHex(CInt(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))))

            'Check "-"
            If Mid(sSN, 5, 1) <> "-" Then Exit Function
            If Mid(sSN, 10, 1) <> "-" Then Exit Function
            If Mid(sSN, 15, 1) <> "-" Then Exit Function

            'No(4) = No(1) and No(3) = NO(2)
            If Mid(sSN, 2, 1) <> Mid(sSN, 19, 1) Then Exit Function
            If Mid(sSN, 14, 1) <> Mid(sSN, 17, 1) Then Exit Function

            'Check Sum of Reg-Nr-Parts
            If CDbl(Mid(sSN, 16, 1)) <> DigitSum(Mid(sSN, 1, 4)) Then Exit Function
            If CDbl(Mid(sSN, 18, 1)) <> DigitSum(Mid(sSN, 11, 4)) Then Exit Function

            Dim iMod2 As Single = 64000
            Dim iClient As Integer = CInt(iMod2 - FnrHex(CInt(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))))
            ' Hex produces uppercase letters and the comparison is case-sensitive, so a key typed
            ' in lowercase fails. For an even iClient, the term iClient ^ 0 adds 1.
            If Mid(sSN, 1, 4) <> LeftDigit(4, Hex(System.Math.Abs(32000 - iClient + (iClient Mod 9) * (iClient Mod 2)) + iClient ^ (iClient Mod 2))) Then Exit Function

            If Mid(sSN, 6, 4) <> fReverseStr(LeftDigit(4, Hex(System.Math.Abs(iClient + 16000 - (iClient Mod 9) * 10) - iClient ^ (iClient Mod 2)))) Then Exit Function

            'Comparing Keynummers
            If Not GetSNNumbers(sSN, n1, n2) Then Exit Function

            'Comparing Registration number
            If sRegNr <> LeftDigit(4, Hex(System.Math.Abs(n1 + iRegNr))) Or sClient <> LeftDigit(4, Hex(System.Math.Abs(n2 + iRegNr))) Then Exit Function

            IsValidSN = True

        End If
    End Function

    'returned string is empty if the function parameter aa = 0 or aa > 32000
    'Else return a new sn-string computed from aa
    Private Function sCreate(ByRef aa As Integer) As String
        Dim t4 As String
        Dim s4 As String
        Dim cNo As String
        Dim sSNSouse As String
        ' A negative aa also meets this condition.
        If aa <> 0 And aa <= 32000 Then

            ' Example with aa = 10: 10 Mod 9 = 1 and 10 Mod 2 = 0, so the value is 31678 - 10 + 0
            ' + 10 ^ 0 = 31669, which is hex "7BB5".
            cNo = LeftDigit(4, (Hex(System.Math.Abs(31678 - aa + (aa Mod 9) * (aa Mod 2)) + aa ^ (aa Mod 2))))

            t4 = fReverseStr(LeftDigit(4, (Hex(System.Math.Abs(aa + 15978 - (aa Mod 9) * 10) - aa ^ (aa Mod 2)))))

            ' For aa = 10, 61989 is hex "F225" and is stored reversed as "522F". IsValidSN
            ' reverses it back when it reads the third group.
            s4 = fReverseStr(LeftDigit(4, (Hex(61999 - aa))))

            ' The last group holds DigitSum(cNo), the fourth character of s4, DigitSum(s4) and the
            ' second character of cNo. These match what IsValidSN checks at middle positions 16,
            ' 17, 18 and 19.
            sSNSouse = CStr(DigitSum(cNo)) & Mid(s4, 4, 1) & CStr(DigitSum(s4)) & Mid(cNo, 2, 1)
            sCreate = cNo & "-" & t4 & "-" & s4 & "-" & sSNSouse

        End If
    End Function

    Private Function DigitSumX(ByRef S As String) As Integer
        Dim sTmp As String
        Dim sChar As String
        Dim i As Short
        Dim li As Integer
        Const C_DEFAULT As Integer = -1
        DigitSumX = C_DEFAULT
        sTmp = Trim(S)
        If Len(sTmp) = 0 Then Exit Function
        If Len(sTmp) = 1 Then
            DigitSumX = CInt(Val(sTmp))
        Else
            Do While Len(sTmp) > 1
                li = 0
                For i = 1 To CShort(Len(sTmp))
                    sChar = Mid(sTmp, i, 1)
                    ' Mod binds weaker than "*", so each step adds (i * code) Mod 255. Because
                    ' Val("0") is 0, a "0" counts as its character code 48, while letters count by
                    ' their code and spaces add nothing.
                    If (Val(sChar) = 0) And Len(Trim(sChar)) <> 0 Then li = li + i * Asc(sChar) Mod 255 Else li = CInt(li + i * Val(sChar) Mod 255)
                Next
                ' The sum is folded again and again until one character remains. An empty or blank
                ' input returns -1.
                sTmp = VB6.Format(li)
            Loop
            DigitSumX = CInt(Val(sTmp))
        End If
    End Function

    ''' <summary>
    ''' Keeps the rightmost iDig characters, or pads zeros on the right up to iDig.
    ''' </summary>
    Private Function Digit(ByRef iDig As Short, ByRef s1 As String) As String
        Digit = s1
        If Len(Digit) > iDig Then
            Digit = Right(Digit, CInt(iDig))
        ElseIf Len(Digit) < iDig Then
            Digit = Digit + StrDup(CInt(iDig - Len(Digit)), "0")
        End If
    End Function

    ''' <summary>
    ''' Pads with zeros on the left or keeps the leftmost characters. For example, LeftDigit(4,
    ''' "1A") gives "001A" and LeftDigit(4, "12345") gives "1234".
    ''' </summary>
    Private Function LeftDigit(ByRef iDig As Short, ByRef s1 As String) As String
        LeftDigit = s1
        If Len(LeftDigit) < iDig Then
            LeftDigit = StrDup(CInt(iDig - Len(LeftDigit)), "0") + LeftDigit
        ElseIf Len(LeftDigit) > iDig Then
            LeftDigit = Mid(s1, 1, CInt(iDig))
        End If
    End Function

    Private Function DigitSum(ByRef S As String) As Integer
        Dim li As Integer
        Dim sTmp As String
        Dim sChar As String
        Dim i As Short
        Const C_DEFAULT As Integer = -1
        DigitSum = C_DEFAULT
        sTmp = Trim(S)
        If Len(sTmp) = 0 Then Exit Function
        If Len(sTmp) = 1 Then
            DigitSum = CInt(Val(sTmp))
        Else
            Do While Len(sTmp) > 1
                li = 0
                For i = 1 To CShort(Len(sTmp))
                    sChar = Mid(sTmp, i, 1)
                    ' Same folding as DigitSumX but without weights. For example, "10" gives 1 +
                    ' 48 = 49, then 4 + 9 = 13, then 1 + 3 = 4.
                    If (Val(sChar) = 0) And Len(Trim(sChar)) <> 0 Then li = CInt(li + Asc(sChar)) Else li = CInt(li + Val(sChar))
                Next
                sTmp = VB6.Format(li)
            Loop
            DigitSum = CInt(Val(sTmp))
        End If
    End Function

    'Return int1 + 65536
    'if int1 < 0.
    'Else Return int1
    Private Function FnrHex(ByRef int1 As Integer) As Single
        ' Val("&H" plus four hex digits) yields a signed 16-bit value, and this maps it back into
        ' the range 0 to 65535.
        If int1 < 0 Then
            FnrHex = 2 * 32768 + int1
        Else
            FnrHex = int1
        End If
    End Function

    'Return a reversed string, assigned by the sTmp string function parameter
    Private Function fReverseStr(ByRef sTmp As String) As String
        ' An empty input returns Nothing, which compares equal to "" in VB string comparisons.
        Dim im As Short
        Dim ira As String = Nothing
        For im = CShort(Len(sTmp)) To 1 Step -1
            ira = ira & Mid(sTmp, im, 1)
        Next im
        fReverseStr = ira
    End Function
End Module
