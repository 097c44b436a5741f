' Looks up localized texts through a ResourceManager and expands two kinds of placeholders in
' them: numbered "%0", "%1" parameters and "%name" references to other resource entries.
' Initialize creates the manager once, and every lookup goes through DoConvertAll, which fills
' parameters once and then resolves references until no "%" remains. SyncLock is reentrant, so the
' nested locks on syncObj that the private helpers take on the same thread do not block.
Imports System.Globalization
Imports System.Resources

Imports elvobex.lib
Imports elvobex.lib.ex


Namespace languages
''' <summary>
''' lookup of localized texts from the "elvobex.manager.NFStrings" resources. Every public
''' member locks syncObj, so lookups run one at a time.
''' </summary>
Public Module Languages

    Friend rmStrings As ResourceManager
    Public ReadOnly syncObj As New Object


    Public Sub Initialize()
        SyncLock syncObj
            ' Only the first call creates the manager, and later calls keep the existing instance.
            If rmStrings Is Nothing Then
                rmStrings = New ResourceManager("elvobex.manager.NFStrings", System.Reflection.Assembly.GetExecutingAssembly)
            End If
        End SyncLock
    End Sub


    <NonGuiThread()> _
    Public Function GetString(ByRef ResID As Integer, ByVal ParamArray params() As Object) As String
        Dim s As String
        SyncLock syncObj
            Dim bLowerCase As Boolean = False, bPluralForm As Boolean = False
            ' Numeric IDs get the "str" prefix, so ID 12 looks up "str12", while the string
            ' overloads use the ID as given.
            DoConvertAll(s, bLowerCase, bPluralForm, "str" & ResID, params)

            GetString = Trim(s)
        End SyncLock
    End Function


    <NonGuiThread()> _
    Public Function GetString(ByRef idStr As String, ByVal ParamArray params() As Object) As String
        Dim s As String
        SyncLock syncObj
            DoConvertAll(s, False, False, idStr, params)

            GetString = Trim(s)
        End SyncLock
    End Function


    <NonGuiThread()> _
    Public Function ReplaceString(ByVal src As String, ByVal match As String, ByRef idStr As String, ByVal ParamArray params() As Object) As String
        Dim s As String

        SyncLock syncObj
            ' The resource is looked up only when match occurs, and then every occurrence is
            ' replaced by the trimmed text.
            If src.Contains(match) = True Then
                DoConvertAll(s, False, False, idStr, params)
                ReplaceString = src.Replace(match, Trim(s))
            Else
                ReplaceString = src
            End If

        End SyncLock
    End Function


    <NonGuiThread()> _
    Public Function GetString2(ByRef idStr As String, ByVal toLowerCase As Boolean, ByVal toPluralForm As Boolean, ByVal ParamArray params() As Object)
        Dim s As String
        SyncLock syncObj
            DoConvertAll(s, toLowerCase, toPluralForm, idStr, params)

            GetString2 = Trim(s)
        End SyncLock
    End Function


    ''' <summary>
    ''' The form most callers use: the flags may be left off, and then no parameters are passed.
    ''' </summary>
    <NonGuiThread()> _
    Public Function GetString2(ByRef idStr As String, Optional ByVal toLowerCase As Boolean = False, Optional ByVal toPluralForm As Boolean = False)
        ' An empty array has UBound -1, so DoConvertParams fills no placeholders.
        Return GetString2(idStr, toLowerCase, toPluralForm, New Object() {})
    End Function


    <NonGuiThread()> _
    Private Function InternalGetString(ByVal resId As String)
        Return Util.OptimizedGetStringResource(rmStrings, resId)
    End Function


    <NonGuiThread()> _
    Private Sub DoConvertAll(ByRef convert As String, ByVal toLowerCase As Boolean, ByVal toPluralForm As Boolean, ByRef ResID As String, ByRef params() As Object)
        SyncLock syncObj
            Dim s As String = InternalGetString(ResID)
            ' A missing or empty resource yields the ID itself, with no parameter or reference
            ' expansion.
            If s = "" Then
                s = ResID 'Cobsistent behaviour
                convert = s
                Exit Sub
            End If

            ' Parameters are filled before references, so "%0"-style placeholders are gone before
            ' the loop treats the remaining "%" signs as reference starts.
            DoConvertParams(s, ResID, params)

            ' Each pass resolves the references in the current text, and a resolved text that
            ' itself contains "%name" is expanded by the next pass.
            While s.IndexOf("%") >= 0
                DoConvertReferences(s, toLowerCase, toPluralForm, ResID, params)
            End While

            convert = s
        End SyncLock
    End Sub


    <NonGuiThread()> _
    Private Sub DoConvertParams(ByRef s As String, ByRef ResID As String, ByRef params() As Object)
        SyncLock syncObj
            Dim i As Integer, ub As Integer, item As Object, placeHolder As String

            ub = UBound(params)

            ' Each params(i) replaces every "%i": "Copy %0 to %1" with {"a", "b"} becomes "Copy a
            ' to b".
            For i = 0 To ub
                item = params(i)

                placeHolder = "%" & i
                s = Replace(s, placeHolder, item)
            Next
        End SyncLock
    End Sub


    <NonGuiThread()> _
    Private Sub DoConvertReferences(ByRef convert As String, ByVal toLowerCase As Boolean, ByVal toPluralForm As Boolean, ByRef ResID As String, ByRef params() As Object)
        SyncLock syncObj
            Dim index As Integer, s As String
            Dim InRef As Boolean
            Dim refstring As String
            Dim referenceLines As New ArrayList

            ' A reference runs from a "%" up to the next line feed, carriage return, tab or space,
            ' and a "%" met inside a reference stays part of it, which makes "%%file" one
            ' reference.
            For index = 0 To (convert.Length - 1)
                If convert.Substring(index, 1) = "%" And InRef = False Then
                    InRef = True
                    referenceLines.Add("%")
                    Continue For
                End If
                If convert.Substring(index, 1).IndexOfAny(New Char() {ControlChars.Lf, ControlChars.Cr, ControlChars.Tab, " "c}) >= 0 Then
                    InRef = False
                    Continue For
                End If

                If InRef = True Then
                    referenceLines.Item(referenceLines.Count - 1) &= convert.Substring(index, 1)
                End If
            Next
            ' The leading "%" signs are dropped before the lookup. In plural form a "%%" reference
            ' gets an "s" appended, so "%%file" looks up "files". Every occurrence of the
            ' reference is replaced. A lone "%" waits until no named reference is left in the text.
            Dim hasNamed As Boolean
            For Each refstring In referenceLines
                If refstring.TrimStart("%"c) <> "" Then hasNamed = True
            Next
            For Each refstring In referenceLines
                If hasNamed AndAlso refstring.TrimStart("%"c) = "" Then Continue For
                ' Resetting s keeps a failed lookup from reusing the previous reference's text.
                s = Nothing
                Try
                    If toPluralForm AndAlso refstring.StartsWith("%%", StringComparison.Ordinal) Then
                        s = InternalGetString(refstring.TrimStart("%"c) & "s")
                    Else
                        s = InternalGetString(refstring.TrimStart("%"c))
                    End If
                    If toLowerCase = True Then s = s.ToLower()
                Catch
                End Try
                ' If the lookup threw, s is Nothing and String.Replace removes the reference from
                ' the text.
                convert = convert.Replace(refstring, s)
            Next
        End SyncLock
    End Sub


    <NonGuiThread()> _
    Public Function HasString(ByVal idStr As String) As Boolean
        SyncLock syncObj

            Dim s As String
            Try
                ' As in the numeric GetString, the ID gets the "str" prefix, and a failing lookup
                ' is swallowed, so the function then returns its default False.
                s = InternalGetString("str" & idStr)
            Catch

            End Try

            If s <> "" Then Return True
        End SyncLock
    End Function


    ''' <summary>
    ''' Returns the currently used UI language of Windows.
    ''' </summary>
    <NonGuiThread()> _
    Public Function GetSystemCulture() As CultureInfo
        SyncLock syncObj
            ' InstalledUICulture is the UI culture of the installed operating system, independent
            ' of the current thread's culture.
            Return CultureInfo.InstalledUICulture
        End SyncLock
    End Function

End Module
End Namespace
