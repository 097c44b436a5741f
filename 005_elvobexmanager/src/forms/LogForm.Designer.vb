Namespace forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents LogRTF As System.Windows.Forms.RichTextBox
    Friend WithEvents ReadWriteButton As Infragistics.Win.Misc.UltraButton
    Friend WithEvents SharedButton As Infragistics.Win.Misc.UltraButton

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LogForm))
        Me.LogRTF = New System.Windows.Forms.RichTextBox
        Me.ReadWriteButton = New Infragistics.Win.Misc.UltraButton
        Me.SharedButton = New Infragistics.Win.Misc.UltraButton
        Me.SuspendLayout()
        '
        'LogRTF
        '
        Me.LogRTF.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LogRTF.Location = New System.Drawing.Point(0, 53)
        Me.LogRTF.Name = "LogRTF"
        Me.LogRTF.Size = New System.Drawing.Size(864, 432)
        Me.LogRTF.TabIndex = 0
        Me.LogRTF.Text = "RichTextBox1"
        '
        'ReadWriteButton
        '
        Me.ReadWriteButton.BackColorInternal = System.Drawing.SystemColors.Control
        Me.ReadWriteButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReadWriteButton.Location = New System.Drawing.Point(8, 16)
        Me.ReadWriteButton.Name = "ReadWriteButton"
        Me.ReadWriteButton.Size = New System.Drawing.Size(128, 24)
        Me.ReadWriteButton.TabIndex = 2
        Me.ReadWriteButton.Text = "Read/Write"
        Me.ReadWriteButton.UseAppStyling = False
        Me.ReadWriteButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'SharedButton
        '
        Me.SharedButton.BackColorInternal = System.Drawing.SystemColors.Control
        Me.SharedButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SharedButton.Location = New System.Drawing.Point(144, 16)
        Me.SharedButton.Name = "SharedButton"
        Me.SharedButton.Size = New System.Drawing.Size(152, 24)
        Me.SharedButton.TabIndex = 3
        Me.SharedButton.Text = "Shared"
        Me.SharedButton.UseAppStyling = False
        Me.SharedButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'LogForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(864, 485)
        Me.Controls.Add(Me.SharedButton)
        Me.Controls.Add(Me.ReadWriteButton)
        Me.Controls.Add(Me.LogRTF)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "LogForm"
        Me.Text = "LogForm"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
