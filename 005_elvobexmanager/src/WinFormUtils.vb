' Attaches tooltips to a form's control tree and toggles text boxes between editable and
' read-only. InitTooltips sets up the tooltip manager, then walks every control recursively; each
' control's lookup key is the prefix plus its Name, which GetTooltipForKey turns into localized
' tip text with an optional F1 help hint.
Imports Infragistics.Win.UltraWinToolTip


Friend Class WinFormUtils
    Public Shared Function GetKeyForCtrl(ctrl As System.Windows.Forms.Control, prefix As String) As String
        Return prefix & ctrl.Name
    End Function

    Public Shared Function GetTooltipForKey(key As String) As String
        Dim help As String = elvobex.lib.Util.OptimizedGetStringResource(AppMain.HelpContextMapping, key)

        Dim tt As String
        tt = languages.Languages.GetString("tt_" & key)
        Dim tl As Boolean = True
        ' A result still starting with "tt_" counts as untranslated; in beta builds, holding Shift
        ' shows the raw key instead of nothing.
        If tt.StartsWith("tt_") Then
            tl = False
            If GlobalDeclarations.IsBeta AndAlso (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                tt = key 'zusätzlich tt-key lesen beta geht nicht mehr kombinieren müssen ok
            Else
                tt = ""
            End If
        End If

        ' The longer "ToolTipF1More" hint is chosen only when a translated tip exists.
        If String.IsNullOrEmpty(tt) Then tl = False

        ' Example: no translation, not beta, help mapped, so tt is empty and the result is only
        ' the "ToolTipF1" text with no leading blank lines.
        If Not String.IsNullOrEmpty(help) Then
            If Not String.IsNullOrEmpty(tt) Then
                tt = tt & vbCrLf & vbCrLf
            End If
            If tl Then
                tt = tt & languages.Languages.GetString("ToolTipF1More")
            Else
                tt = tt & languages.Languages.GetString("ToolTipF1")
            End If
        End If

        Return tt
    End Function

    Public Shared Sub InitTooltips(ByVal control As System.Windows.Forms.Control, prefix As String, ttm As UltraToolTipManager)
        ttm.AutoPopDelay = 0
        ttm.InitialDelay = 1
        ttm.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.Standard

        ' Whether tips are shown comes from the global dialog option, not from a parameter.
        SetTooltipsBeta(control, GlobalDeclarations.Options.ShowDialogsTooltips, prefix, ttm)

    End Sub


    ''' <summary>
    ''' Recurses with the same prefix into all descendants; a control whose text is empty is
    ''' skipped, so any tooltip it already has stays.
    ''' </summary>
    Private Shared Sub SetTooltipsBeta(ByVal control As System.Windows.Forms.Control, ByVal showTips As Boolean, prefix As String, ttm As UltraToolTipManager)
        Dim key = GetKeyForCtrl(control, prefix)
        Dim tooltip = GetTooltipForKey(key)

        If Not String.IsNullOrEmpty(tooltip) Then
            SetTooltip(ttm, control, showTips, tooltip)
        End If

        Dim children = control.Controls
        If children IsNot Nothing Then
            For Each c As System.Windows.Forms.Control In children
                SetTooltipsBeta(c, showTips, prefix, ttm)
            Next
        End If
    End Sub

    Public Shared Sub SetTooltips(ByVal showTips As Boolean)

    End Sub

    ''' <summary>
    ''' When showTips is False the tooltip is removed and toolTipText is ignored.
    ''' </summary>
    Private Shared Sub SetTooltip(ByVal ttm As UltraToolTipManager, ByVal control As System.Windows.Forms.Control, ByVal showTips As Boolean, Optional ByVal toolTipText As String = "")
        If showTips Then
            ttm.SetUltraToolTip(control, New UltraToolTipInfo(toolTipText, Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))
        Else
            ttm.SetUltraToolTip(control, Nothing)
        End If

    End Sub


    ''' <summary>
    ''' Uses ReadOnly rather than Enabled so text stays selectable, and the background colour shows
    ''' the state.
    ''' </summary>
    Public Shared Sub EnableTextBox(ByVal tb As System.Windows.Forms.TextBox, ByVal enable As Boolean)
        tb.ReadOnly = Not enable
        If enable Then
            tb.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Window)
        Else
            tb.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
        End If
    End Sub
End Class
