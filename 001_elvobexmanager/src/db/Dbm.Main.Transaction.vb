Imports BaseNfDb

Imports elvobex.cui.p
Imports elvobex.lib
Imports elvobex.lib.ex
Imports elvobex.manager.DB.UndoRedo
Imports elvobex.manager.DB.XML
Imports elvobex.manager.XmlSerialization

Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization


Namespace db
    Public Class Transaction

        Public ReadOnly Property Running() As Boolean
            Get
                Return MyTransactionRunning
            End Get
        End Property

        'Wird nur in MSSQL-Datenbanken geführt und ist lediglich informativ
        Protected myWriteLockCount As Integer
        Public ReadOnly Property WriteLockCount() As Integer
            Get
                Return myWriteLockCount
            End Get
        End Property

        Protected myReadLockCount As Integer
        Public ReadOnly Property ReadLockCount() As Integer
            Get
                Return myReadLockCount
            End Get
        End Property

        Protected Sub ResetLockCount()
            myWriteLockCount = 0
            myReadLockCount = 0
        End Sub

        Public Sub IncWriteLockCount()
            myWriteLockCount += 1
        End Sub

        Public Sub IncReadLockCount()
            myReadLockCount += 1
        End Sub
        '/ Wird nur in MSSQL-Datenbanken geführt und ist lediglich informativ

        Protected myUndoSuppressCalls As Integer = 0
        Public Sub UndoLogSuspend()
            myUndoSuppressCalls += 1
        End Sub
        Public Sub UndoLogResume()
            myUndoSuppressCalls -= 1
            ' UndoLogSuspend and UndoLogResume must be called in pairs. An extra resume throws,
            ' and the counter is left below zero.
            If myUndoSuppressCalls < 0 Then Throw New ProgrammingError("Transaction.UndoLogResume: Counter out of balance!")
        End Sub
        Public ReadOnly Property CreateUndoObjectFlag As Object
            Get
                ' True only while no UndoLogSuspend is pending.
                Return myUndoSuppressCalls = 0
            End Get
        End Property

#Region "Transaktions Owner"


        '''<summary> dient zur Ermittlung der Anzahl Elemente im Teilbaum bei Zeigerwechsel </summary>
        Public SubNodeCount As Integer
        '''<summary> Beinhaltet die aufgelaufene Konfliktliste der laufenen Transaktion </summary>
        Public ConflictList As New ArrayList
        '''<summary> Beinhaltet die Liste der neu angelegten Elemente innerhalb einer Transaktion. </summary>
        Public NewNodesList As New NodeIdList
        '''<summary> Paste-Modus beim Einfügen von zwischengespeicherten Elementen. </summary>
        Public Mode As elvobex.manager.DB.XML.ClipboardPasteModeEnum
        '''<summary> Merker ob Transaktion gestartet wurde. </summary>
        Protected MyTransactionRunning As Boolean

        '''<summary> Dient zur Übergabe von Informationen an den Undo/Redo Mechanismus. </summary>
        Public UIActionInfo As Object

        '''<summary> Verhindert die automatische Lizenzprüfung beim Transaktionsstart falls TRUE </summary>
        Public OverrideLicenseCheck As Boolean

#End Region

#Region "Undo/Redo"

        '''<summary> Beinhaltet die Undo-Action Liste einer Transaktion, zur Verwendung im Undo/Redo-Mechanismus.
        '''         Wird vom Wurzelelement über die interne UndoActionList zugewiesen </summary>
        Friend ActionList As New List(Of UndoAction)
        '''<summary> Merker für Undo-subsystem, ob eine Transaktion einem Redo-Zweig angehängt wurde. </summary>
        Friend AttachToRedoList As Boolean = False
        '''<summary> Merker ob die Transaktion eine Undo/Redo-Operation durchführt </summary>
        Friend IsUndoRedoAction As Boolean = False
        '''<summary> Dient zur Deaktivierung der Speicherung von UndoAction-Daten. </summary>
        '''<remarks> ACHTUNG: für zukünftige Release muss hier ein Blockmodus für das Hinzufügen 
        '''von Objekten zur UndoActionList vorgesehen werden (z.B. Abhängig vom Benutzerprofil). 
        '''Für das Hinzufügen von Elementen muss die Frage des Erstellen/Zerstörens der Objekte abgewägt werden. 
        '''Das könnte bei sehr umfangreichen Datensätzen, z.B. Einfügen von KSV, zu erheblichen Performance-Problemen führen.
        '''Auch das Verhalten in Sinne der Replikation/Synchronisierung ist hier zu berücksichtigen.</remarks>
        Friend UndoActionInfoFlag As UndoActionModeEnum = UndoActionModeEnum.None

        '''<summary> Damit kann auf die Transaktionsebene zugegriffen werden. </summary>
        Friend TransactionLevel As Integer = 0

