Imports elvobex.lib

''' <summary>
''' The data object of the program's clipboard and drag and drop of nodes. A format set with
''' Nothing is made on request: GetData raises DataRequested (possibly off the GUI thread). The
''' receiver of a move tells the source how it went with SendReceipt, which asks for one of the
''' two signal formats; the source then raises OperationComplete.
''' </summary>
Friend Class DataObjectNf
    Inherits DataObject

    Public Enum OperationResultEnum
        Success
        Failure
    End Enum

    ''' <summary>
    ''' The formats whose request signals the outcome of a paste or drop to the source.
    ''' </summary>
    Public Shared ReadOnly SignalSuccessFormat As String = "Elvobex Signal Success"
    Public Shared ReadOnly SignalFailureFormat As String = "Elvobex Signal Failure"

    Public Event DataRequested(ByVal format As String, ByRef data As Object)
    Public Event OperationComplete(ByVal result As OperationResultEnum)

    ''' <summary>
    ''' The documents whose files FileDrop delivers (exported on request).
    ''' </summary>
    Public FileNames As DocInfoList

    Protected Owner As Form
    Protected ForDragging As Boolean

    ''' <summary>
    ''' owner: the main form of the source; forDragging: the object is dragged, not put on the
    ''' clipboard.
    ''' </summary>
    Public Sub New(ByVal owner As Form, ByVal forDragging As Boolean)
        MyBase.New()
        Me.Owner = owner
        Me.ForDragging = forDragging
    End Sub

    ''' <summary>
    ''' The data of a format; a format held without data answers with an empty string, not
    ''' Nothing: Mono's clipboard asks for every format when the object is set, and takes Nothing
    ''' as "clear the clipboard".
    ''' </summary>
    Public Overrides Function GetData(ByVal format As String, ByVal autoConvert As Boolean) As Object
        If format = SignalSuccessFormat Then
            RaiseEvent OperationComplete(OperationResultEnum.Success)
            Return String.Empty
        ElseIf format = SignalFailureFormat Then
            RaiseEvent OperationComplete(OperationResultEnum.Failure)
            Return String.Empty
        End If
        Dim data As Object = MyBase.GetData(format, autoConvert)
        If data Is Nothing AndAlso GetDataPresent(format, False) Then
            RaiseEvent DataRequested(format, data)
            If data Is Nothing Then Return String.Empty
        End If
        Return data
    End Function

    ''' <summary>
    ''' The receiver's receipt: tells the source of data how the paste or drop went. Data from
    ''' elsewhere, without the signal formats, gets none.
    ''' </summary>
    Public Shared Sub SendReceipt(ByVal data As IDataObject, ByVal result As OperationResultEnum)
        If data Is Nothing Then Return
        Dim format As String = If(result = OperationResultEnum.Success, SignalSuccessFormat, SignalFailureFormat)
        Try
            If data.GetDataPresent(format, False) Then data.GetData(format, False)
        Catch ex As Runtime.InteropServices.ExternalException
        End Try
    End Sub
End Class
