' Gives the options form context help that follows the mouse: pressing F1 raises HelpRequested at
' the cursor position, the handler finds the child control under that point and looks up its help
' key, and MainManager.DoShowHelp shows the topic. If no help string is mapped, it falls back to a
' general options topic. Tooltips are loaded from the string table only when dialog tooltips are
' switched on.
Partial Friend Class OptionsForm
    Inherits System.Windows.Forms.Form

    '------ Strukturdefinitionen ------
    Private StrDefSet_DocIndex As Integer = -1
    Private StrDefSet_DocPath As String = ""
    Private CurStrSet_DocIndex As Integer = -1
    Private CurStrSet_DocPath As String = ""
    Private CurrentNodeKey As String = ""
    '------ Einstellungen ------
    Private ChangesApplied As Boolean = True

    Protected ReadOnly InternalChange As New elvobex.lib.CountingSwitch

    Sub New(ByVal M As MainManager)

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        mm = M
        ' Lets the form's KeyDown handler see F1 before the focused child control does.
        KeyPreview = True
    End Sub

    ''' <summary>
    ''' Mono makes no HelpRequested of F1 (the WM_HELP of Windows).
    ''' </summary>
    Private Sub PropertiesForm_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Passes the current screen mouse position so the help handler can find the control under
        ' the cursor.
        If e.KeyCode = Keys.F1 Then OnHelpRequested(New HelpEventArgs(MousePosition))
    End Sub

    Private Sub LoadStrings()
        Const cn As String = "LoadStrings"
        If Options.ShowDialogsTooltips Then
            OptionsToolTipManager.AutoPopDelay = 0
            OptionsToolTipManager.InitialDelay = 1
            OptionsToolTipManager.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.Default

            Dim t As Long = elvobex.lib.Util.GetTickCount

            WinFormUtils.InitTooltips(Me, myStringtablePrefix, OptionsToolTipManager)
        End If
    End Sub

    ''' <summary>
    ''' Searches depth-first and returns the first control whose handle matches, or Nothing if none
    ''' does; reading Handle creates the handle of any control that has none yet.
    ''' </summary>
    Protected Function RecursiveHandleFromControl(ByVal ctrl As Control, ByVal hWindow As IntPtr) As Control
        Const cn As String = "RecursiveHandleFromControl"
        If ctrl.Handle.Equals(hWindow) Then
            Return ctrl
        Else
            If ctrl.HasChildren Then
                Dim c As Control
                For Each innerC As Control In ctrl.Controls
                    c = RecursiveHandleFromControl(innerC, hWindow)
                    If c IsNot Nothing Then
                        Return c
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function

    Private Sub PropertiesForm_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        Const cn As String = "PropertiesForm_HelpRequested"
        Dim WindowUnderMouse As IntPtr

        Dim ctrl As Control = Nothing, ctrlKey As String = Nothing, HelpString As String = Nothing

        WindowUnderMouse = elvobex.lib.WinAPI.WindowFromPoint(hlpevent.MousePos.X, hlpevent.MousePos.Y)

        ' A zero handle means no window is at that point, so the search is skipped.
        If Not WindowUnderMouse.Equals(IntPtr.Zero) Then
            ctrl = RecursiveHandleFromControl(Me, WindowUnderMouse)
        End If
        If ctrl IsNot Nothing Then
            ctrlKey = WinFormUtils.GetKeyForCtrl(ctrl, myStringtablePrefix)
            If (Not String.IsNullOrEmpty(ctrlKey)) Then
                HelpString = elvobex.lib.Util.OptimizedGetStringResource(AppMain.HelpContextMapping, ctrlKey)
            End If
        End If
        ' If the control has no key or its key has no mapped help string, the general "ID_Options"
        ' key is used instead.
        If String.IsNullOrEmpty(HelpString) Then
            ctrlKey = "ID_Options"
        End If
        MainManager.DoShowHelp(Me, ctrlKey)

        ' Marks the event handled so it does not go on to the form's parent.
        hlpevent.Handled = True
    End Sub
End Class
