' Stand-in for the Windows-only VB6 compatibility library (Microsoft.VisualBasic.Compatibility),
' which is not to be had under Mono. It holds only the members that DXF2SVG and DXFWriter call and
' hands on to Microsoft.VisualBasic.Strings.Format, Array.Clone and the screen's DPI.
Namespace Microsoft.VisualBasic.Compatibility.VB6
    Public Module Support
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Return Strings.Format(Expression, Style)
        End Function

        Public Function CopyArray(ByVal Src As Array) As Array
            If Src Is Nothing Then Return Nothing
            Return CType(Src.Clone(), Array)
        End Function

        Private Function Dpi(ByVal horizontal As Boolean) As Single
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
                Return If(horizontal, g.DpiX, g.DpiY)
            End Using
        End Function

        Public Function TwipsPerPixelX() As Single
            Return 1440 / Dpi(True)
        End Function

        Public Function TwipsPerPixelY() As Single
            Return 1440 / Dpi(False)
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Return X * TwipsPerPixelX()
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TwipsPerPixelY()
        End Function
    End Module
End Namespace
