' Turns clipboard contents into HTML fit for pasting, and converts hyperlinks to and from a
' "norm:" text form. HtmlPasteHelper takes CF_HTML from the clipboard when it exists. For other
' formats it pastes into a hidden editable WebBrowser through the document's IOleCommandTarget and
' reads the body back. PrepareHtml then strips attributes, tags, comments and scripts with a fixed
' sequence of regex replacements. HyperlinkInfo writes one link's structure, item, node and title
' fields as "key=value" pairs behind "norm:", as HTML or as RTF, and FromString parses that text
' back. HyperlinkList does the same for many links, one per CRLF line in text and inside one
' shared RTF header.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Public Class HtmlPasteHelper

    #Region " IOleCommandTarget Interface and related stuff "

    ''' <summary>
    ''' Declares the COM IOleCommandTarget so the browser's DOM document can be cast to it; with
    ''' InterfaceIsIUnknown, calls bind by vtable slot, so the method order must match the native
    ''' interface.
    ''' </summary>
    <ComImport(), _
        Guid("b722bccb-4e68-101b-a2bc-00aa00404770"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    Protected Interface IOleCommandTarget
        Sub QueryStatus( _
                ByRef pguidCmdGroup As Guid, _
                ByVal cCmds As UInt32, _
                <MarshalAs(UnmanagedType.LPArray, sizeparamindex:=1)> _
                ByVal prgCmds As OLECMD(), _
                ByVal pCmdText As IntPtr _
        )

        ''' <summary>
        ''' PreserveSig hands back the HRESULT as the Int32 instead of raising an exception on
        ''' failure, which PerformWbPaste relies on to compare it with zero.
        ''' </summary>
        <PreserveSig()> Function Exec( _
                ByRef pguidCmdGroup As Guid, _
                ByVal nCmdId As Int32, _
                ByVal nCmdExecOpt As Int32, _
                ByRef pvaIn As Object, _
                ByRef pvaOut As Object _
        ) As Int32
    End Interface

    ''' <summary>
    ''' Element of the array that QueryStatus fills; the two fields match the native struct in
    ''' order.
    ''' </summary>
    Protected Structure OLECMD
        Public cmdID As UInt32
        Public cmdf As UInt32
    End Structure

    <StructLayoutAttribute(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Protected Structure OLECMDTEXT
        Public cmdtextf As UInt32
        Public cwActual As UInt32
        Public cwBuf As UInt32
        <MarshalAsAttribute(UnmanagedType.ByValTStr, sizeconst:=100)> _
        Public rgwz As Char
    End Structure

    #End Region ' IOleCommandTarget

    Protected Shared cmdGUID As Guid

    ''' <summary>
    ''' Pastes the clipboard into the browser's document with the browser's own Paste command
    ''' (the standard command group, cmdGUID left empty). problemOccurred tells that the browser
    ''' refused the paste, as Windows does when it blocks pasting into a protected browser.
    ''' </summary>
    Public Shared Sub PerformWbPaste(ByVal wb As WebBrowser, ByRef problemOccurred As Boolean)
        Const OLECMDID_PASTE As Integer = 13
        Const OLECMDEXECOPT_DONTPROMPTUSER As Integer = 2
        Try
            ' A null Document, or a DOM object that does not implement the interface, throws here
            ' and reaches the catch, which also reports a problem.
            Dim target As IOleCommandTarget = CType(wb.Document.DomDocument, IOleCommandTarget)
            ' Only an HRESULT of zero (S_OK) counts as success; any other value, including
            ' S_FALSE, is reported as a problem.
            problemOccurred = target.Exec(cmdGUID, OLECMDID_PASTE, OLECMDEXECOPT_DONTPROMPTUSER, Nothing, Nothing) <> 0
        Catch ex As Exception
            problemOccurred = True
        End Try
    End Sub

    ''' <summary>
    ''' The clipboard's contents as HTML (as plain text for TextFormat.Plain). HTML on the
    ''' clipboard is taken as it is; anything else (RTF from Word, say) is pasted into a hidden
    ''' browser in edit mode and read back. When that paste is refused, problemOccurred is set and
    ''' "" returned, so the caller falls back to the clipboard's plain text. Without a browser
    ''' engine the plain text is returned as HTML paragraphs.
    ''' </summary>
    Public Shared Function ConvertClipboardContentsUsingWB(ByVal format As TextFormat, ByRef problemOccurred As Boolean) As String
        ' Plain text skips the clipboard HTML and goes through the browser or the fallback.
        If format <> TextFormat.Plain Then
            Dim html As String = ReadClipboardHtmlWithEncoding()
            ' An empty result (no HTML on the clipboard, or a failed read) falls through to the
            ' browser route.
            If html <> "" Then Return html
        End If
        Using wb As New WebBrowser
            wb.DocumentText = "<html><body contenteditable=""true""></body></html>"
            ' DoEvents lets the message loop load DocumentText; if the document still is not
            ' ready, the check below takes the fallback.
            Application.DoEvents()
            If wb.Document Is Nothing OrElse wb.Document.Body Is Nothing Then
                If format = TextFormat.Plain Then Return Clipboard.GetText()
                Return elvobex.lib.Util.PlainText2HTML(Clipboard.GetText())
            End If
            ' Focus first so the Paste command inserts into this editable body.
            wb.Document.Body.Focus()
            PerformWbPaste(wb, problemOccurred)
            If problemOccurred Then Return ""
            ' Reading the body back gives the browser's own conversion of what was pasted;
            ' InnerText drops the markup for plain text.
            If format = TextFormat.Plain Then Return wb.Document.Body.InnerText
            Return wb.Document.Body.InnerHtml
        End Using
    End Function

    ''' <summary>
    ''' Returns the raw CF_HTML text, which the clipboard stores as UTF-8 bytes with a header of
    ''' offsets ahead of the document; the header is returned too, and because it sits before
    ''' &lt;body&gt;, PrepareHtml's body match leaves it out. A missing format, a payload that is
    ''' not a MemoryStream, or any exception gives "".
    ''' </summary>
    Public Shared Function ReadClipboardHtmlWithEncoding() As String
        Try
            If System.Windows.Forms.Clipboard.ContainsData(DataFormats.Html) Then
                Dim enc As Encoding = System.Text.Encoding.UTF8
                Dim htmlstream As MemoryStream = TryCast(System.Windows.Forms.Clipboard.GetData("Html Format"), MemoryStream)

                If htmlstream IsNot Nothing Then
                    'let the begining of the stream for the reader
                    htmlstream.Position = 0
                    ' An upper bound of Length-1 sizes the array to the stream, so an empty stream
                    ' gives an empty array and thus "". A stream longer than Integer.MaxValue
                    ' overflows the conversion and ends in the catch.
                    Dim htmlbytes(CType(htmlstream.Length, Integer) - 1) As Byte
                    htmlstream.Read(htmlbytes, 0, CType(htmlstream.Length, Integer))
                    'return the html format
                    Return enc.GetString(htmlbytes)
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' MatchEvaluator for PrepareHtml's anchor pass, where m is a whole "&lt;a
    ''' ...&gt;...&lt;/a&gt;" match. If the lowercased match contains href="norm:struct anywhere,
    ''' the anchor is returned untouched. Otherwise every opening and closing a-tag is removed and
    ''' the text kept, so '&lt;a href="x.htm"&gt;Go&lt;/a&gt;' becomes "Go".
    ''' </summary>
    Public Shared Function checkRegExMatch(ByVal m As Match) As String
        If (m.Value.ToLower.Contains("href=""norm:struct")) Then
            Return m.Value
        Else
            Dim ret As String = m.Value
            Dim reg1 As String = "<a[^>]*>"
            Dim reg2 As String = "<\s*/a[^>]*>"
            ret = Regex.Replace(ret, reg1, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            ret = Regex.Replace(ret, reg2, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Return ret
        End If
    End Function

    Public Shared Function RemoveNbsps(ByVal html As String) As String
        'replace all nbsp by space, where the nbsp is not in another nbsp's and not at the begin of a line
        '(e.g. after a <BR> or in an empty <P>)
        Dim p As String = "&nbsp;(?!&nbsp;)(?!\s)(?<!&nbsp;&nbsp;)(?<!\s&nbsp;)(?<!\<BR\>&nbsp;)(?<!\<P[^>]*\>&nbsp;)(?!\s*</P>)"
        Return Regex.Replace(html, p, " ", RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.Compiled)
    End Function

    ''' <summary>
    ''' Takes the body content if there is one, applies the replacements below in order, runs
    ''' RemoveNbsps, and finally unwraps one enclosing paragraph. Null or empty input gives "".
    ''' </summary>
    Public Shared Function PrepareHtml(ByVal html As String) As String
        If String.IsNullOrEmpty(html) Then Return ""

        Dim bodyHtml As String = ""
        Dim contentHtml As String = ""
        Dim Match As Match
        Dim p As String

        ' Greedy .* with Singleline runs to the last </body>; without a body tag the whole input
        ' is used as content.
        p = "(?:<body[^>]*>(?<bodyhtml>.*)</body>)"
        Match = Regex.Match(html, p, RegexOptions.Singleline Or RegexOptions.IgnoreCase)

        If Match.Success Then
            bodyHtml = Match.Value
            contentHtml = Match.Groups("bodyhtml").Value
        Else
            contentHtml = html
        End If

        ' Only double-quoted onmouse handler values match; the attribute goes and the tag stays.
        p = "onmouse\w+\s*=\s*""[^""]*"""
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        ' This removes only the class attribute and its value inside a tag, keeping any attributes
        ' after it.
        p = "(?<=<[^<>]*\s)class\s*=\s*(?:""[^""]*""|'[^']*'|[^\s>]*)"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        p = "<a[^>]*>.*?</a>"
        ' This runs after the class removal, which leaves the href of the same tag in place
        ' here. Anchors whose href starts with norm:struct are kept
        ' whole. All other anchors lose their tags but keep their inner text.
        contentHtml = Regex.Replace(contentHtml, p, AddressOf checkRegExMatch, RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        ' Style attributes take two passes, first with double-quoted values, then with
        ' single-quoted ones.
        p = "style\s*=\s*""[^""]*"""
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        p = "style\s*=\s*'[^']*'"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        ' For span, font, input, iframe, div and form only the tags are deleted, so their inner
        ' content stays in place; img tags vanish whole.
        p = "<\s*span[^>]*>"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        p = "<\s*/span[^>]*>"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        p = "<\s*font[^>]*>"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        p = "<\s*/font[^>]*>"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        p = "<\s*img[^>]*>"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        ' Lazy .*? ends each comment at its first "-->".
        p = "<!--.*?-->"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        p = "<\s*input[^>]*>"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        p = "<\s*/input[^>]*>"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        p = "<\s*iframe[^>]*>"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        p = "<\s*/iframe[^>]*>"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        p = "<\s*div[^>]*>"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        p = "<\s*/div[^>]*>"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        p = "<\s*form[^>]*>"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        p = "<\s*/form[^>]*>"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        ' Unlike the tag passes above, this removes a script element with its body, from "<script"
        ' lazily up to the first "/script" and its closing ">".
        p = "<\s*script.*?/script[^>]*>"
        contentHtml = Regex.Replace(contentHtml, p, "", RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Compiled)

        contentHtml = RemoveNbsps(contentHtml)

        ' The test is on the untrimmed string, so leading or trailing whitespace keeps the
        ' envelope.
        If contentHtml.ToLower.StartsWith("<p") And contentHtml.ToLower.EndsWith("/p>") Then
            'removing P envelope
            p = "<p[^>]*>(?<contents>.*)(</p>)"
            Match = Regex.Match(contentHtml, p, RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim pContent As String = Match.Groups("contents").Value
            If Not String.IsNullOrEmpty(pContent) Then Return pContent Else Return contentHtml
        Else
            Return contentHtml
        End If

    End Function

End Class

Public Class HyperlinkInfo
    Public ItemGUID As elvobex.lib.GuidString
    Public NodeID As Integer
    Public Title As String

    Public StructureName As String
    Public StructureID As String

    ''' <summary>
    ''' RTF wrapper shared with HyperlinkList.ToRtf: ANSI code page 1252, a colour table whose entry
    ''' 1 is blue, and font size 24 half-points (12 pt).
    ''' </summary>
    Public Const RtfHeader As String = "{\rtf1\ansi\ansicpg1252\deff0\deflang1031{\colortbl ;\red0\green0\blue255;}\uc1\pard\fs24"
    Public Const RtfFooter As String = "}"

    ''' <summary>
    ''' With StructureID "S1" and NodeID 5 the URL is "norm:struct=S1;node=5". With nothing set it
    ''' is "norm:cmd=open"; FromString ignores the cmd key, so that URL parses back to an empty
    ''' HyperlinkInfo.
    ''' </summary>
    Public Function ToUrl(Optional ByVal bWithTitle As Boolean = False) As String
        Dim What As String = ToString(False, bWithTitle)
        If What = "" Then
            Return "norm:cmd=open"
        Else
            Return "norm:" & What
        End If
    End Function

    Public Overrides Function ToString() As String
        Return ToString(False, False)
    End Function

    Public Overloads Function ToString(ByVal isInternal As Boolean, ByVal bWithTitle As Boolean)
        Dim ret As String = ""
        ' isInternal drops only the struct pair.
        If StructureID <> "" And Not isInternal Then
            ret &= "struct=" & StructureID & ";"
        End If
        If Me.ItemGUID IsNot Nothing Then
            ret &= "item=" & Me.ItemGUID.ToString("B") & ";"
        End If
        ' A NodeID of 0 counts as unset and is left out.
        If Me.NodeID <> 0 Then
            ret &= "node=" & Me.NodeID & ";"
        End If
        ' The check is on Title, but the value written is GetTitle, which carries the structure
        ' name prefix; ';' and '=' are escaped with a backslash so FromString's splits pass over
        ' them.
        If bWithTitle AndAlso Title <> "" Then
            ret &= "title=" & GetTitle.Replace(";", "\;").Replace("=", "\=") & ";"
        End If
        ' Each pair ends with ';' and trimming removes the last one; an empty result tells ToUrl
        ' that nothing was set.
        Return ret.TrimEnd(";"c)
    End Function

    Public Function GetTitle() As String
        If Not String.IsNullOrEmpty(StructureName) Then
            ' StructureName "Law" with Title "Part 1" gives "Law - Part 1".
            Return StructureName & " - " & Title
        Else
            Return Title
        End If
    End Function

    Public Function ToHtml() As String
        Return elvobex.lib.Util.CreateHtmlLink(ToUrl, GetTitle)
    End Function

    Public Function ToRtfFragment() As String
        Return elvobex.lib.Util.CreateRtfLink(Me.ToUrl, GetTitle)
    End Function

    Public Function ToRtf() As String
        Return RtfHeader & ToRtfFragment() & RtfFooter
    End Function

    Public Shared Function FromString(ByVal s As String) As HyperlinkInfo
        Dim ret As New HyperlinkInfo
        ' The "norm:" prefix is optional and matched case-insensitively.
        If Strings.LCase(Strings.Left(s, 5)) = "norm:" Then
            s = Strings.Right(s, Strings.Len(s) - 5)
        End If
        ' The negative lookbehind splits only on a ';' with no '\' before it.
        ' "struct=S1;title=A\=B" gives two parts, and the title value "A\=B" is unescaped to "A=B"
        ' below.
        Dim split() As String = Regex.Split(s, "(?<!\\);")
        Dim splitCommand() As String
        For i As Integer = LBound(split) To UBound(split)
            splitCommand = Regex.Split(split(i), "(?<!\\)=")
            Dim var As String = Trim(splitCommand(LBound(splitCommand)))
            ' Taking the first and last pieces means a part without '=' yields the same text as
            ' both key and value; keys not listed below are ignored.
            Dim valueText As String = Trim(splitCommand(UBound(splitCommand)))
            Select Case Strings.LCase(var)
                Case "struct"
                    ret.StructureID = valueText
                Case "node"
                    ' Val reads a leading number and gives 0 for non-numeric text, which ToString
                    ' then treats as no node.
                    ret.NodeID = Val(valueText)
                Case "item"
                    ret.ItemGUID = New elvobex.lib.GuidString(valueText)
                Case "title"
                    ret.Title = elvobex.lib.Util.CStr2(valueText).Replace("\=", "=").Replace("\;", ";")
            End Select
        Next
        Return ret
    End Function

