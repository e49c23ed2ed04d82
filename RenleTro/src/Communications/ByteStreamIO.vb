Imports System.IO
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Namespace Communications

    ''' <summary>
    ''' A byte link that sends text and hands every received chunk to DataRx from its own reader
    ''' thread.
    ''' </summary>
    Public MustInherit Class ByteStreamIO : Implements IDisposable

        ''' <summary>
        ''' Both events are raised on whichever thread triggers them. ConnectionStatusChanged is
        ''' raised with True after Connect has started the reader thread. It is raised with False
        ''' once Disconnect has taken the stream, and that can happen on the reader thread, on a
        ''' thread whose Send failed, or on the caller's thread.
        ''' </summary>
        Public Delegate Sub ConnectionStatusChangedDelegate(sender As ByteStreamIO, IsConnected As Boolean)
        ''' <summary>
        ''' Handlers run on the reader thread. The rxBuf they receive is the reader's single buffer,
        ''' reused for every read, so only the first rxCount bytes are new. A handler that keeps the
        ''' data must copy it before returning.
        ''' </summary>
        Public Delegate Sub DataRxDelegate(sender As ByteStreamIO, rxBuf As Byte(), rxCount As Integer)
        Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
        Public Event DataRx As DataRxDelegate

        Private _reader As Thread
        Protected MustOverride Function OpenStream() As Stream
        Protected MustOverride Sub CloseStream()
        ''' <summary>
        ''' Not Nothing exactly while connected. Disconnect swaps it to Nothing atomically.
        ''' </summary>
        Private _stream As Stream

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return _stream IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns True at once when already connected. An opening error is logged and gives False
        ''' without starting a reader. The new stream is handed to the reader as its state, so the
        ''' loop keeps reading the stream it was started with.
        ''' </summary>
        Public Function Connect() As Boolean
            If IsConnected Then Return True
            Try
                _stream = OpenStream()
            Catch ex As Exception
                Logger.AppLogger.LogMsg(Logger.LogLevel.Warning, "Connect failed: {0}", ex.Message)
                Return False
            End Try
            _reader = New Thread(AddressOf ReadLoop) With {.IsBackground = True, .Name = Me.GetType().Name}
            _reader.Start(_stream)
            RaiseEvent ConnectionStatusChanged(Me, True)
            Return True
        End Function

        Public Sub Disconnect()
            ' The atomic exchange lets only one of several concurrent Disconnect calls close the
            ' stream and raise the event. The later calls see Nothing and return. Errors while
            ' closing are ignored, so the False event is still raised.
            Dim s As Stream = Interlocked.Exchange(_stream, Nothing)
            If s Is Nothing Then Return
            Try
                CloseStream()
                s.Dispose()
            Catch ex As Exception
            End Try
            RaiseEvent ConnectionStatusChanged(Me, False)
        End Sub

        ''' <summary>
        ''' Sends the text as single bytes; False when not connected or the write fails.
        ''' </summary>
        Public Function Send(Data As String) As Boolean
            ' The field is read once, so a concurrent Disconnect cannot turn it to Nothing between
            ' the check and the write. A failed write disconnects the link.
            Dim s As Stream = _stream
            If s Is Nothing OrElse Data Is Nothing Then Return False
            Try
                Dim bytes As Byte() = Encoding.GetEncoding(28591).GetBytes(Data)
                s.Write(bytes, 0, bytes.Length)
                s.Flush()
                Return True
            Catch ex As Exception
                Disconnect()
                Return False
            End Try
        End Function

        Private Sub ReadLoop(state As Object)
            Dim s As Stream = CType(state, Stream)
            Dim buf(4095) As Byte
            Try
                Do
                    ' Blocks until data arrives. Zero means the far end closed, and any exception,
                    ' such as the stream being closed by Disconnect, also ends the loop.
                    Dim n As Integer = s.Read(buf, 0, buf.Length)
                    If n <= 0 Then Exit Do
                    RaiseEvent DataRx(Me, buf, n)
                Loop
            Catch ex As Exception
            End Try
            ' Disconnects only if its stream is still the current one. After a Disconnect or a
            ' newer Connect, this old reader leaves the current connection alone.
            If s Is _stream Then Disconnect()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Disconnect()
        End Sub

    End Class

    Public Class EthernetConnection : Inherits ByteStreamIO

        Private _client As TcpClient
        Public ReadOnly Property IPAddress As String
        Public ReadOnly Property Port As Integer

        Public Sub New(IPAddress As String, Port As Integer)
            Me.IPAddress = IPAddress
            Me.Port = Port
        End Sub

        Protected Overrides Function OpenStream() As Stream
            _client = New TcpClient()
            ' Waits at most 3000 ms. On timeout the client is closed and the exception is thrown,
            ' which Connect logs and turns into False.
            If Not _client.ConnectAsync(IPAddress, Port).Wait(3000) Then
                _client.Close()
                Throw New TimeoutException("No answer from " & IPAddress & ":" & Port)
            End If
            Return _client.GetStream()
        End Function

        Protected Overrides Sub CloseStream()
            ' The null check covers a CloseStream call made before any OpenStream.
            _client?.Close()
        End Sub

    End Class

    Public Class SerialConnection : Inherits ByteStreamIO

        Private ReadOnly _port As SerialPort
        Public ReadOnly Property ComPort As String

        Public Sub New(ComPort As String, BaudRate As Integer, Parity As Parity, DataBits As Integer, StopBits As StopBits, Optional Handshake As Handshake = Handshake.None)
            Me.ComPort = ComPort
            _port = New SerialPort(ComPort, BaudRate, Parity, DataBits, StopBits) With {.Handshake = Handshake}
        End Sub

        Protected Overrides Function OpenStream() As Stream
            _port.Open()
            Return _port.BaseStream
        End Function

        Protected Overrides Sub CloseStream()
            _port.Close()
        End Sub

    End Class

End Namespace
