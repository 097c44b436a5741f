' Stand-in for the Indexing Service's query objects (the ixsso.Query and ixsso.Util ProgIds).
' There is no index: a query reads the files under its scopes and keeps those that hold its
' quoted words (all of them, or any where the words are joined by "|"), ignoring case. The
' result is a recordset of the files, with the columns Filename and Path, read with EOF,
' MoveNext and Item(column).Value, and closed with Close.
Namespace ixsso

    <Runtime.InteropServices.ProgId("ixsso.Query")>
    Public Class Query
        Public Property Query As String = ""
        Public Property Columns As String
        Public Property SortBy As String
        Public Property Catalog As String
        Public Property Dialect As Object
        Friend ReadOnly Scopes As New List(Of KeyValuePair(Of String, SearchOption))

        Public Function CreateRecordSet(ByVal cursorType As String) As Object
            Dim words As New List(Of String)
            For Each m As Match In Regex.Matches(Query, """((?:[^""]|"""")*)""")
                words.Add(m.Groups(1).Value.Replace("""""", """"))
            Next
            Dim any As Boolean = Query.Contains("|")
            Dim found As New List(Of String)
            For Each scope As KeyValuePair(Of String, SearchOption) In Scopes
                For Each file As String In Directory.GetFiles(scope.Key, "*", scope.Value)
                    Try
                        Dim text As String = IO.File.ReadAllText(file)
                        Dim hits As Integer = words.Where(Function(w) text.IndexOf(w, StringComparison.CurrentCultureIgnoreCase) >= 0).Count()
                        If words.Count > 0 AndAlso If(any, hits > 0, hits = words.Count) Then found.Add(file)
                    Catch ex As IOException
                    Catch ex As UnauthorizedAccessException
                    End Try
                Next
            Next
            Return New QueryRecordset(found)
        End Function
    End Class

    <Runtime.InteropServices.ProgId("ixsso.Util")>
    Public Class Util
        ''' <summary>A DEEP scope takes in its subfolders.</summary>
        Public Sub AddScopeToQuery(ByVal Query As Object, ByVal Scope As String, Optional ByVal Depth As String = "")
            CType(Query, Query).Scopes.Add(New KeyValuePair(Of String, SearchOption)(Scope,
                If(Depth.ToUpperInvariant() = "DEEP", SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)))
        End Sub
    End Class

    Public Class QueryRecordset
        Private ReadOnly files As List(Of String)
        Private position As Integer

        Friend Sub New(ByVal files As List(Of String))
            Me.files = files
            _State = 1
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return position >= files.Count
            End Get
        End Property

        Public Sub MoveNext()
            position += 1
        End Sub

        ''' <summary>As an ADO recordset's: open (1) until Close, then closed (0).</summary>
        Public ReadOnly Property State As Integer

        Public Sub Close()
            _State = 0
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Object) As QueryField
            Get
                Select Case CStr(Index).ToLowerInvariant()
                    Case "path" : Return New QueryField(files(position))
                    Case "filename" : Return New QueryField(Path.GetFileName(files(position)))
                End Select
                Throw New ArgumentException("No such column: " & CStr(Index))
            End Get
        End Property
    End Class

    Public Class QueryField
        Public ReadOnly Property Value As Object

        Friend Sub New(ByVal value As Object)
            Me.Value = value
        End Sub
    End Class

End Namespace
