' Opens PowerPoint presentations (.ppt, .pptx, .pptm) through COM automation and jumps to a slide
' chosen by index, name or slide ID. Open wraps OpenInternal so the IDispatch language setting is
' switched on for the call and reset afterwards. HandleEvent stores the MainManager whose form is
' used when automation cannot bind to the file, so it must have run before such an Open. If a
' slideshow is already running, the target is shown inside the show; otherwise the slide is
' selected in the normal window.
Option Compare Text
Imports Microsoft.Win32
Imports elvobex.lib

Namespace apps

    Friend Class AppPowerPoint : Implements IApplication, IEventHandler

        Protected mm As MainManager

        Public Function CreateTarget(ByVal targetType As Integer) As String

        End Function

        Public Function GetTargetTypeName(ByVal targetType As GlobalDeclarations.TargetTypeEnum) As String Implements IApplication.GetTargetTypeName
            Select Case targetType
                Case GlobalDeclarations.TargetTypeEnum.PpTextbySlideIndex
                    Return GlobalDeclarations.TargetTypeNameSlideByIndex

                Case GlobalDeclarations.TargetTypeEnum.PpTextbySlideId
                    Return GlobalDeclarations.TargetTypeNameSlideById
            End Select
        End Function

        Public Function GetTargetTypes() As Integer() Implements IApplication.GetTargetTypes
            Dim targetTypes(1) As Integer
            targetTypes(0) = GlobalDeclarations.TargetTypeEnum.PpTextbySlideIndex
            targetTypes(1) = GlobalDeclarations.TargetTypeEnum.PpTextbySlideId
            Return targetTypes
        End Function

        Public Sub HandleEvent(ByVal ev As controls.NfEvent) Implements IEventHandler.HandleEvent
            mm = ev.MainManager
        End Sub

        Public Function IsAppSupported(ByVal processName As String) As Boolean Implements IApplication.IsAppSupported
            Dim pname As String = processName.ToLower
            Return pname.Equals("powerpnt.exe")
        End Function

        <NonGuiThread()> _
        Public Function IsDocSupported(ByVal URL As String) As Boolean Implements IApplication.IsDocSupported

            Return FilterSupport.HasSuffix(URL, New String() {"ppt", "pptx", "pptm"})
        End Function

        Protected Function OpenInternal(ByVal di As DocInfoManagerBase) As Boolean

            If di.ProviderID = GlobalDeclarations.ProviderEnum.SimpleOpener Then

            End If

            WinAPI.AllowSetForegroundWindow(-1)
            Dim pptApp As Object
            Dim pres As Object
            Dim ret As Object
            On Error Resume Next
            ' With errors resumed, a failed bind leaves pres as Nothing instead of throwing, which
            ' sends control to the automatic-open fallback below.
            pres = GetObject(di.DocPath)

            If pres Is Nothing Then Return FilterSupport.AutomaticOpen(mm.Form, di.DocPath)
            pptApp = pres.Application
            If pptApp Is Nothing Then Return False

            ' Looks at the application's active presentation: a running show means navigation goes
            ' through the slideshow view, and the application is then not forced visible.
            Dim bGoToSlideshow As Boolean = Not pptApp.ActivePresentation.SlideShowWindow Is Nothing
            If Not bGoToSlideshow Then pptApp.Visible = True
            If Trim(di.Target) <> "" Then
                If di.TargetType = GlobalDeclarations.TargetTypeEnum.PpTextbySlideIndex Then
                    ' A numeric target such as "3" gives Val 3 and selects the third slide. Text
                    ' such as "Intro" gives Val 0 and is passed through as a slide name, so "0" is
                    ' treated as a name too.
                    If Val(di.Target) Then
                        ret = pres.Slides(Val(di.Target))
                    Else
                        ret = pres.Slides(di.Target)
                    End If
                ElseIf di.TargetType = GlobalDeclarations.TargetTypeEnum.PpTextbySlideId Then
                    ret = pres.Slides.FindBySlideId(Val(di.Target))
                End If
                If bGoToSlideshow Then
                    Dim pptrwin As Object = pres.SlideShowWindow
                    Dim pptview As Object
                    If pptrwin Is Nothing Then
                        ' This presentation has no show yet, so one is started and its view is
                        ' used. GoToSlide needs the slide's index, which turns an ID target into a
                        ' position.
                        pptrwin = pres.SlideShowSettings.Run
                        pptview = pptrwin.View
                    Else
                        pptview = pptrwin.View
                    End If
                    pptview.GoToSlide(ret.SlideIndex)
                    pptrwin.Activate()
                    pptview.State = 1
                Else
                    ret.Select()
                    pres.Windows(1).Activate()
                    pptApp.Activate()
                End If

            End If
            Return True
        End Function

        Public Function Open(ByVal di As DocInfoManagerBase) As Boolean Implements IApplication.Open
            AppServices.InitIDispatchLanguage(True)
            Try
                Return OpenInternal(di)
            Finally
                ' Runs in Finally so the setting is reset even if OpenInternal throws.
                AppServices.InitIDispatchLanguage(False)
            End Try
        End Function
    End Class
End Namespace
