' Keeps the set of document categories: built-in ones, registered in a fixed order by
' BuiltinCategoriesClass's constructor, and custom ones, which InitCustomCategories adds by
' scanning the user folder and then the project folder recursively for images. Every category
' registers through Category's protected constructor, which adds it to ByKey; the first key wins
' and later duplicates are quietly left out. The startNewGroup flag, set at the start of each
' scanned directory, marks the first category actually registered from it. TransferIcon later
' copies a user category's icon file into the project folder when it is newer there or missing.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports elvobex.lib
Imports elvobex.lib.ErrorDisplayForm
Imports elvobex.lib.Categories.Category

Public Class CategoriesClass

    Public Class Category
        Public Shared ReadOnly BlankCategory As Category = NewBlank()

        Public IsBuiltin As Boolean
        Public Id As Short
        Public DisplayName As String
        Public Icon As IconStruct
        Public Key As String
        Public Origin As OriginEnum
        Public Suffix As String
        Public StartNewGroup As Boolean


        ''' <summary>
        ''' Each public constructor runs this one first. When Dictionary.Add throws, on a key
        ''' already present or on Nothing, the instance is still built but stays out of ByKey and
        ''' cannot take the owner's pending group flag.
        ''' </summary>
        Protected Sub New(ByVal categories As CategoriesClass, ByVal key As String)
            Dim reallyAdded As Boolean

            reallyAdded = True
            Me.Key = key
            Try
                categories.ByKey.Add(key, Me)
            Catch ex As Exception
                reallyAdded = False
            End Try

            If categories.startNewGroup Then
                If reallyAdded Then
                    Me.StartNewGroup = True
                    categories.startNewGroup = False
                End If
            End If

        End Sub

        Public Sub New(ByVal categories As CategoriesClass, ByVal key As String, ByVal img As Image, ByVal origin As OriginEnum, ByVal suffix As String)
            Call Me.New(categories, key)

            Icon = New IconStruct(img)
            Me.Origin = origin
            Me.Suffix = suffix
            DisplayName = key
        End Sub

        ''' <summary>
        ''' Unlike the custom constructor, this one also writes ById(id), which throws for an id
        ''' outside 0 to 19. It also appends to OrderedList, so that list follows construction
        ''' order. Key Red, for instance, loads resource Red.ico and caption string CatRed.
        ''' </summary>
        Public Sub New(ByVal categories As CategoriesClass, ByVal id As Short, ByVal key As String, Optional ByVal startNewGroup As Boolean = False)
            Call Me.New(categories, key)

            Me.Id = id
            IsBuiltin = True
            If startNewGroup Then Me.StartNewGroup = True

            categories.ById(id) = Me

            Icon = Images.MyLoadIconResource(key & ".ico", ctp)

            DisplayName = languages.Languages.GetString("Cat" & key)
            categories.OrderedList.Add(Me)
        End Sub

        ''' <summary>
        ''' Registers nowhere: the private constructor skips ByKey, ById and OrderedList.
        ''' </summary>
        Protected Shared Function NewBlank() As Category
            Dim blankCat As New Category(True)
            blankCat.Id = 0
            blankCat.DisplayName = languages.Languages.GetString("CatNone")
            blankCat.IsBuiltin = True

            Return blankCat
        End Function

        Private Sub New(ByVal isBuiltin As Boolean)
            Me.IsBuiltin = isBuiltin
        End Sub

        Protected Shared ctp As Type
        ''' <summary>
        ''' BlankCategory's initializer runs before this body sets ctp, so NewBlank must not use
        ''' ctp.
        ''' </summary>
        Shared Sub New()
            Dim anc As New CategoriesAnchor
            ctp = anc.GetType
        End Sub

    End Class

    Public Enum OriginEnum
        User
        Project
    End Enum

    Public Sub InitCustomCategories(ByVal userFolder As String, ByVal projectFolder As String)
        Me.UserFolder = userFolder
        Me.ProjectFolder = projectFolder

        AddDirectory(Me.UserFolder, OriginEnum.User)
        AddDirectory(Me.ProjectFolder, OriginEnum.Project)

        GC.Collect()
        GC.WaitForPendingFinalizers()

    End Sub

    ''' <summary>
    ''' ByKey holds built-in and custom categories. OrderedList and ById hold only built-ins, with
    ''' ById indexed by Id in 20 slots, 0 to 19.
    ''' </summary>
    Public ReadOnly ByKey As New Dictionary(Of String, Category)
    Public ReadOnly OrderedList As New List(Of Category)
    Public ById(19) As Category
    Public UserFolder As String
    Public ProjectFolder As String

    Protected Sub AddDirectory(ByVal path As String, ByVal origin As OriginEnum, Optional ByVal specialPrefix As String = Nothing)
        InternalAddDirectory(path, specialPrefix, "", origin)
    End Sub

    ''' <summary>
    ''' A missing folder adds nothing and leaves the group flag as it is. Files come before
    ''' subfolders, each sorted by name, and each subfolder recurses depth-first with its name
    ''' appended to relativePath, so the first category added from any folder starts a new group.
    ''' </summary>
    Protected Sub InternalAddDirectory(ByVal path As String, ByVal specialPrefix As String, ByVal relativePath As String, ByVal origin As OriginEnum)

        If Not (Directory.Exists(path)) Then Exit Sub

        startNewGroup = True

        Dim files = Directory.GetFiles(path)
        Dim directories = Directory.GetDirectories(path)
        Array.Sort(files)
        Array.Sort(directories)

        Dim nxt As Category
        nxt = Nothing

        Dim pth As String
        Dim key As String
        Dim suffix As String

        For Each pth In files
            Dim img As Image


            If pth Is Nothing Then Continue For
            img = Nothing

            ' .ico files are read at the 16 by 16 size. Any other file is tried as an image: one
            ' that fails to load is skipped, and one wider or taller than 16 pixels is shrunk by
            ' Util.GetSmallImage.
            If (pth.EndsWith(".ico", StringComparison.OrdinalIgnoreCase)) Then
                Try
                    img = New System.Drawing.Icon(New System.Drawing.Icon(pth), 16, 16).ToBitmap
                Catch ex As Exception
                    Continue For
                End Try
            Else

                Try
                    img = Image.FromFile(pth)
                Catch ex As Exception

                End Try
                If img Is Nothing Then Continue For
                If img.Width > 16 OrElse img.Height > 16 Then
                    img = Util.GetSmallImage(img)
                    If img Is Nothing Then Continue For
                End If
            End If

            ' The key is the path below the scanned root, without extension: Red.png in subfolder
            ' Colors gives key ConcatPaths("Colors", "Red") and suffix .png. TransferIcon rebuilds
            ' the file name as key & suffix under each root, so both must stay in this form.
            key = Util.ConcatPaths(relativePath, System.IO.Path.GetFileNameWithoutExtension(pth))
            suffix = System.IO.Path.GetExtension(pth)

            If specialPrefix IsNot Nothing Then
                key = specialPrefix & key
            End If
            nxt = Nothing
            nxt = New Category(Me, key, img, origin, suffix)

        Next

        Dim d As String
        Dim thisDirName As String
        For Each d In directories
            thisDirName = System.IO.Path.GetFileName(d)
            InternalAddDirectory(Util.ConcatPaths(path, thisDirName), specialPrefix, Util.ConcatPaths(relativePath, thisDirName), origin)
        Next
    End Sub

    Protected startNewGroup As Boolean

    ''' <summary>
    ''' Returns whichever of last-write and creation time is later. A copied file keeps its old
    ''' write time but gets a fresh creation time, so the copy counts as new.
    ''' </summary>
    Protected Function GetRelevantDate(ByVal fi As FileInfo) As DateTime
        Dim lwt = fi.LastWriteTimeUtc
        Dim ct = fi.CreationTimeUtc
        If lwt > ct Then Return lwt
        Return ct
    End Function

    ''' <summary>
    ''' Only user-folder custom categories are copied, and only with Options.AutoCopyIcons set. The
    ''' copy overwrites the project file when the user file is newer (user 10:00 against project
    ''' 9:00, say) or when the project has none. Util.CreateFolder first makes any subfolder that a
    ''' nested key needs. Any failure is swallowed and is shown only when NormDebug is True.
    ''' </summary>
    Public Sub TransferIcon(ByVal cat As Category)
        If cat Is Nothing Then Exit Sub
        If cat.IsBuiltin Then Exit Sub
        If cat.Origin = OriginEnum.Project Then Exit Sub
        If Not Options.AutoCopyIcons Then Exit Sub

        Try
            Dim filename As String
            filename = cat.Key & cat.Suffix
            Dim userPath As String
            Dim projectPath As String
            userPath = Util.ConcatPaths(UserFolder, filename)
            projectPath = Util.ConcatPaths(ProjectFolder, filename)

            Dim projectFi As New FileInfo(projectPath)
            Dim userFi As New FileInfo(userPath)

            If projectFi.Exists Then
                If GetRelevantDate(userFi) <= GetRelevantDate(projectFi) Then Exit Sub
            End If

            Util.CreateFolder(Path.GetDirectoryName(projectFi.FullName))
            userFi.CopyTo(projectFi.FullName, True)


        Catch ex As Exception
            If NormDebug Then DoDialog(Nothing, ex, Nothing, True, False, False)
        End Try
    End Sub
