Namespace forms

    Partial Friend Class HoverButtonForm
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

        Friend WithEvents NotifyIcon As System.Windows.Forms.NotifyIcon
        Friend WithEvents PictureBox As Infragistics.Win.UltraWinEditors.UltraPictureBox
        Friend WithEvents CreateTargetButton As Infragistics.Win.Misc.UltraButton
        Friend WithEvents CreateRefButton As Infragistics.Win.Misc.UltraButton
        Friend WithEvents TargetBox As Infragistics.Win.UltraWinEditors.UltraTextEditor
        Friend WithEvents TargetTypeCombo As Infragistics.Win.UltraWinEditors.UltraComboEditor
        Friend WithEvents RecentDocsCombo As Infragistics.Win.UltraWinEditors.UltraComboEditor
        Friend WithEvents MaximizeButton As Infragistics.Win.Misc.UltraButton
        Friend WithEvents MinimizeToTrayButton As Infragistics.Win.Misc.UltraButton
        Friend WithEvents MinimizeToHoverButton As Infragistics.Win.Misc.UltraButton
        Friend WithEvents PinButton As Infragistics.Win.Misc.UltraButton
        Friend WithEvents UnPinButton As Infragistics.Win.Misc.UltraButton

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(HoverButtonForm))
            Dim Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Me.NotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
            Me.PictureBox = New Infragistics.Win.UltraWinEditors.UltraPictureBox
            Me.CreateTargetButton = New Infragistics.Win.Misc.UltraButton
            Me.CreateRefButton = New Infragistics.Win.Misc.UltraButton
            Me.TargetBox = New Infragistics.Win.UltraWinEditors.UltraTextEditor
            Me.TargetTypeCombo = New Infragistics.Win.UltraWinEditors.UltraComboEditor
            Me.RecentDocsCombo = New Infragistics.Win.UltraWinEditors.UltraComboEditor
            Me.MaximizeButton = New Infragistics.Win.Misc.UltraButton
            Me.MinimizeToTrayButton = New Infragistics.Win.Misc.UltraButton
            Me.MinimizeToHoverButton = New Infragistics.Win.Misc.UltraButton
            Me.PinButton = New Infragistics.Win.Misc.UltraButton
            Me.UnPinButton = New Infragistics.Win.Misc.UltraButton
            CType(Me.TargetBox, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TargetTypeCombo, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.RecentDocsCombo, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'NotifyIcon
            '
            Me.NotifyIcon.Icon = CType(resources.GetObject("NotifyIcon.Icon"), System.Drawing.Icon)
            Me.NotifyIcon.Text = "NF HoverButton"
            '
            'PictureBox
            '
            Me.PictureBox.BorderShadowColor = System.Drawing.Color.Empty
            Me.PictureBox.Dock = System.Windows.Forms.DockStyle.Fill
            Me.PictureBox.Image = resources.GetObject("PictureBox.Image")
            Me.PictureBox.ImageTransparentColor = System.Drawing.Color.White
            Me.PictureBox.Location = New System.Drawing.Point(0, 0)
            Me.PictureBox.Name = "PictureBox"
            Me.PictureBox.Size = New System.Drawing.Size(224, 152)
            Me.PictureBox.TabIndex = 0
            '
            'CreateTargetButton
            '
            Appearance.BackColor = System.Drawing.SystemColors.ControlLight
            Me.CreateTargetButton.Appearance = Appearance
            Me.CreateTargetButton.Location = New System.Drawing.Point(6, 120)
            Me.CreateTargetButton.Name = "CreateTargetButton"
            Me.CreateTargetButton.Size = New System.Drawing.Size(88, 24)
            Me.CreateTargetButton.TabIndex = 23
            Me.CreateTargetButton.Text = "Create Target"
            '
            'CreateRefButton
            '
            Me.CreateRefButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Appearance2.BackColor = System.Drawing.SystemColors.ControlLight
            Me.CreateRefButton.Appearance = Appearance2
            Me.CreateRefButton.Location = New System.Drawing.Point(102, 120)
            Me.CreateRefButton.Name = "CreateRefButton"
            Me.CreateRefButton.Size = New System.Drawing.Size(116, 24)
            Me.CreateRefButton.TabIndex = 22
            Me.CreateRefButton.Text = "Create Reference"
            '
            'TargetBox
            '
            Me.TargetBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Appearance3.BorderColor = System.Drawing.SystemColors.ControlLight
            Me.TargetBox.Appearance = Appearance3
            Me.TargetBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
            Me.TargetBox.Font = New System.Drawing.Font("Arial", 8.25!)
            Me.TargetBox.Location = New System.Drawing.Point(6, 96)
            Me.TargetBox.Name = "TargetBox"
            Me.TargetBox.Size = New System.Drawing.Size(212, 19)
            Me.TargetBox.TabIndex = 21
            '
            'TargetTypeCombo
            '
            Me.TargetTypeCombo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Appearance4.BorderColor = System.Drawing.SystemColors.ControlLight
            Me.TargetTypeCombo.Appearance = Appearance4
            Me.TargetTypeCombo.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
            Me.TargetTypeCombo.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat
            Me.TargetTypeCombo.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
            Me.TargetTypeCombo.Font = New System.Drawing.Font("Arial", 8.25!)
            Me.TargetTypeCombo.LimitToList = True
            Me.TargetTypeCombo.Location = New System.Drawing.Point(6, 72)
            Me.TargetTypeCombo.Name = "TargetTypeCombo"
            Me.TargetTypeCombo.Size = New System.Drawing.Size(210, 19)
            Me.TargetTypeCombo.TabIndex = 20
            '
            'RecentDocsCombo
            '
            Me.RecentDocsCombo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Appearance5.BorderColor = System.Drawing.SystemColors.ControlLight
            Me.RecentDocsCombo.Appearance = Appearance5
            Me.RecentDocsCombo.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
            Me.RecentDocsCombo.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat
            Me.RecentDocsCombo.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
            Me.RecentDocsCombo.Font = New System.Drawing.Font("Arial", 8.25!)
            Me.RecentDocsCombo.Location = New System.Drawing.Point(6, 48)
            Me.RecentDocsCombo.Name = "RecentDocsCombo"
            Me.RecentDocsCombo.Size = New System.Drawing.Size(210, 19)
            Me.RecentDocsCombo.TabIndex = 19
            '
            'MaximizeButton
            '
            Me.MaximizeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Appearance6.BackColor = System.Drawing.Color.MediumOrchid
            Appearance6.Image = resources.GetObject("Appearance6.Image")
            Appearance6.ImageHAlign = Infragistics.Win.HAlign.Center
            Appearance6.ImageVAlign = Infragistics.Win.VAlign.Middle
            Me.MaximizeButton.Appearance = Appearance6
            Me.MaximizeButton.BackColor = System.Drawing.Color.Transparent
            Me.MaximizeButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
            Me.MaximizeButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.MaximizeButton.ImageSize = New System.Drawing.Size(0, 0)
            Me.MaximizeButton.ImageTransparentColor = System.Drawing.Color.White
            Me.MaximizeButton.Location = New System.Drawing.Point(200, 8)
            Me.MaximizeButton.Name = "MaximizeButton"
            Me.MaximizeButton.ShowFocusRect = False
            Me.MaximizeButton.ShowOutline = False
            Me.MaximizeButton.Size = New System.Drawing.Size(16, 16)
            Me.MaximizeButton.TabIndex = 24
            '
            'MinimizeToTrayButton
            '
            Me.MinimizeToTrayButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Appearance7.BackColor = System.Drawing.Color.MediumOrchid
            Appearance7.Image = resources.GetObject("Appearance7.Image")
            Appearance7.ImageHAlign = Infragistics.Win.HAlign.Center
            Appearance7.ImageVAlign = Infragistics.Win.VAlign.Middle
            Me.MinimizeToTrayButton.Appearance = Appearance7
            Me.MinimizeToTrayButton.BackColor = System.Drawing.Color.Transparent
            Me.MinimizeToTrayButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
            Me.MinimizeToTrayButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.MinimizeToTrayButton.ImageSize = New System.Drawing.Size(0, 0)
            Me.MinimizeToTrayButton.ImageTransparentColor = System.Drawing.Color.White
            Me.MinimizeToTrayButton.Location = New System.Drawing.Point(184, 8)
            Me.MinimizeToTrayButton.Name = "MinimizeToTrayButton"
            Me.MinimizeToTrayButton.ShowFocusRect = False
            Me.MinimizeToTrayButton.ShowOutline = False
            Me.MinimizeToTrayButton.Size = New System.Drawing.Size(16, 16)
            Me.MinimizeToTrayButton.TabIndex = 25
            '
            'MinimizeToHoverButton
            '
            Me.MinimizeToHoverButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Appearance8.BackColor = System.Drawing.Color.MediumOrchid
            Appearance8.Image = resources.GetObject("Appearance8.Image")
            Appearance8.ImageHAlign = Infragistics.Win.HAlign.Center
            Appearance8.ImageVAlign = Infragistics.Win.VAlign.Middle
            Me.MinimizeToHoverButton.Appearance = Appearance8
            Me.MinimizeToHoverButton.BackColor = System.Drawing.Color.Transparent
            Me.MinimizeToHoverButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
            Me.MinimizeToHoverButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.MinimizeToHoverButton.ImageSize = New System.Drawing.Size(0, 0)
            Me.MinimizeToHoverButton.ImageTransparentColor = System.Drawing.Color.White
            Me.MinimizeToHoverButton.Location = New System.Drawing.Point(168, 8)
            Me.MinimizeToHoverButton.Name = "MinimizeToHoverButton"
            Me.MinimizeToHoverButton.ShowFocusRect = False
            Me.MinimizeToHoverButton.ShowOutline = False
            Me.MinimizeToHoverButton.Size = New System.Drawing.Size(16, 16)
            Me.MinimizeToHoverButton.TabIndex = 26
            '
            'PinButton
            '
            Me.PinButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Appearance9.BackColor = System.Drawing.Color.MediumOrchid
            Appearance9.Image = resources.GetObject("Appearance9.Image")
            Appearance9.ImageHAlign = Infragistics.Win.HAlign.Center
            Appearance9.ImageVAlign = Infragistics.Win.VAlign.Middle
            Me.PinButton.Appearance = Appearance9
            Me.PinButton.BackColor = System.Drawing.Color.Transparent
            Me.PinButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
            Me.PinButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.PinButton.ImageSize = New System.Drawing.Size(0, 0)
            Me.PinButton.ImageTransparentColor = System.Drawing.Color.White
            Me.PinButton.Location = New System.Drawing.Point(8, 8)
            Me.PinButton.Name = "PinButton"
            Me.PinButton.ShowFocusRect = False
            Me.PinButton.ShowOutline = False
            Me.PinButton.Size = New System.Drawing.Size(16, 16)
            Me.PinButton.TabIndex = 27
            '
            'UnPinButton
            '
            Me.UnPinButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Appearance1.BackColor = System.Drawing.Color.MediumOrchid
            Appearance1.Image = resources.GetObject("Appearance10.Image")
            Appearance1.ImageHAlign = Infragistics.Win.HAlign.Center
            Appearance1.ImageVAlign = Infragistics.Win.VAlign.Middle
            Me.UnPinButton.Appearance = Appearance1
            Me.UnPinButton.BackColor = System.Drawing.Color.Transparent
            Me.UnPinButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
            Me.UnPinButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.UnPinButton.ImageSize = New System.Drawing.Size(0, 0)
            Me.UnPinButton.ImageTransparentColor = System.Drawing.Color.White
            Me.UnPinButton.Location = New System.Drawing.Point(8, 8)
            Me.UnPinButton.Name = "UnPinButton"
            Me.UnPinButton.ShowFocusRect = False
            Me.UnPinButton.ShowOutline = False
            Me.UnPinButton.Size = New System.Drawing.Size(16, 16)
            Me.UnPinButton.TabIndex = 28
            '
            'HoverButtonForm
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
            Me.ClientSize = New System.Drawing.Size(224, 152)
            Me.Controls.Add(Me.UnPinButton)
            Me.Controls.Add(Me.PinButton)
            Me.Controls.Add(Me.MinimizeToHoverButton)
            Me.Controls.Add(Me.MinimizeToTrayButton)
            Me.Controls.Add(Me.MaximizeButton)
            Me.Controls.Add(Me.CreateTargetButton)
            Me.Controls.Add(Me.CreateRefButton)
            Me.Controls.Add(Me.TargetBox)
            Me.Controls.Add(Me.TargetTypeCombo)
            Me.Controls.Add(Me.RecentDocsCombo)
            Me.Controls.Add(Me.PictureBox)
            Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            Me.Name = "HoverButtonForm"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            Me.Text = "HoverButton"
            Me.TopMost = True
            Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
            CType(Me.TargetBox, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TargetTypeCombo, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.RecentDocsCombo, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