End Class

Public Class HyperlinkList
    Inherits List(Of HyperlinkInfo)

    Public Function ToHtml()
        Dim A() As String
        Dim isTo As Integer = Me.Count - 1
        If isTo = -1 Then Return ""
        ReDim A(isTo)
        For i As Integer = 0 To isTo
            A(i) = Me.Item(i).ToHtml
        Next
        ' A single link is returned bare; two or more are each wrapped in a paragraph, such as
        ' "<p>L1</p><p>L2</p>".
        If isTo > 0 Then
            Return "<p>" & Strings.Join(A, "</p><p>") & "</p>"
        Else
            Return A(0)
        End If
    End Function

    ''' <summary>
    ''' Each item's RTF fragment is placed inside the one outer header and footer, and the
    ''' fragments are separated by \par.
    ''' </summary>
    Public Function ToRtf()
        Dim A() As String
        Dim ret As String = HyperlinkInfo.RtfHeader
        Dim isTo As Integer = Me.Count - 1
        ' An empty list gives "", not an empty RTF document.
        If isTo = -1 Then Return ""
        ReDim A(isTo)
        For i As Integer = 0 To isTo
            A(i) = Me.Item(i).ToRtfFragment
        Next
        ret &= Strings.Join(A, "\par")
        ret &= "}"
        Return ret
    End Function

    Public Overrides Function ToString() As String
        Return ToString(False)
    End Function

    Public Overloads Function ToString(ByVal bWithTitle As Boolean) As String
        Dim A() As String
        Dim isTo As Integer = Me.Count - 1
        If isTo = -1 Then Return ""
        ReDim A(isTo)
        For i As Integer = 0 To isTo
            A(i) = Me.Item(i).ToUrl(bWithTitle)
        Next
        ' One URL per CRLF line, the separator FromString splits on.
        Return String.Join(vbCrLf, A)
    End Function

    Public Shared Function FromString(ByVal s As String) As HyperlinkList
        Dim ret As New HyperlinkList
        ' Otherwise each line becomes one entry; an empty line yields an entry with no field set.
        If s = "" Then Return ret
        Dim r As String
        For Each r In s.Split(New String() {vbCrLf}, StringSplitOptions.None)
            ' A line whose parsing throws is skipped without notice, so the list can be shorter
            ' than the number of lines.
            Try
                ret.Add(HyperlinkInfo.FromString(r))
            Catch ex As Exception
            End Try
        Next
        Return ret
    End Function


End Class
