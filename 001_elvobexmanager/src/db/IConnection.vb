' Declares the ADO-based database connection contract: opening and closing the connection and
' project, version and license checks, recordset creation and transaction control. It also exposes
' capability flags that callers consult before choosing SQL features.
Imports System
Imports ADODB
Imports elvobex.lib

Namespace db
    Public Interface IConnection
        Sub CloseConnection()
        Sub CloseStructure()
        ''' <summary>
        ''' Both flags are optional, so a bare call asks for a recordset not meant for write access
        ''' but meant for a transaction.
        ''' </summary>
        Function CreateGenericRS(optional forWriteAccess as Boolean = False, optional forTransaction as Boolean = True) as recordset
		Function CheckVersion(byRef wasClosed as Boolean) as Boolean
		Function OpenConnection() as Boolean
		Function OpenProject() as Boolean

        ReadOnly Property ConnectionOpen as Boolean
        ReadOnly Property AdoCon() as ADODB.Connection
        ReadOnly Property ReadOnlyMedium as Boolean
        ReadOnly Property InfoTableWritable as Boolean
        ReadOnly Property SupportsNativeSeek as Boolean
        ReadOnly Property SupportsIdentityInsert as Boolean
        ReadOnly Property OpenSteps as Integer
        ReadOnly Property IsServer as Boolean
        Function SQLDate(varDate As Object) As String
		Function ConvertError(adoErr as ADODB.Error) as ADOError
		Function SqlTableHints(cursorType as GlobalDeclarations.CursorType) as String
		Function IsUnlicensedReadOnly() as Boolean

        Sub BeginTrans()
        Sub CommitTrans()
        Sub RollbackTrans()
    End Interface
End Namespace
