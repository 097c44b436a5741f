' Manages a single ADO connection to a Jet database file. Opening tries the requested mode first;
' if that fails, it makes one more attempt with shared deny-write access, then records whether the
' result is read-only and tunes Jet locking and commit properties. OpenStructureFile stores the
' path and access flags and hands this object to the session to open the project. OpenStructure
' checks node-count limits. CheckVersion either converts an old database, which closes the
' connection and can change the file path, or checks that the application meets the database's
' minimum version.
Imports System.IO
Imports System.Text
Imports elvobex.lib
Imports elvobex.lib.ex
Imports elvobex.lib.conversion
Imports elvobex.recordplugins
Imports elvobex.manager.languages

Namespace db

''' <summary>
''' Holds one ADO connection at a time; myConnectionOpen guards closing and GetConnection, so it has
''' to stay in step with myConnection.
''' </summary>
Public Class JetConnection
  Implements IConnection

#Region " Attributes "

  Protected myConnection As ADODB.Connection
  ''' <summary>
  ''' True only between a successful OpenConnection and the next CloseConnection; CloseConnection
  ''' does nothing while it is False.
  ''' </summary>
  Protected myConnectionOpen As Boolean
  Protected myFilePath As String

  Protected myDB As DbMain
  Protected myPrivileged As Boolean

  ''' <summary>
  ''' Set by OpenConnection when the granted mode lacks write access or the deny-write fallback was
  ''' used; InfoTableWritable and IsUnlicensedReadOnly depend on it.
  ''' </summary>
  Protected myReadOnlyMedium As Boolean
  Protected myReplicable As Boolean
  Protected myReplicaGroupID As Boolean
  Protected myExclusiveMode As Boolean
  ''' <summary>
  ''' Holds the requested mode before opening and is replaced by the mode the provider reports
  ''' afterwards.
  ''' </summary>
  Protected myAdoMode As ADODB.ConnectModeEnum
  Protected myResetPassword As Boolean

#End Region ' Attributes

#Region " Properties "

  Public Const OPEN_STEPS As Integer = 20
  Public ReadOnly Property OpenSteps() As Integer Implements IConnection.OpenSteps
    Get
      Return OPEN_STEPS
    End Get
  End Property

  Public ReadOnly Property ResetPassword() As Boolean
    Get
      Return myResetPassword
    End Get
  End Property

  Public ReadOnly Property AdoMode() As ADODB.ConnectModeEnum
    Get
      Return myAdoMode
    End Get
  End Property

  Public ReadOnly Property ExclusiveMode() As Boolean
    Get
      Return myExclusiveMode
    End Get
  End Property

  Public ReadOnly Property ReplicaGroupID() As String
    Get
      Return myReplicaGroupID
    End Get
  End Property

  Public ReadOnly Property Privileged() As Boolean
    Get
      Return myPrivileged
    End Get
  End Property

  Public ReadOnly Property ReadOnlyMedium() As Boolean Implements IConnection.ReadOnlyMedium
    Get
      Return myReadOnlyMedium
    End Get
  End Property

  Public ReadOnly Property FilePath() As String
    Get
      Return myFilePath
    End Get
  End Property

#End Region ' Properties

