' Stand-in for NDde, the DDE client and server library. There is no DDE here: a server listens
' on a local named pipe called after its service (and the user), a client connects to it, names
' its topic and sends execute commands, each answered with whether the server processed it.
Namespace NDde

    Public Class DdeContext
        Public Property Encoding As System.Text.Encoding = System.Text.Encoding.Default

        Friend Shared Function PipeName(ByVal service As String) As String
            Return "NDde." & Environment.UserName & "." & service.ToLowerInvariant()
        End Function
    End Class

    Public Class DdeException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace

Namespace NDde.Advanced

    ''' <summary>The server answers on its own threads, so the loop holds nothing.</summary>
    Public Class DdeMessageLoop
    End Class

End Namespace

Namespace NDde.Client

    Public Class DdeClient
        Implements IDisposable

        Private ReadOnly service, topic As String
        Private pipe As NamedPipeClientStream
        Private reader As BinaryReader
        Private writer As BinaryWriter

        Public ReadOnly Property Context As New DdeContext

        Public Sub New(ByVal service As String, ByVal topic As String)
            Me.service = service
            Me.topic = topic
        End Sub

        ''' <summary>Throws DdeException when no server of the service is running.</summary>
        Public Sub Connect()
            Dim p As New NamedPipeClientStream(".", DdeContext.PipeName(service), PipeDirection.InOut)
            Try
                p.Connect(1000)
            Catch ex As Exception
                p.Dispose()
                Throw New DdeException("The client failed to connect to " & service & "|" & topic & ".")
            End Try
            pipe = p
            reader = New BinaryReader(p, Context.Encoding)
            writer = New BinaryWriter(p, Context.Encoding)
            writer.Write(topic)
            writer.Flush()
        End Sub

        ''' <summary>Throws DdeException when the server does not process the command in time.</summary>
        Public Sub Execute(ByVal command As String, ByVal timeout As Integer)
            If pipe Is Nothing Then Throw New DdeException("The client is not connected.")
            Dim answer As Threading.Tasks.Task(Of Boolean)
            Try
                writer.Write(command)
                writer.Flush()
                answer = Threading.Tasks.Task.Run(Function() reader.ReadBoolean())
                If answer.Wait(timeout) AndAlso answer.Result Then Return
            Catch ex As Exception
            End Try
            Throw New DdeException("The server did not process the command.")
        End Sub

        Public Sub Disconnect()
            If pipe IsNot Nothing Then pipe.Dispose()
            pipe = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Disconnect()
        End Sub
    End Class

End Namespace

Namespace NDde.Server

    Public Class DdeConversation
        Public ReadOnly Property Service As String
        Public ReadOnly Property Topic As String

        Friend Sub New(ByVal service As String, ByVal topic As String)
            Me.Service = service
            Me.Topic = topic
        End Sub
    End Class

    Public Class DdeServer
        Private ReadOnly service As String

        Public ReadOnly Property Context As New DdeContext

        Public Structure ExecuteResult
            Private processedFlag As Boolean
            Public Shared ReadOnly Processed As New ExecuteResult With {.processedFlag = True}
            Public Shared ReadOnly NotProcessed As New ExecuteResult
        End Structure

        ''' <summary>
        ''' The message loop argument is ignored in this stub. Each client gets its own background
        ''' thread, and OnExecute runs on that thread. In NDde, it runs on the thread of the loop
        ''' passed here.
        ''' </summary>
        Public Sub New(ByVal service As String, ByVal messageLoop as Advanced.DdeMessageLoop)
            Me.service = service
        End Sub

        ''' <summary>Starts listening for clients of the service.</summary>
        Public Sub Register()
            Dim listener As New Thread(AddressOf Listen)
            listener.IsBackground = True
            listener.Start()
        End Sub

        Private Sub Listen()
            Try
                Do
                    Dim p As New NamedPipeServerStream(DdeContext.PipeName(service), PipeDirection.InOut, NamedPipeServerStream.MaxAllowedServerInstances)
                    p.WaitForConnection()
                    Dim conversation As New Thread(AddressOf Converse)
                    conversation.IsBackground = True
                    conversation.Start(p)
                Loop
            Catch ex As IOException
            End Try
        End Sub

        ''' <summary>Reads the topic, then answers each command until the client goes.</summary>
        Private Sub Converse(ByVal state As Object)
            Using p As NamedPipeServerStream = CType(state, NamedPipeServerStream)
                Try
                    Dim reader As New BinaryReader(p, Context.Encoding), writer As New BinaryWriter(p, Context.Encoding)
                    Dim conversation As New DdeConversation(service, reader.ReadString())
                    Do
                        writer.Write(OnExecute(conversation, reader.ReadString()).Equals(ExecuteResult.Processed))
                        writer.Flush()
                    Loop
                Catch ex As IOException
                End Try
            End Using
        End Sub

        Protected Overridable Function OnExecute(ByVal conversation As DdeConversation, ByVal command As String) As ExecuteResult
            Return ExecuteResult.NotProcessed
        End Function
    End Class

End Namespace
