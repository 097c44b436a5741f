Option Strict On
Option Explicit On

Namespace db

    Public Class Search

        ''' <summary>
        ''' Every query, transaction call, exception conversion and update event goes through the
        ''' DbMain given to the constructor.
        ''' </summary>
        Protected myDB As DbMain

        Public Sub New(ByVal _db As DbMain)
            Me.myDB = _db
        End Sub

        ''' <summary>
        ''' Runs one UPDATE inside a DB-layer transaction, then notifies listeners about
        ''' currentRecord; a Nothing record skips the notification.
        ''' </summary>
        Public Sub ReplacePath(ByVal providerID As GlobalDeclarations.ProviderEnum, ByVal path As String, ByVal newPath As String, ByVal currentRecord As StructureRecord)
            'quick and dirty
            Me.myDB.TransactionDbLayerOnlyBegin(True)
            ' Execute and commit share this Try, so a failure in either leads to rollback and a
            ' rethrow, and the update event is never raised.
            Try
                ' Single quotes inside both paths are doubled. Only exact path matches for this
                ' provider are renamed.
                Dim sql As String = "UPDATE Items SET Items.Path = '" & Replace(newPath, "'", "''") & "' WHERE Items.Path='" & Replace(path, "'", "''") & "' AND Items.Provider=" & CInt(providerID)
                ' The provider enum goes into the SQL as its integer value, unquoted.
                If myDB.IsServerConnection Then
                    ' On server connections only the active structure's items change.
                    sql &= " AND ItemStructureID = " & myDB.ActiveSqlServerConnection.ActiveStructureId
                End If
                Me.myDB.Execute(sql)
                Me.myDB.TransactionDbLayerOnlyCommit(True)
            Catch ex As Exception
                ' The exception thrown is whatever ConvertException returns for this context name,
                ' not necessarily the original.
                ex = Me.myDB.ConvertException("Search.ReplacePath", ex, Nothing)
                Me.myDB.TransactionDbLayerOnlyRollback(True)
                Throw ex
            End Try
            ' Fired only after a successful commit.
            If currentRecord IsNot Nothing Then
                Me.myDB.FireRecordUpdated(currentRecord)
            End If
        End Sub

        ''' <summary>
        ''' Holds the two dates exactly as passed and exposes them through read-only functions.
        ''' </summary>
        Public Class SearchDateRange

            Private FromDateV As Date = Nothing
            Private ToDateV As Date = Nothing

            Public Sub New(ByVal FromDate As Date, ByVal ToDate As Date)
                Me.FromDateV = FromDate
                Me.ToDateV = ToDate
            End Sub

            Public Function FromDate() As Date
                Return Me.FromDateV
            End Function

            Public Function ToDate() As Date
                Return Me.ToDateV
            End Function
        End Class

    End Class

End Namespace
