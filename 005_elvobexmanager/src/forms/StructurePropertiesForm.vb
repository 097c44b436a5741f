Imports elvobex.lib
Imports elvobex.manager.db
Imports elvobex.manager.languages

Namespace forms
''' <summary>
''' The structure's properties: title and author (editable), structure ID and data version
''' (shown), and for a server structure its document folder and category, its title being the
''' structure's name on the server. Modal for the open structure
''' (File > Properties, DoDialog); non-modal beside the server structure browser, for the
''' structure selected there (PrepareNonModalDialog, DoNonModalDialog, SaveData).
''' </summary>
Friend Class StructurePropertiesForm
    Inherits Form

    ''' <summary>
    ''' Raised when SaveData has changed a property (the browser shows the new title).
    ''' </summary>
    Public Event DataChanged()

    Private myDB As DbMain
    Private TitleBox As New TextBox
    Private AuthorBox As New TextBox
    Private FolderBox As New TextBox
    Private IdBox As New TextBox
    Private VersionBox As New TextBox
    Private CategoryBox As New TextBox
    Private IsServer As Boolean
    Private WithEvents OKButton As New Button
    Private WithEvents CancelBtn As New Button

    Public Sub New()
        MyBase.New()
        Text = Languages.GetString("SqlOpenStructBtnStrProperties").Replace("&", "")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False : ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(400, 230)
        Dim y As Integer = 10
        For Each pair As Object() In New Object()() { _
                New Object() {Languages.GetString(134), TitleBox}, _
                New Object() {Languages.GetString("StructPropAuthor"), AuthorBox}, _
                New Object() {Languages.GetString("StructPropFolder"), FolderBox}, _
                New Object() {Languages.GetString("StructPropId"), IdBox}, _
                New Object() {Languages.GetString("StructPropVersion"), VersionBox}, _
                New Object() {Languages.GetString("SqlImportStructLblStrCat").TrimEnd(":"c), CategoryBox}}
            Dim l As New Label
            l.SetBounds(10, y + 3, 120, 20)
            l.Text = CStr(pair(0))
            Dim box As TextBox = CType(pair(1), TextBox)
            box.SetBounds(135, y, 255, 22)
            Controls.Add(l)
            Controls.Add(box)
            y += 30
        Next
        FolderBox.ReadOnly = True
        IdBox.ReadOnly = True
        VersionBox.ReadOnly = True
        OKButton.SetBounds(230, 195, 75, 25)
        OKButton.Text = Languages.GetString(119)
        CancelBtn.SetBounds(315, 195, 75, 25)
        CancelBtn.Text = Languages.GetString(120)
        AcceptButton = OKButton
        CancelButton = CancelBtn
        Controls.Add(OKButton)
        Controls.Add(CancelBtn)
    End Sub

    ''' <summary>
    ''' Shows the properties of db's structure; editable lets them be changed.
    ''' </summary>
    Protected Sub LoadData(ByVal db As DbMain, ByVal editable As Boolean)
        myDB = db
        With db.Properties
            TitleBox.Text = .Title
            AuthorBox.Text = .Author
            IdBox.Text = .ProjectID
            VersionBox.Text = .DbVersion
            IsServer = db.ActiveSqlServerConnection IsNot Nothing OrElse db.SqlServerConnection.ConnectionOpen
            If IsServer Then
                FolderBox.Text = .SqlServerProjectFolder
                TitleBox.Text = db.SqlServerConnection.GetActiveStructureName()
                CategoryBox.Text = db.SqlServerConnection.GetActiveStructureCategory()
                ' The data version on the server is the database's.
                VersionBox.Text = db.SqlServerConnection.getDBVersion()
            Else
                FolderBox.Text = IO.Path.GetDirectoryName(db.DBFile)
            End If
        End With
        TitleBox.ReadOnly = Not editable
        AuthorBox.ReadOnly = Not editable
        CategoryBox.ReadOnly = Not editable
        CategoryBox.Enabled = IsServer
        OKButton.Enabled = editable
    End Sub

    ''' <summary>
    ''' Writes the changed properties to the structure; raises DataChanged when one changed.
    ''' </summary>
    Public Sub SaveData()
        If myDB Is Nothing OrElse TitleBox.ReadOnly Then Return
        Dim changed As Boolean
        With myDB.Properties
            If Not IsServer AndAlso .Title <> TitleBox.Text Then .Title = TitleBox.Text : changed = True
            If .Author <> AuthorBox.Text Then .Author = AuthorBox.Text : changed = True
        End With
        If IsServer Then
            ' On the server the title is the structure's name in the Structures table, beside its
            ' category.
            Dim recs As SqlServerConnection.StructureRecords = myDB.SqlServerConnection.FetchStructures(True)
            If myDB.SqlServerConnection.GetActiveStructureName() <> TitleBox.Text Then changed = recs.setStructureName(TitleBox.Text) Or changed
            If myDB.SqlServerConnection.GetActiveStructureCategory() <> CategoryBox.Text Then changed = recs.setCategory(CategoryBox.Text) Or changed
            recs.Close()
        End If
        If changed Then RaiseEvent DataChanged()
    End Sub

    ''' <summary>
    ''' Lets go of the connection before its owner closes it.
    ''' </summary>
    Public Sub PrepareForDisconnect()
        Hide()
        myDB = Nothing
    End Sub

    ''' <summary>
    ''' The modal properties of the open structure.
    ''' </summary>
    Public Shared Sub DoDialog(ByVal owner As Form, ByVal db As DbMain, ByVal editable As Boolean)
        Using f As New StructurePropertiesForm
            f.LoadData(db, editable)
            If AppServices.ShowModalDialog(owner, f) = DialogResult.OK Then f.SaveData()
        End Using
    End Sub

    ''' <summary>
    ''' The form shown beside owner, filled later by DoNonModalDialog.
    ''' </summary>
    Public Shared Function PrepareNonModalDialog(ByVal owner As Form) As StructurePropertiesForm
        Dim f As New StructurePropertiesForm
        f.Owner = owner
        f.StartPosition = FormStartPosition.Manual
        Return f
    End Function

    ''' <summary>
    ''' Shows (non-modal) the properties of the structure db points to.
    ''' </summary>
    Public Sub DoNonModalDialog(ByVal db As DbMain, ByVal editable As Boolean)
        LoadData(db, editable)
        If Not Visible Then
            Top = Owner.Top
            Show()
        End If
    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        If Modal Then
            DialogResult = DialogResult.OK
        Else
            SaveData()
        End If
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelBtn.Click
        If Modal Then
            DialogResult = DialogResult.Cancel
        Else
            Hide()
        End If
    End Sub

    Private Sub StructurePropertiesForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Beside the browser the form is only hidden; the browser disposes of it.
        If Not Modal AndAlso e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub
End Class
End Namespace
