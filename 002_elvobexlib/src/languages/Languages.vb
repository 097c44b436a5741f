' Resolves localized strings from the ResourceManager given to Initialize. Positional arguments
' %0, %1 and so on are filled in first, and then %name references are expanded by further resource
' lookups, optionally lowercased or made plural. All public lookups go through DoConvertAll, which
' calls DoConvertParams once and then DoConvertReferences repeatedly, with every lookup going
' through InternalGetString.
Imports System
Imports System.Resources
Imports System.Globalization
Imports System.Runtime.InteropServices


Namespace languages

    Public Module Languages

#Region " Member "

        ''' <summary>Globaler Ressource-Pool für alle DLLs, die als API zugänglich gemacht worden sind</summary>
        Friend rmStrings As ResourceManager

#End Region

#Region " Public Methods "

        Public Sub Initialize(ByVal rm As ResourceManager)
            rmStrings = rm
        End Sub

#Region " GetString [overloads] "

        ''' <summary>
        ''' Numeric ids are prefixed with "str", so 4 looks up "str4".
        ''' </summary>
        Public Function GetString(ByRef ResID As Integer, _
                                         ByVal ParamArray params() As Object) As String

            Dim convert As String
            '--- 31.10.05
            '4   : "Vorgänge"
            '_    : LookupCatalogString
            '%1 : "Sie"
            '_    : LookupCatalogString
            '%4 wird als Paramter (object) von außen übergeben ("suche")
            '[Sie suchen nach Vorgängen]
            DoConvertAll(convert, toLowerCase:=False, toPluralForm:=False, ResID:="str" & ResID, params:=params)

            GetString = Trim(convert)
        End Function

        Public Function GetString(ByRef idStr As String, _
                                 ByVal ParamArray params() As Object) As String

            Dim convert As String

            DoConvertAll(convert:=convert, toLowerCase:=False, toPluralForm:=False, ResID:=idStr, params:=params)

            GetString = Trim(convert)
        End Function

        Public Function GetString2(ByRef idStr As String, _
                                          ByVal toLowerCase As Boolean, _
                                          ByVal toPluralForm As Boolean, _
                                          ByVal ParamArray params() As Object) As Object

            Dim convert As String

            DoConvertAll(convert:=convert, toLowerCase:=toLowerCase, toPluralForm:=toPluralForm, ResID:=idStr, params:=params)

            GetString2 = Trim(convert)
        End Function

        ''' <summary>
        ''' Lookup failures are swallowed. An empty or missing string returns the id itself as the
        ''' text, e.g. an unresolved "str4" yields "str4", and no parameters are applied.
        ''' </summary>
        Private Sub DoConvertAll(ByRef convert As String, _
                                        ByVal toLowerCase As Boolean, _
                                        ByVal toPluralForm As Boolean, _
                                        ByRef ResID As String, _
                                        ByRef params As Object())

            Dim result As String

            Try
                result = CStr(InternalGetString(ResID))
            Catch ex As Exception
            End Try

            If result = "" Then
                result = ResID
                convert = result

                Exit Sub
            End If

            ' Positional arguments are substituted before references, so "%0" is never read as a
            ' named reference.
            DoConvertParams(s:=result, ResID:=ResID, params:=params)

            ' Text resolved on one pass is scanned again, so references inside looked-up strings
            ' are expanded as well. A reference that cannot be resolved is replaced by Nothing,
            ' which removes it from the text.
            Do While result.IndexOf("%") >= 0
                DoConvertReferences(convert:=result, toLowerCase:=toLowerCase, toPluralForm:=toPluralForm, ResID:=ResID, params:=params)
            Loop

            convert = result
        End Sub

        Private Sub DoConvertParams(ByRef s As String, _
                                           ByRef ResID As String, _
                                           ByRef params As Object())

            Dim i As Integer
            Dim param As String
            Dim item As Object

            ' An empty ParamArray gives UBound -1, so no substitution runs. For example, "%0
            ' items" with argument "3" becomes "3 items".
            For i = 0 To UBound(params)
                item = params(i)

                param = "%" & i

                s = Replace(s, param, CStr(item))
            Next
        End Sub

        ''' <summary>
        ''' A token runs from a % to the next line feed, carriage return, tab or space, so trailing
        ''' punctuation such as "%name." becomes part of the looked-up id. A second % right after
        ''' the first is kept in the token, so "%%item" is one token.
        ''' </summary>
        Private Sub DoConvertReferences(ByRef convert As String, _
                                        ByVal toLowerCase As Boolean, _
                                        ByVal toPluralForm As Boolean, _
                                        ByRef ResID As String, _
                                        ByRef params As Object())

            Dim i As Integer
            Dim readParam As Boolean
            Dim idStr As String
            Dim outStr As String
            Dim hasNamed As Boolean

            Dim arr_params As New ArrayList

            'get params to translate
            For i = 0 To convert.Length - 1
                If convert.Substring(i, 1) = "%" And Not readParam Then
                    readParam = True
                    arr_params.Add("%")
                ElseIf convert.Substring(i, 1).IndexOfAny(New Char() {ControlChars.Lf, ControlChars.Cr, ControlChars.Tab, " "c}) >= 0 Then
                    readParam = False
                Else
                    If readParam Then
                        arr_params(arr_params.Count - 1) &= convert.Substring(i, 1)
                    End If
                End If
            Next i

            ' Tells whether any token has a name after its % signs. Bare % tokens are only
            ' resolved once no such token is present.
            For Each p As String In arr_params
                If p.TrimStart("%"c) <> "" Then hasNamed = True
            Next

            'translate
            For Each param As String In arr_params
                ' A lone '%' waits until no named reference is left in the text.
                If hasNamed AndAlso param.TrimStart("%"c) = "" Then Continue For
                outStr = Nothing
                Try
                    ' A %% token asks for the plural id when plural form is requested, so "%%item"
                    ' looks up "items". Otherwise it looks up "item".
                    If toPluralForm AndAlso param.StartsWith("%%") Then
                        idStr = param.TrimStart("%"c) & "s"
                    Else
                        idStr = param.TrimStart("%"c)
                    End If

                    outStr = CStr(InternalGetString(idStr))

                    ' Only the looked-up text is lowercased, not the surrounding string.
                    If toLowerCase Then outStr = outStr.ToLower()
                Catch
                End Try

                ' Replaces every occurrence of the token. If the lookup failed, outStr is Nothing
                ' and the token is removed.
                convert = convert.Replace(param, outStr)
            Next
        End Sub

#End Region

        ''' <summary>
        ''' Uses the same "str" prefix as the numeric GetString. True only when a non-empty string
        ''' is found; lookup errors count as not found.
        ''' </summary>
        Public Function HasString(ByVal idStr As String) As Boolean
            Dim res As String

            Try
                res = CStr(InternalGetString("str" & idStr))
            Catch ex As Exception
            End Try

            If res <> "" Then HasString = True
        End Function

        ''' <summary>
        ''' Returns the UI culture the operating system was installed with, not the current thread's
        ''' culture.
        ''' </summary>
        Public Function GetSystemCulture() As CultureInfo
            GetSystemCulture = CultureInfo.InstalledUICulture
        End Function

#End Region

#Region " Private Methods "

        <NonGuiThread()> _
        Private Function InternalGetString(ByVal resId As String) As Object
            ' Every lookup reads the shared manager set by Initialize.
            Return Util.OptimizedGetStringResource(rmStrings, resId)
        End Function

#End Region

    End Module
End Namespace
