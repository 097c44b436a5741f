' Moves or copies file-system documents into an archive folder and resolves the companion folders
' that hold a document's connected files. HandleEvent must see the StartApp event first, because
' it sets mm and DocOps, and every other method reads them. The DocInfoManager overload of
' Transport picks a target name under the target base plus AutoFolderName. It asks the user about
' conflicts and copies through the document's provider browser, or through SaveInDocFolder when a
' save dialog decides the place. It then rebases the document and updates the history lists.
' FileStorageManager works in two phases: Transport only queues source-to-target file pairs, and
' CommitTransport later confirms with the user and copies them. Option Compare Text makes the =,
' <> and Like string tests in this file case-insensitive.
Option Compare Text

Imports elvobex.manager.controls
Imports elvobex.[lib]
Imports elvobex.manager.forms

Class AutoArchiv
    ''' <summary>
    ''' Stays Nothing until HandleEvent receives StartApp; methods called before that fail on mm or
    ''' DocOps.
    ''' </summary>
    Protected mm As MainManager
    Protected DocOps As DocOperations
    Protected myAutoFolderName As String
    Protected ReadOnly Property AutoFolderName As String
        Get
            ' Reads through DocOps, so it needs the StartApp event to have run.
            Return DocOps.AutoFolderName
        End Get
    End Property

    ''' <summary>
    ''' Only StartApp changes state; the other event types fall through with no effect.
    ''' </summary>
    Friend Sub HandleEvent(ByVal ev As elvobex.manager.controls.NfEvent)
        Select Case ev.Type
            Case elvobex.manager.controls.NfEvent.EventTypeEnum.StartApp
                mm = ev.MainManager
                DocOps = mm.DocOperations

            Case elvobex.manager.controls.NfEvent.EventTypeEnum.StartDB

            Case elvobex.manager.controls.NfEvent.EventTypeEnum.FinishDB

            Case elvobex.manager.controls.NfEvent.EventTypeEnum.FinishApp

        End Select
    End Sub
    'hier wird eine DocInfoManager DI1 (alle Infos aus der DB) in einen Docinfomanager in den
    'Linkfolder kopiert
    'das ganze dient nur zur Kopie und hat NUR WAS MIT BROWSERN ZU TUN
    Public Function SaveInDocFolder(ByVal di1 As DocInfoManager, ByVal di2 As DocInfoManager) As Boolean
        ' Static keeps one dialog object per AutoArchiv instance across calls; the properties
        ' below are set again on every call.
        Static au As New System.Windows.Forms.SaveFileDialog
        ' Resets LinkFolder to DocFolder when it is empty or does not start with DocFolder
        ' (case-insensitive prefix). With DocFolder "C:\Docs", "C:\Docs\Sub" is kept but
        ' "D:\Other" becomes "C:\Docs".
        If Options.LinkFolder = "" Then
            Options.LinkFolder = mm.DocOperations.DocFolder
        ElseIf Not LCase(Left(Options.LinkFolder, Len(mm.DocOperations.DocFolder))) = LCase(mm.DocOperations.DocFolder) Then
            Options.LinkFolder = mm.DocOperations.DocFolder
        End If

        Dim UseFilter As Boolean
        au.InitialDirectory = Options.LinkFolder
        au.FileName = Util.ConcatPaths(au.InitialDirectory, di1.DocName)
        au.Title = languages.Languages.GetString("DlgSaveInDocFolder")
        au.AddExtension = True
        ' The document's extension selects the filter. With no extension only resource 369 is
        ' offered. With ".pdf" a type-specific entry for "*.pdf" comes first, followed by resource
        ' 369, and ".pdf" is also the default extension.
        Dim Ext As String = IO.Path.GetExtension(au.FileName)
        If Util.IsBlank(Ext) Then
            au.Filter = languages.Languages.GetString(369)
        Else
            au.Filter = languages.Languages.GetString("GenericFileFilter", Ext.ToUpper.TrimStart("."c), Ext.ToLower) + "|*" + Ext + "|" + languages.Languages.GetString(369)
            UseFilter = True
        End If
        au.FilterIndex = 0
        au.DefaultExt = Ext

        Dim res As DialogResult
        ' Shows the dialog again until the chosen path gives di2 a non-empty GlobalDocPath.
        ' di2.DocPath is assigned before the result is checked.
        Do
            res = AppServices.ShowModalDialog(mm.Form, au)
            di2.DocPath = au.FileName

            ' Exit Function returns the Boolean default False, which the caller turns into a
            ' CancelException.
            If res <> DialogResult.OK Then Exit Function
            If Not String.IsNullOrEmpty(di2.GlobalDocPath) Then Exit Do
        Loop

        ' Remembers the chosen folder as the starting folder for the next call.
        Options.LinkFolder = IO.Path.GetDirectoryName(di2.DocPath)

        ' Removes an existing file at the chosen path so the copy below starts from an empty
        ' target.
        If IO.File.Exists(di2.DocPath) Then
            IO.File.Delete(di2.DocPath)
        End If
        ' The copy goes through the provider browser of the source document di1, not di2.
        di1.ProviderBrowser.CopyToFileSystem(di1, di2.DocPath, True, False, False)
        Return True

    End Function

    ''' <summary>
    ''' Two-phase file transport: Transport calls only record which files must be copied, and
    ''' CommitTransport performs the copies in one batch after asking the user.
    ''' </summary>
    Public Class FileStorageManager
        Implements db.IFileStorageManager

        Protected mySourceBasePath, myTargetBasePath As String
        Protected myIsMove As Boolean
        Protected pr As Project


        ''' <summary>
        ''' Keyed by the full source path, so each source file is queued once; a later Transport for
        ''' the same source keeps the first target.
        ''' </summary>
        Protected ToBeCopiedFiles As Dictionary(Of String, TargetFile) = New Dictionary(Of String, TargetFile)

        Public Sub New(ByVal pr As Project, ByVal sourceBasePath As String, ByVal targetBasePath As String, ByVal isMove As Boolean)
            Me.pr = pr
            mySourceBasePath = sourceBasePath
            myTargetBasePath = targetBasePath
            myIsMove = isMove
        End Sub

        ''' <summary>
        ''' Returns True when the queue is empty or the batch finished. Returns False when the user
        ''' cancels the first confirmation, cancels the overwrite question, or chooses Abort on an
        ''' I/O error.
        ''' </summary>
        Public Function CommitTransport(ByVal defaultOverWrite As Boolean) As Boolean Implements db.IFileStorageManager.CommitTransport
            If ToBeCopiedFiles Is Nothing OrElse ToBeCopiedFiles.Count = 0 Then Return True
            ' A Cancel here returns before any file is touched.
            If MessageBoxForm.DoDialog(pr.mm.Form, languages.Languages.GetString("CommitTansport_Meldung", ToBeCopiedFiles.Count), MessageBoxButtons.OKCancel, MessageBoxIcon.Information, languages.Languages.GetString("DuplBranch_CommitTransportTitle"), Options.RecallCommitTransport, DialogResult.OK, False) = DialogResult.Cancel Then Return False

            ' Counts from the Exists flags recorded at queue time, not from the disk as it is now.
            Dim AlreadyExistCount As Integer
            For Each File As TargetFile In ToBeCopiedFiles.Values
                If File.Exists Then
                    AlreadyExistCount += 1
                End If
            Next

            Dim Dr As DialogResult
            ' With no existing targets there is nothing to overwrite, so the Yes/No/Cancel
            ' question is skipped; defaultOverWrite is ByVal, so only the local copy changes.
            If AlreadyExistCount = 0 Then
                defaultOverWrite = True
            End If
            If defaultOverWrite Then
                Dr = DialogResult.Yes
            Else
                ' Yes overwrites everything, No skips targets that already existed, Cancel aborts.
                ' For example, with 10 queued and 3 existing, No copies 7 files.
                Dr = AppServices.MsgBox2(pr.mm.Form, languages.Languages.GetString("DuplBranch_CommitTransport", ToBeCopiedFiles.Count, AlreadyExistCount), MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel, languages.Languages.GetString("DuplBranch_CommitTransportTitle"))
            End If
            If Dr = DialogResult.Cancel Then Return False
            Dim overWriteAll As Boolean = Dr = DialogResult.Yes
            Dim NotFoundCount As Integer = 0
            Try
                For Each Item As KeyValuePair(Of String, TargetFile) In ToBeCopiedFiles
                    If Not overWriteAll Then
                        If Item.Value.Exists Then Continue For
                    End If
                    Dim ParentDir As String = IO.Path.GetDirectoryName(Item.Value.Path)
                    Dim DlgRes As DialogResult
                    ' DlgRes is reset to Ignore on each attempt, so a successful attempt ends the
                    ' loop. After an exception, Retry repeats the same file, Ignore moves on, and
                    ' Abort returns False.
                    Do
                        DlgRes = DialogResult.Ignore
                        Try
                            IO.Directory.CreateDirectory(ParentDir)
                            ' A missing source counts as fine if its target already exists; only
                            ' when both are missing is it counted as not found.
                            If IO.File.Exists(Item.Key) Then
                                IO.File.Copy(Item.Key, Item.Value.Path, True)
                            ElseIf IO.File.Exists(Item.Value.Path) Then
                                'ok
                            Else
                                NotFoundCount += 1
                            End If
                        Catch ex As Exception
                            DlgRes = AppServices.MsgBox2(pr.Gui, ex.Message, MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Critical, Nothing)
                            If DlgRes = DialogResult.Abort Then Return False
                        End Try
                    Loop Until DlgRes = DialogResult.Ignore
                Next
            Finally
                ' Runs in Finally, so the not-found summary appears even when Abort returns early
                ' or an exception escapes.
                If NotFoundCount > 0 Then
                    AppServices.MsgBox2(pr.Gui, languages.Languages.GetString("AlertTransportFileNotFound", NotFoundCount, ToBeCopiedFiles.Count), MsgBoxStyle.Exclamation, languages.Languages.GetString("AlertTransportFileNotFoundTitle"))
                End If
            End Try


            Return True

        End Function


        ''' <summary>
        ''' targetPath is always set to the unchanged relative source.Path, and every path that
        ''' returns gives True. Only non-virtual file-system records are queued, and nothing is
        ''' queued when both base paths are equal (ignoring case). Example: bases "C:\A" and "D:\B"
        ''' with path "x\y.doc" queue "C:\A\x\y.doc" to "D:\B\x\y.doc".
        ''' </summary>
        Public Function Transport(ByVal source As db.StructureRecord, ByRef targetPath As String) As Boolean Implements db.IFileStorageManager.Transport
            Try
                targetPath = source.Path
                If Not source.Provider = GlobalDeclarations.ProviderEnum.provFileSystem Then Return True
                If source.DocType = GlobalDeclarations.DocTypeEnum.docTypVirtual Then Return True
                ' Path.Combine returns source.Path unchanged when it is rooted, so absolute record
                ' paths give the same path on both sides.
                Dim oldPath As String = IO.Path.Combine(mySourceBasePath, source.Path)
                If mySourceBasePath.Equals(myTargetBasePath, StringComparison.InvariantCultureIgnoreCase) Then Return True
                Dim newTarget As TargetFile
                newTarget.Path = IO.Path.Combine(myTargetBasePath, source.Path)
                ' Snapshot of the target's existence, used later by CommitTransport to count and
                ' skip existing files.
                newTarget.Exists = IO.File.Exists(newTarget.Path)
                If Not ToBeCopiedFiles.ContainsKey(oldPath) Then
                    ToBeCopiedFiles.Add(oldPath, newTarget)
                End If
                Return True
            Catch ex As Exception
                Throw
            End Try


        End Function

    End Class
    ''' <summary>
    ''' Pairs a queued target path with whether that file existed when it was queued.
    ''' </summary>
    Public Structure TargetFile
        Public Path As String
        Public Exists As Boolean
    End Structure
    ''' <summary>
    ''' Returns True only when the document was rebased onto the target path. It returns False when
    ''' the document needed no change, was skipped (cancelOne = True), or is not a non-virtual
    ''' file-system document; in that last case the method falls through to End Function. It throws
    ''' CancelException to stop the whole operation and TransportFailureException for I/O failures.
    ''' </summary>
    Public Function Transport( _
                              ByVal di As DocInfoManager, ByVal targetBasePath As String, _
                                ByVal isMove As Boolean, ByVal changeHistory As Boolean, _
                                ByRef refreshInternalHistory As Boolean, _
                                ByRef refreshExternalHistory As Boolean, ByRef cancelOne As Boolean) As Boolean
        ' if the document is linked, it is automatically copied to Archive.
        ' Otherwise it is copied

        Dim oldDi As DocInfoManager = CType(di.CreateClone(False), DocInfoManager)
        ' newDi is the caller's object itself, so every change below is visible to the caller;
        ' oldDi is the pre-change snapshot used for the history update.
        Dim newDi As DocInfoManager = di

        Dim NewDiTest As New DocInfoManager(mm)
        Dim TargetPath As String = Util.ConcatPaths(targetBasePath, AutoFolderName)
        If newDi.ProviderID = GlobalDeclarations.ProviderEnum.provFileSystem AndAlso newDi.DocType <> GlobalDeclarations.DocTypeEnum.docTypVirtual Then
            ' Probe object: the same DocPath placed under the target base. saved is True when it
            ' reports a non-empty GlobalDocPath, and the later code then treats the document as
            ' already in place.
            NewDiTest.StaticBaseFolder = targetBasePath
            NewDiTest.ProviderID = GlobalDeclarations.ProviderEnum.provFileSystem
            NewDiTest.DocPath = newDi.DocPath

            Dim saved As Boolean = Not String.IsNullOrEmpty(NewDiTest.GlobalDocPath)
            Dim savedInDocFolder As Boolean
            Dim newPath As String = NewDiTest.DocPath
            ' The empty Then branch is the browser case: shortcuts, browser folder containers, or
            ' documents without a target (with the option on) take the normal copy path. All other
            ' unsaved documents go through the save dialog.
            If Not saved AndAlso newDi.ProviderID = GlobalDeclarations.ProviderEnum.provFileSystem Then
                ' check, of files should be saved in doc folder
                If Options.AutoFolderEnableForBrowsers AndAlso _
                    (newDi.TargetType = GlobalDeclarations.TargetTypeEnum.Shortcut OrElse _
                    (di.TargetType = GlobalDeclarations.TargetTypeEnum.Container AndAlso di.SourceProviderID = GlobalDeclarations.ProviderEnum.provBrowser AndAlso di.DocType = GlobalDeclarations.DocTypeEnum.docTypFolder) OrElse _
                    String.IsNullOrEmpty(newDi.Target)) Then
                Else
                    Dim successful As Boolean
                    Try
                        ' Any failure inside the dialog or copy becomes a
                        ' TransportFailureException; a user cancel (False) aborts the whole
                        ' transport, not only this document.
                        successful = SaveInDocFolder(newDi, NewDiTest)
                    Catch ex As Exception
                        Throw New TransportFailureException(ex)
                    End Try
                    If Not successful Then Throw New ex.CancelException
                    newPath = NewDiTest.DocPath
                    savedInDocFolder = True
                End If
            End If

            ' Unsaved documents are checked by DocName, saved ones by the file name of newPath.
            ' Only a non-compatible name reaches the warning below; everything else jumps to
            ' jolietIsOk.
            If Not saved AndAlso Not Util.CheckJolietCompatible(newDi.DocName) Then
                ' Filname is not Joliet compatible  -> problem with NTBackup
            ElseIf saved AndAlso Not Util.CheckJolietCompatible(IO.Path.GetFileName(newPath)) Then
                ' Filname is not Joliet compatible  -> problem with NTBackup
            Else
                ' do nothing, go on with processing
                GoTo jolietIsOk
            End If
            If MessageBoxForm.DoDialog(mm.Form, languages.Languages.GetString2("DlgTransferJolietWarning", False, False, Util.Abbreviate(newDi.DocName, 67)), MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, languages.Languages.GetString("DlgTransferJolietWarningTitle"), Options.RecallChangeStructureIdWarning, DialogResult.OK, False) = DialogResult.Cancel Then
                ' Cancel on the warning skips only this document.
                cancelOne = True
                Return False
            End If

jolietIsOk:
            ' A document already copied by SaveInDocFolder skips the copy logic and goes straight
            ' to rebasing with the path chosen in the dialog.
            If Not savedInDocFolder Then
                ' Already in place: the file or folder must still exist, the browser shortcut is
                ' removed on a move, and False tells the caller nothing was rebased.
                If saved Then
                    ' change document
                    If newDi.ProviderID = GlobalDeclarations.ProviderEnum.provFileSystem AndAlso Not IO.File.Exists(newDi.DocPath) AndAlso Not IO.Directory.Exists(newDi.DocPath) Then
                        Throw New TransportFailureException(New Exception("File does not exist"))
                    End If
                    If isMove AndAlso Not Util.IsBlank(newDi.LinkedToBy) AndAlso Not newDi.IsHistoryEntry Then
                        ' delete outdated shortcut of Browser when moving
                        Try
                            IO.File.Delete(newDi.LinkedToBy)
                        Catch ex As Exception
                            Throw New TransportFailureException(ex)
                        End Try

                    End If
                    Return False
                End If

                ' copy document
                If newDi.DocType = GlobalDeclarations.DocTypeEnum.docTypLink Then
                    ' the browser knows how to handle shortcuts
                    cancelOne = True
                    ' Links are skipped for this item; Exit Function returns False.
                    Exit Function
                End If

                Dim newFi As New IO.FileInfo(newDi.DocPath)
                ' Both dialogs are informational only; their result does not change the flow.
                If newDi.HasTarget Then
                    MessageBoxForm.DoDialog(mm.Form, languages.Languages.GetString2("DlgTransferTargetWarning", False, False), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, languages.Languages.GetString2("DlgTransferTargetWarningTitle", False, False), Options.RecallTransferTargetWarning, DialogResult.None, False)
                Else
                    MessageBoxForm.DoDialog(mm.Form, languages.Languages.GetString2("DlgTransferGeneralWarning", False, False), MessageBoxButtons.OK, MessageBoxIcon.Information, languages.Languages.GetString2("DlgTransferGeneralWarningTitle", False, False), Options.RecallTransferTargetInformation, DialogResult.None, False)
                End If

                Dim newFileName As String = newFi.Name
                ' The display name gives the target name unless it already ends with the file name
                ' (ignoring case). DisplayName "Offer" with file "a1.pdf" gives "Offer.pdf" after
                ' MakeStringFileSystemCompatible; "My a1.pdf" keeps "a1.pdf".
                If Not newDi.DisplayName.ToLower.EndsWith(newFileName.ToLower) Then
                    newFileName = Util.MakeStringFileSystemCompatible(newDi.DisplayName, False) + newFi.Extension
                End If

                newPath = Util.ConcatPaths(TargetPath, newFileName)
                ' A folder with the target name counts as a collision as well as a file.
                Dim duplNameExists As Boolean = IO.File.Exists(newPath) OrElse IO.Directory.Exists(newPath)
                ' duplname ist der name, falls Ziel schon existiert
                Dim files As Boolean, duplNameExists2 As Boolean, duplName2 As Boolean
                If duplNameExists Then
                    ' if file already exists, compare files
                    If Not (Options.RecallTransferCompare And Options.RecallTransferCompareValue = DialogResult.No) Then
                        files = True
                        ' Identical content lets the user reuse the existing file; duplName2 =
                        ' True then means nothing is copied.
                        If Util.CompareFiles(newPath, newFi.FullName) Then
                            ' Identical content lets the user reuse the existing file, and then
                            ' nothing is copied.
                            If MessageBoxForm.DoDialog(mm.Form, languages.Languages.GetString2("DlgTransferCompare", False, False), MessageBoxButtons.YesNo, MessageBoxIcon.Question, languages.Languages.GetString2("DlgTransferCompareTitle", False, False), Options.RecallTransferCompare, Options.RecallTransferCompareValue, False) = DialogResult.Yes Then
                                duplName2 = True
                            End If
                            ' Once the remembered answer is No, setting the recall flag makes the
                            ' check above skip future comparisons.
                            If Options.RecallTransferCompareValue = DialogResult.No Then
                                Options.RecallTransferCompare = True
                            End If
                        End If
                    End If
                    ' duplNamePath ist der Pfad zur Datei in duplname

                    Dim duplNamePath As String = Util.GetFreeFileName(newPath)
                    Dim duplNameName As String = IO.Path.GetFileName(duplNamePath)
                    ' The rename offer appears only when a comparison ran (files) and the user did
                    ' not choose reuse.
                    If files And Not duplName2 Then
                        If MessageBoxForm.DoDialog(mm.Form, languages.Languages.GetString2("DlgTransferAutoName", False, False, newFileName, duplNameName), MessageBoxButtons.YesNo, MessageBoxIcon.Question, languages.Languages.GetString2("DlgTransferAutoNameTitle", False, False), Options.RecallTransferAutoName, Options.RecallTransferAutoNameValue, False) = DialogResult.Yes Then
                            newPath = duplNamePath
                            newFileName = duplNameName
                            duplNameExists2 = True
                        End If
                    End If
                    Dim dr As DlgTransferTargetExists.ResultEnum
                    ' If neither reuse nor rename was accepted, the target-exists dialog decides.
                    ' SaveAs builds newPath from TargetPath and newFileName, AbortAll stops
                    ' everything, and any other result skips this document.
                    If Not duplName2 And Not duplNameExists2 Then
                        dr = DlgTransferTargetExists.DoDialog(mm.Form, TargetPath, di.HasTarget, newFileName)
                        Select Case dr
                            Case DlgTransferTargetExists.ResultEnum.SaveAs
                                newPath = Util.ConcatPaths(TargetPath, newFileName)
                                duplNameExists2 = True
                            Case DlgTransferTargetExists.ResultEnum.AbortAll
                                Throw New ex.CancelException
                            Case Else
                                cancelOne = True
                                Return False
                        End Select
                    End If
                End If

                ' Copy branch: the move flag sent to CopyToFileSystem is set only for a move that
                ' does not refer to a shortcut. Every failure, including the shortcut delete,
                ' reaches the caller as TransportFailureException.
                If Not duplName2 Then
                    Util.CreateFolder(TargetPath)
                    Try
                        newDi.ProviderBrowser.CopyToFileSystem(newDi, newPath, True, isMove And Not di.MoveRefersToShortcut, False)
                        If isMove AndAlso Not Util.IsBlank(newDi.LinkedToBy) AndAlso Not newDi.IsHistoryEntry Then
                            ' delete outdated shortcut of Browser when moving
                            Try
                                IO.File.Delete(newDi.LinkedToBy)
                            Catch ex As Exception
                                Throw New TransportFailureException(ex)
                            End Try
                        End If
                    Catch ex As Exception
                        Throw New TransportFailureException(ex)
                    End Try

                Else
                    ' decided to use old file, so delete the new one
                    If isMove AndAlso Not Util.UndoableDeleteFile(newDi.DocPath, True, True) Then
                        Throw New TransportFailureException(Nothing)
                    End If
                End If
            End If


            ' When no source is known and StoreFileSystemSource is on, the source is set to the
            ' current DocPath, which is still the pre-transport location.
            If newDi.SourceProviderID = GlobalDeclarations.ProviderEnum.provNone OrElse
                Util.IsBlank(newDi.SourcePath) Then

                ' Wenn StructProv nichts, dann FileSystem
                If Options.StoreFileSystemSource Then
                    newDi.SourcePath = newDi.DocPath
                    newDi.SourceProviderID = newDi.ProviderID

                End If

            End If
            ' ChangeBase runs before DocPath is assigned, so the new path is set against the
            ' target base folder.
            newDi.ChangeBase(False, NewDiTest.StaticBaseFolder, True)
            newDi.DocPath = newPath
            If changeHistory Then
                TransportChangeHistoryExternal(oldDi, newDi)
                ' External history is refreshed if either path is absolute, internal history if
                ' either is relative, so both may be set. The flags are only ever set to True, so
                ' the caller must initialise them.
                If oldDi.AbsolutePath Or newDi.AbsolutePath Then
                    refreshExternalHistory = True
                End If
                If Not oldDi.AbsolutePath Or Not newDi.AbsolutePath Then
                    refreshInternalHistory = True
                End If
            End If

            Return True
        End If


    End Function

    ''' <summary>
    ''' Does nothing for projects without their own GUI; otherwise replaces the old entry in the
    ''' recent documents with the new one in the memory list.
    ''' </summary>
    Public Sub TransportChangeHistoryInternal(ByVal di1 As DocInfoManager, ByVal di2 As DocInfoManager)
        If Not mm.Project.HasOwnGui Then Return
        DocOps.DocListManager.InternalDeleteFromRecentDocs(di1)
        DocOps.DocListManager.AddToMemoryList(di2, Nothing)
    End Sub

    Public Sub TransportChangeHistoryExternal(ByVal di1 As DocInfoManager, ByVal di2 As DocInfoManager)
        ' The heartbeat pauses while the old history shortcut is deleted; Finally resumes it even
        ' when Delete throws, and the exception still propagates.
        mm.Heartbeat.Stop()
        Try
            If di1.IsHistoryEntry AndAlso Not Util.IsBlank(di1.LinkedToBy) Then
                IO.File.Delete(di1.LinkedToBy)
            End If
        Finally
            mm.Heartbeat.Resume()
        End Try
        ' Only file-system documents are added to the shell's recent documents, by their new
        ' DocPath.
        If di2.ProviderID = GlobalDeclarations.ProviderEnum.provFileSystem Then
            WinAPI.SHAddToRecentDocs(di2.DocPath)
        End If
    End Sub

    ''' <summary>
    ''' Returns the companion folder for a path, or Nothing (the function default) when neither
    ''' branch applies. "C:\x\page.html" gives "C:\x\page_files", or "C:\x\page-Dateien" on a German
    ''' UI. With enableNfFolders, "C:\x\report.doc" gives "C:\x\report", and ".profile" (no base
    ''' name) gives "C:\x\.profile".
    ''' </summary>
    Public Function GetConnectedFolder(ByVal path As String, ByVal enableNfFolders As Boolean) As String
        Dim fi As New IO.FileInfo(path)
        Dim sub_ As String
        Dim dirname As Object = fi.DirectoryName
        Dim ext As String = fi.Extension
        If ext <> "" Then
            sub_ = fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length)
        Else
            sub_ = fi.Name
        End If

        If fi.Extension.ToLower.Equals(".htm") Or fi.Extension.ToLower.Equals(".html") Then
            ' special deal for internet links
            If Util.GetInstalledUiCultureName.StartsWith("DE", StringComparison.OrdinalIgnoreCase) Then
                Return dirname & "\" & sub_ & "-Dateien"
            Else
                Return dirname & "\" & sub_ & "_files"
            End If
        ElseIf enableNfFolders Then
            ' elvobex subfolder
            If sub_ = "" Then
                Return dirname & "\" & fi.Name
            Else
                Return dirname & "\" & sub_
            End If
        End If


    End Function

    ''' <summary>
    ''' Works only for file-system documents with a DocPath. It sets ConnectedFolder, builds
    ''' Children from the folder's entries, and takes a special display name from an Elvobex.ini
    ''' found in the folder.
    ''' </summary>
    Public Sub ResolveConnectedFiles(ByVal CurInfo As DocInfoManager, ByVal recurse As Boolean, _
     Optional ByVal forExplorer As Boolean = False, Optional ByVal folderAsNode As Boolean = False, Optional ByVal onlyRefreshList As Boolean = False, Optional ByVal enableNfConnectedFolders As Boolean = False)
        'forExplorer shows also containers
        'folderAsNode shows the search-folder of the doc as separate node, when CurInfo is expandable
        'onlyRefreshList only generates the list of children
        Try
            Dim di As DocInfoManager
            If CurInfo.ProviderID <> GlobalDeclarations.ProviderEnum.provFileSystem Then
                Exit Sub
            End If
            If CurInfo.DocPath = "" Then Exit Sub
            Util.CheckPoint(Nothing, "ResolveConnectedFiles_A")
            Dim Path As String = GetConnectedFolder(CurInfo.DocPath, enableNfConnectedFolders)

            ' With no connected-folder name, Explorer or folder-node mode falls back to the
            ' document itself when it is a directory.
            If Util.IsBlank(Path) Then
                If (forExplorer Or folderAsNode) AndAlso IO.Directory.Exists(CurInfo.DocPath) Then Path = CurInfo.DocPath
                If Util.IsBlank(Path) Then Exit Sub
            End If
            Util.CheckPoint("ResolveConnectedFiles_A", "ResolveConnectedFiles_B")
            Dim folder As New IO.DirectoryInfo(Path)
            Util.CheckPoint("ResolveConnectedFiles_B", "ResolveConnectedFiles_C")
            If Not folder.Exists Then Exit Sub
            Util.CheckPoint("ResolveConnectedFiles_C", "ResolveConnectedFiles_D")
            CurInfo.ConnectedFolder = folder.FullName
            Dim files As IO.FileSystemInfo()
            ' Explorer mode also lists subdirectories; otherwise only files become children.
            If forExplorer Then
                files = folder.GetFileSystemInfos
            Else
                files = folder.GetFiles
            End If
            Util.CheckPoint("ResolveConnectedFiles_D", "ResolveConnectedFiles_E")
            Dim cDi As New DocInfoList
            Util.CheckPoint("ResolveConnectedFiles_E", "ResolveConnectedFiles_F")
            For Each f As IO.FileSystemInfo In files
                ' Elvobex.ini (ignoring case) never becomes a child; it is read for display data
                ' unless onlyRefreshList is set.
                If String.Compare(f.Name, "Elvobex.ini", True) <> 0 Then
                    Util.CheckPoint("ResolveConnectedFiles_F", "ResolveConnectedFiles_G1")

                    di = New DocInfoManager(mm)
                    di.ProviderID = GlobalDeclarations.ProviderEnum.provFileSystem
                    ' Each child inherits the parent's AbsolutePath and base folder before its
                    ' DocPath is assigned.
                    di.AbsolutePath = CurInfo.AbsolutePath
                    di.StaticBaseFolder = CurInfo.StaticBaseFolder
                    di.DocPath = f.FullName
                    di.AddDate = f.LastWriteTime
                    di.DetectFileType()
                    cDi.Add(di)
                    Util.CheckPoint("ResolveConnectedFiles_G1", "ResolveConnectedFiles_F")
                    ' Links become list elements, all other entries structure elements.
                    If di.DocType = GlobalDeclarations.DocTypeEnum.docTypLink Then
                        di.SetListStructElem(doStructElem:=False, doListElem:=True)
                    Else
                        di.SetListStructElem(doStructElem:=True, doListElem:=False)
                    End If

                    If recurse Then
                        ' The recursive call leaves out onlyRefreshList, so nested folders always
                        ' read their ini files.
                        ResolveConnectedFiles(di, recurse, forExplorer, folderAsNode, enableNfConnectedFolders:=enableNfConnectedFolders)
                    End If
                    If folderAsNode Then
                        ' With folderAsNode, links are turned into virtual entries after their own
                        ' children have been resolved.
                        If di.DocType = GlobalDeclarations.DocTypeEnum.docTypLink Then
                            di.DocType = GlobalDeclarations.DocTypeEnum.docTypVirtual
                        End If
                    End If
                ElseIf Not onlyRefreshList Then
                    Util.CheckPoint("ResolveConnectedFiles_F", "ResolveConnectedFiles_G2")
                    ' it's the ini-file
                    Dim sub_ As String = Util.ReadFromIniFile(f.FullName, "Subject", "", "General")
                    Dim recipientList As String = Replace(Util.ReadFromIniFile(f.FullName, "RecipientList", "", "General"), ";", ",")
                    Dim senderName As String = Util.ReadFromIniFile(f.FullName, "SenderName", "", "General")
                    Dim senderEmailAddress As String = Util.ReadFromIniFile(f.FullName, "SenderEmailAddress", "", "General")
                    Dim displ As String = Util.ReadFromIniFile(f.FullName, "DisplayName", "", "General")
                    If displ <> "" Then
                        ' ini-file contains displayname
                        CurInfo.SpecialDisplayName = displ
                    ElseIf recipientList <> "" Then
                        CurInfo.SpecialDisplayName = sub_ & " [" & senderName & " " & languages.Languages.GetString("MailTo") & " " & recipientList & "]"
                    Else
                        CurInfo.SpecialDisplayName = sub_
                    End If
                    Util.CheckPoint("ResolveConnectedFiles_G2", "ResolveConnectedFiles_F")
                End If
            Next
            Util.CheckPoint("ResolveConnectedFiles_F", "ResolveConnectedFiles_H")
            ' An empty folder leaves any existing Children unchanged.
            If cDi.Count > 0 Then
                CurInfo.Children = cDi
            End If
            Util.CheckPoint("ResolveConnectedFiles_H", Nothing)
        Catch ex As Exception When NormDebug
            Throw
        End Try

    End Sub

End Class
