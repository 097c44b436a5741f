' Stand-in for Microsoft.VisualBasic.Compatibility.VB6.Support, which Mono does not ship: the
' twip and pixel conversions, at the screen's resolution, and SendKeys.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support
        Private Const TwipsPerInch As Double = 1440

        Private Function ScreenDpi(ByVal horizontal As Boolean) As Double
            Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
                Return If(horizontal, g.DpiX, g.DpiY)
            End Using
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Return X * TwipsPerInch / ScreenDpi(True)
        End Function

        Public Function TwipsToPixelsX(ByVal X As Double) As Double
            Return X * ScreenDpi(True) / TwipsPerInch
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TwipsPerInch / ScreenDpi(False)
        End Function

        Public Function TwipsToPixelsY(ByVal Y As Double) As Double
            Return Y * ScreenDpi(False) / TwipsPerInch
        End Function

        ''' <summary>Sends keystrokes to the active window; with Wait, returns once they are processed.</summary>
        Public Sub SendKeys(ByVal Keys As String, Optional ByVal Wait As Boolean = False)
            If Wait Then
                Windows.Forms.SendKeys.SendWait(Keys)
            Else
                Windows.Forms.SendKeys.Send(Keys)
            End If
        End Sub
    End Module

End Namespace
