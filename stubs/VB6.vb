' Stand-in for the twips helpers of Microsoft.VisualBasic.Compatibility.VB6, which is not to be had
' here: pixels to twips at the screen's resolution.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module TwipsConversion

        Public Function PixelsToTwipsX(ByVal x As Double) As Double
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return x * 1440 / g.DpiX
            End Using
        End Function

        Public Function PixelsToTwipsY(ByVal y As Double) As Double
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return y * 1440 / g.DpiY
            End Using
        End Function

    End Module

End Namespace
