' Stand-in for Microsoft.VisualBasic.Compatibility.VB6.Support, which Mono does not ship: the
' twip and pixel conversions, at the screen's resolution, SendKeys, the application's folder and
' instance handle, and pictures from a Visual Basic 6 resource table.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Enum LoadResConstants
        ResBitmap = 0
        ResIcon = 1
        ResCursor = 2
    End Enum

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

        ''' <summary>The folder the program was started from (App.Path).</summary>
        Public Function GetPath() As String
            Return Windows.Forms.Application.StartupPath
        End Function

        ''' <summary>The instance handle of the calling assembly's module (App.hInstance).</summary>
        <Global.System.Runtime.CompilerServices.MethodImpl(Global.System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Function GetHInstance() As IntPtr
            Return Global.System.Runtime.InteropServices.Marshal.GetHINSTANCE(Global.System.Reflection.Assembly.GetCallingAssembly().ManifestModule)
        End Function

        Private resourceTable As Resources.ResourceManager

        ''' <summary>Names the resource table of the calling assembly that LoadResPicture reads.</summary>
        <Global.System.Runtime.CompilerServices.MethodImpl(Global.System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Sub SetResourceBaseName(ByVal BaseFileName As String)
            Dim caller As Global.System.Reflection.Assembly = Global.System.Reflection.Assembly.GetCallingAssembly()
            Dim name As String = Array.Find(caller.GetManifestResourceNames(), Function(n) n.EndsWith("." & BaseFileName & ".resources"))
            resourceTable = New Resources.ResourceManager(If(name Is Nothing, BaseFileName, name.Substring(0, name.Length - ".resources".Length)), caller)
        End Sub

        ''' <summary>The bitmap, icon or cursor stored in that table as "bmp", "ico" or "cur" and the id.</summary>
        Public Function LoadResPicture(ByVal ID As Object, ByVal restype As LoadResConstants) As Object
            Return resourceTable.GetObject({"bmp", "ico", "cur"}(restype) & ID)
        End Function
    End Module

End Namespace
