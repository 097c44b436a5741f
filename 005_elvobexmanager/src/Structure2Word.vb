' Exports a tree of structure nodes either as an HTML file or as a Word document. InitExport shows
' the export dialog and picks the target nodes. Export then builds one UTF-8 HTML string: styles
' from GetStyles, then for each top node GetBranchRootTitleAndText, followed by the recursive
' AppendNoteHtml or AppendNoteWord, which add attachments through GetAttachmentsAsHtml and clean
' note text through PrepareText. The finished HTML is written to disk, or Word automation turns it
' into a new .doc or pastes it into an existing document. The fields cur, itemsCur,
' startHeadingLevel and doc carry state between these calls, so Export must run before any
' WriteFile method.
Option Compare Text
Imports System.Text
Imports System.IO
Imports elvobex.manager.forms
Imports elvobex.manager.db
Imports elvobex.manager.apps
Imports elvobex.lib

Friend Class Structure2Word

    ''' <summary>
    ''' Main manager that supplies the database, the main form, the progress UI and the active tree
    ''' control.
    ''' </summary>
    Dim mm As MainManager
    Dim progUI As IProgressUI
    ''' <summary>
    ''' Cursor created once in the constructor. GetBranchRootTitleAndText leaves it on the branch
    ''' root, and Export reads that record's StructChildren from it.
    ''' </summary>
    Dim cur As Cursor
    ''' <summary>
    ''' Attachment cursor, created by Export only when attachments are exported. Otherwise it stays
    ''' Nothing and is never passed on.
    ''' </summary>
    Dim itemsCur As Cursor

    ''' <summary>
    ''' Late-bound Word document shared by the two Word writers, and cleared again by InitExport's
    ''' Finally.
    ''' </summary>
    Dim doc As Object

    ''' <summary>
    ''' Heading level chosen for the top nodes. AppendNoteHtml subtracts it from the current level
    ''' to get the indentation depth.
    ''' </summary>
    Dim startHeadingLevel As Integer

    Public Sub New(ByVal mainMngr As MainManager)
        Try
            mm = mainMngr
            progUI = mm.Form.ProgressUI
            cur = mm.db.CreateCursor(0, CursorType.DiscreteCursor)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs the whole export: dialog, optional Word warning, building the content, writing the file
    ''' and optionally opening it. Any exception goes to StructureOperations.HandleDBException
    ''' instead of reaching the caller.
    ''' </summary>
    Public Sub InitExport(ByVal exportSelectedNode As Boolean)
        Dim dlg As frmExport
        Try
            ' The first selected node's title, with spaces turned into underscores, is given to
            ' the dialog. For example, "Project Plan" becomes "Project_Plan".
            Dim title As String = mm.ActiveStructureControl.TreeView.SelectedNodes(0).Text.Replace(" "c, "_"c)
            dlg = New frmExport(mm.db.GetTitle, title, exportSelectedNode)
            AppServices.ShowModalDialog(mm.Form, dlg)
            If dlg.DialogResult = Windows.Forms.DialogResult.Cancel Then Exit Sub

            If dlg.ExportFormat = ExportFormatEnum.MSWord Then
                If Not Word2Structure.ShowImportExportWarning(mm.Form) Then Exit Sub
            End If

            ' this is to ensure that Word is completely unloaded, as the export to Word fails otherwise.
            GC.Collect()
            GC.WaitForPendingFinalizers()

            ' CurrentBranch exports only the selected nodes, each with its subtree. Otherwise
            ' every child of the database root node becomes a top node.
            Dim targetNodes As NodeIdList
            If dlg.ExportWhat = ExportWhatEnum.CurrentBranch Then
                targetNodes = mm.ActiveStructureControl.GetSelectedNodes
            Else
                targetNodes = mm.db.TreeModel.GetChildNodeIDs(mm.db.Properties.RootNode)
            End If
            ' Export returns Nothing on error or on cancel, so the check below skips writing in
            ' both cases.
            Dim content As String = Export(dlg.ExportFormat, targetNodes, dlg.OpenAfterExport, dlg.ExportAttachments, dlg.ExportStyle, dlg.HeadingLevel, dlg.ExportText)

            If Not String.IsNullOrEmpty(content) Then
                Select Case dlg.ExportFormat
                    Case ExportFormatEnum.HTML
                        WriteFileHTML(dlg.Path, content)
                    Case ExportFormatEnum.MSWord
                        If dlg.ExportTarget = ExportTargetEnum.NewDocument Then
                            WriteFileWordNew(dlg.Path, content, dlg.BookmarkName, dlg.ExportStyle)
                        Else
                            WriteFileWordExisting(dlg.Path, content, dlg.BookmarkName, _
                                                  dlg.SelectedBookmark, dlg.ExportPositionInWord)
                        End If
                End Select
            End If
            ' Opening depends only on a file existing at dlg.Path. A file already present there is
            ' opened even when nothing new was written.
            If IO.File.Exists(dlg.Path) Then
                If dlg.OpenAfterExport And dlg.ExportFormat = ExportFormatEnum.MSWord Then
                    OpenWord(dlg.Path)
                ElseIf dlg.OpenAfterExport And dlg.ExportFormat = ExportFormatEnum.HTML Then
                    OpenHTML(dlg.Path)
                End If
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        Finally
            dlg = Nothing
            If doc IsNot Nothing Then doc = Nothing
        End Try
    End Sub

    Private Sub OpenWord(ByVal filename As String)
        If WordExchange.IsWordInstalled Then FilterSupport.AutomaticOpen(mm.Form, filename)
    End Sub

    Private Sub OpenHTML(ByVal filename As String)
        FilterSupport.AutomaticOpen(mm.Form, filename)
    End Sub

    ''' <summary>
    ''' Writes the HTML to a temporary .doc file, opens it in Word, bookmarks the content and saves
    ''' it as a Word 97 document at filename. Failures are reported to the user rather than thrown.
    ''' </summary>
    Private Sub WriteFileWordNew(ByVal filename As String, ByVal content As String, ByVal bookMarkName As String, ByVal exportStyle As Boolean)
        Dim tempfile As String
        Dim nlptemplate As String

        ' GetTempFileName creates an empty file, and the HTML goes to a second file with ".doc"
        ' appended. The Finally block deletes both.
        Dim basetemp As String = IO.Path.GetTempFileName
        tempfile = basetemp & ".doc"
        WriteFileHTML(tempfile, content)

        Try
            ' Word opens the file given by its path, whatever its
            ' extension. The ".doc" suffix makes Word load the HTML written above.
            doc = CreateObject("Word.Application").Documents.Open(tempfile)
            ' The bookmark covers the content from one position after its start up to its end, so
            ' the exported block can be found by name later.
            doc.Bookmarks.Add(bookMarkName, doc.Range(doc.Content.Start + 1, doc.Content.End))
            ' Without the structure style, styles are copied from Word's Normal template over the
            ' ones that came from the HTML. Any failure in that copy is ignored.
            If exportStyle = False Then
                Try
                    nlptemplate = doc.Application.NormalTemplate.FullName
                    doc.CopyStylesFromTemplate(nlptemplate)
                Catch
                    ' vermutlich das Kopieren wegen Konflikt nicht möglich, egal, weiter!
                End Try
            End If
            doc.SaveAs(filename, FileFormat:=Word97.WdSaveFormat.wdFormatDocument)
            doc.Close()

        Catch ex As Exception
            Try
                ' GC.Collect and wait for pending finalizers does not help. Word probably not closed properly.
                ' This means, the access to the file "filename" is denied or file is corrupted.
                GC.Collect()
                GC.WaitForPendingFinalizers()
                ' The target file is deleted so no half-written document stays behind. If the
                ' delete fails, it is ignored and only the message is shown.
                My.Computer.FileSystem.DeleteFile(filename)
            Catch ex2 As Exception
                ' Mistake. Folder is write protected
                ' nothing to do
            End Try
            AppServices.MsgBox2(mm.Form, languages.Languages.GetString("WordStartError"), MsgBoxStyle.Exclamation)
        Finally
            doc = Nothing
            Try
                If File.Exists(tempfile) Then File.Delete(tempfile)
                If File.Exists(basetemp) Then File.Delete(basetemp)
            Catch
                ' Temp file still in use, nothing to do
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Builds the export in a separate temporary Word document, copies its whole content through
    ''' the clipboard, and pastes it into the existing document at filename at the chosen position.
    ''' It then saves and closes both documents.
    ''' </summary>
    Private Sub WriteFileWordExisting(ByVal filename As String, ByVal content As String, ByVal bookMarkName As String, _
                      ByVal selectedBookMark As String, ByVal position As ExportToWordPositionEnum)
        Dim MSword As Object
        Dim tempfile As String
        Dim anchor As Object
        Dim range As Object

        Try
            ' A fixed temporary file name is used, so each run overwrites the previous one. The
            ' Finally block deletes it.
            tempfile = FileIO.SpecialDirectories.Temp & "\" & "selnenixExp.doc"
            WriteFileHTML(tempfile, content)
            MSword = CreateObject("Word.Application").Documents.Open(tempfile)
            doc = CreateObject("Word.Application").Documents.Open(filename)

            ' If the requested bookmark name already exists in the target, a new name is built. It
            ' is "B", then the short date with dots turned into underscores, an underscore, the
            ' short time with colons turned into underscores, another underscore, and the original
            ' name.
            If doc.Bookmarks.Exists(bookMarkName) Then
                bookMarkName = "B" & System.DateTime.Now.ToShortDateString.Replace("."c, "_"c) & "_" & _
                System.DateTime.Now.ToShortTimeString.Replace(":"c, "_"c) & "_" & bookMarkName
            End If

            ' The bookmark is added in the temporary document. Pasting its content carries the
            ' bookmark into the target.
            MSword.Bookmarks.Add(bookMarkName, MSword.Range(MSword.Content.Start + 1, MSword.Content.End))

            MSword.SaveAs(FileFormat:=Word97.WdSaveFormat.wdFormatDocument)
            ' The copy overwrites whatever the user had on the clipboard. The clipboard is cleared
            ' after the target is saved.
            MSword.Content.Copy()
            MSword.Close()
            MSword = Nothing

            ' Every position except EndOfWord needs the bookmark the user picked as the anchor.
            If position <> ExportToWordPositionEnum.EndOfWord Then
                anchor = doc.Bookmarks.Item(selectedBookMark)
            End If
            range = doc.Range

            Select Case position
                Case ExportToWordPositionEnum.AfterBookmark
                    ' AfterBookmark collapses the range to the anchor's end, so the paste follows
                    ' the bookmarked text without replacing it.
                    range.Start = anchor.End
                    range.End = anchor.End
                    range.Paste()
                Case ExportToWordPositionEnum.BeforeBookmark
                    ' BeforeBookmark first inserts a line break in front of the bookmarked text.
                    ' It then pastes at the position just before the anchor's start.
                    anchor.Range.InsertBefore(vbCrLf)
                    range.Start = anchor.Start - 1
                    range.End = anchor.Start - 1
                    range.Paste()
                Case ExportToWordPositionEnum.ReplaceBookmark
                    ' ReplaceBookmark pastes over the bookmark's own range, replacing its text.
                    anchor.Range.Paste()
                Case ExportToWordPositionEnum.EndOfWord
                    ' EndOfWord collapses the range to the end of the document content and appends
                    ' there.
                    range.Start = doc.Content.End
                    range.End = doc.Content.End
                    range.Paste()
            End Select

            doc.Save()
            doc.Close()
            doc = Nothing
            Clipboard.Clear()
        Catch ex As Exception
            AppServices.MsgBox2(mm.Form, ex.ToString)
        Finally
            If MSword IsNot Nothing Then
                MSword.Close()
                MSword = Nothing
            End If
            If doc IsNot Nothing Then
                doc.Close()
                doc = Nothing
            End If
            If File.Exists(tempfile) Then File.Delete(tempfile)
        End Try
    End Sub

    ''' <summary>
    ''' Writes content to filename with StreamWriter's default UTF-8 encoding, which matches the
    ''' charset declared in Export's header, and replaces any existing file. Errors are shown in a
    ''' message box and not rethrown, so callers continue.
    ''' </summary>
    Private Sub WriteFileHTML(ByVal filename As String, ByVal content As String)
        Dim writer As StreamWriter

        Try
            writer = New StreamWriter(filename)
            writer.Write(content)
        Catch ex As Exception
            AppServices.MsgBox2(mm.Form, ex.ToString)
        Finally
            If writer IsNot Nothing Then
                writer.Close()
                writer.Dispose()
            End If
            writer = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the node through cur and returns its title as a heading, plus its text and
    ''' attachment list. The cursor is left on that record, and Export relies on this to read
    ''' StructChildren.
    ''' </summary>
    Private Function GetBranchRootTitleAndText(ByVal nodeId As Object, ByVal exportFormat As ExportFormatEnum, ByVal withAttachments As Boolean, ByVal exportText As Boolean, ByVal headingLevel As Integer) As String
        Dim title As String = ""
        Dim textAndAttachments As String = ""

        cur.FetchNodeWithItem(CStr(nodeId))
        cur.MoveFirst()
        cur.StructureRec.TryLock()
        title = CStr(cur.StructureRec.FieldValue("Title"))
        progUI.SetInfo("Exporting " & title & " ...")

        ' If heading level set from 1 to 6, use HTML heading style, else use "MsoHeading".
        If headingLevel >= 1 And headingLevel <= 6 Then
            ' For example, headingLevel 2 gives "<h2>Title</h2>". A level of 7 falls to the else
            ' branch and gives "<p class=MsoHeading7>Title</p>".
            title = String.Format("<h{0}>", headingLevel) & title & String.Format("</h{0}>", headingLevel)
        Else
            title = String.Format("<p class=MsoHeading{0}>", headingLevel) & title & "</p>"

        End If
        ' Add Text or Attachments.
        Select Case exportFormat
            Case ExportFormatEnum.HTML
                If exportText Then
                    If Not String.IsNullOrEmpty(CStr(cur.StructureRec.FieldValue("Text"))) Then
                        ' In HTML the note text sits in a blockquote indented 12pt, the same
                        ' margin passed for the attachment list below.
                        textAndAttachments = String.Format("<blockquote style=""margin-left: {0}pt;"">", 12)
                        textAndAttachments &= PrepareText(CStr(cur.StructureRec.FieldValue("Text")))
                        textAndAttachments &= "</blockquote>"
                    Else
                        textAndAttachments = ""
                    End If
                End If
                ' ListChildren greater than 0 means the node has attachments. They are appended
                ' after the text, or on their own when text is not exported.
                If withAttachments AndAlso cur.StructureRec.ListChildren > 0 Then textAndAttachments &= GetAttachmentsAsHtml(nodeId, itemsCur, False, exportText, 12)
            Case ExportFormatEnum.MSWord
                If exportText Then
                    Dim text As String = CStr(cur.StructureRec.FieldValue("Text"))
                    If Not String.IsNullOrEmpty(text) Then
                        ' If no html tag starting the text is found, put a P before.
                        If Not text.StartsWith("<P") Then text = "<P>" & text
                        textAndAttachments = PrepareText(text.Replace("<P", "<P class=MsoBodyText "))
                    Else
                        textAndAttachments = ""
                    End If
                End If
                If withAttachments AndAlso cur.StructureRec.ListChildren > 0 Then textAndAttachments &= GetAttachmentsAsHtml(nodeId, itemsCur, True, exportText, 12)
        End Select

        Return title & textAndAttachments
    End Function


    ''' <summary>
    ''' Returns the CSS for the export header: always the application's resources\htmlExport.css,
    ''' plus the structure's own CSS when exportStyle is set.
    ''' </summary>
    Private Function GetStyles(ByVal format As ExportFormatEnum, ByVal exportStyle As Boolean) As String
        Dim cssPath As String
        Dim appPath As String = AppServices.GetAppFolder()

        cssPath = appPath & "\resources\htmlExport.css"
        Using r As New IO.StreamReader(cssPath)
            ' A missing CSS file throws here. Export's handler shows the exception and returns
            ' Nothing.
            GetStyles = r.ReadToEnd
        End Using

        If exportStyle Then
            Select Case format
                Case ExportFormatEnum.HTML
                    ' For HTML, the structure CSS is appended unchanged.
                    GetStyles &= mm.db.Properties.CSS
                Case ExportFormatEnum.MSWord
                    ' Only the first rule block of the structure CSS is used, with background
                    ' declarations removed. Example: "body {color:red; background:white;}" gives
                    ' "{color:red; }". CSS without "{" adds no rule.
                    If (mm.db.Properties.CSS & "").IndexOf("{"c) >= 0 Then
                        Dim style As String = mm.db.Properties.CSS.Substring(mm.db.Properties.CSS.IndexOf("{"c))
                        ' If no "}" follows the first "{", IndexOf gives -1 and Remove(0) empties
                        ' the style, so both rules below get an empty body.
                        style = style.Remove(style.IndexOf("}"c) + 1)
                        style = System.Text.RegularExpressions.Regex.Replace(style, "backg[^;]+;", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                        ' The extracted declarations are applied to the MsoBodyText and MsoNormal
                        ' classes used by the Word output.
                        GetStyles &= ".MsoBodyText " & style & ControlChars.NewLine
                        GetStyles &= ".MsoNormal " & style & ControlChars.NewLine
                    End If
            End Select
        End If
    End Function

    ''' <summary>
    ''' Builds the complete HTML document for the given top node IDs and returns it. It returns
    ''' Nothing if an exception occurs or the user cancels. The openDoc argument is not read here.
    ''' </summary>
    Public Function Export(ByVal exportFormat As ExportFormatEnum, _
                           ByVal nodeIDs As System.Collections.IList, ByVal openDoc As Boolean, ByVal exportAttachments As Boolean, ByVal exportStructureStyle As Boolean, _
                           ByVal headingLevel As Integer, ByVal exportText As Boolean) As String

        ' The top level is kept so that AppendNoteHtml can turn deeper heading levels into
        ' indentation steps.
        startHeadingLevel = headingLevel

        Dim output As New System.Text.StringBuilder()
        ' The StringWriter writes into output. Disposing it at the end of Using leaves output
        ' readable for the Return.
        Dim cw As System.IO.StringWriter = New System.IO.StringWriter(output)

        ' Is attachment cursor needed?
        If exportAttachments Then
            itemsCur = mm.db.CreateCursor(0, CursorType.DiscreteCursor)
        End If

        Try
            AppServices.HourglassShow()

            progUI.SetTitle("Export Structure")
            progUI.BeginUI(True)
            ' The progress maximum is 30, and 25 of it is used before any node. Each top node adds
            ' 3 and each child fetch adds 1, and the recursive methods reset the bar to 0 once it
            ' passes the maximum.
            progUI.SetMaxProgress(30, True)
            progUI.SetInfo("Exporting default style...")
            progUI.SetProgress(5)
            progUI.UpdateProgress(15)


            Using cw
                ' Header with UTF-8 charset and the styles inside an HTML comment, followed by
                ' three empty paragraphs before the first node.
                cw.WriteLine("<html><head><meta http-equiv=""content-type"" content=""text/html; charset=UTF-8"">" + _
                             "<style> <!--" & GetStyles(exportFormat, exportStructureStyle) & "  --></style></head><body>" & _
                             "<p>&nbsp;</p><p>&nbsp;</p><p>&nbsp;</p>")
                progUI.UpdateProgress(10)

                For Each nodeId In nodeIDs
                    cw.WriteLine(GetBranchRootTitleAndText(nodeId, exportFormat, exportAttachments, exportText, headingLevel))
                    progUI.UpdateProgress(3)
                    ' cur is still positioned on the node fetched by GetBranchRootTitleAndText, so
                    ' this reads that node's number of structure children.
                    If cur.StructureRec.StructChildren > 0 Then
                        Select Case exportFormat
                            Case ExportFormatEnum.HTML
                                If exportAttachments Then
                                    ' Children start at the same headingLevel. AppendNoteHtml
                                    ' writes them one level deeper, for example <h3> under an <h2>
                                    ' root.
                                    AppendNoteHtml(cur, headingLevel, CInt(nodeId), cw, exportText, itemsCur, True)
                                Else
                                    AppendNoteHtml(cur, headingLevel, CInt(nodeId), cw, exportText)
                                End If
                            Case ExportFormatEnum.MSWord
                                If cur.StructureRec.StructChildren > 0 Then
                                    If exportAttachments Then
                                        AppendNoteWord(cur, headingLevel, CInt(nodeId), cw, exportText, itemsCur, True)
                                    Else
                                        AppendNoteWord(cur, headingLevel, CInt(nodeId), cw, exportText)
                                    End If
                                End If
                        End Select
                    End If
                    ' An empty paragraph separates consecutive top branches.
                    cw.WriteLine("<p>&nbsp;</p>")
                    If progUI.QueryCancel Then
                        ' Exit Function returns the function's default value, Nothing. The Finally
                        ' block still hides the hourglass and closes the progress UI.
                        Exit Function
                    End If
                Next
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            Return Nothing
        Finally
            AppServices.HourglassHide()
            progUI.EndUI()
        End Try

        Return output.ToString
    End Function

    ''' <summary>
    ''' Writes every child of id as an indented heading, followed by its optional text and
    ''' attachments, and recurses into the grandchildren. Each recursion gets a fresh cursor, so
    ''' fetching the grandchildren does not move the caller's cursor.
    ''' </summary>
    Private Sub AppendNoteHtml(ByVal cur As Cursor, ByVal headingLevel As Integer, ByVal id As Integer, _
                               ByRef writer As StringWriter, ByVal exportText As Boolean, _
                               Optional ByRef itemsCur As Cursor = Nothing, Optional ByVal exportAttachments As Boolean = False)

        If progUI.QueryCancel Then Exit Sub
        progUI.UpdateProgress(1)
        If progUI.GetCurrentProgress > progUI.GetMaxProgress Then
            progUI.SetProgress(0)
        End If

        Dim level As Integer 'for indentation
        cur.FetchChildren(id)
        ' level is 1 for the children of a top node. For example, with startHeadingLevel 2 they
        ' get <h3> with a 12pt margin, and their children get <h4> with 24pt.
        level = headingLevel - startHeadingLevel + 1

        cur.MoveFirst()
        While cur.HasRecord
            cur.StructureRec.TryLock()

            ' Write heading according to heading level and indentation level.
            If (headingLevel >= 0) And (headingLevel < 6) Then
                ' The heading tag is one above headingLevel. Levels 0 to 5 map to <h1> to <h6>, 6
                ' to 8 to MsoHeading7 to MsoHeading9, and anything higher stays at MsoHeading9.
                writer.Write(String.Format("<h{0} style=""margin-left: {1}pt;"">", headingLevel + 1, 12 * level))
                writer.WriteLine(cur.StructureRec.FieldValue("Title") & String.Format("</h{0}>", headingLevel + 1))
            ElseIf (headingLevel < 9) Then
                writer.Write(String.Format("<p class=MsoHeading{0} style=""margin-left: {1}pt;"">", headingLevel + 1, 12 * level))
                writer.WriteLine(cur.StructureRec.FieldValue("Title") & "</p>")
            Else
                writer.Write(String.Format("<p class=MsoHeading9 style=""margin-left: {0}pt;"">", 12 * level))
                writer.WriteLine(cur.StructureRec.FieldValue("Title") & "</p>")
            End If
            ' Write Text if option checked.
            If exportText Then
                If Not String.IsNullOrEmpty(CStr(cur.StructureRec.FieldValue("Text"))) Then
                    ' Text is indented one 12pt step further than its heading. At level 1 that is
                    ' 24pt.
                    writer.WriteLine(String.Format("<blockquote style=""margin-left: {0}pt;"">", 12 * level + 12))
                    writer.WriteLine(PrepareText(CStr(cur.StructureRec.fieldValue("Text"))))
                    writer.WriteLine("</blockquote>")
                End If
            End If
            ' The attachment list uses the same margin as the text, and itemsCur is shared across
            ' all levels.
            If exportAttachments AndAlso cur.StructureRec.ListChildren > 0 Then writer.WriteLine(GetAttachmentsAsHtml(cur.StructureRec.FieldValue("id"), itemsCur, False, exportText, 12 * level + 12))
            ' Recursive call in case there are children.
            If cur.StructureRec.StructChildren > 0 Then
                AppendNoteHtml(mm.db.CreateCursor(0, CursorType.DiscreteCursor), headingLevel + 1, CInt(cur.StructureRec.FieldValue("id")), writer, exportText, itemsCur, exportAttachments)
            End If

            cur.MoveNext()
        End While
        Return
    End Sub

    ''' <summary>
    ''' Word counterpart of AppendNoteHtml: same heading mapping and recursion, but no margins,
    ''' since Word applies its own heading styles. Paragraphs in the text get the MsoBodyText class.
    ''' </summary>
    Private Sub AppendNoteWord(ByVal cur As Cursor, ByVal headingLevel As Integer, ByVal id As Integer, _
                               ByRef writer As StringWriter, ByVal exportText As Boolean, _
                               Optional ByRef itemsCur As Cursor = Nothing, Optional ByVal exportAttachments As Boolean = False)

        If progUI.QueryCancel Then Exit Sub
        progUI.UpdateProgress(1)
        If progUI.GetCurrentProgress > progUI.GetMaxProgress Then
            progUI.SetProgress(0)
        End If

        cur.FetchChildren(id)
        ' A node that reports structure children but fetches none gives a beep and writes nothing.
        If cur.IsEmpty() Then
            Beep()
            Exit Sub
        End If
        cur.MoveFirst()
        While cur.HasRecord

            cur.StructureRec.TryLock()

            ' Write heading according to heading level.
            If (headingLevel >= 0) And (headingLevel < 6) Then
                writer.Write(String.Format("<h{0}>", headingLevel + 1))
                writer.WriteLine(cur.StructureRec.FieldValue("Title") & String.Format("</h{0}>", headingLevel + 1))
            ElseIf (headingLevel < 9) Then
                writer.Write(String.Format("<p class=MsoHeading{0}>", headingLevel + 1))
                writer.WriteLine(cur.StructureRec.FieldValue("Title") & "</p>")
            Else
                writer.Write("<p class=MsoHeading9 >")
                writer.WriteLine(cur.StructureRec.FieldValue("Title") & "</p>")
            End If
            If exportText Then
                Dim text As String = CStr(cur.StructureRec.FieldValue("Text"))
                If Not String.IsNullOrEmpty(text) Then
                    ' If no html tag starting the text is found, put a P before.
                    If Not text.StartsWith("<P") Then text = "<P>" & text
                    writer.WriteLine(PrepareText(text.Replace("<P", "<P class=MsoBodyText ")))
                End If
            End If
            ' With toWord set, GetAttachmentsAsHtml does not use the margin argument.
            If exportAttachments AndAlso cur.StructureRec.ListChildren > 0 Then writer.WriteLine(GetAttachmentsAsHtml(cur.StructureRec.FieldValue("id"), itemsCur, True, exportText, 12 * headingLevel + 12))

            ' Recursive call in case there are children.
            If cur.StructureRec.StructChildren > 0 Then
                AppendNoteWord(mm.db.CreateCursor(0, CursorType.DiscreteCursor), headingLevel + 1, CInt(cur.StructureRec.FieldValue("id")), writer, exportText, itemsCur, exportAttachments)
            End If

            cur.MoveNext()
        End While
        Return
    End Sub

    ''' <summary>
    ''' Returns an ordered list of the node's children fetched through itemsCursor, under a
    ''' localized heading. It is wrapped in an indented blockquote for HTML and written bare for
    ''' Word.
    ''' </summary>
    Private Function GetAttachmentsAsHtml(ByVal nodeId As Object, ByRef itemsCursor As Cursor, _
                                          ByVal toWord As Boolean, ByVal exportText As Boolean, _
                                          ByVal margin As Integer) As String
        Dim rec As StructureRecord
        If toWord Then
            GetAttachmentsAsHtml = "<P><B><U>" & _
            languages.Languages.GetString("export_AttachmentMark") & "</U></B></P>"
        Else
            GetAttachmentsAsHtml = String.Format("<Blockquote style=""margin-left: {0}pt;""><P><B><U>" & _
            languages.Languages.GetString("export_AttachmentMark") & "</U></B></P>", margin)
        End If
        GetAttachmentsAsHtml &= "<ol class=MsoBodyText>"

        ' The fetch replaces the shared cursor's previous content, so each call sees only this
        ' node's children.
        itemsCursor.FetchChildren(CInt(nodeId), False, 0.0, False, True)
        itemsCursor.MoveFirst()
        While itemsCursor.HasRecord
            rec = itemsCursor.StructureRec
            rec.TryLock()
            ' Items that are not structure nodes get a link to their Path. Structure nodes are
            ' listed by title and date only.
            If Not (rec.DocType = DocTypeEnum.ntStructure) Then
                GetAttachmentsAsHtml &=
                                "<li class=MsoBodyText><B><A href=""" & rec.Path & """>" & _
                                  rec.Title & "</A>" & " &nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp " & rec.RefDate & "</B></li>"
                If exportText Then
                    ' With exportText set, each item's note follows its list entry, after passing
                    ' through PrepareText.
                    GetAttachmentsAsHtml &= "<p class=MsoBodyText>" & PrepareText(rec.Note) & "</p>"
                End If
            Else
                GetAttachmentsAsHtml &=
                                "<li class=MsoBodyText><B>" & rec.Title & "&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp " & rec.RefDate & "</B></li>"
                If exportText Then
                    GetAttachmentsAsHtml &= "<p class=MsoBodyText>" & PrepareText(rec.Note) & "</p>"
                End If
            End If
            itemsCursor.MoveNext()
        End While
        ' After the loop, the last record reached is unlocked, read-only.
        itemsCursor.StructureRec.ReadOnlyUnlock()

        If toWord Then
            GetAttachmentsAsHtml &= "</ol>"
        Else
            GetAttachmentsAsHtml &= "</ol></Blockquote>"
        End If

        Return GetAttachmentsAsHtml
    End Function

    ''' <summary>
    ''' Turns headings inside note text into paragraphs with an hdnf class, so they do not compete
    ''' with the exported node headings. For example, "&lt;h2 id=x&gt;Sub&lt;/h2&gt;" becomes "&lt;p
    ''' class=hdnf2 id=x&gt;Sub&lt;/p&gt;".
    ''' </summary>
    Private Function PrepareText(ByVal str As String) As String
        Dim h As String
        Dim sHtml As String
        For n = 1 To 6
            h = String.Format("<h{0}", n)
            sHtml = String.Format("<p class=hdnf{0}", n)
            ' The patterns contain no regex special characters, so they match literally.
            ' IgnoreCase also catches "<H2".
            str = System.Text.RegularExpressions.Regex.Replace(str, h, sHtml, (System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Compiled Or System.Text.RegularExpressions.RegexOptions.Singleline))
            h = String.Format("</h{0}", n)
            sHtml = "</p"
            str = System.Text.RegularExpressions.Regex.Replace(str, h, sHtml, (System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Compiled Or System.Text.RegularExpressions.RegexOptions.Singleline))
        Next

        Return str
    End Function

End Class
