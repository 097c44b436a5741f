' Wraps late-bound Acrobat JavaScript document and annotation objects in typed .NET classes, and
' supplies a fallback application handler. Every call to the wrapped objects goes through
' reflection `InvokeMember`. Exceptions are swallowed, so failures come back as Nothing, False or
' a default value. The document wrapper hands out annotation wrappers that keep a reference back
' to it, so reading annotation properties can put the document's dirty flag back as it was.
' `AppDefault` accepts every process and document, and opens documents through `FilterSupport`
' using the `MainManager` taken from the last handled event.
Option Compare Text

Imports elvobex.manager.controls
Imports elvobex.manager.IApplication
Imports elvobex.lib

Namespace apps

Friend Class JSDocDispatchWrapper

    ''' <summary>
    ''' Late-bound document object that every member of this class calls into by name through
    ''' reflection.
    ''' </summary>
    Protected jsdoc As Object

    ''' <summary>
    ''' Passed to the scripting `getAnnots` call as its fourth positional argument, converted to its
    ''' integer value.
    ''' </summary>
    Public Enum FilterByEnum As Integer
        ANFB_ShouldPrint = 0
        ANFB_ShouldView = 1
        ANFB_ShouldEdit = 2
        ANFB_ShouldAppearInPanel = 3
        ANFB_ShouldSummarize = 4
        ANFB_ShouldExport = 5
        ANFB_ShouldNone = 7
    End Enum

    ''' <summary>
    ''' Passed to the scripting `getAnnots` call as its second positional argument.
    ''' </summary>
    Public Enum SortByEnum
        ANSB_None = 0
        ANSB_Page = 1
        ANSB_Author = 3
        ANSB_ModDate = 4
        ANSB_Type = 5
    End Enum

    Public Sub New(ByVal JSObject As Object)
        jsdoc = JSObject
    End Sub

    ''' <summary>
    ''' Packs page and name as positional arguments. If the call throws, `annot` stays Nothing and
    ''' the function returns Nothing. The wrapper it returns shares this document wrapper, so its
    ''' property reads can put the dirty flag back.
    ''' </summary>
    Public Function getAnnot(ByVal page As Integer, ByVal name As String) As JSAnnotDispatchWrapper
        Dim args(1) As Object
        args(0) = page
        args(1) = name
        Dim annot As Object
        Try
            annot = jsdoc.GetType().InvokeMember("getAnnot", Reflection.BindingFlags.InvokeMethod, Nothing, jsdoc, args)
        Catch e As Exception

        End Try
        If (Not annot Is Nothing) Then
            Return New JSAnnotDispatchWrapper(annot, Me)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The getter returns False when the call fails or returns a non-Boolean, because `TypeOf
    ''' Nothing Is Boolean` is False. The setter silently ignores failures.
    ''' </summary>
    Public Property dirty() As Boolean
        Get
            Dim d As Object
            Try
                d = jsdoc.GetType().InvokeMember("dirty", Reflection.BindingFlags.GetProperty, Nothing, jsdoc, Nothing)
            Catch e As Exception

            End Try
            If (Not TypeOf (d) Is Boolean) Then
                Return False
            Else
                Return CBool(d)
            End If
        End Get
        Set(ByVal value As Boolean)
            Dim args(0) As Object
            args(0) = value
            Dim ret As Object
            Try
                ret = jsdoc.GetType().InvokeMember("dirty", Reflection.BindingFlags.SetProperty, Nothing, jsdoc, args)
            Catch e As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' When no page is given, `sortBy`, `filterBy` and `reverse` are not sent either. For example,
    ''' `getAnnots(ANSB_Page, ANFB_ShouldView, 2)` sends {2, 1, False, 1}, but `getAnnots(ANSB_Page,
    ''' ANFB_ShouldView)` sends nothing.
    ''' </summary>
    Public Function getAnnots(ByVal sortBy As JSDocDispatchWrapper.SortByEnum, ByVal filterBy As JSDocDispatchWrapper.FilterByEnum, _
        Optional ByVal page As Integer = -1, Optional ByVal reverse As Boolean = False) As JSAnnotDispatchWrapper()

        Dim args() As Object
        If (page <> -1) Then
            ReDim args(3)
            args(0) = page
            args(1) = sortBy
            args(2) = reverse
            args(3) = filterBy
        End If
        ' The arguments are positional, page first, so without a page none are passed (all pages).
        Dim annots() As Object

        Dim w As New ArrayList

        Try
            annots = jsdoc.GetType().InvokeMember("getAnnots", Reflection.BindingFlags.InvokeMethod, Nothing, jsdoc, args)
        Catch e As Exception

        End Try

        ' Returns Nothing, not an empty array, when the call fails or finds no annotations, so
        ' callers must check for Nothing.
        If ((Not annots Is Nothing) AndAlso annots.Length > 0) Then
            Dim a As Object
            Dim new_w As JSAnnotDispatchWrapper
            For Each aa As Object In annots
                a = aa
                new_w = New JSAnnotDispatchWrapper(a, Me)
                w.Add(new_w)
            Next
            ' Taking the element type from the last wrapper gives a typed
            ' `JSAnnotDispatchWrapper()` array instead of `Object()`. `new_w` is always set here
            ' because the length check guarantees at least one pass through the loop.
            Return w.ToArray(new_w.GetType())
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Wraps each selected annotation the same way `getAnnots` does. It returns Nothing when the
    ''' read fails or nothing is selected.
    ''' </summary>
    Public ReadOnly Property selectedAnnots() As JSAnnotDispatchWrapper()
        Get
            Dim args() As Object
            ReDim args(-1)
            Dim annots() As Object

            Dim w As New ArrayList

            Try
                annots = jsdoc.GetType().InvokeMember("selectedAnnots", Reflection.BindingFlags.GetProperty, Nothing, jsdoc, Nothing)
            Catch e As Exception

            End Try

            If ((Not annots Is Nothing) AndAlso annots.Length > 0) Then
                Dim a As Object
                Dim new_w As JSAnnotDispatchWrapper
                For Each aa As Object In annots
                    a = aa
                    new_w = New JSAnnotDispatchWrapper(a, Me)
                    w.Add(new_w)
                Next
                Return w.ToArray(new_w.GetType())
            End If
            Return Nothing
        End Get
    End Property

End Class

Friend Class JSAnnotDispatchWrapper

    ''' <summary>
    ''' `props` is refetched by every accessor, so it only holds the result of the latest `getProps`
    ''' call. `doc` is used to protect the document's dirty flag.
    ''' </summary>
    Protected jsAnnot As Object
    Protected props As Object
    Protected doc As JSDocDispatchWrapper

    ''' <summary>
    ''' Records the document's dirty flag before fetching props and clears it afterwards only if it
    ''' was clean. That way a plain read never leaves the document marked as modified. A document
    ''' that was already dirty stays dirty.
    ''' </summary>
    Protected Function getProps() As Object
        Dim p As Object
        Try
            Dim dirty As Boolean = doc.dirty
            p = jsAnnot.GetType().InvokeMember("getProps", Reflection.BindingFlags.InvokeMethod, Nothing, jsAnnot, Nothing)
            If (Not dirty) Then
                doc.dirty = False
            End If
        Catch e As Exception

        End Try
        Return p
    End Function

    ''' <summary>
    ''' Writes the whole props object back to the annotation. Unlike `getProps`, it does not put the
    ''' dirty flag back, so property writes can mark the document as modified.
    ''' </summary>
    Protected Sub setProps(ByVal props As Object)
        Dim args() As Object
        Try
            ReDim args(0)
            args(0) = props
            jsAnnot.GetType().InvokeMember("setProps", Reflection.BindingFlags.InvokeMethod, Nothing, jsAnnot, args)
        Catch e As Exception

        End Try
    End Sub

    Friend Sub New(ByVal jsAnnot As Object, ByVal doc As JSDocDispatchWrapper)
        Me.jsAnnot = jsAnnot
        Me.doc = doc
    End Sub

    ''' <summary>
    ''' Every property below follows the same pattern. The getter fetches fresh props and returns
    ''' Nothing or the type default on failure. The setter fetches props, changes one field and
    ''' writes the whole object back, so the other fields keep their current values.
    ''' </summary>
    Public Property name() As String
        Get
            Dim retVal As String
            Try
                Me.props = getProps()
                retVal = props.GetType().InvokeMember("name", Reflection.BindingFlags.GetProperty, Nothing, props, Nothing)
            Catch e As Exception

            End Try
            Return retVal
        End Get
        Set(ByVal Value As String)
            Dim args() As Object
            Try
                ReDim args(0)
                args(0) = Value
                Me.props = getProps()
                props.GetType().InvokeMember("name", Reflection.BindingFlags.SetProperty, Nothing, props, args)
                setProps(props)
            Catch e As Exception

            End Try
        End Set
    End Property

    Public Property type() As String
        Get
            Dim retVal As String
            Try
                Me.props = getProps()
                retVal = props.GetType().InvokeMember("type", Reflection.BindingFlags.GetProperty, Nothing, props, Nothing)
            Catch e As Exception

            End Try
            Return retVal
        End Get
        Set(ByVal Value As String)
            Dim args() As Object
            Try
                ReDim args(0)
                args(0) = Value
                Me.props = getProps()
                props.GetType().InvokeMember("type", Reflection.BindingFlags.SetProperty, Nothing, props, args)
                setProps(props)
            Catch e As Exception

            End Try
        End Set
    End Property


    Public Property noteIcon() As String
        Get
            Dim retVal As String
            Try
                Me.props = getProps()
                retVal = props.GetType().InvokeMember("noteIcon", Reflection.BindingFlags.GetProperty, Nothing, props, Nothing)
            Catch e As Exception

            End Try
            Return retVal
        End Get
        Set(ByVal Value As String)
            Dim args() As Object
            Try
                ReDim args(0)
                args(0) = Value
                Me.props = getProps()
                props.GetType().InvokeMember("noteIcon", Reflection.BindingFlags.SetProperty, Nothing, props, args)
                setProps(props)
            Catch e As Exception

            End Try
        End Set
    End Property

    Public Property contents() As String
        Get
            Dim retVal As String
            Try
                Me.props = getProps()
                retVal = props.GetType().InvokeMember("contents", Reflection.BindingFlags.GetProperty, Nothing, props, Nothing)
            Catch e As Exception

            End Try
            Return retVal
        End Get
        Set(ByVal Value As String)
            Dim args() As Object
            Try
                ReDim args(0)
                args(0) = Value
                Me.props = getProps()
                props.GetType().InvokeMember("contents", Reflection.BindingFlags.SetProperty, Nothing, props, args)
                setProps(props)
            Catch e As Exception

            End Try
        End Set
    End Property

    Public Property subject() As String
        Get
            Dim retVal As String
            Try
                Me.props = getProps()
                retVal = props.GetType().InvokeMember("subject", Reflection.BindingFlags.GetProperty, Nothing, props, Nothing)
            Catch e As Exception

            End Try
            Return retVal
        End Get
        Set(ByVal Value As String)
            Dim args() As Object
            Try
                ReDim args(0)
                args(0) = Value
                Me.props = getProps()
                props.GetType().InvokeMember("subject", Reflection.BindingFlags.SetProperty, Nothing, props, args)
                setProps(props)
            Catch e As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns False if the props cannot be read.
    ''' </summary>
    Public Property popupOpen() As Boolean
        Get
            Dim retVal As Boolean
            Try
                Me.props = getProps()
                retVal = props.GetType().InvokeMember("popupOpen", Reflection.BindingFlags.GetProperty, Nothing, props, Nothing)
            Catch e As Exception

            End Try
            Return retVal
        End Get
        Set(ByVal Value As Boolean)
            Dim args() As Object
            Try
                ReDim args(0)
                args(0) = Value
                Me.props = getProps()
                props.GetType().InvokeMember("popupOpen", Reflection.BindingFlags.SetProperty, Nothing, props, args)
                setProps(props)
            Catch e As Exception

            End Try
        End Set
    End Property


    ''' <summary>
    ''' Returns 0 if the props cannot be read, the same value an unset Integer has.
    ''' </summary>
    Public Property page() As Integer
        Get
            Dim retVal As Integer
            Try
                Me.props = getProps()
                retVal = props.GetType().InvokeMember("page", Reflection.BindingFlags.GetProperty, Nothing, props, Nothing)
            Catch e As Exception

            End Try
            Return retVal
        End Get
        Set(ByVal Value As Integer)
            Dim args() As Object
            Try
                ReDim args(0)
                args(0) = Value
                Me.props = getProps()
                props.GetType().InvokeMember("page", Reflection.BindingFlags.SetProperty, Nothing, props, args)
                setProps(props)
            Catch e As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' The scripting `rect` is a four-element array read in the order left, bottom, right, top. For
    ''' example, {10, 20, 110, 220} gives Left 10, bottom 20, right 110 and Top 220 on a new
    ''' `AcroExch.Rect`. Any failure returns Nothing.
    ''' </summary>
    Public ReadOnly Property rect() As Acrobat.CAcroRect
        Get
            Try
                Me.props = getProps()
                Dim args() As Object
                args = props.GetType().InvokeMember("rect", Reflection.BindingFlags.GetProperty, Nothing, props, Nothing)
                Dim newRect As Acrobat.CAcroRect
                newRect = CreateObject("AcroExch.Rect")
                newRect.Left = args(0)
                newRect.right = args(2)
                newRect.bottom = args(1)
                newRect.Top = args(3)
                Return newRect
            Catch e As Exception

            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' List controls display the annotation's name. Each call fetches the props again.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return name
    End Function


