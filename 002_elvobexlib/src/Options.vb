' Stores option values either in an INI file or in the registry behind one abstract base. A
' subclass implements DoIO to move all of its options in one direction, and OptionIO to move one
' keyed value. Any Options object can be installed as myOverrides. It is consulted first: a
' successful read from it wins, and a write is skipped when it already holds the key.
' ApplyDefaults uses this by installing another Options as the override and running a read pass.
' IniOptions adds numbered string lists and Base64 TripleDES passwords on top of OptionIO.
' RegOptions maps sections to subkeys under a root and a path.
Imports Microsoft.Win32
Imports System.IO

#Region "Option classes"

Public MustInherit Class Options

#Region "IO Functions"
    ''' <summary>
    ''' Subclasses walk every option here, calling OptionIO for each one. ApplyDefaults depends on
    ''' this read pass.
    ''' </summary>
    Protected MustOverride Sub DoIO(ByVal dir As nfIODirEnum)
    ''' <summary>
    ''' The base version has an empty body, so it returns False and leaves value as it was.
    ''' </summary>
    Protected Friend Overridable Function OptionIO(ByVal ioDir As nfIODirEnum, ByRef value As Object, ByVal key As String, ByVal defaultValue As Object, Optional ByVal section As String = Nothing) As Boolean

    End Function
    Public Overridable Function ReadStringList(ByVal key As String, ByVal count As Integer, Optional ByVal section As String = Nothing) As ArrayList

    End Function

    ' speichert eine Liste aus Strings im Ini-File
    Public Overridable Sub WriteStringList(ByVal list As ArrayList, ByVal listLength As Integer, ByVal key As String, Optional ByVal section As String = Nothing)
        'nothing
    End Sub

    ''' <summary>
    ''' The Finally block puts back the previous override even when the read throws. It also undoes
    ''' the reset to Nothing that OptionIO performs in its catch blocks.
    ''' </summary>
    Public Sub ApplyDefaults(ByVal defaults As Options)
        Dim backup = myOverrides
        SetOverrides(defaults)
        Try
            DoIO(nfIODirEnum.nfRead)
        Finally
            SetOverrides(backup)
        End Try
    End Sub

    Protected Overridable Sub SetOverrides(ByVal newOverrides As Options)
        myOverrides = newOverrides
    End Sub


    ' Expand variables like %ProgramFiles% or %USERPROFILE%
    ' If path is null, do nothing.
    Protected Sub SafeExpandPath(ByRef path As String)
        ' A null path is left as Nothing.
        If path Is Nothing Then Return
        Try
            ' If expansion throws, the exception is swallowed and path keeps its original text.
            path = System.Environment.ExpandEnvironmentVariables(path)
        Catch ex As Exception
            ' ignore errors
        End Try
    End Sub


    ''' <summary>
    ''' The aliases all share the two values: Read, reg_Read and nfRead are the same, and Write,
    ''' reg_Write, nfIODirWrite and nfWrite are the same.
    ''' </summary>
    Public Enum nfIODirEnum
        nfRead
        nfWrite
        Read = nfRead
        Write = nfWrite
        reg_Read = nfRead
        reg_Write = nfWrite
        nfIODirWrite = nfWrite
    End Enum
#End Region

#Region "Variables"
    ''' <summary>
    ''' This is a secondary option source consulted before this object's own storage. Nothing means
    ''' there is no override.
    ''' </summary>
    Protected myOverrides As Options
#End Region

End Class

Public Class IniOptions
    Inherits Options

#Region "Private functions"

    ' Passwörter verschlüsseln und in das INI-File speichern
    Protected Function OptionPasswordIO(ByVal d As nfIODirEnum, ByRef pwd As String, ByVal key As String, Optional ByVal section As String = Nothing) As Boolean
        ' On read, Nothing, "" and "0" all give an empty password. Any other text is
        ' Base64-decoded and then decrypted, and any failure there also yields "". On write, a
        ' non-empty password is encrypted and Base64-encoded, and an empty one is stored as "".
        Dim ErgebnisByte() As Byte
        Dim Buf As String
        If d = Options.nfIODirEnum.nfRead Then
            Me.OptionIO(d, Buf, key, "", section)
            If (Buf <> Nothing) AndAlso Buf <> "" AndAlso Buf <> "0" Then
                Try
                    ErgebnisByte = Convert.FromBase64String(Buf)
                    pwd = Cryptography.DecryptWithTripleDES(ErgebnisByte)
                Catch ex As Exception
                    pwd = ""
                End Try
            Else
                pwd = ""
            End If
        Else
            ' In VB, comparing a String with Nothing treats Nothing as "", so both tests here
            ' reject only the empty string.
            If (pwd <> Nothing) AndAlso pwd <> "" Then
                Buf = Convert.ToBase64String(Cryptography.EncryptWithTripleDES(pwd))
            Else
                Buf = ""
            End If
            ' This breaks into an attached debugger if the encoded text is "0", which the read
            ' branch would treat as no password.
            If Buf = "0" Then
                Debugger.Break()
            End If
            Me.OptionIO(d, Buf, key, "", section)
        End If
    End Function

#End Region

#Region "IO Functions"

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub DoIO(ByVal dir As nfIODirEnum)
        ' DoIO only records, before a read, whether the INI file already exists. A write pass, or
        ' a blank IniFileName, leaves IsNewFile unchanged.
        If dir = nfIODirEnum.nfRead AndAlso Not String.IsNullOrEmpty(IniFileName) Then
            If File.Exists(IniFileName) = False Then
                myIsNewFile = True
            Else
                myIsNewFile = False
            End If
        End If

    End Sub

    Protected Friend Overrides Function OptionIO(ByVal ioDir As nfIODirEnum, ByRef value As Object, ByVal key As String, ByVal defaultValue As Object, Optional ByVal section As String = Nothing) As Boolean
        ' With LockFileAgainstEdit set, the first call opens IniFileName for reading and keeps
        ' that stream in myFile across later calls.
        If LockFileAgainstEdit AndAlso myFile Is Nothing Then
            myFile = File.OpenRead(IniFileName)
        End If
        Dim nLength As Integer
        Dim buf As String
        Dim ret As Boolean = True
        ' Both Nothing and "" compare equal to "" here, so either one falls back to the "General"
        ' section.
        If section = "" Then section = DefaultSection
        Dim f As String = IniFileName
        If ioDir = nfIODirEnum.nfWrite Then
            Try
                If Not myOverrides Is Nothing Then
                    ' The override is asked to read the key, with Nothing as its value. If it
                    ' reports a value, the INI file is left untouched and False is returned.
                    If myOverrides.OptionIO(nfIODirEnum.nfRead, Nothing, key, defaultValue, section) Then
                        ' There is an alternative way to write this option, so don't write it to the INI file
                        Return False
                    End If
                End If
            Catch ex As Exception
                ' A failing override is dropped, so later calls go straight to the file, and the
                ' exception is then rethrown.
                myOverrides = Nothing
                Throw
            End Try
            If TypeOf value Is String Then
                buf = CType(value, String)
            Else
                ' Values that are not strings are stored through CInt. For example, True becomes
                ' -1 and is written as "-1".
                buf = CInt(value)
            End If
            nLength = WinAPI.WritePrivateProfileString(section, key, buf, f)
            ' WritePrivateProfileString returns nonzero on success, so the result becomes the
            ' success flag.
            Return nLength <> 0
        Else
            Try
                If Not myOverrides Is Nothing Then
                    If myOverrides.OptionIO(ioDir, value, key, defaultValue, section) Then
                        Return True
                    End If
                End If
            Catch ex As Exception
                myOverrides = Nothing
                Throw
            End Try

            ' The value is read into a buffer of 255 NUL characters, then Util.TrimNull cuts it
            ' down.
            buf = New String(Chr(0), 255)
            nLength = WinAPI.GetPrivateProfileString(section, key, "", buf, Len(buf), f)
            buf = Util.TrimNull(buf)
            ' An empty stored value counts the same as a missing key, so False is returned.
            If buf = "" Then
                ret = False
            End If

            ' The type of defaultValue decides the result type. With default 0, a stored "12"
            ' gives 12, while a missing key gives 0 and returns False. Non-numeric text with a
            ' numeric default makes CInt throw.
            If TypeOf defaultValue Is String Then
                value = buf
                If buf = "" Then
                    value = defaultValue
                Else
                    value = buf
                End If
            Else
                If buf = "" Then
                    value = CInt(defaultValue)
                Else
                    value = CInt(buf)
                End If
            End If

            Return ret
        End If
    End Function

    ' liest einen liste aus strings aus dem Ini-File
    Public Overrides Function ReadStringList(ByVal key As String, ByVal count As Integer, Optional ByVal section As String = Nothing) As ArrayList
        ' Keys are numbered from 1 (key1, key2, ...), and reading stops at the first empty entry
        ' or after count entries. With Dist1="a" and Dist2 empty, the result is ["a"] even if
        ' Dist3 is set.
        If section = "" Then section = DefaultSection
        Dim retList As New ArrayList()
        Dim line As String

        Dim i As Integer = 1
        While i <= count
            line = ""
            Me.OptionIO(nfIODirEnum.nfRead, line, key & CStr(i), "", section)
            If line = "" Then
                Exit While
            End If

            retList.Add(line)
            line = Nothing

            i += 1
        End While

        Return retList
    End Function

    ' speichert eine Liste aus Strings im Ini-File
    Public Overrides Sub WriteStringList(ByVal list As ArrayList, ByVal listLength As Integer, ByVal key As String, Optional ByVal section As String = Nothing)
        If section = "" Then section = DefaultSection
        Dim iPosition As Integer
        ' Entries that are "0" or empty are skipped, and the rest are numbered without gaps. So
        ' ["a","0","b"] is written as key1="a" and key2="b".
        For Each sEntry As String In list
            If sEntry <> "0" And sEntry <> Nothing Then
                iPosition += 1 'immer nur echten Verteiler speichern
                Me.OptionIO(nfIODirEnum.nfWrite, sEntry, key & CStr(iPosition), "", section)
            End If
        Next

        ' delete reamining entries
        While iPosition < listLength
            ' The leftover slots up to listLength are blanked. With 2 entries kept and listLength
            ' 5, key3 to key5 are written as "", so ReadStringList stops at key3.
            iPosition += 1
            Me.OptionIO(nfIODirEnum.nfWrite, "", key & CStr(iPosition), "", section)
        End While
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' This must be set before OptionIO is called, because it is the path handed to the profile API
    ''' calls.
    ''' </summary>
    Public IniFileName As String

    ''' <summary>
    ''' This is meaningful only after a read pass through DoIO.
    ''' </summary>
    Public ReadOnly Property IsNewFile() As Boolean
        Get
            Return myIsNewFile
        End Get
    End Property

    ' If True, opens the file in read-only mode
    Public LockFileAgainstEdit As Boolean
