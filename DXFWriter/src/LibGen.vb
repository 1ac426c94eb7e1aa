' Holds global fields and unit constants shared across the program, plus small helpers. Bounds
' helpers return 0 instead of raising when UBound cannot read an array, and a color lookup wraps
' its index.
Option Strict Off
Option Explicit On
Module LibGen
    Public fDemoMode As Boolean
    Public m_UserSerialNumber As String
    Public D_DemoMSG As String
    Public m_UserName As String
    Public BlackColorIndex As Integer
    Public oGlobals As cGlobals
    Public WhiteColorIndex As Integer

    ''' <summary>
    ''' Twip conversions: 20 per point and 1440 per inch, so 72 points make an inch; 567 per cm is
    ''' 1440/2.54 rounded.
    ''' </summary>
    Public Const TwipsPerPoint As Short = 20
    Public Const TwipsPerInch As Short = 1440
    Public Const TwipsPerCm As Short = 567

    Public Const paperA4w As Short = 11906
    Public Const paperA4h As Short = 16837

    Public Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure

    Public Sub FileNotFound(ByRef fl As String)
        MsgBox("file not found =" & fl, MsgBoxStyle.Critical, "Error")
    End Sub

    Public Function UboundVarX(ByRef a() As Object) As Integer
        ' If UBound raises, as for an array never dimensioned, control jumps to L0 and the
        ' function returns its default 0; the four helpers below work the same way.
        On Error GoTo L0
        UboundVarX = UBound(a)
L0:     Exit Function
    End Function
    Public Function UboundLngX(ByRef a() As Integer) As Integer
        On Error GoTo L0
        UboundLngX = UBound(a)
L0:     Exit Function
    End Function
    Public Function UboundSngX(ByRef a() As Single) As Integer
        On Error GoTo L0
        UboundSngX = UBound(a)
L0:     Exit Function
    End Function
    Public Function UboundByteX(ByRef a() As Byte) As Integer
        On Error GoTo L0
        UboundByteX = UBound(a)
L0:     Exit Function
    End Function
    Public Function UboundStrX(ByRef sArray() As String) As Short
        On Error GoTo L0
        UboundStrX = UBound(sArray)
L0:     Exit Function
    End Function

    Public Function QBColorX(ByRef clr As Short) As Integer
        Dim a As Short
        ' Mod 16 folds the index into QBColor's 0–15 range, e.g. 17 becomes 1.
        a = clr Mod 16
        QBColorX = QBColor(a)

    End Function
    Public Sub Main()
    End Sub
    Public Function Add2Strings(ByVal a1 As String, ByVal a2 As String) As String
        Add2Strings = a1 & a2
    End Function
End Module
