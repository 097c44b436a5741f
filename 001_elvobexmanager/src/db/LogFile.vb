' Keeps the Log table open as a writable recordset and ages its rows by mode. InitLog has to run
' before PerformLogMaintenance or CloseLog, since both use the recordset it creates.
Imports elvobex.lib

Namespace db

 Public Class LogFile

  Public Enum LogModeEnum As Integer
   Read
   Write
  End Enum

   Public Enum LogActionEnum As Integer
    EditRecord
    NewRecord
    DeleteRecord
    DeleteNodeAlone
    ReadRecord
   End Enum

   Protected db As DbMain
   Protected rs As ADODB.Recordset
   Private ReadAccessLogAgingPeriod As Long = 21
   Private WriteAccessLogAgingPeriod As Long = 728

   Public Sub InitLog(ByVal db As DbMain)
    Me.db = db
    rs = db.CreateGenericRS(True, True, False, True)
    rs.Open("Log", Options:=ADODB.CommandTypeEnum.adCmdTableDirect)
   End Sub

   ''' <summary>
   ''' Errors on closing are swallowed, including the one raised when the log was never opened.
   ''' </summary>
   Public Sub CloseLog()
    Try
     rs.Close()
     rs = Nothing
    Catch ex As Exception
    End Try
   End Sub

   Friend Sub AddLogEntry( _
       ByVal db As DbMain, _
       ByVal Mode As LogModeEnum, ByVal Action As LogActionEnum, _
       ByVal GUID As elvobex.lib.GuidString, ByVal NodeID As Integer _
     )
   End Sub

   Public Sub PerformLogMaintenance(ByVal db As DbMain)
    ' Removes the read entries older than ReadAccessLogAgingPeriod days and the write entries
    ' older than WriteAccessLogAgingPeriod days.
    If rs.EOF And rs.BOF Then Return
    rs.MoveFirst()
    ' After a delete, MoveNext still advances from the deleted row to the next one, so no row is
    ' skipped.
    Do While Not rs.EOF
     ' Mode picks the aging period: a read entry 30 days old exceeds 21 and is deleted, while a
     ' write entry of the same age stays until it passes 728 days.
     If DateDiff(DateInterval.Day, CDate(rs.Fields("Date").Value), Now) > If(CInt(rs.Fields("Mode").Value) = LogModeEnum.Read, ReadAccessLogAgingPeriod, WriteAccessLogAgingPeriod) Then rs.Delete()
     rs.MoveNext()
    Loop
   End Sub

End Class

End Namespace