#End Region

#Region "Variables"
    Protected myFile As FileStream
    Private Const DefaultSection As String = "General"
    Protected myIsNewFile As Boolean
#End Region

End Class

Public Class RegOptions
    Inherits Options


#Region "IO Functions"
    Protected Friend Overrides Function OptionIO(ByVal ioDir As nfIODirEnum, ByRef value As Object, ByVal key As String, ByVal defaultValue As Object, Optional ByVal section As String = Nothing) As Boolean


        Dim cKey As RegistryKey
        Dim ret As Boolean = True
        Dim subKeyPath As String
        Dim buf As Object
        ' The override is consulted before any registry access, in both directions, with the same
        ' rules as IniOptions.
        If (Not myOverrides Is Nothing) Then
            Try
                If ioDir = nfIODirEnum.nfRead Then
                    If myOverrides.OptionIO(ioDir, value, key, defaultValue, section) Then Return True
                ElseIf ioDir = nfIODirEnum.nfWrite Then
                    ' If the overriding options already have a value for this option, don't overwrite it
                    If myOverrides.OptionIO(nfIODirEnum.nfRead, Nothing, key, defaultValue, section) Then
                        ' There is an alternative way to write this option, so don't write it to the registry
                        Return False
                    End If
                End If
            Catch ex As Exception
                myOverrides = Nothing
                Throw
            End Try
        End If
        ' An empty section uses RegPath itself. Otherwise the section becomes a child key; for
        ' example, RegPath "Software\App" with section "Db" gives "Software\App\Db".
        If section = "" Then subKeyPath = RegPath Else subKeyPath = RegPath & "\" & section

        Try
            If ioDir = nfIODirEnum.nfRead Then
                ' A read opens the subkey read-only, and a missing subkey gives Nothing. GetValue
                ' below then throws, and its catch returns the default with False. A write creates
                ' the subkey or opens it if it exists.
                cKey = RegRoot.OpenSubKey(subKeyPath, False)
            Else
                cKey = RegRoot.CreateSubKey(subKeyPath)
            End If
        Catch ex As Exception When ioDir = nfIODirEnum.nfRead
            value = defaultValue
            Return False
        End Try

        If ioDir = nfIODirEnum.nfWrite Then
            If TypeOf value Is String Then
                buf = value
            Else
                ' Values that are not strings are stored as the text of their CInt, so the
                ' registry always receives a string.
                buf = CStr(CInt(value))
            End If
            cKey.SetValue(key, buf)
        Else
            Try
                ' When the key exists but the value name is missing, GetValue returns defaultValue
                ' and ret stays True, unlike the INI read.
                value = cKey.GetValue(key, defaultValue)
            Catch ex As Exception
                value = defaultValue
                ret = False
            End Try
        End If
        ' The key handle is closed at the end of each call.
        If Not cKey Is Nothing Then
            cKey.Close()
        End If

        Return ret
    End Function


#End Region

#Region "Properties"
    Public ReadOnly Property RegRoot() As RegistryKey
        Get
            Return myRegRoot
        End Get
    End Property

    Public ReadOnly Property RegPath() As String
        Get
            Return myRegPath
        End Get
    End Property
#End Region

#Region "Variables"
    Protected myRegRoot As RegistryKey
    Protected myRegPath As String
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Subclasses supply the root and the path. Both are read again on every OptionIO call, so
    ''' ChangeRegRoot and ChangeRegPath affect the next call.
    ''' </summary>
    Protected Sub New(ByVal regRoot As RegistryKey, ByVal regPath As String)
        Me.myRegRoot = regRoot
        Me.myRegPath = regPath
    End Sub

    Protected Sub ChangeRegRoot(ByVal newRoot As RegistryKey)
        myRegRoot = newRoot
    End Sub

    Protected Sub ChangeRegPath(ByVal newPath As String)
        myRegPath = newPath
    End Sub

    ''' <summary>
    ''' Nothing is walked here. A subclass must override DoIO for ApplyDefaults to read any option.
    ''' </summary>
    Protected Overrides Sub DoIO(ByVal dir As nfIODirEnum)
        ' No default action
    End Sub
#End Region
End Class
#End Region
