Option Strict Off
Option Explicit On
Friend Class cGlobals
	
    Private m_Blocks() As cDrawing

    Public Sub SetBlocks(ByRef Blocks() As cDrawing)
        m_Blocks = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(Blocks)
    End Sub

    Public Function GetBlockBorder(ByRef sName As String, ByRef xMin As Double, ByRef yMin As Double, ByRef zMin As Double, ByRef xMax As Double, ByRef yMax As Double, ByRef zMax As Double) As Boolean
        Dim i As Integer
        ' Empty slots are skipped; without a match, or on an error (no blocks at all), this returns
        ' False and leaves the bounds untouched.
        On Error GoTo L0
        ' Starts at 1, so a block at index 0 is never matched; the first match wins.
        For i = 1 To UBound(m_Blocks)
            If Not m_Blocks(i) Is Nothing AndAlso Trim(UCase(sName)) = Trim(UCase(m_Blocks(i).Name)) Then
                m_Blocks(i).GetBorder(xMin, yMin, zMin, xMax, yMax, zMax)
                GetBlockBorder = True
                Exit For
            End If
        Next i
L0:
    End Function
End Class