#Region " Connection Methods "

  ''' <summary>
  ''' Returns True or throws: every failure, including one on the retry path, leaves as an exception
  ''' built by myDB.ConvertException.
  ''' </summary>
  Friend Function OpenConnection() As Boolean _
      Implements IConnection.OpenConnection

    Dim connectProperties As String
    Dim tryBelow42 As Boolean
    Dim retry As Boolean

    With myDB
      .Progress(Languages.GetString("LoadStatusConnectDB"))
      If ExclusiveMode Then
        myAdoMode = ADODB.ConnectModeEnum.adModeShareExclusive
      Else
        myAdoMode = ADODB.ConnectModeEnum.adModeReadWrite
      End If
      .Progress(Nothing)

      ' Reset before each open so a read-only result from an earlier connection does not carry
      ' over.
      myReadOnlyMedium = False
      ' With ResetPassword, the extra property asks Jet to set an empty new database password as
      ' part of opening.
      If ResetPassword Then
        connectProperties = "Jet OLEDB:New Database Password=;"
      End If

      ' Reopening while a connection is open warns the user and then closes the old connection, so
      ' only one is ever held.
      If myConnectionOpen Then
        MsgBox2(myDB.AppWindow, _
                Languages.GetString(433, myFilePath), _
                MsgBoxStyle.OkOnly, _
                Nothing)
        CloseConnection()
      End If

      Try
        myConnection = New ADODB.Connection()
        With myConnection
          .ConnectionString = _
            "Provider=Microsoft.Jet.OLEDB.4.0;" & _
            "Jet OLEDB:Database Password=<JET_DATABASE_PASSWORD>;" & _
            "Data Source=" & myFilePath & ";" & _
            connectProperties
          .CursorLocation = ADODB.CursorLocationEnum.adUseServer
          .Mode = AdoMode

          'LockMode & bulk locks on medium level
          '^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^
          .Properties("Jet OLEDB:Database Locking Mode").Value = 1
          'default is 1 = newConnections: bulk locks are possible and allowed

          '2 = bulk Locks are impossible
          '   -> must be set on file level: 0 = threadTransactions, 2 = globalBulkTransaction

          .Properties("Jet OLEDB:Global Bulk Transactions").Value = 2

          'further initialisation
          'lock retry etc. minimum in unattended batch

          Do
            ' At most two attempts are made: the first failure switches to deny-write sharing and
            ' sets retry, and a second failure is thrown.
            Try
              .Open()
              Exit Do
            Catch comEx As Runtime.InteropServices.COMException
              Dim ex As NfException
              Dim accEx As DBAccessException

              ex = myDB.ConvertException("JetConnection.OpenConnection", comEx, Nothing)
              accEx = TryCast(ex, DBAccessException)
              ' Errors flagged by IsJetExclusiveLockError are thrown on the first attempt without
              ' trying a different mode.
              If retry OrElse Not (accEx Is Nothing) AndAlso _
                  accEx.ADOException.IsJetExclusiveLockError() Then
                Throw ex
              End If

              retry = True

              ' The fallback to adModeShareDenyWrite is noted in tryBelow42, which later forces
              ' the connection to count as read-only.
              If Not .Mode = ADODB.ConnectModeEnum.adModeShareDenyWrite And Not tryBelow42 Then
                .Mode = ADODB.ConnectModeEnum.adModeShareDenyWrite
                tryBelow42 = True
              Else
                If Not .Mode = ADODB.ConnectModeEnum.adModeRead Then
                  .Mode = ADODB.ConnectModeEnum.adModeRead
                End If
              End If
            End Try
          Loop While retry
          ' Reads back the mode the provider actually granted, which can differ from the one
          ' requested.
          myAdoMode = .Properties("Mode").Value

          'Check the mode
          '^^^^^^^^^^^^^^
          If ((((myAdoMode And _
                 ADODB.ConnectModeEnum.adModeRead) <> 0 And _
                (myAdoMode And _
                    ADODB.ConnectModeEnum.adModeWrite) = 0) Or _
               tryBelow42)) Then

            ' With ADO flag values, a reported mode of 1 (read) has the read bit but no write bit
            ' and lands here; 3 (read/write) keeps the medium writable unless the deny-write
            ' fallback was used.
            myReadOnlyMedium = True
          End If

          'set lock details, escalate to minimum in unattended batch
          .Properties("Jet OLEDB:Lock Retry").Value = 0
          .Properties("Jet OLEDB:Lock Delay").Value = 0

          .Properties("Jet OLEDB:Flush Transaction Timeout").Value = 0
          .Properties("Jet OLEDB:Shared Async Delay").Value = 0
          .Properties("Jet OLEDB:Implicit Commit Sync").Value = True
          .Properties("Jet OLEDB:Transaction Commit Mode").Value = 1 'lazy commits: there is no write Transaction ID needed
        End With
        ' The connection is marked open only after every property is set, so a failure in between
        ' leaves the flag False and CloseConnection will not touch it.
        myConnectionOpen = True
        Return True
      Catch ex As Exception
        ' Any failure, including the error rethrown from the open loop, is wrapped again with this
        ' method's context.
        Throw myDB.ConvertException("JetConnection.OpenConnection failed", ex, Nothing)
      End Try
    End With
  End Function

  Protected Sub CloseConnection() Implements IConnection.CloseConnection
    ' Errors while closing are ignored, so the flag and the reference are still cleared
    ' afterwards.
    On Error Resume Next
    If myConnectionOpen Then
      myConnection.Close()
      myConnectionOpen = False
      myConnection = Nothing
      ' A forced collection plus waiting for finalizers lets the released ADO wrappers be
      ' finalized before returning, for example before CheckVersion hands the closed file to the
      ' converter.
      GC.Collect()
      GC.WaitForPendingFinalizers()
    End If
  End Sub

  ''' <summary>
  ''' Returns Nothing when no connection is open, whereas AdoCon returns the field as it stands.
  ''' </summary>
  Friend Function GetConnection() As ADODB.Connection
    If myConnectionOpen Then _
      Return myConnection
  End Function

#End Region ' Connection Methods

#Region " New "

  Public Sub New(ByVal session As DbMain)
    myDB = session
  End Sub

#End Region ' New

#Region " Writing "

  Public ReadOnly Property AdoCon() As ADODB.Connection Implements IConnection.AdoCon
    Get
      Return myConnection
    End Get
  End Property

  Public ReadOnly Property ConnectionOpen() As Boolean Implements IConnection.ConnectionOpen
    Get
      Return myConnectionOpen
    End Get
  End Property

  ''' <summary>
  ''' Builds an unopened recordset bound to the current connection with a keyset cursor; write
  ''' access uses pessimistic locking, otherwise the recordset is read-only.
  ''' </summary>
  Protected Function CreateGenericRS( _
      Optional ByVal forWriteAccess As Boolean = False, _
      Optional ByVal forTransaction As Boolean = True _
      ) As ADODB.Recordset Implements IConnection.CreateGenericRS

    Dim rs As ADODB.Recordset

    rs = New ADODB.Recordset()
    With rs
      .ActiveConnection = AdoCon
      If forWriteAccess Then
        .LockType = ADODB.LockTypeEnum.adLockPessimistic
      Else
        .LockType = ADODB.LockTypeEnum.adLockReadOnly
      End If
      .CursorType = ADODB.CursorTypeEnum.adOpenKeyset
    End With

    ' Keeps the recordset usable after a CommitTrans on the connection instead of having it
    ' closed.
    rs.Properties("Preserve On Commit").Value = True
    Return rs
  End Function

#End Region ' Writing

#Region " Open Structure "

  ''' <summary>
  ''' ExclusiveMode and the file path are stored before the session opens the project because
  ''' OpenConnection reads them; the privileged flag is applied only when the user may author.
  ''' Returns the session's OpenProject result.
  ''' </summary>
  Public Function OpenStructureFile( _
      ByRef sFilePath As String, _
      ByVal silentInternal As Boolean, _
      ByVal readOnlyMode As Boolean, _
      Optional ByVal exclusiveMode As Boolean = False, _
      Optional ByVal privileged As Boolean = False, _
      Optional ByVal progressUI As IProgressUI = Nothing _
      ) As Boolean

    With myDB
      .Access.ReadOnly = readOnlyMode
      If .UserAccess.AllowAuthoring Then _
        .Access.Privileged = privileged
      myExclusiveMode = exclusiveMode
      myFilePath = sFilePath
      .SetProgressUI(progressUI)
      .SetActiveConnection(Me)
      Return .OpenProject(exclusiveMode, silentInternal)
    End With
  End Function

  ''' <summary>
  ''' Returns False only when the node count exceeds the limit and ApplyMaxNodeCountToRead is set;
  ''' without that flag the project is switched to read-only and still opens.
  ''' </summary>
  Friend Function OpenStructure() As Boolean Implements IConnection.OpenProject

    Dim currentNodeCount As Integer
    Dim msgId As Object
    Dim cloneUser As Boolean

    With myDB
      ' Node limits are checked only for writable opens; read-only opens skip straight to the end.
      If Not .Access.ReadOnly Then
        currentNodeCount = .GetNodeCount()

        ' With a limit of 1000 and a warning level of 800, 1200 nodes takes this branch while 900
        ' nodes only shows the informational message.
        If currentNodeCount > .UserAccess.MaxNodeCountLimit Then
          If .UserAccess.ApplyMaxNodeCountToRead Then
            msgId = "AlertLicenseMaxSizeReached"
            cloneUser = True
          Else
            msgId = 1302
            .Access.ReadOnly = True
          End If

          MsgBox2(.AppWindow, _
              Languages.GetString( _
                  msgId, _
                  currentNodeCount, _
                  .UserAccess.MaxNodeCountJet, _
                  .UserAccess.MaxNodeCountLimit _
                  ), _
              MsgBoxStyle.Exclamation, _
              Languages.GetString(1303) _
              )
        ElseIf currentNodeCount > .UserAccess.MaxNodeCountWarning Then
          If .UserAccess.ApplyMaxNodeCountToRead Then
            msgId = "AlertLicenseMaxSize"
          Else
            msgId = 1301
          End If

          MsgBox2(.AppWindow, _
              Languages.GetString( _
                  msgId, _
                  currentNodeCount, _
                  .UserAccess.MaxNodeCountJet, _
                  .UserAccess.MaxNodeCountLimit _
                  ), _
              MsgBoxStyle.Information, _
              Languages.GetString(1303) _
              )
        End If
      End If

      .Progress(Nothing)
      Return Not cloneUser
    End With
  End Function