End Class

''' <summary>
''' Fallback application handler that claims support for everything and opens documents through the
''' shared filter support.
''' </summary>
Class AppDefault
    Implements IApplication
    Implements IEventHandler

    Protected mm As MainManager

    ''' <summary>
    ''' Stores the `MainManager` from the event. `Open` uses `mm.Form`, so an event must be handled
    ''' before `Open` is called.
    ''' </summary>
    Public Sub HandleEvent(ByVal ev As NfEvent) Implements IEventHandler.HandleEvent

        mm = ev.MainManager

    End Sub

    ''' <summary>
    ''' Accepts any process name.
    ''' </summary>
    Public Function IsAppSupported(ByVal processName As String) As Boolean Implements IApplication.IsAppSupported

        Return True

    End Function


    ''' <summary>
    ''' Never pulls a document from a native application object.
    ''' </summary>
    Public Function RetrieveDocFromApp(ByVal nativeObject As Object, ByVal di As DocInfoManager) As Boolean

        Return False

    End Function

    ''' <summary>
    ''' Accepts any URL. The attribute marks it for use off the GUI thread.
    ''' </summary>
    <NonGuiThread()> _
    Public Function IsDocSupported(ByVal URL As String) As Boolean Implements IApplication.IsDocSupported

        Dim ret As Boolean = True

        Return ret

    End Function


    ''' <summary>
    ''' Hands the main form and the document path to `FilterSupport.AutomaticOpen` and returns its
    ''' result.
    ''' </summary>
    Public Function Open(ByVal di As DocInfoManagerBase) As Boolean Implements IApplication.Open

        Open = FilterSupport.AutomaticOpen(mm.Form, di.DocPath)

    End Function


    Public Function CreateTarget(ByVal targetType As GlobalDeclarations.TargetTypeEnum) As String

    End Function


    Public Function GetTargetTypeName(ByVal targetType As GlobalDeclarations.TargetTypeEnum) As String Implements IApplication.GetTargetTypeName

    End Function


    ''' <summary>
    ''' Offers no target types.
    ''' </summary>
    Public Function GetTargetTypes() As Integer() Implements IApplication.GetTargetTypes

        Return New Integer() {}

    End Function

    ''' <summary>
    ''' No target type can be created, whatever value is passed.
    ''' </summary>
    Public Function IsTargetTypeCreatable(ByVal targetType As Integer) As Boolean

        Return False

    End Function


    ''' <summary>
    ''' The process object itself serves as the native object.
    ''' </summary>
    Public Function GetNativeObject(ByVal processObj As Object) As Object

        Return processObj

    End Function


    ''' <summary>
    ''' Never reports itself as a browser.
    ''' </summary>
    Public Function IsBrowser() As Boolean

        Return False

    End Function

End Class
End Namespace
