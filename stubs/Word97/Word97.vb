' Stand-in for Word (the Word97 type library, and CreateObject("Word.Application")). There is no
' word processor here. A document is a plain text file of paragraphs, one a line: its outline
' level (1 to 9 for a heading, 10 for body text), a tab and its text; a line "bookmark", tab,
' name, tab, start, tab, end keeps a bookmark. A file in another form is read as HTML (as the
' export writes it, h1 to h6 and MsoHeadingN paragraphs being headings) or as lines of text.
' In memory the text holds each paragraph followed by a vbCr, as Word's ranges count it.
Namespace Word97

    Public Enum WdBuiltinStyle
        wdStyleNormal = -1
        wdStyleBodyText = -67
    End Enum

    Public Enum WdColorIndex
        wdAuto = 0
        wdBlack = 1
    End Enum

    Public Enum WdOutlineLevel
        wdOutlineLevel1 = 1
        wdOutlineLevelBodyText = 10
    End Enum

    Public Enum WdSaveFormat
        wdFormatDocument = 0
    End Enum

    Public Enum WdSaveOptions
        wdDoNotSaveChanges = 0
        wdSaveChanges = -1
    End Enum

    Public Enum WdUnderline
        wdUnderlineNone = 0
        wdUnderlineSingle = 1
    End Enum

    Public Enum WdUnits
        wdParagraph = 4
    End Enum

    <Runtime.InteropServices.ProgId("Word.Application")>
    Public Class Application
        Public Property Visible As Boolean
        Public Property Selection As Selection
        Public ReadOnly Property Documents As Documents

        Public Sub New()
            Documents = New Documents(Me)
        End Sub

        Public ReadOnly Property ActiveDocument As Document
            Get
                If Documents.Count = 0 Then Throw New InvalidOperationException("No document is open.")
                Return Documents.Last
            End Get
        End Property
    End Class

    Public Class Documents
        Implements IEnumerable

        Private ReadOnly app As Application
        Private ReadOnly list As New List(Of Document)

        Friend Sub New(ByVal app As Application)
            Me.app = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Friend ReadOnly Property Last As Document
            Get
                Return list(list.Count - 1)
            End Get
        End Property

        Public Function Open(ByVal FileName As Object) As Document
            Dim doc As New Document(app, CStr(FileName))
            list.Add(doc)
            Return doc
        End Function

        Friend Sub Remove(ByVal doc As Document)
            list.Remove(doc)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Document
        Private file As String
        Friend Text As String = ""
        Friend ReadOnly Levels As New List(Of Integer)

        Public ReadOnly Property Application As Application
        Public ReadOnly Property Bookmarks As Bookmarks
        ''' <summary>
        ''' Tables, like a range's ListParagraphs, is never filled here, so a document read by this
        ''' stub has no tables.
        ''' </summary>
        Public ReadOnly Property Tables As New List(Of Object)
        Public ReadOnly Property Styles As New Styles
        Public ReadOnly Property ActiveWindow As New Window

        Friend Sub New(ByVal app As Application, ByVal file As String)
            Application = app
            Bookmarks = New Bookmarks(Me)
            Me.file = file
            If Not IO.File.Exists(file) Then Throw New IO.FileNotFoundException("The document does not exist.", file)
            Dim lines() As String = IO.File.ReadAllLines(file)
            If String.Join(vbLf, lines).TrimStart().StartsWith("<") Then
                ReadHtml(String.Join(vbLf, lines))
                Return
            End If
            For Each line As String In lines
                Dim m As Match = Regex.Match(line, "^(\d+)\t(.*)$")
                Dim b As Match = Regex.Match(line, "^bookmark\t(.*)\t(\d+)\t(\d+)$")
                If b.Success Then
                    Bookmarks.Add(b.Groups(1).Value, Range(CInt(b.Groups(2).Value), CInt(b.Groups(3).Value)))
                ElseIf m.Success Then
                    Replace(Text.Length, Text.Length, m.Groups(2).Value & vbCr, {CInt(m.Groups(1).Value)})
                Else
                    Replace(Text.Length, Text.Length, line & vbCr, {10})
                End If
            Next
        End Sub

        ''' <summary>Each block or line break of the HTML starts a paragraph.</summary>
        Private Sub ReadHtml(ByVal html As String)
            html = Regex.Replace(html, "<(head|style|script)\b.*?</\1>", "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            html = Regex.Replace(html, "\s+", " ")
            html = Regex.Replace(html, "<(/?(h[1-6]|p|div|li|tr|table|ul|ol|body)\b[^>]*|br\s*/?)>", vbLf & "$0", RegexOptions.IgnoreCase)
            For Each line As String In html.Split(CChar(vbLf))
                Dim heading As Match = Regex.Match(line, "^<(h([1-6])|p[^>]*MsoHeading(\d))", RegexOptions.IgnoreCase)
                Dim words As String = Net.WebUtility.HtmlDecode(Regex.Replace(line, "<[^>]*>", "")).Trim()
                If words <> "" Then
                    Replace(Text.Length, Text.Length, words & vbCr, {If(heading.Success, CInt(heading.Groups(2).Value & heading.Groups(3).Value), 10)})
                End If
            Next
        End Sub

        Public ReadOnly Property FullName As String
            Get
                Return file
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(file)
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return IO.Path.GetDirectoryName(file)
            End Get
        End Property

        Public Function Range(Optional ByVal Start As Object = Nothing, Optional ByVal [End] As Object = Nothing) As Range
            Return New Range(Me, If(Start Is Nothing, 0, CInt(Start)), If([End] Is Nothing, Text.Length, CInt([End])))
        End Function

        Public ReadOnly Property Content As Range
            Get
                Return Range()
            End Get
        End Property

        Friend Shared Function Marks(ByVal s As String) As Integer
            Return s.Length - s.Replace(vbCr, "").Length
        End Function

        ''' <summary>Puts text, with the levels of the paragraphs it ends, in place of a stretch.</summary>
        Friend Sub Replace(ByVal start As Integer, ByVal [end] As Integer, ByVal newText As String, ByVal newLevels As IEnumerable(Of Integer))
            Dim index As Integer = Marks(Text.Substring(0, start))
            Levels.RemoveRange(index, Marks(Text.Substring(start, [end] - start)))
            Levels.InsertRange(index, newLevels)
            Text = Text.Remove(start, [end] - start).Insert(start, newText)
            Bookmarks.Shift(start, newText.Length - ([end] - start))
        End Sub

        Public Sub Save()
            Dim paragraphs() As String = Text.Split(CChar(vbCr))
            Dim lines As New List(Of String)
            For i As Integer = 0 To Levels.Count - 1
                lines.Add(Levels(i) & vbTab & paragraphs(i))
            Next
            If paragraphs(Levels.Count) <> "" Then lines.Add("10" & vbTab & paragraphs(Levels.Count))
            For Each b As Bookmark In Bookmarks
                lines.Add("bookmark" & vbTab & b.Name & vbTab & b.Start & vbTab & b.End)
            Next
            IO.File.WriteAllLines(file, lines)
        End Sub

        ''' <summary>
        ''' FileFormat is ignored: every save writes the line format described above, not the format
        ''' Word would write.
        ''' </summary>
        Public Sub SaveAs(Optional ByVal FileName As Object = Nothing, Optional ByVal FileFormat As Object = Nothing)
            If FileName IsNot Nothing Then file = CStr(FileName)
            Save()
        End Sub

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            ' With SaveChanges left out, changes are dropped without a prompt, where Word asks
            ' whether to save a changed document.
            If SaveChanges IsNot Nothing AndAlso CInt(SaveChanges) = WdSaveOptions.wdSaveChanges Then Save()
            Application.Documents.Remove(Me)
        End Sub
    End Class

    Public Class Range
        Friend ReadOnly Doc As Document
        Private Shared copiedText As String
        Private Shared copiedLevels As List(Of Integer)

        Public Property Start As Integer
        Public Property [End] As Integer
        Public ReadOnly Property Find As Find
        Public ReadOnly Property ListParagraphs As New List(Of Object)

        Friend Sub New(ByVal doc As Document, ByVal start As Integer, ByVal [end] As Integer)
            Me.Doc = doc
            SetRange(start, [end])
            Find = New Find(Me)
        End Sub

        Public Sub SetRange(ByVal Start As Integer, ByVal [End] As Integer)
            Me.Start = Math.Max(0, Math.Min(Start, Doc.Text.Length))
            Me.End = Math.Max(Me.Start, Math.Min([End], Doc.Text.Length))
        End Sub

        Public ReadOnly Property Text As String
            Get
                SetRange(Start, [End])
                Return Doc.Text.Substring(Start, [End] - Start)
            End Get
        End Property

        ''' <summary>Keeps the paragraphs for Paste and puts the text on the clipboard (an empty range empties it).</summary>
        Public Sub Copy()
            copiedText = Text
            copiedLevels = Doc.Levels.GetRange(Document.Marks(Doc.Text.Substring(0, Start)), Document.Marks(copiedText))
            Try
                If copiedText = "" Then System.Windows.Forms.Clipboard.Clear() Else System.Windows.Forms.Clipboard.SetText(copiedText.Replace(vbCr, vbCrLf))
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Pastes what the last Range.Copy kept in the shared fields, not the clipboard, so text
        ''' copied by any other program is never pasted, unlike Word.
        ''' </summary>
        Public Sub Paste()
            If copiedText Is Nothing Then Return
            Doc.Replace(Start, [End], copiedText, copiedLevels)
            SetRange(Start, Start + copiedText.Length)
        End Sub

        Public Sub InsertBefore(ByVal Text As String)
            Dim index As Integer = Document.Marks(Doc.Text.Substring(0, Start))
            Text = Text.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
            Doc.Replace(Start, Start, Text, Enumerable.Repeat(If(index < Doc.Levels.Count, Doc.Levels(index), 10), Document.Marks(Text)))
            SetRange(Start, [End] + Text.Length)
        End Sub
    End Class

    Public Class Find
        Private ReadOnly range As Range
        Public Property Text As String = ""
        Public Property Found As Boolean
        Public ReadOnly Property ParagraphFormat As New ParagraphFormat

        Friend Sub New(ByVal range As Range)
            Me.range = range
        End Sub

        Public Sub ClearFormatting()
            ParagraphFormat.OutlineLevel = 0
        End Sub

        ''' <summary>
        ''' Finds, from the start of the range on, the first paragraph at the outline level asked
        ''' for; the range then spans it.
        ''' </summary>
        Public Function Execute() As Boolean
            ' Text is ignored and only the outline level picks a paragraph; the search runs past
            ' the range's end to the end of the document; after ClearFormatting the level is 0,
            ' which no paragraph has, whereas Word then matches any paragraph.
            Dim doc As Document = range.Doc, start As Integer = 0
            For i As Integer = 0 To doc.Levels.Count - 1
                Dim [end] As Integer = doc.Text.IndexOf(vbCr, start) + 1
                If [end] > range.Start AndAlso doc.Levels(i) = ParagraphFormat.OutlineLevel Then
                    range.SetRange(Math.Max(start, range.Start), [end])
                    Found = True
                    Return True
                End If
                start = [end]
            Next
            Found = False
            Return False
        End Function
    End Class

    Public Class ParagraphFormat
        Public Property OutlineLevel As Integer
    End Class

    Public Class Bookmarks
        Implements IEnumerable

        Private ReadOnly doc As Document
        Private ReadOnly list As New List(Of Bookmark)

        Friend Sub New(ByVal doc As Document)
            Me.doc = doc
        End Sub

        Public Function Add(ByVal Name As String, Optional ByVal Range As Object = Nothing) As Bookmark
            Dim r As Range = If(CType(Range, Range), doc.Range())
            list.RemoveAll(Function(b) b.Name = Name)
            Dim mark As New Bookmark(doc, Name, r.Start, r.End)
            list.Add(mark)
            Return mark
        End Function

        Public Function Exists(ByVal Name As String) As Boolean
            Return list.Exists(Function(b) b.Name = Name)
        End Function

        Public Function Item(ByVal Index As Object) As Bookmark
            ' A number is matched as a name, so Bookmarks(1) finds nothing and throws, where Word
            ' takes it as a position in the collection.
            Dim mark As Bookmark = list.Find(Function(b) b.Name = CStr(Index))
            If mark Is Nothing Then Throw New ArgumentException("The requested member of the collection does not exist.")
            Return mark
        End Function

        ''' <summary>Moves the bookmarks behind a change by its length.</summary>
        Friend Sub Shift(ByVal position As Integer, ByVal delta As Integer)
            For Each b As Bookmark In list
                If b.Start > position Then b.Start = Math.Max(position, b.Start + delta)
                If b.End > position Then b.End = Math.Max(b.Start, b.End + delta)
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Bookmark
        Private ReadOnly doc As Document
        Public ReadOnly Property Name As String
        Public Property Start As Integer
        Public Property [End] As Integer

        Friend Sub New(ByVal doc As Document, ByVal name As String, ByVal start As Integer, ByVal [end] As Integer)
            Me.doc = doc
            Me.Name = name
            Me.Start = start
            Me.End = [end]
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return doc.Range(Start, [End])
            End Get
        End Property

        Public Sub [Select]()
            doc.Application.Selection = New Selection(Range)
        End Sub
    End Class

    Public Class Selection
        Public ReadOnly Property Range As Range

        Friend Sub New(ByVal range As Range)
            Me.Range = range
        End Sub
    End Class

    ''' <summary>A document opened here is shown in no window.</summary>
    Public Class Window
        Public ReadOnly Property Active As Boolean
    End Class

    ''' <summary>Every style has the same plain font.</summary>
    Public Class Styles
        Public Class Style
            Public ReadOnly Property Font As New StyleFont
        End Class

        Public Class StyleFont
            Public Property Name As String = "Times New Roman"
            Public Property Size As Single = 12
            Public Property ColorIndex As WdColorIndex = WdColorIndex.wdAuto
        End Class

        ''' <summary>
        ''' Each call gives a fresh style, so a font set through it is not kept, unlike Word, where
        ''' Styles(name) is the document's own style.
        ''' </summary>
        Public Function Item(ByVal Index As Object) As Style
            Return New Style
        End Function
    End Class

End Namespace