#End Region ' Open Structure

#Region " Version "

  Friend Function CheckVersion( _
      ByRef bClosed As Boolean, _
      ByVal silentInternal As Boolean, _
      ByRef newName As String _
      ) As Boolean

    Dim dbVer As Object
    Dim assyVer As String
    Dim minViewerVer As String
    Dim conv4 As Boolean
    Dim convert As Boolean

    'check Db version < Assy version
    dbVer = myDB.Properties.DbVersion
    If String.IsNullOrEmpty(dbVer) Then
      convert = True
      conv4 = True
    ElseIf Util.VerLessThan(dbVer, "4.0.0.162") Then
      conv4 = Util.VerLessThan(dbVer, "4.0.0.0")
      convert = True
    End If

    If convert Then
      ' The paste-settings check runs only for pre-4.0 databases and can cancel the open before
      ' anything is closed.
      If conv4 AndAlso Not ManagerServices.CheckWbPasteSettings(myDB.AppWindow) Then _
        Return False

      ' bClosed tells the caller that the connection has been closed for conversion.
      bClosed = True
      CloseConnection()
      newName = ConvLibrary.DoConvertDatabase(myDB.AppWindow, _
          FilePath, silentInternal, myDB.DocFolder, myDB.GetProgressUI())
      ' An empty name from the converter fails the whole check.
      If newName = "" Then
        Return False
      End If
    Else
      'actually check whether the Db requires a more recent reader
      minViewerVer = myDB.Properties.MinViewerVersion
      assyVer = ManagerServices.GetVersionString()

      ' Fails when the database demands a newer version than the running application, for example
      ' a minimum of 4.1 against an application at 4.0.
      If Util.VerLessThan(assyVer, minViewerVer) Then
          MsgBox2(myDB.AppWindow, _
              Languages.GetString(602, minViewerVer, assyVer), _
              MsgBoxStyle.Exclamation, _
              Languages.GetString(603) _
              )

        Return False
      End If
    End If
    Return True
  End Function

  Public Sub CloseStructure() Implements IConnection.CloseStructure
    myPrivileged = False
  End Sub

  ''' <summary>
  ''' Passes the session's SilentInternal flag and, after a conversion, points FilePath at the
  ''' converted file so that later opens use it.
  ''' </summary>
  Public Function CheckVersion( _
      ByRef wasClosed As Boolean _
      ) As Boolean Implements IConnection.CheckVersion

    Dim newName As String

    If Not CheckVersion(wasClosed, _
                        myDB.SilentInternal, _
                        newName) Then _
      Return False

    If newName <> "" Then _
      myFilePath = newName

    Return True
  End Function

