<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchEngineManagerForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.listViewResults = New System.Windows.Forms.ListView
        Me.columnHeaderName = New System.Windows.Forms.ColumnHeader
        Me.columnHeaderPath = New System.Windows.Forms.ColumnHeader
        Me.columnHeaderLastWrite = New System.Windows.Forms.ColumnHeader
        Me.columnHeaderIndexed = New System.Windows.Forms.ColumnHeader
        Me.columnHeaderIndexedDate = New System.Windows.Forms.ColumnHeader
        Me.LoadIndexButton = New System.Windows.Forms.Button
        Me.CreateIndexButton = New System.Windows.Forms.Button
        Me.UpdateIndexButton = New System.Windows.Forms.Button
        Me.ClenupIndexButton = New System.Windows.Forms.Button
        Me.CloseFormButton = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'listViewResults
        '
        Me.listViewResults.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.listViewResults.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.columnHeaderName, Me.columnHeaderPath, Me.columnHeaderLastWrite, Me.columnHeaderIndexed, Me.columnHeaderIndexedDate})
        Me.listViewResults.FullRowSelect = True
        Me.listViewResults.Location = New System.Drawing.Point(11, 126)
        Me.listViewResults.Name = "listViewResults"
        Me.listViewResults.Size = New System.Drawing.Size(761, 410)
        Me.listViewResults.TabIndex = 8
        Me.listViewResults.UseCompatibleStateImageBehavior = False
        Me.listViewResults.View = System.Windows.Forms.View.Details
        '
        'columnHeaderName
        '
        Me.columnHeaderName.Text = "Name"
        Me.columnHeaderName.Width = 150
        '
        'columnHeaderPath
        '
        Me.columnHeaderPath.Text = "Pfad"
        Me.columnHeaderPath.Width = 250
        '
        'columnHeaderLastWrite
        '
        Me.columnHeaderLastWrite.Text = "Zuletzt geändert"
        Me.columnHeaderLastWrite.Width = 140
        '
        'columnHeaderIndexed
        '
        Me.columnHeaderIndexed.Text = "Indiziert"
        Me.columnHeaderIndexed.Width = 70
        '
        'columnHeaderIndexedDate
        '
        Me.columnHeaderIndexedDate.Text = "Indiziert am"
        Me.columnHeaderIndexedDate.Width = 140
        '
        'LoadIndexButton
        '
        Me.LoadIndexButton.Location = New System.Drawing.Point(461, 21)
        Me.LoadIndexButton.Name = "LoadIndexButton"
        Me.LoadIndexButton.Size = New System.Drawing.Size(90, 24)
        Me.LoadIndexButton.TabIndex = 9
        Me.LoadIndexButton.Text = "Laden"
        Me.LoadIndexButton.UseVisualStyleBackColor = True
        Me.LoadIndexButton.Visible = False
        '
        'CreateIndexButton
        '
        Me.CreateIndexButton.Enabled = False
        Me.CreateIndexButton.Location = New System.Drawing.Point(11, 21)
        Me.CreateIndexButton.Name = "CreateIndexButton"
        Me.CreateIndexButton.Size = New System.Drawing.Size(90, 24)
        Me.CreateIndexButton.TabIndex = 10
        Me.CreateIndexButton.Text = "Erstellen"
        Me.CreateIndexButton.UseVisualStyleBackColor = True
        '
        'UpdateIndexButton
        '
        Me.UpdateIndexButton.Enabled = False
        Me.UpdateIndexButton.Location = New System.Drawing.Point(157, 21)
        Me.UpdateIndexButton.Name = "UpdateIndexButton"
        Me.UpdateIndexButton.Size = New System.Drawing.Size(90, 24)
        Me.UpdateIndexButton.TabIndex = 11
        Me.UpdateIndexButton.Text = "Updaten"
        Me.UpdateIndexButton.UseVisualStyleBackColor = True
        '
        'ClenupIndexButton
        '
        Me.ClenupIndexButton.Location = New System.Drawing.Point(253, 21)
        Me.ClenupIndexButton.Name = "ClenupIndexButton"
        Me.ClenupIndexButton.Size = New System.Drawing.Size(90, 24)
        Me.ClenupIndexButton.TabIndex = 12
        Me.ClenupIndexButton.Text = "Löschen"
        Me.ClenupIndexButton.UseVisualStyleBackColor = True
        '
        'CloseFormButton
        '
        Me.CloseFormButton.Location = New System.Drawing.Point(682, 21)
        Me.CloseFormButton.Name = "CloseFormButton"
        Me.CloseFormButton.Size = New System.Drawing.Size(90, 24)
        Me.CloseFormButton.TabIndex = 13
        Me.CloseFormButton.Text = "Schliessen"
        Me.CloseFormButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(8, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(331, 18)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Na!!! Weiße Bescheid, Schätzilein! Hrrr! :)))"
        '
        'SearchEngineManagerForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(784, 548)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CloseFormButton)
        Me.Controls.Add(Me.ClenupIndexButton)
        Me.Controls.Add(Me.UpdateIndexButton)
        Me.Controls.Add(Me.CreateIndexButton)
        Me.Controls.Add(Me.LoadIndexButton)
        Me.Controls.Add(Me.listViewResults)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SearchEngineManagerForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Suchindex-Verwaltung"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents listViewResults As System.Windows.Forms.ListView
    Private WithEvents columnHeaderName As System.Windows.Forms.ColumnHeader
    Private WithEvents columnHeaderPath As System.Windows.Forms.ColumnHeader
    Private WithEvents columnHeaderIndexed As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnHeaderLastWrite As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnHeaderIndexedDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents LoadIndexButton As System.Windows.Forms.Button
    Friend WithEvents CreateIndexButton As System.Windows.Forms.Button
    Friend WithEvents UpdateIndexButton As System.Windows.Forms.Button
    Friend WithEvents ClenupIndexButton As System.Windows.Forms.Button
    Friend WithEvents CloseFormButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
