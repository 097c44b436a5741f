' Stand-in for ADO (ADODB): turns the Jet SQL and T-SQL that the callers send into SQLite. Only
' the shapes they use are translated: Jet literals (#date#, "text", {guid}, True/False), the "&"
' and Mod operators, Left$, qualified SET targets, UPDATE and DELETE over joins, nested INNER
' JOINs, Jet and T-SQL DDL types, indexes named per table, table hints, the T-SQL session
' statements, SERVERPROPERTY and the @@ variables.

Namespace ADODB

    Friend Module Sql

        Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
        Private Const Name As String = "(\[[^\]]+\]|\w+)"

        ''' <summary>The SQLite statements for one command text; none for server session statements.</summary>
        Friend Function Translate(ByVal text As String, ByVal server As Boolean, ByVal level As Integer) As List(Of String)
            Dim tokens As List(Of String) = Tokenize(text, server, level)
            If Not server Then Concatenations(tokens)
            Dim result As New List(Of String)
            Dim sb As New System.Text.StringBuilder
            tokens.Add(";")
            For Each t As String In tokens
                If t = ";" Then
                    Dim s As String = Rewrite(sb.ToString().Trim(), server)
                    If Not String.IsNullOrEmpty(s) Then result.Add(s)
                    sb.Clear()
                Else
                    ' "[Name]WHERE" as the converter writes it needs a space for the patterns below.
                    If IsWord(t) AndAlso sb.Length > 0 AndAlso sb(sb.Length - 1) = "]"c Then sb.Append(" ")
                    sb.Append(t)
                End If
            Next
            Return result
        End Function

        Private Function Tokenize(ByVal text As String, ByVal server As Boolean, ByVal level As Integer) As List(Of String)
            Dim tokens As New List(Of String)
            Dim i As Integer = 0
            While i < text.Length
                Dim c As Char = text(i)
                Dim j As Integer = i + 1
                If Char.IsWhiteSpace(c) Then
                    While j < text.Length AndAlso Char.IsWhiteSpace(text(j))
                        j += 1
                    End While
                    tokens.Add(" ")
                ElseIf c = "'"c OrElse (c = """"c AndAlso Not server) Then
                    While j < text.Length AndAlso Not (text(j) = c AndAlso (j + 1 >= text.Length OrElse text(j + 1) <> c))
                        j += If(text(j) = c, 2, 1)
                    End While
                    j = Math.Min(j + 1, text.Length)
                    Dim body As String = text.Substring(i + 1, Math.Max(0, j - i - 2))
                    If c = """"c Then body = body.Replace("""""", """").Replace("'", "''")
                    tokens.Add("'" & body & "'")
                ElseIf c = "["c Then
                    j = text.IndexOf("]"c, i) + 1
                    If j = 0 Then j = text.Length
                    tokens.Add(text.Substring(i, j - i))
                ElseIf (c = "#"c AndAlso Not server) OrElse c = "{"c Then
                    j = text.IndexOf(If(c = "#"c, "#"c, "}"c), i + 1) + 1
                    If j = 0 Then j = text.Length
                    tokens.Add(Literal(text.Substring(i + 1, Math.Max(0, j - i - 2)), c = "#"c))
                ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c Then
                    While j < text.Length AndAlso (Char.IsLetterOrDigit(text(j)) OrElse text(j) = "_"c OrElse text(j) = "$"c OrElse text(j) = "@"c)
                        j += 1
                    End While
                    Dim word As String = text.Substring(i, j - i)
                    Select Case word.ToUpperInvariant()
                        Case "TRUE" : word = If(server, "1", "-1")
                        Case "FALSE" : word = "0"
                        Case "MOD" : word = "%"
                        Case "LEFT$" : word = "jet_left"
                        ' @@TRANCOUNT becomes the nesting level the caller passes in. On SQL
                        ' Server it is the count of open transactions that the server itself
                        ' keeps.
                        Case "@@TRANCOUNT" : word = CStr(level)
                        ' @@LOCK_TIMEOUT is always 0 in this stub. SQL Server reports -1 until SET
                        ' LOCK_TIMEOUT gives it another value.
                        Case "@@LOCK_TIMEOUT" : word = "0"
                        Case "N" : If j < text.Length AndAlso text(j) = "'"c Then word = ""
                    End Select
                    tokens.Add(word)
                ElseIf Char.IsDigit(c) Then
                    While j < text.Length AndAlso (Char.IsDigit(text(j)) OrElse text(j) = "."c)
                        j += 1
                    End While
                    tokens.Add(text.Substring(i, j - i))
                Else
                    tokens.Add(c.ToString())
                End If
                i = j
            End While
            DropServerOptions(tokens)
            Return tokens
        End Function

        ''' <summary>A Jet #date# or an ODBC {d '...'}/{ts '...'} becomes ISO text; {guid} a string.</summary>
        Private Function Literal(ByVal body As String, ByVal jetDate As Boolean) As String
            If jetDate Then
                Dim d As DateTime = DateTime.Parse(body, CultureInfo.InvariantCulture)
                Return "'" & d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
            End If
            Dim m As Match = Regex.Match(body, "^\s*(d|ts|t)\s+'(.*)'\s*$", Opts)
            If Not m.Success Then Return "'{" & body.Replace("'", "''") & "}'"
            Return "'" & m.Groups(2).Value & If(m.Groups(1).Value.ToLower() = "d", " 00:00:00", "") & "'"
        End Function

        ''' <summary>Removes table hints, WITH (...) options, ON [PRIMARY], clustering and T-SQL collations.</summary>
        Private Sub DropServerOptions(ByVal tokens As List(Of String))
            Dim i As Integer = 0
            While i < tokens.Count
                Dim u As String = tokens(i).ToUpperInvariant()
                Dim n As Integer = NextToken(tokens, i)
                Dim count As Integer = 0
                ' A table hint or an index option is removed here rather than applied, so it
                ' changes nothing. SQL Server would act on it.
                If u = "WITH" AndAlso n < tokens.Count AndAlso tokens(n) = "(" Then
                    count = Matching(tokens, n) - i + 1
                ElseIf (u = "ON" OrElse u = "TEXTIMAGE_ON") AndAlso n < tokens.Count AndAlso tokens(n).ToUpperInvariant() = "[PRIMARY]" Then
                    count = n - i + 1
                ElseIf u = "CLUSTERED" OrElse u = "NONCLUSTERED" Then
                    count = 1
                ElseIf u = "COLLATE" AndAlso n < tokens.Count AndAlso tokens(n).ToUpperInvariant() <> "JET" Then
                    count = n - i + 1
                End If
                If count > 0 Then tokens.RemoveRange(i, count) Else i += 1
            End While
        End Sub

        Private Function NextToken(ByVal tokens As List(Of String), ByVal i As Integer) As Integer
            i += 1
            While i < tokens.Count AndAlso tokens(i) = " "
                i += 1
            End While
            Return i
        End Function

        Private Function PreviousToken(ByVal tokens As List(Of String), ByVal i As Integer) As Integer
            i -= 1
            While i >= 0 AndAlso tokens(i) = " "
                i -= 1
            End While
            Return i
        End Function

        Private Function Matching(ByVal tokens As List(Of String), ByVal open As Integer) As Integer
            Dim depth As Integer = 0
            Dim stepBy As Integer = If(tokens(open) = "(", 1, -1)
            Dim i As Integer = open
            While i >= 0 AndAlso i < tokens.Count
                If tokens(i) = "(" Then depth += stepBy
                If tokens(i) = ")" Then depth -= stepBy
                If depth = 0 Then Return i
                i += stepBy
            End While
            Return Math.Max(0, Math.Min(i, tokens.Count - 1))
        End Function

        Private Function IsWord(ByVal t As String) As Boolean
            Return t.Length > 0 AndAlso (Char.IsLetter(t(0)) OrElse t(0) = "_"c)
        End Function

        ''' <summary>
        ''' Jet's "a &amp; b" joins text and reads Null as empty text: it becomes
        ''' "ifnull(a,'') || ifnull(b,'')".
        ''' </summary>
        Private Sub Concatenations(ByVal tokens As List(Of String))
            Dim i As Integer = tokens.IndexOf("&")
            While i >= 0
                ' Right operand: a name (possibly qualified), a call, a group or a literal.
                Dim a As Integer = NextToken(tokens, i)
                Dim b As Integer = a
                If b < tokens.Count AndAlso tokens(b) = "(" Then b = Matching(tokens, b)
                While b + 2 < tokens.Count AndAlso tokens(b + 1) = "."
                    b += 2
                End While
                Dim n As Integer = NextToken(tokens, b)
                If IsWord(tokens(a)) AndAlso n < tokens.Count AndAlso tokens(n) = "(" Then b = Matching(tokens, n)
                tokens.InsertRange(b + 1, {",", "''", ")"})
                tokens.InsertRange(a, {"ifnull", "("})
                ' Left operand, the same way backwards.
                Dim e As Integer = PreviousToken(tokens, i)
                Dim s As Integer = e
                If s >= 0 AndAlso tokens(s) = ")" Then
                    s = Matching(tokens, s)
                    Dim p As Integer = PreviousToken(tokens, s)
                    If p >= 0 AndAlso IsWord(tokens(p)) AndAlso Not Regex.IsMatch(tokens(p), "^(AND|OR|NOT|IN|SET|WHERE|SELECT|ON)$", RegexOptions.IgnoreCase) Then s = p
                End If
                While s >= 2 AndAlso tokens(s - 1) = "."
                    s -= 2
                End While
                tokens(i) = "||"
                tokens.InsertRange(e + 1, {",", "''", ")"})
                tokens.InsertRange(Math.Max(s, 0), {"ifnull", "("})
                i = tokens.IndexOf("&")
            End While
        End Sub

        Private Function Rewrite(ByVal s As String, ByVal server As Boolean) As String
            ' SET, BEGIN, COMMIT and ALTER DATABASE statements give no SQLite statement at all. A
            ' real ADO connection sends them to the provider, which runs them.
            If s = "" OrElse Regex.IsMatch(s, "^(SET|COMMIT|BEGIN|ALTER\s+DATABASE)\b", Opts) Then Return Nothing
            Dim m As Match = Regex.Match(s, "^IF\s+EXISTS\s*\(.*\)\s*DROP\s+TABLE\s+(.+)$", Opts)
            If m.Success Then Return "DROP TABLE IF EXISTS " & m.Groups(1).Value
            ' ALTER TABLE ... DROP CONSTRAINT also gives no statement. Jet and SQL Server remove
            ' the named constraint.
            If Regex.IsMatch(s, "^ALTER\s+TABLE\s+\S+\s+DROP\s+CONSTRAINT\b", Opts) Then Return Nothing
            s = Regex.Replace(s, "SERVERPROPERTY\s*\(\s*'(\w+)'\s*\)", AddressOf ServerProperty, Opts)
            s = Regex.Replace(s, "^DELETE\s+\*\s+FROM\b", "DELETE FROM", Opts)

            m = Regex.Match(s, "^DELETE\s+" & Name & "\.\*\s+FROM\s+(.+?)(?:\s+WHERE\s+(.+))?$", Opts)
            If m.Success Then
                Return "DELETE FROM " & m.Groups(1).Value & " WHERE rowid IN (SELECT " & m.Groups(1).Value & ".rowid FROM " &
                    m.Groups(2).Value & If(m.Groups(3).Success, " WHERE " & m.Groups(3).Value, "") & ")"
            End If
            m = Regex.Match(s, "^UPDATE\s+" & Name & "\s+(?:INNER|LEFT|RIGHT)\s+JOIN\s+" & Name & "\s+ON\s+(.+?)\s+SET\s+(.+?)(?:\s+WHERE\s+(.+))?$", Opts)
            If m.Success Then
                Return "UPDATE " & m.Groups(1).Value & " SET " & SetList(m.Groups(4).Value, server) & " FROM " & m.Groups(2).Value &
                    " WHERE (" & m.Groups(3).Value & ")" & If(m.Groups(5).Success, " AND (" & m.Groups(5).Value & ")", "")
            End If
            m = Regex.Match(s, "^UPDATE\s+" & Name & "\s+SET\s+(.+?)(\s+WHERE\s+.+)?$", Opts)
            If m.Success Then Return "UPDATE " & m.Groups(1).Value & " SET " & SetList(m.Groups(2).Value, server) & m.Groups(3).Value

            m = Regex.Match(s, "^ALTER\s+TABLE\s+" & Name & "\s+ADD\s+(?:COLUMN\s+)?(.+)$", Opts)
            If m.Success Then Return "ALTER TABLE " & m.Groups(1).Value & " ADD COLUMN " & ColumnDefinition(m.Groups(2).Value, True, False)
            m = Regex.Match(s, "^CREATE\s+TABLE\s+" & Name & "\s*\((.*)\)$", Opts)
            If m.Success Then
                Dim defs As List(Of String) = SplitTopLevel(m.Groups(2).Value)
                Dim hasKey As Boolean = Regex.IsMatch(m.Groups(2).Value, "PRIMARY\s+KEY", Opts)
                For k As Integer = 0 To defs.Count - 1
                    If Not Regex.IsMatch(defs(k), "^\s*(CONSTRAINT|PRIMARY|UNIQUE|FOREIGN|CHECK)\b", Opts) Then defs(k) = ColumnDefinition(defs(k), False, hasKey)
                Next
                Return "CREATE TABLE " & m.Groups(1).Value & " (" & String.Join(", ", defs) & ")"
            End If
            m = Regex.Match(s, "^CREATE\s+(UNIQUE\s+)?INDEX\s+" & Name & "\s+ON\s+" & Name & "\s*(\(.+?\))\s*(.*)$", Opts)
            If m.Success Then
                Dim unique As Boolean = m.Groups(1).Success OrElse m.Groups(5).Value.ToUpperInvariant().Contains("PRIMARY")
                Return "CREATE " & If(unique, "UNIQUE ", "") & "INDEX " & IndexName(m.Groups(2).Value, m.Groups(3).Value) & " ON " & m.Groups(3).Value & " " & m.Groups(4).Value
            End If
            If Regex.IsMatch(s, "^SELECT\b", Opts) Then Return FlattenJoins(s)
            Return s
        End Function

        ''' <summary>SQLite index names are per file; Jet's are per table, so the table joins the name.</summary>
        Friend Function IndexName(ByVal index As String, ByVal table As String) As String
            Return "[" & index.Trim("["c, "]"c) & "$" & table.Trim("["c, "]"c) & "]"
        End Function

        Private Function ServerProperty(ByVal m As Match) As String
            Select Case m.Groups(1).Value.ToLowerInvariant()
                ' SERVERPROPERTY answers with fixed text for ProductVersion and Edition rather
                ' than a live server's own values. It answers NULL for every other property, where
                ' SQL Server returns real values for the many properties it knows and NULL only
                ' for names it does not recognise.
                Case "productversion" : Return "'9.00.5000.00'"
                Case "edition" : Return "'Developer Edition'"
                Case Else : Return "NULL"
            End Select
        End Function

        ''' <summary>SET targets lose their table name; Jet's "= NOT [flag]" flips -1 and 0.</summary>
        Private Function SetList(ByVal s As String, ByVal server As Boolean) As String
            s = Regex.Replace(s, "(^|,)\s*(?:\[[^\]]+\]|\w+)\.(\[[^\]]+\]|\w+)\s*=", "$1 $2 =", Opts)
            If Not server Then s = Regex.Replace(s, "=\s*NOT\s+(\[[^\]]+\]|\w+)", "= ~$1", Opts)
            Return s
        End Function

        Friend Function SplitTopLevel(ByVal s As String) As List(Of String)
            Dim parts As New List(Of String)
            Dim depth As Integer = 0
            Dim start As Integer = 0
            Dim quoted As Boolean = False
            For i As Integer = 0 To s.Length - 1
                Select Case s(i)
                    Case "'"c : quoted = Not quoted
                    Case "("c : If Not quoted Then depth += 1
                    Case ")"c : If Not quoted Then depth -= 1
                    Case ","c
                        If depth = 0 AndAlso Not quoted Then
                            parts.Add(s.Substring(start, i - start).Trim())
                            start = i + 1
                        End If
                End Select
            Next
            parts.Add(s.Substring(start).Trim())
            Return parts
        End Function

        ''' <summary>
        ''' A Jet or T-SQL column definition in SQLite: an autonumber (COUNTER, IDENTITY) becomes the
        ''' INTEGER row key, text and GUID columns compare as Jet does, newid() or GenGUID() makes a GUID, and an
        ''' added NOT NULL column without a default may hold Null until it is filled.
        ''' </summary>
        Friend Function ColumnDefinition(ByVal def As String, ByVal added As Boolean, ByVal hasKey As Boolean) As String
            Dim m As Match = Regex.Match(def, "^\s*" & Name & "\s+\[?(\w+)\]?\s*(\(\s*\w+\s*(?:,\s*\d+\s*)?\))?(.*)$", Opts)
            If Not m.Success Then Return def
            Dim type As String = m.Groups(2).Value
            Dim size As String = If(m.Groups(3).Value.ToUpperInvariant().Contains("MAX"), "", m.Groups(3).Value)
            Dim rest As String = m.Groups(4).Value
            Dim identity As Boolean = Regex.IsMatch(rest, "IDENTITY\s*\(", Opts) OrElse Regex.IsMatch(type, "^(COUNTER|AUTOINCREMENT)$", Opts)
            rest = Regex.Replace(rest, "IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", "", Opts)
            rest = Regex.Replace(rest, "DEFAULT\s*(\(\s*newid\s*\(\s*\)\s*\)|GenGUID\s*\(\s*\))", "DEFAULT " & NewGuidSql, Opts)
            If identity Then
                type = "INTEGER"
                size = ""
                If Not hasKey Then rest = " PRIMARY KEY AUTOINCREMENT" & rest
            End If
            Dim k As Kind = KindOf(type)
            If added AndAlso Not Regex.IsMatch(rest, "\bDEFAULT\b", Opts) Then rest = Regex.Replace(rest, "\bNOT\s+NULL\b", "", Opts)
            Return m.Groups(1).Value & " " & type & size & If(k = Kind.Text OrElse k = Kind.GuidText, " COLLATE JET", "") & " " & rest.Trim()
        End Function

        ''' <summary>
        ''' Nested INNER JOINs in parentheses become a plain list of tables with the join conditions
        ''' in WHERE: SQLite would read the parentheses as a sub-query and rename its columns.
        ''' </summary>
        Private Function FlattenJoins(ByVal s As String) As String
            Dim from As Match = Regex.Match(s, "\bFROM\b", Opts)
            If Not from.Success Then Return s
            Dim start As Integer = from.Index + from.Length
            Dim depth As Integer = 0
            Dim stop_ As Integer = s.Length
            For i As Integer = start To s.Length - 1
                If s(i) = "("c Then depth += 1
                If s(i) = ")"c Then depth -= 1
                If depth = 0 AndAlso Regex.IsMatch(s.Substring(i), "^\s(WHERE|ORDER\s+BY|GROUP\s+BY)\b", Opts) Then
                    stop_ = i
                    Exit For
                End If
            Next
            Dim clause As String = s.Substring(start, stop_ - start)
            If Not clause.Contains("(") OrElse Regex.IsMatch(clause, "\b(LEFT|RIGHT|OUTER)\b", Opts) Then Return s
            Dim tables As New List(Of String)
            For Each t As Match In Regex.Matches(clause, "(?:^|\bJOIN\b|\()\s*" & Name & "(?!\s*\.)(\s+AS\s+(\w+))?", Opts)
                tables.Add(t.Groups(1).Value & t.Groups(2).Value)
            Next
            Dim conditions As New List(Of String)
            For Each c As Match In Regex.Matches(clause, "\bON\s+(.+?)(?=\)|\bINNER\s+JOIN\b|$)", Opts)
                conditions.Add("(" & c.Groups(1).Value.Trim() & ")")
            Next
            Dim rest As String = s.Substring(stop_).Trim()
            Dim where As Match = Regex.Match(rest, "^WHERE\s+(.*?)(\s+(?:ORDER|GROUP)\s+BY\s+.*)?$", Opts)
            If where.Success Then
                rest = "WHERE " & String.Join(" AND ", conditions) & " AND (" & where.Groups(1).Value & ")" & where.Groups(2).Value
            Else
                rest = "WHERE " & String.Join(" AND ", conditions) & " " & rest
            End If
            Return s.Substring(0, start) & " " & String.Join(", ", tables) & " " & rest
        End Function

    End Module

End Namespace
