Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.Misc

Namespace controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AttachControl
    Inherits NfControl

    'AttachControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.RecentDocsCombo = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.FilterCombo = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.FilterLabel = New System.Windows.Forms.Label
        Me.DocumentLabel = New System.Windows.Forms.Label
        Me.AddDocButton = New Infragistics.Win.Misc.UltraButton
        Me.TargetTypeCombo = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.TargetBox = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.TitleBox = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.DateBox = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.DateLabel = New System.Windows.Forms.Label
        Me.TargetLabel = New System.Windows.Forms.Label
        CType(Me.RecentDocsCombo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FilterCombo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TargetTypeCombo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TargetBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TitleBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DateBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RecentDocsCombo
        '
        Me.RecentDocsCombo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance8.BorderColor = System.Drawing.SystemColors.ControlLight
        Me.RecentDocsCombo.Appearance = Appearance8
        Me.RecentDocsCombo.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.RecentDocsCombo.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.RecentDocsCombo.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.RecentDocsCombo.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.RecentDocsCombo.Location = New System.Drawing.Point(123, 28)
        Me.RecentDocsCombo.Name = "RecentDocsCombo"
        Me.RecentDocsCombo.Size = New System.Drawing.Size(397, 20)
        Me.RecentDocsCombo.TabIndex = 3
        '
        'FilterCombo
        '
        Appearance9.BorderColor = System.Drawing.SystemColors.ControlLight
        Me.FilterCombo.Appearance = Appearance9
        Me.FilterCombo.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.FilterCombo.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.FilterCombo.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.FilterCombo.Location = New System.Drawing.Point(3, 29)
        Me.FilterCombo.Name = "FilterCombo"
        Me.FilterCombo.Size = New System.Drawing.Size(114, 19)
        Me.FilterCombo.TabIndex = 1
        '
        'FilterLabel
        '
        Me.FilterLabel.AutoSize = True
        Me.FilterLabel.Location = New System.Drawing.Point(3, 13)
        Me.FilterLabel.Name = "FilterLabel"
        Me.FilterLabel.Size = New System.Drawing.Size(32, 13)
        Me.FilterLabel.TabIndex = 0
        Me.FilterLabel.Text = "Filter:"
        '
        'DocumentLabel
        '
        Me.DocumentLabel.AutoSize = True
        Me.DocumentLabel.Location = New System.Drawing.Point(120, 12)
        Me.DocumentLabel.Name = "DocumentLabel"
        Me.DocumentLabel.Size = New System.Drawing.Size(59, 13)
        Me.DocumentLabel.TabIndex = 2
        Me.DocumentLabel.Text = "Dokument:"
        '
        'AddDocButton
        '
        Me.AddDocButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddDocButton.BackColorInternal = System.Drawing.SystemColors.Control
        Me.AddDocButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.ButtonSoft
        Me.AddDocButton.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.AddDocButton.ImageTransparentColor = System.Drawing.Color.Silver
        Me.AddDocButton.Location = New System.Drawing.Point(526, 27)
        Me.AddDocButton.Name = "AddDocButton"
        Me.AddDocButton.Size = New System.Drawing.Size(83, 23)
        Me.AddDocButton.TabIndex = 4
        Me.AddDocButton.Text = "Browse..."
        '
        'TargetTypeCombo
        '
        Appearance10.BorderColor = System.Drawing.SystemColors.ControlLight
        Me.TargetTypeCombo.Appearance = Appearance10
        Me.TargetTypeCombo.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.TargetTypeCombo.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.TargetTypeCombo.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.TargetTypeCombo.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TargetTypeCombo.Location = New System.Drawing.Point(3, 74)
        Me.TargetTypeCombo.Name = "TargetTypeCombo"
        Me.TargetTypeCombo.Size = New System.Drawing.Size(114, 19)
        Me.TargetTypeCombo.TabIndex = 6
        '
        'TargetBox
        '
        Me.TargetBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance11.BorderColor = System.Drawing.SystemColors.ControlLight
        Me.TargetBox.Appearance = Appearance11
        Me.TargetBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.TargetBox.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TargetBox.Location = New System.Drawing.Point(123, 74)
        Me.TargetBox.Name = "TargetBox"
        Me.TargetBox.Size = New System.Drawing.Size(486, 19)
        Me.TargetBox.TabIndex = 7
        '
        'TitleBox
        '
        Me.TitleBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance12.BorderColor = System.Drawing.SystemColors.ControlLight
        Me.TitleBox.Appearance = Appearance12
        Me.TitleBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.TitleBox.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TitleBox.Location = New System.Drawing.Point(123, 120)
        Me.TitleBox.Name = "TitleBox"
        Me.TitleBox.Size = New System.Drawing.Size(486, 19)
        Me.TitleBox.TabIndex = 11
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Location = New System.Drawing.Point(120, 104)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(27, 13)
        Me.TitleLabel.TabIndex = 10
        Me.TitleLabel.Text = "Titel"
        '
        'DateBox
        '
        Me.DateBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.DateBox.Location = New System.Drawing.Point(3, 120)
        Me.DateBox.Name = "DateBox"
        Me.DateBox.Size = New System.Drawing.Size(114, 17)
        Me.DateBox.TabIndex = 9
        '
        'DateLabel
        '
        Me.DateLabel.AutoSize = True
        Me.DateLabel.Location = New System.Drawing.Point(3, 104)
        Me.DateLabel.Name = "DateLabel"
        Me.DateLabel.Size = New System.Drawing.Size(41, 13)
        Me.DateLabel.TabIndex = 8
        Me.DateLabel.Text = "Datum:"
        '
        'TargetLabel
        '
        Me.TargetLabel.AutoSize = True
        Me.TargetLabel.Location = New System.Drawing.Point(3, 58)
        Me.TargetLabel.Name = "TargetLabel"
        Me.TargetLabel.Size = New System.Drawing.Size(156, 13)
        Me.TargetLabel.TabIndex = 5
        Me.TargetLabel.Text = "Ziel innerhalb des Dokumentes:"
        '
        'AttachControl
        '
        Me.Controls.Add(Me.DateLabel)
        Me.Controls.Add(Me.TargetLabel)
        Me.Controls.Add(Me.DateBox)
        Me.Controls.Add(Me.AddDocButton)
        Me.Controls.Add(Me.DocumentLabel)
        Me.Controls.Add(Me.FilterLabel)
        Me.Controls.Add(Me.TitleLabel)
        Me.Controls.Add(Me.FilterCombo)
        Me.Controls.Add(Me.TitleBox)
        Me.Controls.Add(Me.TargetBox)
        Me.Controls.Add(Me.TargetTypeCombo)
        Me.Controls.Add(Me.RecentDocsCombo)
        Me.Name = "AttachControl"
        Me.Size = New System.Drawing.Size(612, 157)
        CType(Me.RecentDocsCombo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FilterCombo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TargetTypeCombo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TargetBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TitleBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DateBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RecentDocsCombo As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents FilterCombo As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents FilterLabel As System.Windows.Forms.Label
    Friend WithEvents DocumentLabel As System.Windows.Forms.Label
    Friend WithEvents AddDocButton As Infragistics.Win.Misc.UltraButton
    Friend WithEvents TargetTypeCombo As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents TargetBox As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents TitleBox As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents DateBox As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents DateLabel As System.Windows.Forms.Label
    Friend WithEvents TargetLabel As System.Windows.Forms.Label

End Class
End Namespace
