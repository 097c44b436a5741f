''' <summary>
''' Exception, dass der Benutzer auf Cancel gedrückt hat
''' </summary>
Public Class ConversionCancelledException
    Inherits [lib].ex.InternalException
    ''' <summary>
    ''' text is the step description that was running when the user cancelled.
    ''' </summary>
    Public Sub New(ByVal text As String)
        MyBase.New(text)
    End Sub
End Class
