' Sends text commands to a printer over an Ethernet or serial ByteStreamIO link and collects its
' replies. Received bytes arrive on the connection's DataRx event, where DoDataRx assembles them
' into framed replies (STX/ETX, or braces during a JSON request) and pushes them onto a
' synchronized queue. Query methods clear the queue, call SendData, then GetReply, which polls the
' queue until a timer-driven timeout. Connect must pass a host-id check before IsConnected reports
' true. Unframed lines go to ProcessCommandLine, and every received byte is kept in a rolling
' history that can be dumped to a hex log file.
Imports RenleTro.Logger
Imports RenleTro.Communications
Imports System.IO.Ports
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports System.IO

Public Class ZebraComm

#Region "Events and Properties"
    Public Delegate Sub ConnectionStatusChangedDelegate(sender As ZebraComm, IsConnected As Boolean)

    ''' <summary>
    ''' Event that is raised whenever the port connection state changes
    ''' </summary>
    ''' <param name="sender">The ZebraComm instance from which the event is raised</param>
    ''' <param name="IsConnected">True = connection was successfully opened<br></br>False = connection was lost or closed</param>
    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate


    ''' <summary>
    ''' Returns true if connected and the device's HostId has been retrieved successfully
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            ' A live connection alone is not enough; the last host-id check made by
            ' ValidateCommPort must also have succeeded.
            Return ((Not fConn Is Nothing) AndAlso (fConn.IsConnected) AndAlso (fValidCommPort))
        End Get
    End Property

#End Region

    ' ---- MEMBER VARIABLES ------------------------------------------------------------------
    Private Const ZEBRA_ETHERNET_PORT As Integer = 9100
    Private Const ZEBRA_SERIAL_BAUD As Integer = 9600
    Private fConn As ByteStreamIO
    ''' <summary>
    ''' Non-Nothing only while inside a framed reply (after STX, or after '{' during a JSON
    ''' request); while Nothing, printable bytes go to fCommandBuf instead.
    ''' </summary>
    Private fTextBuf As Text.StringBuilder = Nothing
    ''' <summary>
    ''' Collects printable bytes received outside any frame until a CR or LF ends the line.
    ''' </summary>
    Private fCommandBuf As Text.StringBuilder = Nothing
    ''' <summary>
    ''' Holds completed framed replies, oldest first; ProcessTextLine caps it at 10 entries.
    ''' </summary>
    Private fReplyQueue As Collections.Queue
    Private fRFID_LastResponse As String = Nothing
    ''' <summary>
    ''' Set only by ValidateCommPort and read by IsConnected.
    ''' </summary>
    Private fValidCommPort As Boolean = False
    Private fRFID_RxHistory As New RxHistoryLogger
    ''' <summary>
    ''' True only while SendJSONSGD waits for its reply; it changes how DoDataRx treats '{' and '}'.
    ''' </summary>
    Private fGettingJSON As Boolean = False

    Public Sub New()
        ' Synchronized: replies are queued on the connection's receive thread and taken on the
        ' caller's.
        fReplyQueue = Collections.Queue.Synchronized(New Collections.Queue(20))
    End Sub

    ''' <summary>
    ''' Asks for the host id, which waits up to 1000 ms; a port that gives no answer is
    ''' disconnected, so IsConnected stays false.
    ''' </summary>
    Private Function ValidateCommPort() As Boolean
        Dim HostId As String = Nothing
        If fConn.IsConnected Then
            fValidCommPort = GetHostId(HostId)
            If Not fValidCommPort Then
                fConn.Disconnect()
            End If
        Else
            fValidCommPort = False
        End If
        Return fValidCommPort
    End Function


    ''' <summary>
    ''' Handlers are attached before connecting so the host-id reply during validation reaches
    ''' OnDataRx; ConnectEthernet and ConnectSerial call Disconnect first so the old link's handlers
    ''' are removed.
    ''' </summary>
    Public Sub Connect(Connector As ByteStreamIO)
        fConn = Connector
        AddHandler fConn.ConnectionStatusChanged, AddressOf OnConnectionStatusChanged
        AddHandler fConn.DataRx, AddressOf OnDataRx
        ' An already-open connector is used as it is.
        If Not Connector.IsConnected Then
            Call Connector.Connect()
        End If
        ValidateCommPort()
    End Sub

    ''' <summary>
    ''' Returns false both when the link fails and when no host id arrives within 1 s; the default
    ''' port is 9100.
    ''' </summary>
    Public Function ConnectEthernet(IPAddress As String, Optional Port As Integer = ZEBRA_ETHERNET_PORT) As Boolean
        Disconnect()
        Dim NewConn As New EthernetConnection(IPAddress, Port)
        Connect(NewConn)
        Return IsConnected()
    End Function

    Public Function ConnectSerial(ComPort As String, BaudRate As Integer, Optional Parity As Parity = Parity.None, Optional DataBits As Integer = 8, Optional StopBits As StopBits = StopBits.One) As Boolean
        Disconnect()
        ' The serial link always uses XOn/XOff handshaking whatever the other settings.
        Dim NewConn As New SerialConnection(ComPort, BaudRate, Parity, DataBits, StopBits, Handshake.XOnXOff)
        Connect(NewConn)
        Return IsConnected()
    End Function

    ''' <summary>
    ''' Handlers are removed before disposal so events from the old connection no longer reach this
    ''' instance; IsConnected turns false because fConn becomes Nothing.
    ''' </summary>
    Public Sub Disconnect()
        If Not fConn Is Nothing Then
            RemoveHandler fConn.ConnectionStatusChanged, AddressOf OnConnectionStatusChanged
            RemoveHandler fConn.DataRx, AddressOf OnDataRx
            fConn.Dispose()
        End If
        fConn = Nothing
    End Sub

    Public Function GetHostId(ByRef HostId As String) As Boolean
        Dim Ret As Boolean = False
        HostId = Nothing
        ' Clearing first keeps a stale queued reply from being taken as the answer.
        fReplyQueue.Clear()
        If (SendData("device.host_identification")) Then
            HostId = GetReply(1000)
            Ret = Not String.IsNullOrEmpty(HostId)
        End If
        Return Ret
    End Function

    Public Function GetDeviceUniqueId() As String
        ' Json.NET writes the unset UniqueId as null, so the command sent is
        ' SGDjson.{"device.unique_id":null}; a reply such as {"device.unique_id":"X"} returns "X",
        ' and no reply within 2 s returns Nothing.
        Dim reply As String = SendJSONSGD(JsonConvert.SerializeObject(New DeviceIdResponse))
        If String.IsNullOrEmpty(reply) Then
            Return Nothing
        End If
        Dim uid As DeviceIdResponse = JsonConvert.DeserializeObject(Of DeviceIdResponse)(reply)
        Return uid.UniqueId
    End Function

    Public Function RFIDLogEnable() As Boolean

        ' The request carries the value "rfid.log.enabled" under that same key, and the result is
        ' true only when the reply echoes exactly that value.
        Dim reply As String = SendJSONSGD(JsonConvert.SerializeObject(New RfidLogEnabledRequest(True)))
        If String.IsNullOrEmpty(reply) Then
            Return False
        End If
        Dim rfid As RfidLogEnabledRequest = JsonConvert.DeserializeObject(Of RfidLogEnabledRequest)(reply)
        Return (rfid.LogEnabled = "rfid.log.enabled")

    End Function

    Public Function SendJSONSGD(cmd As String) As String
        Dim jsonCmd As String = "SGDjson." & cmd

        ' The flag is held only for the send and wait, so replies are framed by braces just while
        ' a JSON answer is expected; GetReply uses its default 2000 ms.
        fGettingJSON = True
        SendData(jsonCmd)
        Dim reply As String = GetReply()
        fGettingJSON = False

        Return reply

    End Function

    'Get the hosr ID string then additional lines IF on LP2844-Z "unable to sense" mode
    Public Function GetHostStatus(ByRef HostStatus As String) As Boolean

        ' The status reply can arrive as up to three framed replies; each later part is read only
        ' if the one before it arrived.
        Dim status1, status2, status3 As String

        HostStatus = Nothing
        status1 = Nothing
        status2 = Nothing
        status3 = Nothing

        If Not IsConnected() Then
            Return False
        End If

        fReplyQueue.Clear()

        If SendData("device.host_status") Then
            status1 = GetReply()
        End If

        If Not status1 Is Nothing Then
            status2 = GetReply(500)
        End If

        If Not status2 Is Nothing Then
            status3 = GetReply(500)
        End If

        If Not status1 Is Nothing Then
            ' Missing later parts become empty strings, so a single reply "a" yields "a" followed
            ' by two CRLF pairs.
            HostStatus = status1 & vbCrLf & status2 & vbCrLf & status3
        End If

        Return Not String.IsNullOrEmpty(HostStatus)

    End Function

    ''' <summary>
    ''' Sends a getvar for "head.test_fail" and returns the first reply within 2 s, or Nothing on
    ''' timeout or exception; it throws when not connected.
    ''' </summary>
    Public Function GetConfig() As String
        Dim ret As String = Nothing
        If Not IsConnected() Then
            Throw New InvalidOperationException("CommPort is not connected")
        End If
        Try
            fReplyQueue.Clear()
            SendData("! U1 getvar ""head.test_fail"" ")
            ret = GetReply(2000)
        Catch ex As Exception
        End Try

        Return ret

    End Function

    Public Function SendData(data As String) As Boolean
        ' The string goes out unchanged; no line terminator is appended.
        Return fConn.Send(data)
    End Function

    ''' <summary>
    ''' A one-shot timer sets the event after the timeout while this thread spins on the queue, so
    ''' the caller's CPU stays busy until a reply arrives or time runs out. The oldest queued reply
    ''' is returned, and the timer is disposed on both paths.
    ''' </summary>
    Public Function GetReply(Optional millisecondsTimeout As Integer = 2000) As String
        Dim CancelEvent As New Threading.AutoResetEvent(False)
        Dim Timeout As New Threading.Timer(AddressOf TimerCallback, CancelEvent, millisecondsTimeout, Threading.Timeout.Infinite)
        Do Until fReplyQueue.Count > 0
            ' A zero wait only tests the event, so the loop never blocks here.
            If CancelEvent.WaitOne(0, False) Then
                Timeout.Dispose()
                Return Nothing
            End If
        Loop
        Timeout.Dispose()
        Return fReplyQueue.Dequeue
    End Function

    Public Function GetSerialNbr(ByRef SN As String) As Boolean
        GetSerialNbr = False
        SN = Nothing
        If Not IsConnected() Then
            Throw New InvalidOperationException("CommPort is not connected")
        End If
        Try
            fReplyQueue.Clear()
            If (SendData("! U1 getvar ""device.unique_id"" ")) Then
                SN = GetReply(2000)
                If SN <> Nothing Then
                    ' Splits on CR and keeps the last non-empty line not starting with a quote,
                    ' e.g. a quoted echo line, CR LF, "ABC", CR LF yields "ABC" because Trim drops
                    ' the LFs. If every line is quoted, SN keeps the whole reply.
                    For Each line As String In SN.Split(Chr(Keys.Enter))
                        If line.Trim.Length > 0 AndAlso Not line.Trim.StartsWith("""") Then
                            SN = line.Trim
                        End If
                    Next
                    ' Timeouts, send failures and exceptions leave the function result False.
                    Return Not String.IsNullOrEmpty(SN)
                End If
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERROR, "GetSerialNbr: {0}", ex.Message)
        End Try
    End Function

    Public Function GetMACaddr(ByRef MAC As String) As Boolean
        Dim Ret As Boolean = False
        MAC = Nothing
        fReplyQueue.Clear()
        If (SendData("device.mac_addr")) Then
            MAC = GetReply(1000)
            ' Matches six 1-2 digit hex groups joined by ':' or '-', so a reply like "mac
            ' AA:BB:CC:DD:EE:FF ok" yields "AA:BB:CC:DD:EE:FF"; the first match wins.
            Dim pattern As String = "([A-Fa-f0-9]{1,2}:){5}[A-Fa-f0-9]{1,2}|([A-Fa-f0-9]{1,2}-){5}[A-Fa-f0-9]{1,2}"
            Dim mc As Match = Regex.Match(If(MAC, ""), pattern)
            If mc.Success Then
                MAC = mc.Value
                MAC = MAC.Replace(ChrW(6), "")
                Return Not String.IsNullOrEmpty(MAC)

            Else
                Return False
            End If
        End If

    End Function

    Public Function CheckIfPrinterPaused() As Boolean
        Dim Reply As String = String.Empty
        Dim IsPaused As Integer = 0
        fReplyQueue.Clear()
        ' A failed send or a timeout of 1 s leaves the reply without a third field, so the result
        ' is false.
        If (SendData("device.id")) Then
            Reply = GetReply(1000)
        End If
        If Reply IsNot Nothing AndAlso Reply.Split(","c).Length > 2 Then
            ' The third comma-separated field of the reply is the pause flag; 1 means paused, and
            ' any other value, an unparsable one or a missing one means not paused.
            Integer.TryParse(Reply.Split(","c)(2), IsPaused)
        End If
        If IsPaused = 1 Then
            Return True
        Else
            Return False
        End If
    End Function
    ' ---- EVENT HANDLERS -------------------------------------------------------------------------------------
    Private Sub TimerCallback(b As Object)
        ' Runs on a thread-pool timer thread and signals the event that GetReply polls.
        Dim CancelEvent As Threading.AutoResetEvent = TryCast(b, Threading.AutoResetEvent)
        If CancelEvent IsNot Nothing Then
            CancelEvent.Set()
        End If
    End Sub

    Private Sub OnConnectionStatusChanged(b As ByteStreamIO, IsConnected As Boolean)

        ' Only losses are logged and raised, so this class raises ConnectionStatusChanged only
        ' with False.
        If Not IsConnected Then
            If TypeOf b Is SerialConnection Then
                AppLogger.LogMsg(LogLevel.CONNECT, "serial_port_log_connection_status_changed", DirectCast(b, SerialConnection).ComPort, If(IsConnected, "rfid_log_connected", "rfid_log_disconnected"))
            ElseIf TypeOf b Is EthernetConnection Then
                AppLogger.LogMsg(LogLevel.CONNECT, "serial_port_log_connection_status_changed", DirectCast(b, EthernetConnection).IPAddress, If(IsConnected, "rfid_log_connected", "rfid_log_disconnected"))
            Else
                AppLogger.LogMsg(LogLevel.CONNECT, "connection_status_changed", If(IsConnected, "rfid_log_connected", "rfid_log_disconnected"))
            End If
            RaiseEvent ConnectionStatusChanged(Me, IsConnected)
        End If
    End Sub

    Private Sub OnDataRx(b As ByteStreamIO, rxBuf As Byte(), rxCount As Integer)
        Try
            ' Exceptions are logged here instead of escaping onto the connection's receive thread.
            DoDataRx(rxBuf, rxCount)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERROR, "exception_in_datarx", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' fTextBuf and fCommandBuf persist between calls, so a reply split over several chunks is
    ''' reassembled; e.g. STX, "OK", ETX queues "OK". Control bytes other than STX, ETX, CR and LF,
    ''' and bytes above 126, go only to the history.
    ''' </summary>
    Private Sub DoDataRx(rxBuf As Byte(), count As Integer)
        For i As Integer = 0 To count - 1
            Dim b As Byte = rxBuf(i)
            fRFID_RxHistory.Store(b)

            Select Case b

                Case &H2  ' STX
                    ' An STX inside an open frame closes that frame as its own reply before
                    ' starting a new one.
                    If Not fTextBuf Is Nothing Then ProcessTextLine(fTextBuf.ToString) ' Push any unflushed bytes
                    fTextBuf = New Text.StringBuilder

                Case &H3  ' ETX
                    If Not fTextBuf Is Nothing Then ProcessTextLine(fTextBuf.ToString)
                    fTextBuf = Nothing

                Case &HA,
                     &HD ' LF,CR
                    ' Inside a frame CR and LF are kept, so a multi-line reply stays one queue
                    ' entry; outside a frame they end the unframed line.
                    If Not fTextBuf Is Nothing Then
                        fTextBuf.Append(Chr(rxBuf(i)))
                    ElseIf Not fCommandBuf Is Nothing Then
                        'End of "!U1 getvar..." command
                        fRFID_LastResponse = fCommandBuf.ToString
                        fCommandBuf = Nothing
                        ProcessCommandLine(fRFID_LastResponse)
                    End If

                ' While a JSON request is pending, a '{' as the first byte of a received chunk, or
                ' outside a frame, starts a new frame, pushing any unfinished frame to the queue as
                ' its own reply. Otherwise a brace outside a frame is dropped.
                Case &H7B
                    If fGettingJSON Then
                        If i = 0 OrElse fTextBuf Is Nothing Then

                            If Not fTextBuf Is Nothing Then ProcessTextLine(fTextBuf.ToString) ' Push any unflushed bytes
                            fTextBuf = New Text.StringBuilder

                        End If
                        fTextBuf.Append(Chr(rxBuf(i)))
                    Else
                        fTextBuf?.Append(Chr(rxBuf(i)))
                    End If

                Case &H7D
                    ' A closing brace ends the frame only during a JSON request, so
                    ' {"device.unique_id":"X"} is queued whole; otherwise it is ordinary text.
                    If fGettingJSON AndAlso fTextBuf IsNot Nothing Then
                        fTextBuf.Append(Chr(rxBuf(i)))
                        ProcessTextLine(fTextBuf.ToString)
                        fTextBuf = Nothing
                    Else
                        fTextBuf?.Append(Chr(rxBuf(i)))
                    End If

                Case 32 To 126          ' Printable Ascii
                    If Not fTextBuf Is Nothing Then
                        fTextBuf.Append(Chr(rxBuf(i)))
                    Else
                        ' A printable byte outside a frame starts or continues an unframed line.
                        If fCommandBuf Is Nothing Then fCommandBuf = New Text.StringBuilder
                        fCommandBuf.Append(Chr(rxBuf(i)))
                    End If

            End Select
        Next
    End Sub

    Private Sub ProcessTextLine(s As String)
        ' Every reply is logged regardless of the log level settings.
        AppLogger.LogMsgUncond(LogLevel.CONNECT, "Zebra_Reply: {0}", s)
        If fReplyQueue.Count >= 10 Then fReplyQueue.Dequeue()   ' Throw away stalest reply if queue overruns
        fReplyQueue.Enqueue(s)  ' Note: GetReply can dequeue faster then this get enqueued, so max does not equal fReplyQueue.Count
    End Sub

    ''' <summary>
    ''' Unframed lines are only checked and logged, never queued, so GetReply never returns them.
    ''' Lines under 6 characters also dump the byte history, and "RFID: BID " lines under 22
    ''' characters are reported as incomplete.
    ''' </summary>
    Private Sub ProcessCommandLine(s As String)
        If s.Length < 6 Then
            AppLogger.LogMsg(LogLevel.WARNING, "RFID: incomplete command {0}", s.ToString)
            fRFID_RxHistory.WriteToFile()
            Exit Sub
        End If
        If s.StartsWith("RFID: BID ") Then
            If s.Length < 22 Then
                AppLogger.LogMsg(LogLevel.WARNING, "RFID: incomplete response {0}", s.ToString)
                Return
            End If
        End If
    End Sub

    ''' <summary>
    ''' A rolling history of received bytes for diagnosis; trimming happens before each add, so at
    ''' most 5001 bytes are held.
    ''' </summary>
    Public Class RxHistoryLogger
        Private Const MaxCount As Integer = 5000
        Private history As Queue(Of Byte)

        Public Sub New()
            history = New Queue(Of Byte)
        End Sub

        Public Sub Store(b As Byte)
            Do While history.Count > MaxCount
                history.Dequeue()
            Loop
            history.Enqueue(b)
        End Sub

        Public Sub WriteToFile()
            ' The snapshot is taken on the calling thread, so later Store calls don't change what
            ' gets written; an empty history gives a zero-length array and a file entry with only
            ' the header and a blank row.
            Dim arr(0 To history.Count - 1) As Byte
            history.CopyTo(arr, 0)
            ' Formatting and file I/O run on the thread pool to keep the receive thread free.
            Threading.ThreadPool.QueueUserWorkItem(AddressOf AsyncWriteToFile, arr)
        End Sub


        Private Sub AsyncWriteToFile(state As Object)
            Dim bt As Byte() = TryCast(state, Byte())
            If Not bt Is Nothing Then
                Try
                    Dim logFolder As String = "c:\temp\"
                    Dim logfile As String = "RfidRxLog.txt"

                    Dim dt As DateTime = DateTime.Now
                    ' The name carries the current day, so every dump on the same day is appended
                    ' to one file.
                    Dim filename As String = logfile & " " & dt.ToString("yyyy-MM-dd") & ".txt"

                    Dim text As String = ""
                    Dim hexColumn As String = ""
                    Dim chars As String = ""

                    text &= "Logged on " & dt.ToString("MMMM d yyyy 'at' h:mm:ss tt") & vbCrLf & vbCrLf

                    Dim i As Integer
                    For i = 0 To bt.Length - 1
                        ' Each 16 bytes form a row with the hex column first, then the bytes as
                        ' characters with non-printables shown as '.'; e.g. 41 0D gives "41 0D "
                        ' padded, then "| A.".
                        If ((i Mod 16) = 0) And (i <> 0) Then
                            text &= hexColumn & "| " & chars & vbCrLf
                            hexColumn = ""
                            chars = ""
                        End If
                        Dim b As Byte = bt(i)
                        hexColumn &= (b.ToString("X2")) & " "
                        If (&H20 <= b) And (b <= &H7E) Then
                            chars &= Chr(b)
                        Else
                            chars &= "."
                        End If
                    Next
                    ' 48 is 16 bytes of three characters each, so a short final row lines up with
                    ' full ones.
                    hexColumn = hexColumn.PadRight(48, " "c)
                    text &= hexColumn & "| " & chars & vbCrLf

                    If Not logFolder.EndsWith("\") Then logFolder &= "\"
                    If Not Directory.Exists(logFolder) Then Directory.CreateDirectory(logFolder)
                    ' A Static local in an instance method is kept per logger, so this serializes
                    ' concurrent dumps from the same RxHistoryLogger.
                    Static fileLock As New Object
                    SyncLock fileLock
                        File.AppendAllText(logFolder & filename, text)
                    End SyncLock
                Catch ex As Exception
                    AppLogger.LogMsg(LogLevel.WARNING, "RFID RxHistoryLogger Exception: " & ex.Message)
                End Try
            End If
        End Sub

    End Class

    ' ======================================================================================================================
    ' MISC INNER CLASSES //////////////////////////////////////////////////////////////////////////////////////////////////
    ' ----------------------------------------------------------------------------------------------------------------------
    Private Class RfidLogEnabledRequest
        ''' <summary>
        ''' Used both to build the request and to read the reply; the parameterless constructor lets
        ''' Json.NET create it when deserializing.
        ''' </summary>
        <JsonProperty("rfid.log.enabled")>
        Public LogEnabled As String

        Public Sub New()
        End Sub

        Public Sub New(b As Boolean)
            ' True gives the value "rfid.log.enabled" and False gives "false".
            LogEnabled = IIf(b, "rfid.log.enabled", "false")
        End Sub
    End Class

    Private Class RfidLogClearSettings
        <JsonProperty("rfid.log.clear")>
        Public Const ClearCommand As String = ""

        Public Sub New()
        End Sub
    End Class

    Private Class DeviceIdResponse
        ''' <summary>
        ''' Serves as the request, with its value left null, and as the parsed reply.
        ''' </summary>
        <JsonProperty("device.unique_id")>
        Public UniqueId As String

        Public Sub New()
        End Sub
    End Class

End Class
