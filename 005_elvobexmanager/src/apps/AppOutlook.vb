' Connects the document manager to Outlook through its COM automation model. It recognises Outlook
' processes and .msg or outlook:/nfoutl: addresses, opens stored items by MAPI entry and store
' IDs, reads the user's current selection or open item, exports items as .msg files and splits
' attachments out of stored .msg files. Items are addressed through MapiDescriptor, which parses
' the colon-separated path strings kept on document records. When a stored item no longer
' resolves, Open falls back to a relink that walks a user-picked folder tree for a matching
' conversation index and writes the new path back to every instance of the document. Instance
' members that use mm rely on HandleEvent having first received an event carrying a MainManager,
' and Option Compare Text makes every = and <> string comparison here case-insensitive.
Option Compare Text

Imports elvobex.manager.GlobalDeclarations
Imports elvobex.lib

Namespace apps
    Partial Friend Class AppOutlook
        Implements IApplication, IBrowser, IEventHandler, IGlobalLocalConverter

        ''' <summary>
        ''' Cached from events by HandleEvent; Open and CopyToFileSystem pass it to MapiDescriptor
        ''' and use its form and document operations, so it stays Nothing until an event supplying a
        ''' MainManager has arrived.
        ''' </summary>
        Protected mm As MainManager

        Public Function GetGlobalFromLocal(ByVal di As DocInfoManagerBase) As String Implements IGlobalLocalConverter.GetGlobalFromLocal
            Return di.DocPath
        End Function

        Public Function GetLocalFromGlobal(ByVal di As DocInfoManagerBase) As String Implements IGlobalLocalConverter.GetLocalFromGlobal
            Return di.GlobalDocPath
        End Function

        Public Function CreateTarget(ByVal targetType As Integer) As String
        End Function

        Public Function GetTargetTypeName(ByVal targetType As GlobalDeclarations.TargetTypeEnum) As String Implements IApplication.GetTargetTypeName
        End Function

        Public Function GetTargetTypes() As Integer() Implements IApplication.GetTargetTypes
            ' An empty array with upper bound -1, so no target types are offered for this
            ' application.
            Return New Integer(-1) {}
        End Function

        Public Function IsTargetTypeCreatable(ByVal targetType As Integer) As Boolean
            Return False
        End Function

        Public Sub HandleEvent(ByVal ev As elvobex.manager.controls.NfEvent) Implements IEventHandler.HandleEvent
            ' Events without a MainManager leave the previously cached one in place.
            If Not (ev.MainManager Is Nothing) Then
                mm = ev.MainManager
            End If
        End Sub

        ''' <summary>
        ''' Records from the backward-compatible provider hold a MAPI global path and are opened by
        ''' ID, with an interactive relink when the ID no longer resolves; all other records go to
        ''' the generic file opener using DocPath.
        ''' </summary>
        Public Function Open(ByVal di As DocInfoManagerBase) As Boolean Implements IApplication.Open
            Dim OlfolderPath As String

            Dim progressUI As IProgressUI = di.GetProgressUI()

            ' backward compat
            If di.ProviderID = GlobalDeclarations.ProviderEnum.OutlookBackwardProvider Then
                ' A path that does not split into at least three colon-separated parts yields
                ' Nothing, and the open fails without any relink attempt.
                Dim desc As AppOutlook.MapiDescriptor = MapiDescriptor.FromGlobalFormat(mm, di.GlobalDocPath)
                If desc Is Nothing Then Return False

                ' item öffnen
                If Not OpenItemByID(desc.EntryID, desc.StoreID) Then

                    progressUI.SetTitle(languages.Languages.GetString("ActOutlookRelink"))

                    ' konnte nicht gefunden werden, also relinken!
                    Dim relinkResult As Boolean = AppOutlook.RelinkItem(mm, desc.ConvIndex, desc.EntryID, desc.StoreID, progressUI)
                    ' relink gescheitert => Fehlermeldung wurde schon intern 
                    ' angezeigt

                    If relinkResult Then

                        ' The clone captures the record before its path changes, so
                        ' DoChangeAllDocInstances can find the instances still holding the old
                        ' path and update them to the new one.
                        Dim oldDi As DocInfoManager = di.CreateClone(False)

                        ' RelinkItem wrote the found IDs back into desc through its ByRef
                        ' arguments; StoreID is a property, so VB copies the value back through
                        ' its setter after the call. The global format keeps only entry ID and
                        ' conversation index, e.g. ":E:C", so the store ID is not persisted.
                        OlfolderPath = desc.GetGlobalFormat()
                        If OlfolderPath <> "" Then
                            di.GlobalDocPath = OlfolderPath

                            mm.DocOperations.DoChangeAllDocInstances(oldDi, di)
                        End If

                        ' relinked => öffnen
                        Return AppOutlook.OpenItemByID(desc.EntryID, desc.StoreID)
                    End If
                    Return False
                End If
                ' The item was found and displayed with its stored IDs, so no relink is needed.
                Return True
            Else
                ' item öffnen
                Return FilterSupport.AutomaticOpen(mm.Form, di.DocPath)
            End If
        End Function

        Public Function IsAppSupported(ByVal processName As String) As Boolean Implements IApplication.IsAppSupported
            ' ToLower makes the check case-insensitive, because String.Equals compares ordinally;
            ' only the bare executable name matches, not a full path.
            Return processName.ToLower.Equals("outlook.exe")
        End Function

        <NonGuiThread()> Public Function IsDocSupported(ByVal URL As String) As Boolean Implements IApplication.IsDocSupported
            ' A URL qualifies by an outlook or nfoutl protocol or by a .msg suffix; either test
            ' alone is enough.
            If Not FilterSupport.HasProtocol(URL, New String() {"outlook", "nfoutl"}) AndAlso Not FilterSupport.HasSuffix(URL, New String() {"msg"}) Then
                Return False
            End If

            Return True
        End Function

        Public Function GetNativeObject(ByVal processObj As Object) As Object
        End Function

        ''' <summary>
        ''' Fills di from the first item the user is looking at (open inspector or explorer
        ''' selection) via OutlookNodeProvider. With nothing selected the function ends without a
        ''' Return, which gives False.
        ''' </summary>
        Public Function RetrieveDocFromApp(ByVal nativeObject As Object, ByVal di As elvobex.manager.DocInfoManager) As Boolean
            Dim selectedItems As ICollection = GetCurrentItem()
            Dim prov As New elvobex.manager.StructureOperation.OutlookNodeProvider(selectedItems)

            If selectedItems.Count <> 0 Then
                prov.GetNext()
                prov.ProvideDocInfo(di)
                Return True
            End If
        End Function

        Public Function IsBrowser() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Looks up a MAPI item by entry ID and, when bDisplay is set, shows it in Outlook; returns
        ''' Nothing when the ID cannot be resolved.
        ''' </summary>
        Public Shared Function GetItemByID(ByVal EntryID As String, ByRef StoreID As String, ByVal bDisplay As Boolean, Optional ByVal throwError As Boolean = False) As Object
            Dim App As New Outlook2000.Application
            Dim MAPI As Outlook2000.NameSpace = App.GetNamespace("mapi")
            Dim Item As Object
            ' Item by ID holen, ist aber nicht immer erfolgreich 
            ' weil Outlook um Speicher zu sparen Items nur on demand lädt
            Try
                ' The plain lookup without a store ID runs first; when it throws, Item stays
                ' Nothing and the store scan below takes over.
                Item = MAPI.GetItemFromID(EntryID)
            Catch ex As Exception
            End Try


            Try 'durchsuchen von allen Foldern
                Dim folders As Outlook2000.Folders
                If Item Is Nothing Then
                    ' Each top-level folder of the MAPI namespace belongs to one store, so passing
                    ' its StoreID retries the lookup store by store until one returns the item.
                    folders = MAPI.Folders
                    If folders.Count Then
                        Dim i As Integer
                        For i = 1 To folders.Count
                            Try
                                Item = MAPI.GetItemFromID(EntryID, folders(i).StoreID)
                            Catch ex As Exception
                            End Try
                            If Not (Item Is Nothing) Then Exit For
                        Next i
                    End If
                End If
                folders = Nothing
                Try
                    If Not (Item Is Nothing) Then
                        If bDisplay Then
                            ' Display opens the item in its own Outlook window; the object is
                            ' still returned so callers can test for Nothing.
                            Item.Display()
                            Return Item
                        Else
                            Return Item
                        End If
                    Else
                    End If
                Catch ex As Exception

                End Try
            Finally
                ' The return value has already been taken when Finally runs, so clearing Item here
                ' does not change what the caller gets; GC.Collect lets the dropped COM wrappers
                ' be collected promptly.
                App = Nothing
                MAPI = Nothing
                Item = Nothing
                GC.Collect()
            End Try
        End Function

        ''' <summary>
        ''' Lets the user pick the folder tree to search, then delegates the search to RelinkItem2.
        ''' Any outcome other than a found item, including a cancelled picker, ends with an
        ''' informational message, while an exception from PickFolder returns False without one.
        ''' </summary>
        Public Shared Function RelinkItem(ByVal mm As MainManager, ByVal convIndex As String, ByRef entryID As String, ByRef storeID As String, ByVal progressUI As IOutlookProgressUI) As Boolean
            Dim app As Outlook2000.Application = New Outlook2000.Application
            Dim rootFolder As Outlook2000.MAPIFolder
            Dim nmSpc As Object = app.GetNamespace("MAPI")

            ' The picker starts from the default Contacts folder; ActiveExplorer is dereferenced
            ' directly here, so an Outlook explorer window has to be open.
            app.ActiveExplorer.CurrentFolder = app.GetNamespace("MAPI").GetDefaultFolder(Outlook2000.OlDefaultFolders.olFolderContacts)

            Try
                rootFolder = nmSpc.PickFolder()
            Catch ex As Exception
                Return False
            End Try

            Dim bResult As Boolean

            ' PickFolder gives Nothing when the user cancels, which leaves bResult False.
            If Not (rootFolder Is Nothing) Then
                bResult = AppOutlook.RelinkItem2(convIndex, entryID, storeID, progressUI, rootFolder)
            End If

            If Not bResult Then
                AppServices.MsgBox2(mm.Form, languages.Languages.GetString("AlertOutlookRelinkNoFolder"), MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, languages.Languages.GetString("AppTitle"))
            End If

            Return bResult

        End Function

        ''' <summary>
        ''' Searches rootFolder and all its subfolders depth-first for an item whose
        ''' ConversationIndex equals convIndex, writing that item's entry ID and its folder's store
        ''' ID back through the ByRef arguments. Returns False at once when the current IDs still
        ''' resolve, and also on cancel, when the tree is exhausted, or when an exception ends the
        ''' walk.
        ''' </summary>
        Public Shared Function RelinkItem2(ByVal convIndex As String, ByRef entryID As String, ByRef storeID As String, ByVal progressUI As IOutlookProgressUI, ByVal rootFolder As Outlook2000.MAPIFolder) As Boolean
            Dim Store As Outlook2000.MAPIFolder
            Dim folderIdx As Integer
            Dim exitFlag As Boolean = False

            If Not GetItemByID(entryID, storeID, False, False) Is Nothing Then Return False

            progressUI.BeginUI(True)
            ' arFolders works as a stack of Folders collections indexed by folderIdx. Slot 0 is
            ' never used and slots 1 to 98 hold one collection per nesting level, so a tree nested
            ' deeper than 98 levels makes SetValue throw and the walk ends in the Catch below.
            Dim arFolders As Array = Array.CreateInstance(GetType(Outlook2000.Folders), 99)
            Dim nmSpc As Outlook2000.NameSpace

            Dim app As Outlook2000.Application = New Outlook2000.Application
            nmSpc = app.GetNamespace("mapi")
            Try
                folderIdx = 0
                ' Store is the folder being scanned. The item count of the whole tree sets the
                ' progress range, and each item visited then advances it by one.
                Store = rootFolder

                ' alle items er Note finden
                progressUI.SetMaxProgress(GetCountItemsForStore(Store), True)
                progressUI.SetInfo(Store.Name)
                progressUI.SetProgress(0)
                Dim o As [Object]
                Dim Items As Outlook2000.Items

                Dim returnValue As Boolean = True

                ' start loop
                Do While True
                    Items = Store.Items

                    Dim i As Integer

                    For i = 1 To Items.Count
                        o = Items(i)
                        ' Cancel is polled before each item, so the user can stop even inside a
                        ' large folder.
                        If (progressUI.QueryCancel()) Then
                            progressUI.EndUI()
                            Return False
                        End If

                        Try
                            progressUI.UpdateProgress(1)
                        Catch ex As Exception
                        End Try
                        ' Note folders are recognised by the name of their default item type, so
                        ' an exception reading their items is ignored silently by the filtered
                        ' Catch.
                        Try

                            ' Under Option Compare Text this match ignores case; the property is
                            ' read through Object because the folder may hold any item type.
                            If o.ConversationIndex = convIndex Then
                                entryID = o.EntryID
                                storeID = Store.StoreID
                                progressUI.EndUI()
                                Return True
                            End If
                        Catch ex As Exception When Store.DefaultItemType.ToString.Equals("olNoteItem")
                            ' Notes-ordner haben kein ConvIndex
                            ' deswegen auch nicht durchsuchen
                        Catch ex As Exception
                            MsgBox("No ConversationIndex is defined")
                            progressUI.EndUI()
                        End Try
                    Next i

                    Dim folders As Outlook2000.Folders
                    folders = Store.Folders
                    ' A folder with subfolders pushes its Folders collection and descends into the
                    ' first child; its own items were already scanned, so each folder's items come
                    ' before its subfolders.
                    If folders.Count Then
                        folderIdx = folderIdx + 1
                        arFolders.SetValue(folders, folderIdx)
                        Store = arFolders.GetValue(folderIdx).GetFirst()
                    Else
                        ' A leaf at level 0 means rootFolder had no subfolders, so the walk ends
                        ' with no match and the function returns False; the Finally still closes
                        ' the progress UI.
                        If folderIdx = 0 Then
                            Exit Function
                        End If
                        ' Backtracking takes the next sibling at the current level and, when a
                        ' level is exhausted, drops back one level and tries the next sibling
                        ' there. For a tree root > A > A1 and root > B, it visits root, A and A1,
                        ' finds no sibling of A1, pops to A's level and moves on to B; reaching
                        ' level 0 ends the walk.
                        Do While True
                            Store = arFolders.GetValue(folderIdx).GetNext()
                            If Not Store Is Nothing Then
                                Exit Do
                            End If
                            folderIdx = folderIdx - 1
                            If folderIdx = 0 Then
                                Exit Function
                            End If
                        Loop
                    End If
                Loop
            Catch ex As Exception
            Finally
                ' Runs on every exit from the Try, including Exit Function at the end of the walk.
                progressUI.EndUI()
            End Try
        End Function

        Public Shared Function OpenItemByID(ByVal entryID As String, ByVal storeID As String) As Boolean
            ' Passing -1 (ASFW_ANY) lets any process bring a window to the foreground, so the
            ' Outlook window opened by Display can come to the front.
            WinAPI.AllowSetForegroundWindow(-1)

            Return Not AppOutlook.GetItemByID(entryID, storeID, True, False) Is Nothing
        End Function

        ''' <summary>
        ''' Collects OutlookInfo records from the active explorer's selection: every selected item
        ''' when multi is set, otherwise only the first one, or none when nothing is selected. Each
        ''' entry takes its type name and store ID from the explorer's current folder, not from the
        ''' item itself.
        ''' </summary>
        Public Shared Function GetSelectedItems(ByVal multi As Boolean) As Collection
            Dim col As New Collection
            Dim currentItem As Object
            Dim ap As Outlook2000.Application = New Outlook2000.Application
            Dim active As Outlook2000.Explorer = ap.ActiveExplorer

            ' The enum value's name, e.g. "olContactItem", is what ItemToInfo switches on.
            Dim scType As String = active.CurrentFolder.DefaultItemType.ToString

            If multi Then
                Dim i As Integer
                Dim sel As Outlook2000.Selection = active.Selection

                For i = 1 To sel.Count
                    currentItem = sel.Item(i)

                    col.Add(ItemToInfo(currentItem, scType, active.CurrentFolder.StoreID))
                Next i
            Else
                If active.Selection.Count > 0 Then
                    currentItem = active.Selection.Item(1)

                    col.Add(ItemToInfo(currentItem, scType, active.CurrentFolder.StoreID))
                End If
            End If

            Return col
        End Function

        ''' <summary>
        ''' Contacts get "FullName,CompanyName" as title, e.g. "Full Name,Company"; every other type
        ''' uses Subject. The icon is loaded only when the form description points to an existing
        ''' file, so ItemsIcon may stay Nothing.
        ''' </summary>
        Private Shared Function ItemToInfo(ByVal item As Object, ByVal type As String, ByVal storeID As String) As OutlookInfo
            Dim folderObj As Outlook2000.FormDescription

            Dim info As New OutlookInfo
            info.Type = type

            Select Case type
                Case "olContactItem"
                    info.Title = item.FullName + "," + item.CompanyName
                Case Else
                    info.Title = item.Subject
            End Select
            folderObj = item.FormDescription
            ''jetzt noch das Symbol holen
            Dim a As String = folderObj.Icon

            If System.IO.File.Exists(a) Then
                info.ItemsIcon = System.Drawing.Image.FromFile(a)
            End If

            ' EntryID and ConversationIndex are what MapiDescriptor later uses to reopen or relink
            ' the item; the store ID comes from the caller.
            info.EntryID = item.EntryID
            info.ConvIndex = item.ConversationIndex
            info.StoreID = storeID
            info.DocType = AppOutlook.GetItemType(item)

            Return info
        End Function

        Private Function GetTitle(ByVal Item As Object) As String
        End Function

        ''' <summary>
        ''' Decides whether the user is working in an opened item window or in the folder view. When
        ''' the foreground window's title equals the active inspector's caption, the opened item is
        ''' returned; otherwise the first selected explorer item, or an empty collection.
        ''' </summary>
        Public Shared Function GetCurrentItem() As System.Collections.IEnumerable
            Dim mapi As New Outlook2000.Application
            Dim insp As Outlook2000.Inspector = Nothing

            Dim currentTitle As String = Util.GetWindowTitle(WinAPI.GetForegroundWindow)

            Try
                ' Any exception leaves insp Nothing, which sends the call down the
                ' explorer-selection path.
                insp = mapi.ActiveInspector()
            Catch ex As Exception
            End Try
            If insp Is Nothing OrElse _
                currentTitle <> mapi.ActiveInspector.Caption Then

                Return GetSelectedItems(False)
            Else
                Dim col As New Collection
                col.Add(GetOpenedItem())
                Return col
            End If
        End Function

        ''' <summary>
        ''' Counts the items in store and all its subfolders with the same stack-based depth-first
        ''' walk as RelinkItem2, for use as the progress maximum. Any runtime error jumps to
        ''' exit_function and returns the count gathered so far; a root with 10 items and two leaf
        ''' subfolders of 3 and 5 gives 18.
        ''' </summary>
        Private Shared Function GetCountItemsForStore(ByVal store As Outlook2000.MAPIFolder) As Integer
            On Error GoTo exit_function

            Dim currentStore As Outlook2000.MAPIFolder
            Dim arFolders As Array = Array.CreateInstance(GetType(Outlook2000.Folders), 99)
            Dim folderIdx As Integer
            GetCountItemsForStore = 0

            Dim app As Outlook2000.Application = New Outlook2000.Application
            Dim nmSpc As Outlook2000.NameSpace = app.GetNamespace("mapi")

            folderIdx = 0
            currentStore = store

            ' start loop
            Do While True
                Dim items As Outlook2000.Items

                items = currentStore.Items
                ' Assigning to the function name accumulates the result, which each Exit Function
                ' then returns.
                GetCountItemsForStore += items.Count

                Dim folders As Outlook2000.Folders
                folders = currentStore.Folders
                If folders.Count Then
                    folderIdx = folderIdx + 1
                    arFolders.SetValue(folders, folderIdx)
                    currentStore = arFolders.GetValue(folderIdx).GetFirst()
                Else
                    If folderIdx = 0 Then
                        Exit Function
                    End If
                    Do While True
                        currentStore = arFolders.GetValue(folderIdx).GetNext()
                        If Not currentStore Is Nothing Then
                            Exit Do
                        End If
                        folderIdx = folderIdx - 1
                        If folderIdx = 0 Then
                            Exit Function
                        End If
                    Loop
                End If

            Loop

exit_function:
            Exit Function

        End Function


        ''' <summary>
        ''' Record describing one Outlook item as read from the explorer or an inspector; Type holds
        ''' the folder's default item type name and DocType the value from GetItemType.
        ''' </summary>
        Public Class OutlookInfo
            Public DocType As elvobex.manager.GlobalDeclarations.DocTypeEnum

            Public Type As String
            Public Title As String

            Public EntryID As String
            Public StoreID As String
            Public ConvIndex As String

            Public ItemsIcon As System.Drawing.Bitmap
            Public ItemsDate As Date

            Public Guid As GuidString
        End Class

        ''' <summary>
        ''' Walks every record of the items table and, for each .msg file document, saves its
        ''' attachments as separate files beside the .msg and registers each under every node
        ''' sharing the record's GUID. It then strips the attachments and overwrites the .msg. A
        ''' user cancel stops the loop, an exception asks whether to abort, and the undo list is
        ''' reset at the end.
        ''' </summary>
        Public Sub ExtractEmailAttachments(ByVal mm As MainManager, ByVal db As elvobex.manager.db.DbMain)
            mm.ActiveStructureControl.UpdateDependentControls()

            Dim newFullPath As String
            Dim userCancel As Boolean
            Dim guid As GuidString

            Dim L As Outlook2000.Application = New Outlook2000.Application
            Dim Attach As Outlook2000.Attachment
            Dim path As String


            Dim progressUI As ProgressMonitor = mm.Form.ProgressUI
            Dim progressUI2 As IProgressUI = progressUI
            AppServices.MsgBox2(mm.Form, "Diese Methode speichert E-Mails als 'neue' Emails, was zu Problemen bei der Weiterverarbeitung führt. Es sollte noch eine verbesserte Version dieser Routine geschaffen werden.", MsgBoxStyle.Information, Nothing)
            progressUI2.SetTitle("Extract E-Mail Attachments")

            progressUI2.BeginUI(True)
            ' This transaction is handed to AddToAllNodes, which clears its new-nodes list and
            ' then works with transactions of its own.
            Dim trans As elvobex.manager.db.Transaction = db.PrepareTransaction(New UIActionInfo("Extract E-Mail Attachments", Nothing))

            Dim cursor As elvobex.manager.db.Cursor

            cursor = db.CreateCursor(0, GlobalDeclarations.CursorType.Standard)
            cursor.FetchItemsTable()

            Dim recordCount As Integer = cursor.RecordCount()

            Dim progress As Integer
            progressUI2.SetMaxProgress(recordCount, True)

            For Each item As elvobex.manager.db.StructureRecord In cursor

                progress += 1
                ' With recordCount 4 the values 1, 2 and 3 are sent and 4 is skipped, so the bar
                ' stays below full until EndUI closes it.
                If progress < recordCount Then
                    progressUI2.SetProgress(progress)
                End If

                If progressUI2.QueryCancel Then
                    userCancel = True
                    Exit For
                End If

                Try

                    ' The record is locked only long enough to read its document info and GUID,
                    ' then released before any file work.
                    item.TryLock(GlobalDeclarations.ReadWriteEnum.readWrite, True)
                    Dim docInfo As DocInfoManager
                    docInfo = New DocInfoManager(mm)

                    docInfo.ReadFromDb(item)
                    ' GUID auslesen, damit nach dem verändern des Eintrages Dateien / Container hinzugefügt / zugewiesen werden können
                    guid = item.GUID
                    item.ReadOnlyUnlock()

                    ' Only documents of the .msg file provider whose path ends in .msg, in any
                    ' case, are processed; all others are skipped.
                    If docInfo.ProviderID = ProviderEnum.MsgFileProvider Then
                        If docInfo.DocPath.ToLower.EndsWith(".msg") Then
                            Dim dInfo As System.IO.FileInfo = New System.IO.FileInfo(docInfo.DocPath)

                            path = dInfo.DirectoryName
                            ' CreateItemFromTemplate loads the file as an item; a file that fails
                            ' to load leaves myItem Nothing and the record is skipped.
                            Dim myItem As Outlook2000.MailItem = Nothing
                            Try

                                'item in outlook laden
                                myItem = L.CreateItemFromTemplate(docInfo.DocPath, System.Reflection.Missing.Value)
                            Catch ex As System.Exception
                            End Try
                            Dim newDoc As DocInfoManager

                            If Not myItem Is Nothing Then
                                progressUI2.SetInfo(myItem.Subject)
                                For attachmentIndex As Integer = 1 To myItem.Attachments.Count
                                    Attach = myItem.Attachments.Item(attachmentIndex)

                                    ' Each attachment is saved next to its .msg under its own file
                                    ' name. A name that is already taken gets a numbered suffix.
                                    newFullPath = GetFreeFilePath(path, System.IO.Path.GetFileName(Attach.FileName))

                                    'Attachbmenst extrahieren
                                    Attach.SaveAsFile(newFullPath)

                                    ' Each extracted file becomes a document of the same provider,
                                    ' dated by the file's last write time, with its file type
                                    ' detected from the new path.
                                    newDoc = New DocInfoManager(mm)
                                    newDoc.ProviderID = ProviderEnum.MsgFileProvider
                                    newDoc.DocPath = newFullPath
                                    newDoc.AddDate = (New System.IO.FileInfo(newFullPath)).LastWriteTime
                                    newDoc.DetectFileType()

                                    ' Every node sharing the message's GUID gets the attachment as
                                    ' a new child, so each place the .msg appears shows it.
                                    Me.AddToAllNodes(mm, trans, guid, newDoc)
                                Next attachmentIndex

                                'Attachbmenst entfernen
                                While myItem.Attachments.Count > 0
                                    ' Deleting index 1 each time works because the collection
                                    ' re-indexes after each delete, so the loop ends when Count
                                    ' reaches 0.
                                    myItem.Attachments.Item(1).Delete()
                                End While

                                'speichern überm original
                                myItem.SaveAs(docInfo.DocPath, Outlook2000.OlSaveAsType.olMSG)

                                ' Dropping the reference and collecting releases the COM item once
                                ' the file has been written.
                                myItem = Nothing
                                GC.Collect()
                            End If 'not nothing

                        End If 'msg?
                    End If 'msg provider?
                Catch ex As Exception
                    ' When the global NormDebug flag is set, the debugger stops here before the
                    ' user is asked.
                    If NormDebug Then
                        Debugger.Break()
                    End If

                    ' nichtmehr weitermachen, wenn der User das nicht will
                    If AppServices.MsgBox2(mm.Form, ex.Message + vbCrLf + vbCrLf + "Abort?", MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes Then
                        Exit For
                    End If
                End Try
            Next
            cursor.Close()
            progressUI2.EndUI()
            ' Clearing the undo list after the pass means none of these changes can be undone step
            ' by step afterwards.
            db.ResetUndoList()
        End Sub

        ''' <summary>
        ''' Returns the first path in folder that does not exist yet. If "report.pdf" is taken it
        ''' tries "report (2).pdf", then "report (3).pdf", and so on; the unnumbered name comes
        ''' first and numbering starts at 2.
        ''' </summary>
        Private Shared Function GetFreeFilePath(ByVal folder As String, ByVal fileName As String) As String
            Dim candidate As String = Util.ConcatPaths(folder, fileName)
            Dim counter As Integer = 1
            While System.IO.File.Exists(candidate)
                counter += 1
                candidate = Util.ConcatPaths(folder, System.IO.Path.GetFileNameWithoutExtension(fileName) & " (" & counter & ")" & System.IO.Path.GetExtension(fileName))
            End While
            Return candidate
        End Function

        ''' <summary>
        ''' For every node that shares itemGuid, attaches a new blank child node and stores di in
        ''' it. Each child is created and committed in its own transaction, fetched back by the GUID
        ''' that AttachBlankNode returns through newGuid, and saved with Update.
        ''' </summary>
        Public Sub AddToAllNodes(ByVal mm As MainManager, ByVal trans As db.Transaction, ByVal itemGuid As GuidString, ByVal di As DocInfoManager)
            Dim oldNodeID As Integer

            Dim cursor As db.Cursor = mm.db.CreateCursor(0, GlobalDeclarations.CursorType.Standard)
            cursor.FetchSharedNodes(itemGuid)
            Dim item As db.StructureRecord
            Dim newItem As db.StructureRecord
            For Each item In cursor
                item.TryLock(ReadWriteEnum.readWrite, True)

                ' liste löschen, um doppelte neue Nodes in der Liste zu vermeiden
                trans.NewNodesList.Clear()
                Dim newGuid As GuidString = Nothing
                trans = mm.db.PrepareTransaction("")
                mm.db.TreeModel.AttachBlankNode(trans, item.NodeID, False, Nothing, True, True, False, newGuid, Nothing, True, True)
                trans.Commit()
                ' After Clear and a single attach, index 0 holds the ID of the node just created.
                oldNodeID = trans.NewNodesList(0)
                ' A fresh transaction replaces the committed one, so the next iteration clears and
                ' fills an unused list.
                trans = mm.db.PrepareTransaction("")
                item.ReadOnlyUnlock()

                newItem = mm.db.TreeModel.FetchItem(newGuid, 0, GlobalDeclarations.CursorType.Standard)
                newItem.TryLock(ReadWriteEnum.readOnly, False)
                di.SaveToDB(newItem)
                newItem.Update(False, False)
                ' Each fetched item brings its own cursor, closed here after the update.
                newItem.Cursor.Close()
            Next
            cursor.Close()
        End Sub

        ''' <summary>
        ''' Saves the document's Outlook item as a .msg file and returns the path written, or
        ''' Nothing when the path or item cannot be resolved. Without a file name in targetPath the
        ''' name comes from CopyToName, so folder "out" and name "Offer" give "out\Offer.msg".
        ''' </summary>
        Public Function CopyToFileSystem(ByVal di As elvobex.manager.DocInfoManagerBase, ByVal targetPath As String, ByVal pathIncludesFileName As Boolean, ByVal move As Boolean, ByRef alreadyExists As Boolean) As String Implements IBrowser.CopyToFileSystem
            If Not pathIncludesFileName Then
                ' Concatenating with "" turns a Nothing CopyToName into an empty string, in which
                ' case Combine leaves targetPath unchanged.
                targetPath = System.IO.Path.Combine(targetPath, System.IO.Path.GetFileName(di.CopyToName & ""))
            End If
            If targetPath Is Nothing Then Return Nothing

            If Not targetPath.EndsWith(".msg", StringComparison.OrdinalIgnoreCase) Then
                targetPath += ".msg"
            End If

            Dim desc As AppOutlook.MapiDescriptor = MapiDescriptor.FromGlobalFormat(mm, di.GlobalDocPath)
            If desc Is Nothing Then
                Return Nothing
            End If
            ' The store ID parsed from a global path is Nothing, so the lookup relies on the plain
            ' ID lookup or the per-store scan.
            Dim objItem As Object = GetItemByID(desc.EntryID, desc.StoreID, False, True)
            If objItem Is Nothing Then
                Return Nothing
            End If

            objItem.SaveAs(targetPath, Outlook2000.OlSaveAsType.olMSG)
            objItem = Nothing
            GC.Collect()

            Return targetPath
        End Function

        ''' <summary>
        ''' Locating an item means showing it in Outlook, so this is the same as Open, including the
        ''' relink fallback.
        ''' </summary>
        Public Function LocateInBrowser(ByVal di As elvobex.manager.DocInfoManagerBase) As Boolean Implements IBrowser.LocateInBrowser
            Return Open(di)
        End Function

        Public Function GetDocName(ByVal di As DocInfoManagerBase) As String Implements IBrowser.GetDocName
            Return di.SpecialDisplayName
        End Function

        Public Function DeleteDocument(ByVal di As DocInfoManagerBase) As Boolean Implements IBrowser.DeleteDocument
        End Function

        ''' <summary>
        ''' No default action or icon source is provided for Outlook items.
        ''' </summary>
        Public ReadOnly Property DefaultAction(ByVal di As DocInfoManagerBase) As DocSource Implements IBrowser.DefaultAction
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property IconSource(ByVal di As DocInfoManagerBase) As DocSource Implements IBrowser.IconSource
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property IsRemote() As Boolean Implements IBrowser.IsRemote
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Holds the MAPI identity of one item and converts between path strings and its fields.
        ''' The local format is "StoreID:EntryID:ConvIndex", while the global format drops the store
        ''' as ":EntryID:ConvIndex". Instances are made only through the two factory methods, which
        ''' return Nothing when parsing fails.
        ''' </summary>
        Public Class MapiDescriptor
            Public EntryID As String
            Public ConvIndex As String

            ''' <summary>
            ''' Set to -1 whenever a store ID is assigned and to 0 when parsing fails.
            ''' </summary>
            Protected myStoreIndex As Integer = -1
            Protected myStoreID As String

            Public Property StoreID() As String
                Get
                    Return myStoreID
                End Get
                Set(ByVal Value As String)
                    myStoreIndex = -1
                    myStoreID = Value
                End Set
            End Property
            Protected mm As MainManager

            Public Shared Function FromGlobalFormat(ByVal mm As MainManager, ByVal pathString As String) As MapiDescriptor
                Dim ret As MapiDescriptor = New MapiDescriptor(mm)

                If ret.ParseGlobalFormat(pathString) Then
                    Return ret
                Else
                    Return Nothing
                End If
            End Function

            Public Shared Function FromLocalFormat(ByVal mm As MainManager, ByVal pathString As String) As MapiDescriptor
                Dim ret As MapiDescriptor = New MapiDescriptor(mm)

                If ret.ParseLocalFormat(pathString) Then
                    Return ret
                Else
                    Return Nothing
                End If
            End Function

            Protected Sub New(ByVal mm As MainManager)
                Me.mm = mm
            End Sub

            Protected Function ParseLocalFormat(ByVal pathString As String) As Boolean
                Try
                    ' Split keeps empty parts, so "S:E:C" gives three elements; fewer than three
                    ' makes an index throw and parsing fails, while extra parts are ignored.
                    Dim elem As String() = Split(pathString, ":")
                    myStoreID = elem(0)
                    EntryID = elem(1)
                    ConvIndex = elem(2)
                    myStoreIndex = -1
                Catch ex As Exception
                    GoTo errorReturn
                End Try

                Return True

errorReturn:
                ' On failure every field is cleared so no half-parsed values remain.
                myStoreID = ""
                myStoreIndex = 0
                EntryID = ""
                ConvIndex = ""

                Return False
            End Function

            Public Function GetGlobalFormat() As String
                ' For EntryID "E" and ConvIndex "C" this gives ":E:C", which ParseGlobalFormat
                ' reads back by skipping the part before the first colon.
                Return ":" & EntryID & ":" & ConvIndex
            End Function

            Protected Function ParseGlobalFormat(ByVal pathString As String) As Boolean
                Try
                    Dim elem As String() = Split(pathString, ":")
                    ' The part before the first colon is read but not checked.
                    Dim empty As String = elem(0)
                    EntryID = elem(1)
                    ConvIndex = elem(2)
                Catch ex As Exception
                    GoTo errorReturn
                End Try

                ' Global paths carry no store, so StoreID becomes Nothing and GetItemByID has to
                ' find the store by scanning.
                myStoreID = Nothing
                Return True

errorReturn:
                myStoreID = ""
                myStoreIndex = 0
                EntryID = ""
                ConvIndex = ""

                Return False
            End Function
        End Class
    End Class
End Namespace
