' Exception types for the library. Catastrophe derives from NfException, and ProgrammingError and
' EnvironmentError derive from Catastrophe, so a handler for Catastrophe catches all three.
' CancelException derives straight from System.Exception and falls outside that hierarchy. Each
' constructor passes its text and inner exception on to the base class unchanged.
Namespace ex
    <Serializable()> _
    Public Class Catastrophe
        Inherits NfException
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal text As String)
            MyBase.new(text)
        End Sub

        Public Sub New(ByVal text As String, ByVal InnerException As System.Exception)
            MyBase.New(text, InnerException)
        End Sub
    End Class

    <Serializable()> _
    Public Class ProgrammingError
        Inherits Catastrophe
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal text As String)
            MyBase.new(text)
        End Sub

        Public Sub New(ByVal text As String, ByVal InnerException As System.Exception)
            MyBase.New(text, InnerException)
        End Sub
    End Class

    <Serializable()> _
    Public Class EnvironmentError
        Inherits Catastrophe
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal text As String)
            MyBase.new(text)
        End Sub

        Public Sub New(ByVal text As String, ByVal InnerException As System.Exception)
            MyBase.New(text, InnerException)
        End Sub
    End Class

    <Serializable()> _
    Public Class CancelException
        Inherits System.Exception
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal text As String)
            MyBase.new(text)
        End Sub
    End Class

End Namespace
