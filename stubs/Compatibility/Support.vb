' Stand-in for Microsoft.VisualBasic.Compatibility.VB6.Support, which Mono does not ship: the
' twip and pixel conversions, at the screen's resolution.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support
        Private Const TwipsPerInch As Double = 1440

        Private ReadOnly Property DpiY() As Double
            Get
                Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
                    Return g.DpiY
                End Using
            End Get
        End Property

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TwipsPerInch / DpiY
        End Function

        Public Function TwipsToPixelsY(ByVal Y As Double) As Double
            Return Y * DpiY / TwipsPerInch
        End Function
    End Module

End Namespace