End Class

Public Class BuiltinCategoriesClass
    Inherits CategoriesClass

    Public Const CATEGORY_COUNT = 19

    Public Green As Category
    Public Red As Category
    Public Gray As Category
    Public Orange As Category
    Public Cyan As Category
    Public Magenta As Category
    Public Todo As Category
    Public Contacts As Category
    Public Organization As Category
    Public Person As Category
    Public File As Category
    Public OwnDocument As Category
    Public OtherDocument As Category
    Public Attachment As Category
    Public Correspondence As Category
    Public LegalInstrument As Category
    Public Archive As Category
    Public Confidential As Category
    Public Outdated As Category

    Public Sub New()

        Green = New Category(Me, 1, "Green")
        Red = New Category(Me, 2, "Red")
        Gray = New Category(Me, 3, "Gray")

        Orange = New Category(Me, 17, "Orange", True)
        Cyan = New Category(Me, 18, "Cyan")
        Magenta = New Category(Me, CATEGORY_COUNT, "Magenta")

        Todo = New Category(Me, 16, "Todo", True)
        Contacts = New Category(Me, 13, "Contacts", True)
        Organization = New Category(Me, 14, "Organization")
        Person = New Category(Me, 15, "Person")
        File = New Category(Me, 4, "File", True)
        OwnDocument = New Category(Me, 6, "OwnDocument")
        OtherDocument = New Category(Me, 7, "OtherDocument")
        Attachment = New Category(Me, 5, "Attachment")
        Correspondence = New Category(Me, 8, "Correspondence")
        LegalInstrument = New Category(Me, 9, "LegalInstrument")
        Archive = New Category(Me, 11, "Archive", True)
        Confidential = New Category(Me, 10, "Confidential")
        Outdated = New Category(Me, 12, "Outdated")
    End Sub
End Class
