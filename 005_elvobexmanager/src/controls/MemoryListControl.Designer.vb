Namespace controls

    Partial Class MemoryListControl

        'Control overrides dispose to clean up the component list.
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

        Friend WithEvents CommandPanel As System.Windows.Forms.Panel
        Friend WithEvents LinkButton As Infragistics.Win.Misc.UltraButton
        Friend WithEvents CopyButton As Infragistics.Win.Misc.UltraButton
        Friend WithEvents MoveButton As Infragistics.Win.Misc.UltraButton
        Friend WithEvents DeleteButton As Infragistics.Win.Misc.UltraButton
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MemoryListControl))
            Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Me.CommandPanel = New System.Windows.Forms.Panel
            Me.DeleteButton = New Infragistics.Win.Misc.UltraButton
            Me.MoveButton = New Infragistics.Win.Misc.UltraButton
            Me.CopyButton = New Infragistics.Win.Misc.UltraButton
            Me.LinkButton = New Infragistics.Win.Misc.UltraButton
            Me.CommandPanel.SuspendLayout()
            Me.SuspendLayout()
            '
            'CommandPanel
            '
            Me.CommandPanel.Controls.Add(Me.DeleteButton)
            Me.CommandPanel.Controls.Add(Me.MoveButton)
            Me.CommandPanel.Controls.Add(Me.CopyButton)
            Me.CommandPanel.Controls.Add(Me.LinkButton)
            Me.CommandPanel.Dock = System.Windows.Forms.DockStyle.Top
            Me.CommandPanel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.CommandPanel.Location = New System.Drawing.Point(0, 0)
            Me.CommandPanel.Name = "CommandPanel"
            Me.CommandPanel.Size = New System.Drawing.Size(552, 32)
            Me.CommandPanel.TabIndex = 43
            '
            'DeleteButton
            '
            Appearance1.Image = CType(resources.GetObject("Appearance1.Image"), Object)
            Me.DeleteButton.Appearance = Appearance1
            Me.DeleteButton.BackColor = System.Drawing.SystemColors.Control
            Me.DeleteButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton
            Me.DeleteButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.DeleteButton.Location = New System.Drawing.Point(352, 5)
            Me.DeleteButton.Name = "DeleteButton"
            Me.DeleteButton.Size = New System.Drawing.Size(104, 23)
            Me.DeleteButton.TabIndex = 3
            Me.DeleteButton.Text = "DELETE"
            '
            'MoveButton
            '
            Appearance2.Image = CType(resources.GetObject("Appearance2.Image"), Object)
            Me.MoveButton.Appearance = Appearance2
            Me.MoveButton.BackColor = System.Drawing.SystemColors.Control
            Me.MoveButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton
            Me.MoveButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.MoveButton.Location = New System.Drawing.Point(240, 5)
            Me.MoveButton.Name = "MoveButton"
            Me.MoveButton.Size = New System.Drawing.Size(96, 23)
            Me.MoveButton.TabIndex = 2
            Me.MoveButton.Text = "MOVE"
            '
            'CopyButton
            '
            Appearance3.Image = CType(resources.GetObject("Appearance3.Image"), Object)
            Me.CopyButton.Appearance = Appearance3
            Me.CopyButton.BackColor = System.Drawing.SystemColors.Control
            Me.CopyButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton
            Me.CopyButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.CopyButton.Location = New System.Drawing.Point(120, 5)
            Me.CopyButton.Name = "CopyButton"
            Me.CopyButton.Size = New System.Drawing.Size(112, 23)
            Me.CopyButton.TabIndex = 1
            Me.CopyButton.Text = "DUPLICATE"
            '
            'LinkButton
            '
            Appearance4.Image = CType(resources.GetObject("Appearance4.Image"), Object)
            Me.LinkButton.Appearance = Appearance4
            Me.LinkButton.BackColor = System.Drawing.SystemColors.Control
            Me.LinkButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton
            Me.LinkButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.LinkButton.Location = New System.Drawing.Point(8, 5)
            Me.LinkButton.Name = "LinkButton"
            Me.LinkButton.Size = New System.Drawing.Size(96, 23)
            Me.LinkButton.TabIndex = 0
            Me.LinkButton.Text = "LINK"
            '
            'MemoryListControl
            '
            Me.Controls.Add(Me.CommandPanel)
            Me.Name = "MemoryListControl"
            Me.Controls.SetChildIndex(Me.CommandPanel, 0)
            Me.CommandPanel.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
