Namespace forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HoverButton
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HoverButton))
        Me.NotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ShowInTaskbar_Item = New System.Windows.Forms.ToolStripMenuItem
        Me.HoverMode_Item = New System.Windows.Forms.ToolStripMenuItem
        Me.Hide_Item = New System.Windows.Forms.ToolStripMenuItem
        Me.Separator_Item = New System.Windows.Forms.ToolStripSeparator
        Me.ContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'NotifyIcon
        '
        Me.NotifyIcon.ContextMenuStrip = Me.ContextMenu
        Me.NotifyIcon.Icon = CType(resources.GetObject("NotifyIcon.Icon"), System.Drawing.Icon)
        Me.NotifyIcon.Text = "Dbl-Click to move out"
        '
        'ContextMenu
        '
        Me.ContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowInTaskbar_Item, Me.HoverMode_Item, Me.Hide_Item, Me.Separator_Item})
        Me.ContextMenu.Name = "ContextMenu"
        Me.ContextMenu.Size = New System.Drawing.Size(199, 76)
        '
        'ShowInTaskbar_Item
        '
        Me.ShowInTaskbar_Item.Name = "ShowInTaskbar_Item"
        Me.ShowInTaskbar_Item.Size = New System.Drawing.Size(198, 22)
        Me.ShowInTaskbar_Item.Tag = "ConstantMenuItem"
        Me.ShowInTaskbar_Item.Text = "In Task-Leiste anzeigen"
        '
        'HoverMode_Item
        '
        Me.HoverMode_Item.Name = "HoverMode_Item"
        Me.HoverMode_Item.Size = New System.Drawing.Size(198, 22)
        Me.HoverMode_Item.Tag = "ConstantMenuItem"
        Me.HoverMode_Item.Text = "Schwebemodus"
        '
        'Hide_Item
        '
        Me.Hide_Item.Name = "Hide_Item"
        Me.Hide_Item.Size = New System.Drawing.Size(198, 22)
        Me.Hide_Item.Tag = "ConstantMenuItem"
        Me.Hide_Item.Text = "Ausblenden"
        '
        'Separator_Item
        '
        Me.Separator_Item.Name = "Separator_Item"
        Me.Separator_Item.Size = New System.Drawing.Size(195, 6)
        Me.Separator_Item.Tag = "ConstantMenuItem"
        Me.Separator_Item.Visible = False
        '
        'HoverButton
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(83, 88)
        Me.ContextMenuStrip = Me.ContextMenu
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "HoverButton"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "HoverButton"
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.SystemColors.Control
        Me.ContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NotifyIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ShowInTaskbar_Item As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HoverMode_Item As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Hide_Item As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Separator_Item As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