#End Region ' Version

  Public ReadOnly Property SupportsNativeSeek() As Boolean Implements IConnection.SupportsNativeSeek
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Produces a Jet date literal delimited by #, in month/day/year order. A value whose date part
  ''' equals itself has no time and gets the short form; any other date also gets hours, minutes and
  ''' seconds. Non-dates return Nothing.
  ''' </summary>
  Public Function SQLDate(ByVal varDate As Object) As String Implements IConnection.SQLDate
    If IsDate(varDate) Then
      If (DateValue(CType(varDate, String)) = varDate) Then
        Return Format(varDate, "\#MM\/dd\/yyyy\#")
      Else
        Return Format(varDate, "\#MM\/dd\/yyyy HH\:mm\:ss\#")
      End If
    End If
  End Function

#Region " Errors "

  Protected Function ConvertError(ByVal adoError As ADODB.Error) As ADOError Implements IConnection.ConvertError
    Return JetError.ConvertJetError(adoError)
  End Function

  ''' <summary>
  ''' Holds a provider error split into Jet general and specific codes, plus the DAO number taken
  ''' from SQLState; GetKey turns that number into a lookup key.
  ''' </summary>
  Public Class JetError
    Inherits ADOError

    Public MainError As Integer
    Public SubError As Integer
    Public DaoError As Integer
    Public Description As String

    Public Overrides Function GetKey() As String
      Return "dao" & DaoError
    End Function

    Public Overrides Function ToString() As String
      Dim sb = New StringBuilder()
      sb.Append("DAO Error: " & DaoError & vbNewLine)
      sb.Append("Jet General Error: " & MainError & vbNewLine)
      sb.Append("Jet Specific Error: " & SubError & vbNewLine)
      sb.Append(Description)
      Return sb.ToString()
    End Function

    ''' <summary>
    ''' Instances come only from ConvertJetError.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function ConvertJetError(ByVal aderr As ADODB.Error) As JetConnection.JetError
      Dim jeterr As JetError
      Dim mainErr, subErr As Integer
      Dim ifSign As Integer
      Dim longErr As Integer

      jeterr = New JetError()
      longErr = aderr.NativeError
      If longErr < 0 Then
        ifSign = -1
      Else
        ifSign = 1
      End If

      ' The low 16 bits of the absolute native error give the general code and the next 16 bits
      ' the specific code, both keeping the original sign: 196610 = 3 * 65536 + 2 gives 2 and 3,
      ' and -196610 gives -2 and -3.
      mainErr = ((Math.Abs(longErr)) And 65535L) * ifSign 'absolute of longErr to circumvent .Net overflow detection for negative nums
      subErr = (((Math.Abs(longErr) \ 65536) And 65535) * ifSign)

      jeterr.MainError = mainErr
      jeterr.SubError = subErr
      ' SQLState has to hold a numeric string here, otherwise Convert.ToInt32 throws.
      jeterr.DaoError = Convert.ToInt32(aderr.SQLState)
      jeterr.Description = aderr.Description
      Return jeterr
    End Function

  End Class

#End Region ' Errors

  Public ReadOnly Property SupportsIdentityInsert() As Boolean Implements IConnection.SupportsIdentityInsert
    Get
      Return True
    End Get
  End Property

  Public ReadOnly Property IsServer() As Boolean Implements IConnection.IsServer
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Returns a single space for every cursor type, so callers can splice it into SQL text
  ''' unchanged.
  ''' </summary>
  Public Function SqlTableHints(ByVal cursorType As GlobalDeclarations.CursorType) As String Implements IConnection.SqlTableHints
    Return " "
  End Function

  ''' <summary>
  ''' Transaction calls go straight to the ADO connection, which therefore has to be open.
  ''' </summary>
  Public Sub BeginTrans() Implements IConnection.BeginTrans
    AdoCon.BeginTrans()
  End Sub

  Public Sub CommitTrans() Implements IConnection.CommitTrans
    AdoCon.CommitTrans()
  End Sub

  Public Sub RollbackTrans() Implements IConnection.RollbackTrans
    AdoCon.RollbackTrans()
  End Sub

  Public ReadOnly Property InfoTableWritable() As Boolean Implements IConnection.InfoTableWritable
    Get
      Return Not myReadOnlyMedium
    End Get
  End Property

  ''' <summary>
  ''' The checks run in order: a writable medium is never unlicensed read-only; a read-only medium
  ''' whose file lacks the read-only attribute is. Otherwise, a missing UNC form or one shorter than
  ''' two characters counts, a drive-letter colon in second place does not, and anything else
  ''' counts.
  ''' </summary>
  Public Function IsUnlicensedReadOnly() As Boolean Implements IConnection.IsUnlicensedReadOnly
    Dim uncpath As String

    'x86Free readonly
    '^^^^^^^^^^^^^^^^
    'readonly
    If Not ReadOnlyMedium Then _
      Return False

    'readwrite
    If (File.GetAttributes(FilePath) And FileAttributes.ReadOnly) = 0 Then _
      Return True

    'unc path (invalid)
    uncpath = Util.GetUNCPath(FilePath)
    If uncpath Is Nothing OrElse uncpath.Length < 2 Then _
      Return True

    'unc path (valid)
    If uncpath.Substring(1, 1) = ":" Then _
      Return False

    Return True
  End Function

End Class

End Namespace
