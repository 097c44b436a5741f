' Stand-in for ADO (ADODB): the enumerations the callers name, with ADO's numeric values.
Namespace ADODB

    ''' <summary>
    ''' Each enum holds only some of ADO's members (AffectEnum has no adAffectGroup or adAffectAll,
    ''' for example); the members present carry ADO's values.
    ''' </summary>
    Public Enum AffectEnum
        adAffectCurrent = 1
    End Enum

    Public Enum BookmarkEnum
        adBookmarkCurrent = 0
        adBookmarkFirst = 1
        adBookmarkLast = 2
    End Enum

    Public Enum CommandTypeEnum
        adCmdUnspecified = -1
        adCmdText = 1
        adCmdTable = 2
        adCmdTableDirect = 512
    End Enum

    <Flags>
    Public Enum ConnectModeEnum
        adModeUnknown = 0
        adModeRead = 1
        adModeWrite = 2
        adModeReadWrite = 3
        adModeShareDenyRead = 4
        adModeShareDenyWrite = 8
        adModeShareExclusive = 12
        adModeShareDenyNone = 16
    End Enum

    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum EditModeEnum
        adEditNone = 0
        adEditInProgress = 1
        adEditAdd = 2
    End Enum

    Public Enum FilterGroupEnum
        adFilterNone = 0
    End Enum

    Public Enum IsolationLevelEnum
        adXactReadCommitted = 4096
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Enum RecordStatusEnum
        adRecOK = 0
        adRecDeleted = 4
        adRecDBDeleted = 262144
    End Enum

    Public Enum ResyncEnum
        adResyncAllValues = 2
    End Enum

    Public Enum SeekEnum
        adSeekFirstEQ = 1
    End Enum

End Namespace