#End Region

        '''<summary> Signalisiert den Beginn einer Transaktion auf Transaktionsebene Null. Die Zuordnung von
        '''         Elementen einer Transaktion zum Wurzelelement, Benutzerprofil und Datum des Datensatzes erfolgt
        '''         automatisch über den Audit-Trigger in der Datenbank. </summary>
        Protected level0TransactionRunning As Boolean
        '''<summary> Zeigt an, ob die Transaktion mit begin gestartet wurde (TRUE); 
        '''         Ist sie mit level0transactionbegin gestartet wurde (FALSE) </summary>
        Protected myWasStarted As Boolean

        '''<summary> Zeigt an, ob die Transaktion der Pseudo - Transaktion-Ebene zur Aufnahme der Lizenz-
        '''Transaktion angehört. Die Auswertung in der Methode begin erfolgt auf den zuzuordnenden
        '''Datenbanktransaktionsendpunkt um etwaige verschachtelte Transaktionen des Typs Level0 auszuschließen.</summary>
        Protected isLevel0Transaction As Boolean
        Friend db As DbMain


        '''<summary> Signalisiert den Beginn einer Transaktion über den TransactionRunning Merker.
        '''         Die Unterteilung in level0transaktionbegin und begin dient lediglich zur Lesbarkeit. </summary>
        Public Sub Level0TransactionBegin()
            ResetLockCount()
            ' This changes neither TransactionLevel nor Running, and db is not called.
            isLevel0Transaction = True
        End Sub

        '''<summary> Damit kann festgestellt werden, ob die Transaktion gestartet wurde 
        '''(neue Objekte, seichte Tiefe gegenüber level0transaktionbegin-transaktionen). </summary>
        Public ReadOnly Property WasStarted() As Boolean
            Get
                ' True after either Begin or Level0TransactionBegin.
                Return myWasStarted Or isLevel0Transaction
            End Get
        End Property

        Friend Sub New(ByVal db As DbMain, ByVal UIActionInfo As Object)
            Me.db = db
            Me.UIActionInfo = UIActionInfo
        End Sub

        '''<summary> Wenn eine Transaktion auf Transaktionslevel 0 gestartet wurde, TransLevel=0 und
        '''Begin aufgerufen wurde, darf die Transaktion nur noch durch einen Commit oder Rollback 
        '''beendet werden. Ist Transaktion mit Level0TransactionBegin gestartet, jedoch mit
        '''Diese Funktion dient dazu, das Löschen von flüchtigen Transaktions Objekten zu unterbinden.</summary>
        Public ReadOnly Property IsFinished() As Boolean
            Get
                ' True only after Begin was called, every level has been committed or rolled back,
                ' and the transaction is not level0.
                Return TransactionLevel = 0 And myWasStarted And Not isLevel0Transaction
            End Get
        End Property

        Public Sub AssertRunning()
            If Not Running Then Throw New ProgrammingError("Transaction not started!")
        End Sub

        '''<summary> Startet eine (ggf. verschachtelte) Transaktion und erhöht die Transaktionsebene. </summary>
        Public Sub Begin()
            ' The lock counters are reset on every Begin, nested ones included, so they only count
            ' since the most recent Begin.
            ResetLockCount()
            db.BeginTrans()
            myWasStarted = True
            TransactionLevel += 1
            If CreateUndoObjectFlag Then
                ' Only the outermost Begin starts a fresh ActionList. Nested Begins add their
                ' UndoBeginTrans marker to the same list, which Commit and Rollback later find
                ' again.
                If TransactionLevel = 1 Then
                    ActionList = New List(Of UndoAction)
                End If
                ActionList.Add(New UndoAction(UndoActionModeEnum.UndoBeginTrans))
            End If
            ' A nested Begin shows a message box but still opens the database transaction.
            If TransactionLevel > 1 Then
                AppServices.MsgBox2(db.AppWindow, "Es wurde eine verschachtelte Transaktion entdeckt. Diese Meldung dient in der Betaversion zu Debugginzwecken und sollte den Entwicklern gemeldet werden.", MsgBoxStyle.Exclamation, Nothing)
            End If
            MyTransactionRunning = True
        End Sub

        '''<summary> Signalisiert den endgültigen Abschluß einer Transaktion. Die Aufzeichnungen für Undo/Redo
        '''         werden in die entsprechenden Listen übernommen. Ist Transaktion mit Level0TransactionBegin
        '''         gestartet, so ist der Vorgang unzulässig. </summary>
        Public Sub Commit()
            ' Commit needs a transaction opened with Begin. Level0TransactionBegin sets neither
            ' Running nor the level, so committing such a transaction throws.
            If Not MyTransactionRunning Then Throw New ProgrammingError("Attempt to commit a non-existent transaction")
            If isLevel0Transaction Then Throw New ProgrammingError("Attempt to commit a Level0Transaction")

            db.CommitTrans()

            TransactionLevel -= 1
            ' The level drops on every commit, but Running is cleared only at level 0, so an outer
            ' transaction stays running after an inner commit.
            If TransactionLevel = 0 Then MyTransactionRunning = False

            Dim activeList As IList = ActiveUndoRedoList

            'Eintrag nur entfernen, wenn subtransaktion eines undo/redo befehls...

            If IsUndoRedoAction And TransactionLevel = 0 Then
                If IsRedo Then
                    db.RedoList.RemoveAt(db.RedoList.Count - 1)
                Else
                    db.UndoList.RemoveAt(db.UndoList.Count - 1)
                End If
            ElseIf TransactionLevel > 0 And CreateUndoObjectFlag Then
                'Wir entfernen den zuletzt eingefügten begin-undo-eintrag. Wir hoffen das
                'das immer der richtige ist... sonst können wir solche einträge nicht so leicht finden
                Dim i As Integer
                ' On a nested commit, the newest UndoBeginTrans marker is removed, so the inner
                ' transaction's actions merge into the outer one. Example: going from level 2 to
                ' 1, [Begin, a, Begin, b] becomes [Begin, a, b].
                Dim ll As IList = ActionList
                For i = ll.Count - 1 To 0 Step -1
                    Dim act As UndoAction = DirectCast(ll(i), UndoAction)
                    If act.UndoActionMode = UndoActionModeEnum.UndoBeginTrans Then
                        ll.RemoveAt(i)
                        Exit For
                    End If
                Next
            End If

            ' Only the outermost commit closes the recording with UndoEndTrans and hands the whole
            ' transaction to db. With undo logging suspended, nothing is recorded.
            If CreateUndoObjectFlag And TransactionLevel = 0 Then
                ActionList.Add(New UndoAction(UndoActionModeEnum.UndoEndTrans))
                'oder base-object, egal
                db.AddUndoListObject(Me)
            End If

        End Sub

        '''<summary> Durch Aufruf dieser Funktion wird der aktuelle Transaktionszustand auf Null versetzt </summary>
        Public Sub Rollback()
            If Not MyTransactionRunning Then Throw New ProgrammingError("Attempt to roll back a non-existent transaction")
            If isLevel0Transaction Then Throw New ProgrammingError("Attempt to roll back a Level0Transaction")

            Dim l As IList = ActionList
            TransactionLevel -= 1
            ' Removes actions from the end of the list up to and including the newest
            ' UndoBeginTrans, dropping only this level's recording. Example: [Begin, a, Begin, b]
            ' becomes [Begin, a]. An empty list is left unchanged.
            If Not IsUndoRedoAction And CreateUndoObjectFlag Then
                'handelt es sich um eine Subtransaktion?
                While l.Count > 0
                    Dim act As UndoAction = DirectCast(l(l.Count - 1), UndoAction)
                    l.RemoveAt(l.Count - 1)
                    If act.UndoActionMode = UndoActionModeEnum.UndoBeginTrans Then Exit While
                End While
            End If
            db.RollbackTrans()
            ' Each Rollback undoes one level in the database. Running stays true until the
            ' outermost level is rolled back.
            If TransactionLevel = 0 Then MyTransactionRunning = False
        End Sub

        '''<summary>Rollback bis zur angegebenen Transaktionsebene.</summary> 
        Public Sub RollbackToLevel(ByVal level As Integer)
            ' Each Rollback lowers the level by one. If level is at or above the current level,
            ' nothing happens.
            While TransactionLevel > level
                Me.Rollback()
            End While
        End Sub

        '''<summary> Zeigt an, dass die Transaktion sich in einer Redo-Operation befindet. </summary>
        Public ReadOnly Property IsRedo() As Boolean
            Get
                ' During an undo, AttachToRedoList is set, so the same flag tells a redo from an
                ' undo.
                Return IsUndoRedoAction And Not AttachToRedoList
            End Get
        End Property

        '''<summary> Zeigt an, dass die Transaktion sich in einer Undo-Operation befindet. </summary>
        Public ReadOnly Property IsUndo() As Boolean
            Get
                Return IsUndoRedoAction And AttachToRedoList
            End Get
        End Property

        Friend ReadOnly Property ActiveUndoRedoList() As IList
            Get
                ' An undo operation records into the redo list, and everything else records into
                ' the undo list.
                If AttachToRedoList Then
                    Return db.RedoList
                Else
                    Return db.UndoList
                End If
            End Get
        End Property
        Private Function WriteActionList() As String
            Return elvobex.manager.DB.UndoRedo.WriteActionList(ActionList, 0)
        End Function

    End Class
End Namespace
