Namespace forms
Partial Class ProgressIndicatorForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
    Friend WithEvents Frame As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents DescrLabel As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents HeaderLabel As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Timer As System.Windows.Forms.Timer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProgressIndicatorForm))
        Me.Frame = New Infragistics.Win.Misc.UltraGroupBox
        Me.CancelBtn = New Infragistics.Win.Misc.UltraButton
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.HeaderLabel = New Infragistics.Win.Misc.UltraLabel
        Me.DescrLabel = New Infragistics.Win.Misc.UltraLabel
        Me.ProgressBar = New System.Windows.Forms.ProgressBar
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.InboxControlStyler = New Infragistics.Win.AppStyling.Runtime.InboxControlStyler(Me.components)
        CType(Me.Frame, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InboxControlStyler, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Frame
        '
        Me.Frame.BorderStyle = CType(11, Infragistics.Win.Misc.GroupBoxBorderStyle)
        Me.Frame.Controls.Add(Me.CancelBtn)
        Me.Frame.Controls.Add(Me.PictureBox1)
        Me.Frame.Controls.Add(Me.HeaderLabel)
        Me.Frame.Controls.Add(Me.DescrLabel)
        Me.Frame.Controls.Add(Me.ProgressBar)
        Me.Frame.Location = New System.Drawing.Point(0, 0)
        Me.Frame.Name = "Frame"
        Me.Frame.Size = New System.Drawing.Size(328, 144)
        Me.Frame.StyleSetName = "ProgressDialog"
        Me.Frame.TabIndex = 0
        '
        'CancelBtn
        '
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(240, 104)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(72, 24)
        Me.CancelBtn.TabIndex = 1
        Me.CancelBtn.Text = "Cancel"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(3, 40)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(320, 1)
        Me.InboxControlStyler.SetStyleSettings(Me.PictureBox1, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'HeaderLabel
        '
        appearance3.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        appearance3.TextVAlignAsString = "Middle"
        Me.HeaderLabel.Appearance = appearance3
        Me.HeaderLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeaderLabel.Location = New System.Drawing.Point(8, 8)
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Size = New System.Drawing.Size(312, 29)
        Me.HeaderLabel.TabIndex = 3
        Me.HeaderLabel.Text = "Paste Node(s)"
        '
        'DescrLabel
        '
        appearance4.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Me.DescrLabel.Appearance = appearance4
        Me.DescrLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescrLabel.Location = New System.Drawing.Point(8, 56)
        Me.DescrLabel.Name = "DescrLabel"
        Me.DescrLabel.Size = New System.Drawing.Size(312, 40)
        Me.DescrLabel.TabIndex = 2
        Me.DescrLabel.Text = "Carrying on with this important task..."
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(8, 104)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(224, 24)
        Me.ProgressBar.TabIndex = 0
        '
        'Timer
        '
        '
        'InboxControlStyler
        '
        '
        'ProgressIndicatorForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96, 96)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(328, 144)
        Me.Controls.Add(Me.Frame)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProgressIndicatorForm"
        Me.Opacity = 0.85
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.InboxControlStyler.SetStyleSettings(Me, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Text = "ProgressIndicatorForm"
        CType(Me.Frame, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InboxControlStyler, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents InboxControlStyler As Infragistics.Win.AppStyling.Runtime.InboxControlStyler
    Friend WithEvents CancelBtn As Infragistics.Win.Misc.UltraButton
End Class
End Namespace
