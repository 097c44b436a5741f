' Stand-in for Outlook (the Outlook2000 type library). There is no mail program here. The mail
' store is a folder tree under the user's data folder (~/.local/share/Outlook): each top folder
' is a store, named by its StoreID, and an item is a .msg file, its EntryID being the file name.
' An item file is text: header lines "Subject: ...", "ConversationIndex: ..." and
' "Attachment: name base64", a blank line, then the body. No explorer or inspector window is
' open, so nothing is selected.
Namespace Outlook2000

    Public Enum OlDefaultFolders
        olFolderInbox = 6
        olFolderContacts = 10
    End Enum

    Public Enum OlItemType
        olMailItem = 0
        olContactItem = 2
        olNoteItem = 5
    End Enum

    Public Enum OlSaveAsType
        olMSG = 3
    End Enum

    Public Class Application
        Friend Shared ReadOnly Property Root As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Outlook")
            End Get
        End Property

        ''' <summary>
        ''' The Type argument is ignored and each call gives a new NameSpace; Outlook accepts only
        ''' "MAPI".
        ''' </summary>
        Public Function GetNamespace(ByVal Type As String) As [NameSpace]
            Return New [NameSpace]
        End Function

        ''' <summary>
        ''' Always gives a new explorer on the Inbox folder, whereas Outlook gives Nothing when no
        ''' explorer window is open.
        ''' </summary>
        Public Function ActiveExplorer() As Explorer
            Return New Explorer With {.CurrentFolder = GetNamespace("MAPI").GetDefaultFolder(OlDefaultFolders.olFolderInbox)}
        End Function

        Public Function ActiveInspector() As Inspector
            Return Nothing
        End Function

        ''' <summary>
        ''' InFolder is ignored and the template is read as an item file in the format above;
        ''' Outlook reads an .oft template and makes a new, unsaved item from it.
        ''' </summary>
        Public Function CreateItemFromTemplate(ByVal TemplatePath As String, Optional ByVal InFolder As Object = Nothing) As MailItem
            Return New MailItem(TemplatePath)
        End Function
    End Class

    Public Class [NameSpace]
        Public ReadOnly Property Folders As New Folders(Application.Root)

        Public Function GetDefaultFolder(ByVal FolderType As OlDefaultFolders) As MAPIFolder
            Dim folder As String = Path.Combine(Application.Root, "Personal Folders", FolderType.ToString().Substring(8))
            Directory.CreateDirectory(folder)
            Return New MAPIFolder(folder)
        End Function

        ''' <summary>Throws when no item of that EntryID is in the store (or in any store).</summary>
        Public Function GetItemFromID(ByVal EntryIDItem As String, Optional ByVal EntryIDStore As Object = Nothing) As Object
            Dim store As String = Path.Combine(Application.Root, If(CStr(EntryIDStore), ""))
            If Directory.Exists(store) Then
                For Each file As String In Directory.GetFiles(store, EntryIDItem & ".msg", SearchOption.AllDirectories)
                    Return New MailItem(file)
                Next
            End If
            Throw New ArgumentException("The item could not be found.")
        End Function

        ''' <summary>Lets the user pick a folder of the store; Nothing when cancelled.</summary>
        Public Function PickFolder() As MAPIFolder
            Using dialog As New System.Windows.Forms.FolderBrowserDialog With {.SelectedPath = Application.Root}
                If dialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return Nothing
                Return New MAPIFolder(dialog.SelectedPath)
            End Using
        End Function
    End Class

    Public Class MAPIFolder
        Private ReadOnly folder As String

        Friend Sub New(ByVal folder As String)
            Me.folder = folder
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Path.GetFileName(folder)
            End Get
        End Property

        ''' <summary>The name of the top folder that holds this one.</summary>
        Public ReadOnly Property StoreID As String
            Get
                Dim inner As String = folder.Substring(Math.Min(folder.Length, Application.Root.Length)).TrimStart("/"c, "\"c)
                Return inner.Split("/"c, "\"c)(0)
            End Get
        End Property

        ''' <summary>
        ''' Fixed at mail for every folder, the contacts folder too; in Outlook it follows the kind
        ''' of the folder.
        ''' </summary>
        Public ReadOnly Property DefaultItemType As OlItemType = OlItemType.olMailItem

        Public ReadOnly Property Folders As Folders
            Get
                Return New Folders(folder)
            End Get
        End Property

        Public ReadOnly Property Items As Items
            Get
                Return New Items(Directory.GetFiles(folder, "*.msg"))
            End Get
        End Property
    End Class

    ''' <summary>The subfolders of a folder, counted from 1.</summary>
    Public Class Folders
        Private ReadOnly list As New List(Of String)
        Private current As Integer

        Friend Sub New(ByVal folder As String)
            If Directory.Exists(folder) Then list.AddRange(Directory.GetDirectories(folder))
            list.Sort()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        ''' <summary>
        ''' Index must be a number here, since CInt throws on a name; Outlook also takes a folder
        ''' name.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As MAPIFolder
            Get
                Return New MAPIFolder(list(CInt(Index) - 1))
            End Get
        End Property

        Public Function GetFirst() As MAPIFolder
            current = 0
            Return GetNext()
        End Function

        Public Function GetNext() As MAPIFolder
            current += 1
            If current > list.Count Then Return Nothing
            Return Item(current)
        End Function
    End Class

    ''' <summary>The items of a folder, counted from 1.</summary>
    Public Class Items
        Private ReadOnly files() As String

        Friend Sub New(ByVal files() As String)
            Array.Sort(files)
            Me.files = files
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return files.Length
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                Return New MailItem(files(CInt(Index) - 1))
            End Get
        End Property
    End Class

    Public Class MailItem
        Private ReadOnly file As String
        Public Property Subject As String = ""
        Public Property ConversationIndex As String = ""
        Public Property Body As String = ""
        Public ReadOnly Property Attachments As New Attachments
        Public ReadOnly Property FormDescription As New FormDescription

        Friend Sub New(ByVal file As String)
            Me.file = file
            Dim lines() As String = IO.File.ReadAllLines(file)
            Dim i As Integer
            Do While i < lines.Length AndAlso lines(i) <> ""
                Dim value As String = lines(i).Substring(lines(i).IndexOf(":"c) + 1).Trim()
                If lines(i).StartsWith("Subject:") Then Subject = value
                If lines(i).StartsWith("ConversationIndex:") Then ConversationIndex = value
                If lines(i).StartsWith("Attachment:") Then
                    Dim gap As Integer = value.LastIndexOf(" "c)
                    Attachments.List.Add(New Attachment(Attachments, value.Substring(0, gap), Convert.FromBase64String(value.Substring(gap + 1))))
                End If
                i += 1
            Loop
            Body = String.Join(vbLf, lines, Math.Min(i + 1, lines.Length), Math.Max(0, lines.Length - i - 1))
        End Sub

        Public ReadOnly Property EntryID As String
            Get
                Return Path.GetFileNameWithoutExtension(file)
            End Get
        End Property

        ''' <summary>
        ''' Type is ignored: the item is always written in the text format above, whatever save type
        ''' is asked for.
        ''' </summary>
        Public Sub SaveAs(ByVal Path As String, Optional ByVal Type As Object = Nothing)
            Using w As New StreamWriter(Path)
                w.WriteLine("Subject: " & Subject)
                w.WriteLine("ConversationIndex: " & ConversationIndex)
                For Each a As Attachment In Attachments.List
                    w.WriteLine("Attachment: " & a.FileName & " " & Convert.ToBase64String(a.Data))
                Next
                w.WriteLine()
                w.Write(Body)
            End Using
        End Sub

        ''' <summary>Shows the item with the desktop's opener for its file.</summary>
        Public Sub Display(Optional ByVal Modal As Object = Nothing)
            Process.Start("xdg-open", """" & file & """")
        End Sub
    End Class

    ''' <summary>The attachments of an item, counted from 1.</summary>
    Public Class Attachments
        Friend ReadOnly List As New List(Of Attachment)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Object) As Attachment
            Return List(CInt(Index) - 1)
        End Function
    End Class

    Public Class Attachment
        Private ReadOnly owner As Attachments
        Public ReadOnly Property FileName As String
        Friend ReadOnly Data() As Byte

        Friend Sub New(ByVal owner As Attachments, ByVal fileName As String, ByVal data() As Byte)
            Me.owner = owner
            Me.FileName = fileName
            Me.Data = data
        End Sub

        Public Sub SaveAsFile(ByVal Path As String)
            File.WriteAllBytes(Path, Data)
        End Sub

        Public Sub Delete()
            owner.List.Remove(Me)
        End Sub
    End Class

    Public Class FormDescription
        Public ReadOnly Property Icon As String = ""
    End Class

    Public Class Explorer
        Public Property CurrentFolder As MAPIFolder
        Public ReadOnly Property Selection As New Selection
    End Class

    Public Class Selection
        Public ReadOnly Property Count As Integer

        Public Function Item(ByVal Index As Object) As Object
            Throw New ArgumentOutOfRangeException(NameOf(Index))
        End Function
    End Class

    Public Class Inspector
        Public ReadOnly Property Caption As String = ""
        Public ReadOnly Property CurrentItem As Object
    End Class

End Namespace
