' Writes numbers as DXF group-code/value line pairs; values below one in magnitude lose their
' trailing zeros.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Module modDXF

    Function DxfNb(ByRef nb As Short, ByRef x As Double) As String
        ' Str pads a non-negative code with a space, so DxfNb(10, 0.5) yields "  10", CRLF, "0.5",
        ' CRLF.
        DxfNb = " " & Str(nb) & vbCrLf & dFormat(x) & vbCrLf
    End Function

    Function dFormat(ByRef x As Double) As String

        Dim a As String
        Dim i As Integer

        If x = 0 Then
            dFormat = "0.0"
            Exit Function
        End If

        If System.Math.Abs(x) < 1 Then
            a = VB6.Format(x, "###0.0000000000000000")
            Call AllagiCha(a, ",", ".")
            ' The loop scans back from the end, so 0.2500000000000000 becomes 0.25.
            For i = Len(a) To 1 Step -1
                If Asc(Mid(a, i, 1)) = 46 Then Exit For
                If Asc(Mid(a, i, 1)) <> 48 Then a = Mid(a, 1, i) : Exit For
            Next i
        Else
            a = VB6.Format(x)
            Call AllagiCha(a, ",", ".")
        End If
        dFormat = a
    End Function

End Module
