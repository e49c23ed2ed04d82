Imports System.ServiceModel

''' <summary>
''' Closing the duplex proxies under Mono: a channel that could not connect tries to connect again
''' when aborted, and throws; and Close sends the end of the session at once, then waits a fixed
''' minute for its receive loop, which never reports back, and throws. There a closing channel is
''' given a moment and then aborted, and an abort never throws. Elsewhere Close is the usual one.
''' </summary>
Friend Module DuplexChannel

    Friend Sub AbortQuietly(abortChannel As Action)
        Try
            abortChannel()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' True when the channel was closed here, under Mono; otherwise the caller closes it as usual.
    ''' </summary>
    Friend Function CloseOnMono(channel As ICommunicationObject, abortChannel As Action) As Boolean
        If Type.GetType("Mono.Runtime") Is Nothing Then Return False
        Try
            channel.Close(TimeSpan.FromMilliseconds(100))
        Catch ex As TimeoutException
        End Try
        AbortQuietly(abortChannel)
        Return True
    End Function

End Module
