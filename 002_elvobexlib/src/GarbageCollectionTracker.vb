' Finds objects that stay in memory after they should be gone, and detaches event handlers that
' keep them reachable. Register stores a weak reference for each object in a shared collection.
' RunCheck forces a garbage collection, lists the type names of registered objects that are still
' alive in a ProgrammingError, shows it, and then empties the collection. ActivateAutoCheck hooks
' Application.Idle so that RunCheck runs on the activating thread. GetEventList walks a
' component's private event handler chain by reflection, and DisconnectObject removes the handlers
' it returns. Calls to the Conditional("DEBUG") methods are dropped from builds without that
' symbol.
Imports System.Windows.Forms
Imports System.Diagnostics
Imports System.Collections.Generic
Imports elvobex.[lib].ex

Public Module GarbageCollectionTracker

    ''' <summary>
    ''' Weak reference that does not keep its target alive, because trackResurrection is False. It
    ''' also keeps the target's identity hash and type, which stay usable after the target is
    ''' collected.
    ''' </summary>
    Private Class ObjectEqualityWeakReference
        Inherits WeakReference

        Private _hashCode As Integer
        Private _typeInfo As Type

        Public Sub New(ByVal obj As Object, ByVal dialogCounter As Integer)
            MyBase.New(obj, False)
            ' RuntimeHelpers.GetHashCode ignores any GetHashCode override, so the hash follows
            ' object identity, matching the reference comparisons in Equals.
            Me._hashCode = System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(obj)
            Me._typeInfo = obj.GetType
        End Sub
        Public Function GetRefType() As Type
            Return _typeInfo
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim otherReference As WeakReference = TryCast(obj, WeakReference)
            If (otherReference IsNot Nothing) Then
                ' Another weak reference counts as equal when it is this same instance or points
                ' to the same target.
                If (Not Object.ReferenceEquals(otherReference, Me) AndAlso Not Object.ReferenceEquals(otherReference.Target, Me.Target)) Then
                    Return False
                End If
            Else
                ' A plain object counts as equal only when it is this reference's current target.
                Return Object.ReferenceEquals(obj, Me.Target)
            End If
            Return True
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Me._hashCode
        End Function
    End Class

    ''' <summary>
    ''' ToString puts one item per line, and Trim drops the final newline.
    ''' </summary>
    Public Class EventList : Inherits List(Of GarbageCollectionTracker.EventListItem)
        Public Overrides Function ToString() As String
            Dim res As String = ""
            For Each eve As EventListItem In Me
                res &= eve.ToString & vbNewLine
            Next
            Return res.Trim
        End Function
    End Class
    Public Class EventListItem
        Public Key As Object
        Public DelegateInstance As [Delegate]
        Public Overrides Function ToString() As String
            Dim res As String = ""
            ' TypeName comes from the VB runtime. For example, an Object key and a Button1_Click
            ' handler on Form1 give "Object - Form1.Button1_Click".
            res &= TypeName(Key) & " - "
            If Me.DelegateInstance IsNot Nothing Then
                res &= TypeName(DelegateInstance.Target)
                res &= "." & DelegateInstance.Method.Name
            Else
                res &= "?"
            End If
            Return res
        End Function
    End Class

    ''' <summary>
    ''' Holds the ObjectEqualityWeakReference entries and also serves as the lock object, so
    ''' Register and RunCheck can run on different threads.
    ''' </summary>
    Private _db As New Collection
    ''' <summary>
    ''' Set by ActivateAutoCheck. Idle only runs checks on this thread.
    ''' </summary>
    Private idleThread As Threading.Thread
    ''' <summary>
    ''' Nothing is ignored. Registering the same object twice adds two entries, and a live object is
    ''' then listed twice.
    ''' </summary>
    <Conditional("DEBUG")> _
    Public Sub Register(ByVal obj As Object)
        If obj Is Nothing Then
            Exit Sub
        End If
        Dim objectWeakReference As GarbageCollectionTracker.ObjectEqualityWeakReference
        objectWeakReference = New GarbageCollectionTracker.ObjectEqualityWeakReference(obj, 0)
        SyncLock _db
            _db.Add(objectWeakReference)
        End SyncLock
    End Sub

    <Conditional("DEBUG")> _
    Private Sub Idle(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Idle can fire many times. No check runs while AppServices reports that an exception
        ' is being shown, nor on another thread's idle (Mono raises Idle on every thread).
        If Threading.Thread.CurrentThread Is idleThread AndAlso Not AppServices.ShowingException Then
            RunCheck()
        End If
    End Sub

    <Conditional("DEBUG")> _
    Public Sub RunCheck()
        ' WaitForPendingFinalizers lets the finalizers of collected objects finish before IsAlive
        ' is read.
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        Dim msg As String = ""
        SyncLock _db
            For Each obj As ObjectEqualityWeakReference In _db
                If obj.IsAlive Then
                    msg &= obj.GetRefType.FullName & vbNewLine
                End If
            Next
            ' Clearing means each registration is checked exactly once, so a leaked object is
            ' reported only at the first check after it was registered.
            _db.Clear()
        End SyncLock
        msg = Trim(msg)
        ' The error is thrown and caught right away, so it carries a stack trace and is shown
        ' through AppServices rather than ending the caller.
        Try
            If msg <> "" Then
                Throw New ProgrammingError("GarbageCollectionTracker: " & vbNewLine & vbNewLine & _
                "The following objects have not been removed from memory: " & _
                vbNewLine & vbNewLine & msg)
            End If
        Catch ex As System.Exception
            AppServices.DebugDisplayException(Nothing, ex, True, False, Nothing, True)
        End Try
    End Sub
    <Conditional("DEBUG")> _
    Public Sub ActivateAutoCheck()
        ' Must be called on the UI thread that should run the checks. Calling it twice adds the
        ' Idle handler twice.
        idleThread = Threading.Thread.CurrentThread
        AddHandler Application.Idle, AddressOf Idle
    End Sub

    ''' <summary>
    ''' With targetObj Nothing, GetEventList returns every handler, so all of sourceObj's handlers
    ''' are removed.
    ''' </summary>
    Public Sub DisconnectObject(ByVal sourceObj As System.ComponentModel.Component, ByVal targetObj As Object)
        InternalDisconnectObject(GetEventList(sourceObj, targetObj), sourceObj)
    End Sub

    Private Sub InternalDisconnectObject(ByVal eventListForSourceObj As GarbageCollectionTracker.EventList, ByVal sourceObj As System.ComponentModel.Component)
        Dim eventList As New GarbageCollectionTracker.EventList
        Dim flags As System.Reflection.BindingFlags = (Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.IgnoreCase)
        Dim sourceObjTypeInfo As Type = sourceObj.GetType
        ' Reads the protected Events property of Component through reflection. IgnoreCase lets
        ' "events" match it.
        Dim eventListForSourceObjProperty As System.Reflection.PropertyInfo = (sourceObjTypeInfo.GetProperty("events", flags))
        Dim eventListForSourceObj_DelegateInstance As System.ComponentModel.EventHandlerList = DirectCast(eventListForSourceObjProperty.GetValue(sourceObj, Nothing), System.ComponentModel.EventHandlerList)
        For Each eh In eventListForSourceObj
            If eh.DelegateInstance Is Nothing Then Continue For
            ' Each item holds a single delegate, so only that method is taken out of the combined
            ' handler stored under the key.
            eventListForSourceObj_DelegateInstance.RemoveHandler(eh.Key, eh.DelegateInstance)
        Next
    End Sub

    Public Function GetEventList(ByVal sourceObj As System.ComponentModel.Component, Optional ByVal targetObj As Object = Nothing) As GarbageCollectionTracker.EventList
        Dim eventList As New GarbageCollectionTracker.EventList
        Dim flags As System.Reflection.BindingFlags = (Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.IgnoreCase)
        Dim sourceObjTypeInfo As Type = sourceObj.GetType
        Dim eventListForSourceObjProperty As System.Reflection.PropertyInfo = (sourceObjTypeInfo.GetProperty("events", flags))
        Dim eventListForSourceObj_DelegateInstance As System.ComponentModel.EventHandlerList = DirectCast(eventListForSourceObjProperty.GetValue(sourceObj, Nothing), System.ComponentModel.EventHandlerList)
        ' EventHandlerList keeps its entries as a singly linked chain starting at the private
        ' field "head". Each entry has private "key", "handler" and "next" fields.
        Dim headField As Reflection.FieldInfo = eventListForSourceObj_DelegateInstance.GetType.GetField("head", flags)
        Dim head As Object = headField.GetValue(eventListForSourceObj_DelegateInstance)
        ' A component with no handlers has no head, so an empty list is returned.
        If head Is Nothing Then
            Return eventList
        End If
        Dim headTypeInfo As Type = head.GetType
        ' The FieldInfos are read once from the first entry's type and reused for every entry in
        ' the chain.
        Dim nextField As System.Reflection.FieldInfo = headTypeInfo.GetField("next", flags)
        Dim keyField As System.Reflection.FieldInfo = headTypeInfo.GetField("key", flags)
        Dim handlerField As System.Reflection.FieldInfo = headTypeInfo.GetField("handler", flags)
        Do
            Dim item As New GarbageCollectionTracker.EventListItem
            item.Key = keyField.GetValue(head)
            item.DelegateInstance = DirectCast(handlerField.GetValue(head), System.Delegate)
            ' The chain advances before filtering, so entries whose handler is Nothing are still
            ' passed over.
            head = nextField.GetValue(head)
            If item.DelegateInstance IsNot Nothing Then
                ' For a combined delegate, each method in its invocation list is matched
                ' against targetObj on its own.
                If targetObj Is Nothing Then
                    eventList.Add(item)
                Else
                    For Each d As System.Delegate In item.DelegateInstance.GetInvocationList
                        ' For example, a Click key whose combined delegate calls Form1.A and
                        ' Helper.B yields only the Form1.A part when targetObj is that Form1
                        ' instance.
                        If targetObj Is d.Target Then
                            Dim part As New GarbageCollectionTracker.EventListItem
                            part.Key = item.Key
                            part.DelegateInstance = d
                            eventList.Add(part)
                        End If
                    Next
                End If
            End If
        Loop While head IsNot Nothing
        Return eventList
    End Function

End Module
