Imports System.Threading

Namespace Threading

    ''' <summary>
    ''' Runs ThreadMain on a background thread of its own. ThreadMain is expected to watch
    ''' ShutdownEvent and return once it is set.
    ''' </summary>
    Public MustInherit Class ThreadManager

        Private _thread As Thread
        Public ReadOnly Property ShutdownEvent As New ManualResetEvent(False)

        Public MustOverride ReadOnly Property Name As String

        Protected MustOverride Sub ThreadMain()

        Public ReadOnly Property IsRunning As Boolean
            Get
                Return _thread IsNot Nothing AndAlso _thread.IsAlive
            End Get
        End Property

        Public Sub Start()
            If IsRunning Then Throw New InvalidOperationException(Name & " is already running")
            ShutdownEvent.Reset()
            _thread = New Thread(AddressOf ThreadMain) With {.IsBackground = True, .Name = Name}
            _thread.Start()
        End Sub

        ''' <summary>
        ''' Asks the thread to stop and returns at once.
        ''' </summary>
        Public Sub Shutdown()
            ShutdownEvent.Set()
        End Sub

        ''' <summary>
        ''' Asks the thread to stop and waits up to Timeout ms; True once it has ended.
        ''' </summary>
        Public Function ShutdownWithWait(Timeout As Integer) As Boolean
            Shutdown()
            Return WaitForShutdown(Timeout)
        End Function

        Public Function WaitForShutdown(Timeout As Integer) As Boolean
            Dim t As Thread = _thread
            Return t Is Nothing OrElse t.Join(Timeout)
        End Function

    End Class

End Namespace
