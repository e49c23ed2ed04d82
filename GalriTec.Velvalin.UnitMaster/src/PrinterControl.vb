' Runs a background worker that owns one label printer, reached over Ethernet or a serial port,
' and prints label text that callers queue. Callers enqueue events through SendLabelFormat.
' ThreadMain connects whenever the printer is not connected, drains the queue through
' ProcessEvent, then waits for either a shutdown signal or a new queue item, probing the printer
' after each idle minute. State and connection changes go out as events raised from inside that
' loop. DoorLabel fills a label template, and ZebraConfig holds connection settings plus the setup
' command that InitPrinter sends after every connect.
Imports RenleTro.Logger
Imports RenleTro.Threading
Imports RenleTro.Utility

Public Class PrinterControl
    Inherits ThreadManager

    Private Const cDefaultBaudRate As Integer = 9600
    Private Const UNIT_RESPONSE_TIMEOUT As Integer = 250000
    ''' <summary>
    ''' Used as the WaitAny timeout in milliseconds; when it passes with no queue activity, the
    ''' worker probes the printer.
    ''' </summary>
    Private Const NO_COMMAND_TIMEOUT As Integer = (60 * 1000)         '60 seconds

    Private wrLock As New Object
    Private mThread As Threading.Thread
    ''' <summary>
    ''' Set True only after InitPrinter succeeds and updated by OnConnectionStatusChanged; the
    ''' IsConnected property reads mPrinter instead of this field.
    ''' </summary>
    Private mConnected As Boolean

    'Public Enums, Class Variables and Events

    Public Enum CtrlState
        ''' <summary>
        ''' Reported to listeners through StatusChange whenever SetState moves to a different value.
        ''' </summary>
        Idle = 0
        Initializing
        PrintingLabel
        Stopped
        Faulted
    End Enum

    Public Enum CtrlEventId
        ''' <summary>
        ''' PrintLabel carries the label text in Data; PrinterError carries a Boolean that
        ''' ProcessEvent reads as the initial-command flag.
        ''' </summary>
        PrintLabel = 0
        PrinterError
    End Enum

    ''' <summary>
    ''' One unit of work on mEventQueue, produced by callers and consumed by the worker thread.
    ''' </summary>
    Public Class CtrlEvent
        Public EventId As CtrlEventId
        Public Data As Object

        Public Sub New(ByVal EventId As CtrlEventId, ByVal Data As Object)
            Me.EventId = EventId
            Me.Data = Data
        End Sub

        Public Sub New(ByVal EventId As CtrlEventId)
            Me.New(EventId, Nothing)
        End Sub

        ''' <summary>
        ''' Appends Data only when present, e.g. a PrinterError event with Data True gives
        ''' "PrinterError - True".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim s As String = EventId.ToString()
            If (Data IsNot Nothing) Then
                s = s & " - " & Data.ToString()
            End If
            Return s
        End Function
    End Class

    ''' <summary>
    ''' Raised from code running inside ThreadMain, so handlers run on the worker thread.
    ''' </summary>
    Public Delegate Sub ConnectionStatusChangedDelegate(sender As PrinterControl, IsConnected As Boolean)
    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate

    Public Delegate Sub PrintQueueEmptyDelegate(sender As PrinterControl)
    Public Event PrintQueueEmpty As PrintQueueEmptyDelegate

    ''' <summary>
    ''' Status is True when the label text was sent; Reply is what GetReply returned, or Nothing
    ''' when sending failed.
    ''' </summary>
    Public Delegate Sub LabelPrintedDelegate(sender As PrinterControl, Status As Boolean, Reply As String)
    Public Event LabelPrinted As LabelPrintedDelegate

    Public Delegate Sub StatusChangeDelegate(sender As PrinterControl, Status As CtrlState)
    Public Event StatusChange As StatusChangeDelegate

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Printer Controller"
        End Get
    End Property

    'Private helper variables
    Protected mPrinter As ZebraComm
    Protected mIPAddress As String
    Protected mPortName As String
    Protected mBaudRate As Integer
    Protected mConfig As ZebraConfig
    Private mPrinterUID As String
    Protected mCurrentState As CtrlState

    ''' <summary>
    ''' Filled by SendLabelFormat and drained only by ThreadMain.
    ''' </summary>
    Protected mEventQueue As BlockingQueue(Of CtrlEvent)

    Private mLastError As String
    Private mQueueCount As Integer

    'Public Methods and Properties

    Public Sub New(Config As ZebraConfig)
        ' An empty or missing IPAddress selects the serial port; otherwise Ethernet is used. No
        ' connection is opened here; the worker does that.
        mConfig = Config
        mEventQueue = New BlockingQueue(Of CtrlEvent)
        If String.IsNullOrEmpty(Config.IPAddress) Then
            SetCommPort(Config.ComPort, Config.Baudrate)
        Else
            SetIPAddress(Config.IPAddress)
        End If
    End Sub

    Public ReadOnly Property IsConnected As Boolean
        Get
            ' False until the worker has created mPrinter for the first time.
            Return ((mPrinter IsNot Nothing) AndAlso mPrinter.IsConnected)
        End Get
    End Property

    Public ReadOnly Property IsPaused As Boolean
        Get
            ' Asks the printer on every read, and returns False rather than querying when there is
            ' no connection.
            If (IsConnected) Then
                Return mPrinter.CheckIfPrinterPaused()
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property PrinterAddress As String
        Get
            ' An IP address takes priority over a port name, matching the order
            ' EstablishConnection uses.
            If (Not String.IsNullOrEmpty(mIPAddress)) Then
                Return mIPAddress
            Else
                Return mPortName
            End If
        End Get
    End Property

    Public ReadOnly Property PrinterMAC As String
        Get
            Dim Addr As String = String.Empty
            mPrinter.GetMACaddr(Addr)
            Return Addr
        End Get
    End Property

    Public ReadOnly Property PrinterSerialNbr As String
        Get
            Dim Nbr As String = String.Empty
            mPrinter.GetSerialNbr(Nbr)
            Return Nbr
        End Get
    End Property

    Public ReadOnly Property PrinterUID As String
        Get
            ' Captured by InitPrinter on each successful connect.
            Return mPrinterUID
        End Get
    End Property

    ''' <summary>
    ''' Only the port name and baud rate are kept; ActivateSerialPrinter always connects with no
    ''' parity, 8 data bits and one stop bit. mIPAddress is not cleared, so an IP set earlier still
    ''' wins.
    ''' </summary>
    Public Function SetCommPort(PortName As String, BaudRate As Integer, Parity As System.IO.Ports.Parity, DataBits As Integer, StopBits As System.IO.Ports.StopBits, Handshake As System.IO.Ports.Handshake) As Boolean
        Dim retval As Boolean
        mPortName = PortName
        mBaudRate = BaudRate
        Return retval
    End Function

    Public Function SetCommPort(PortName As String, BaudRate As Integer) As Boolean
        Return SetCommPort(PortName, BaudRate, System.IO.Ports.Parity.None, 8, System.IO.Ports.StopBits.One, System.IO.Ports.Handshake.XOnXOff)
    End Function

    Public Function SetCommPort(PortName As String) As Boolean
        ' Falls back to 9600 baud.
        Return SetCommPort(PortName, cDefaultBaudRate, System.IO.Ports.Parity.None, 8, System.IO.Ports.StopBits.One, System.IO.Ports.Handshake.XOnXOff)
    End Function

    Public Sub SetIPAddress(IPAddress As String)
        ' Clears the port name so PrinterAddress and EstablishConnection use only the IP address.
        mPortName = Nothing
        mIPAddress = IPAddress
    End Sub

    ''' <summary>
    ''' Returns True only when both queries succeed; if the id was read but the status failed,
    ''' HostId is reset to Nothing.
    ''' </summary>
    Private Function GetPrinterInfo(printer As ZebraComm, ByRef HostId As String, ByRef HostStatus As String) As Boolean
        Dim retval As Boolean = False
        If (printer.IsConnected) Then
            If (printer.GetHostId(HostId)) Then
                If (printer.GetHostStatus(HostStatus)) Then
                    retval = True
                Else
                    HostId = Nothing
                End If
            End If
        End If
        Return retval
    End Function

    Public Sub SendLabelFormat(LabelFormat As String)
        ' Only enqueues and returns at once; the outcome arrives later through LabelPrinted.
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.PrintLabel, LabelFormat))
    End Sub

    Public Function GetQueueCount() As Integer
        Return mQueueCount
    End Function

    ''' <summary>
    ''' Worker loop. It reconnects, drains queued events, then blocks on the shutdown or queue
    ''' handle until one is signalled or a minute passes.
    ''' </summary>
    Protected Overrides Sub ThreadMain()
        Dim Reply As String = Nothing
        Dim objHandles() As Threading.WaitHandle
        Dim ShutdownReq As Boolean = False
        Dim idx As Integer = (-1)
        ' ReDim with upper bound 1 gives two slots, so WaitAny returns index 0 or 1 for a signal.
        ReDim objHandles(1)

        objHandles(0) = ShutdownEvent
        objHandles(1) = mEventQueue.WaitDequeue

        Do
            Try
                ' A 100 ms check at the top of every pass lets a stop request end reconnect
                ' retries, which never reach WaitAny.
                If (ShutdownEvent.WaitOne(100, False)) Then
                    ShutdownReq = True
                    Exit Do
                Else

                    If (Not IsConnected) Then
                        ' On failure EstablishConnection sleeps 5000 ms, so retries run about
                        ' every 5.1 seconds.
                        EstablishConnection()
                        Continue Do
                    End If

                    ' Everything is drained before waiting because WaitAny wakes only on a new
                    ' signal, not on items already queued.
                    Do Until (mEventQueue.IsEmpty)
                        ProcessEvent(mEventQueue.Dequeue())
                    Loop

                    idx = Threading.WaitHandle.WaitAny(objHandles, NO_COMMAND_TIMEOUT, False)
                    ' Cases 0 and 1 need no action here; the next pass rechecks shutdown and
                    ' drains the queue.
                    Select Case idx
                        Case 0 ' ShutdownEvent
                        Case 1 ' Queue has a new message
                        Case Threading.WaitHandle.WaitTimeout
                            ' An idle probe: if the printer cannot report its host id, the
                            ' connection is dropped so the next pass reconnects.
                            If (Not mPrinter.GetHostId(Reply)) Then
                                ' printer is not responding
                                SetState(CtrlState.Faulted)
                                OnConnectionStatusChanged(False)
                            End If
                    End Select
                End If
            Catch ex As Exception
                ' Any exception faults the controller but keeps the loop running; a lost
                ' connection is retried on the next pass.
                SetState(CtrlState.Faulted)
                AppLogger.LogMsg(LogLevel.Error, "Printer exception: {0}", ex.Message)
            End Try
        Loop Until (ShutdownReq = True)

        ' After shutdown, listeners see a disconnect followed by Stopped.
        OnConnectionStatusChanged(False)
        SetState(CtrlState.Stopped)
    End Sub

    Private Sub ProcessEvent(SrcEvent As CtrlEvent)
        Select Case SrcEvent.EventId
            Case CtrlEventId.PrintLabel
                Dim reply As String = Nothing
                SetState(CtrlState.PrintingLabel)
                ' TryCast yields Nothing when Data is not a string, and that Nothing is what gets
                ' sent.
                Dim bStatus As Boolean = SendData(TryCast(SrcEvent.Data, String), reply)
                RaiseEvent LabelPrinted(Me, bStatus, reply)
            Case CtrlEventId.PrinterError
                SetState(CtrlState.Faulted)
                PrinterErrorHandler(CBool(SrcEvent.Data))
        End Select
    End Sub

    Protected Sub SetState(NewState As CtrlState)
        ' Raises only on an actual change, e.g. two Faulted calls in a row raise one event.
        If (mCurrentState <> NewState) Then
            RaiseEvent StatusChange(Me, NewState)
        End If
        mCurrentState = NewState
    End Sub

    ''' <summary>
    ''' Moves to Initializing, opens the transport (Ethernet first, then serial), then runs
    ''' InitPrinter. With neither address set, bStatus stays False and the faulted path runs.
    ''' </summary>
    Private Sub EstablishConnection()
        Dim bStatus As Boolean
        SetState(CtrlState.Initializing)
        bStatus = False
        If (Not String.IsNullOrEmpty(mIPAddress)) Then
            bStatus = ActivateEthernetPrinter(mIPAddress)
        ElseIf (Not String.IsNullOrEmpty(mPortName)) Then
            bStatus = ActivateSerialPrinter(mPortName, mBaudRate)
        End If

        If (Not bStatus) Then
            SetState(CtrlState.Faulted)
            ' Throttles reconnect attempts, since ThreadMain calls this again on its next pass.
            Threading.Thread.Sleep(5000)
            Return
        End If

        If (InitPrinter()) Then
            mConnected = True
            ' Raised directly rather than through OnConnectionStatusChanged, because that helper
            ' would disconnect the printer again.
            RaiseEvent ConnectionStatusChanged(Me, True)
            SetState(CtrlState.Idle)
        Else
            ' Disconnects the printer and detaches the handler; the state is left at Initializing.
            OnConnectionStatusChanged(False)
        End If
    End Sub

    ''' <summary>
    ''' Reuses an existing ZebraComm after disconnecting it; the handler is attached only when the
    ''' object is first created. The port is fixed at 9100.
    ''' </summary>
    Private Function ActivateEthernetPrinter(IPAddress As String) As Boolean
        If (mPrinter Is Nothing) Then
            mPrinter = New ZebraComm()
            AddHandler mPrinter.ConnectionStatusChanged, AddressOf PrinterConnectionStatusChanged
        Else
            mPrinter.Disconnect()
        End If
        Return mPrinter.ConnectEthernet(IPAddress, 9100)
    End Function

    Private Function ActivateSerialPrinter(PortName As String, BaudRate As Integer) As Boolean
        If (mPrinter Is Nothing) Then
            mPrinter = New ZebraComm()
            AddHandler mPrinter.ConnectionStatusChanged, AddressOf PrinterConnectionStatusChanged
        Else
            mPrinter.Disconnect()
        End If
        Return mPrinter.ConnectSerial(PortName, BaudRate, System.IO.Ports.Parity.None, 8, System.IO.Ports.StopBits.One)
    End Function

    ''' <summary>
    ''' Notifies listeners first, then records the flag, detaches the printer handler and closes any
    ''' open connection.
    ''' </summary>
    Private Sub OnConnectionStatusChanged(IsConnected As Boolean)
        RaiseEvent ConnectionStatusChanged(Me, IsConnected)
        mConnected = IsConnected

        If (mPrinter IsNot Nothing) Then
            RemoveHandler mPrinter.ConnectionStatusChanged, AddressOf PrinterConnectionStatusChanged
            If (mPrinter.IsConnected) Then
                mPrinter.Disconnect()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enables RFID logging, reads the unique id, then sends the setup command from the
    ''' configuration; only the send result decides success.
    ''' </summary>
    Protected Function InitPrinter() As Boolean
        mPrinter.RFIDLogEnable()
        mPrinterUID = mPrinter.GetDeviceUniqueId()
        Return SendData(mConfig.ReaderSetupCommand)
    End Function

    ''' <summary>
    ''' Returns False without sending when not connected, and turns any exception into a logged
    ''' False.
    ''' </summary>
    Private Function SendData(Data As String) As Boolean
        Dim retval As Boolean = True
        Try
            retval = IsConnected
            If (retval) Then
                retval = mPrinter.SendData(Data)
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Exception in PrinterControl.SendData(String): {0}", ex.Message)
            retval = False
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' The reply is read only after a successful send, with 8000 passed to GetReply; True is
    ''' returned even if no reply arrives.
    ''' </summary>
    Private Function SendData(Data As String, ByRef Reply As String) As Boolean
        Reply = Nothing
        If (SendData(Data)) Then
            Reply = mPrinter.GetReply(8000)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Only errors outside the initial command drop the connection; both kinds are logged with the
    ''' IP address.
    ''' </summary>
    Private Sub PrinterErrorHandler(IsInitialCommand As Boolean)
        If (IsInitialCommand = False) Then
            OnConnectionStatusChanged(False)
        End If

        AppLogger.LogMsg(LogLevel.Warning, "Printer error - IP:{0}, InitialCommand:{1}",
                       mIPAddress, IIf(IsInitialCommand, "Yes", "No"))
    End Sub

    Private Sub PrinterConnectionStatusChanged(sender As ZebraComm, IsConnected As Boolean)

    End Sub

    Private Sub OnPrintQueueEmpty()
        RaiseEvent PrintQueueEmpty(Me)
    End Sub

    Private Sub OnLabelPrinted()
    End Sub
End Class

Public Class DoorLabel
    ''' <summary>
    ''' Placeholders are {0} TagId, {1} ItemNumber and {2} Dimensions, in that order.
    ''' </summary>
    Public Const TEMPLATE As String = "^XA^RS8,,,1^RFW,H,1,18,1^FD{0}^FS^FT0,32^FB400,1,,C^A0N,32,32^FD{1}^FS^FT412,32^FB400,1,,C^A0N,32,32^FD{2}^FS^HL^XZ"

    Public Shared Function BuildLabelFormat(TagId As String, ItemNumber As String, Dimensions As String) As String
        Dim fmt As String
        Try
            ' Every ^ and ~ in each field becomes a period, since those characters begin commands
            ' in TEMPLATE, e.g. "A^B" becomes "A.B".
            fmt = String.Format(TEMPLATE, TagId.Replace("^"c, "."c).Replace("~"c, "."c),
                                ItemNumber.Replace("^"c, "."c).Replace("~"c, "."c),
                                Dimensions.Replace("^"c, "."c).Replace("~"c, "."c))
        Catch ex As Exception
            ' A Nothing argument makes Replace throw and ends up here, so callers receive Nothing
            ' rather than an exception.
            fmt = Nothing
        End Try

        Return fmt
    End Function
End Class

''' <summary>
''' Defaults: 9600 baud, speed 3, top margin 0 and orientation 'N'. The IP address and COM port
''' start as Nothing.
''' </summary>
Public Class ZebraConfig
    Private mIPAddress As String = Nothing
    Private mComPort As String = Nothing
    Private mBaudrate As Integer = 9600
    Private mPrintSpeed As Integer = 3
    Private mTopMargin As Integer = 0
    Private mReverse As Char = "N"c

    ''' <summary>
    ''' {0} receives the orientation character and {1} the print speed, which is used twice. The
    ''' string ends with CRLF.
    ''' </summary>
    Private Const CONFIG_CMD_TEMPLATE As String = "^XA^PO{0}^PR{1},{1}^MTT^PMN^LH0,0^JMA^PW812^MFN,N~RVE^JUS^LRN^CI0~JSA^XZ" & vbCrLf

    ''' <summary>
    ''' Offsets outside -99 to 99 and invalid speeds are ignored, leaving 0 and 3. ComPort stays
    ''' Nothing, so PrinterControl chooses serial only if IPAddress is empty.
    ''' </summary>
    Public Sub New(IPAddress As String, LabelTopOffset As Integer, IsInverted As Boolean, Darkness As Integer, PrintSpeed As Integer)
        mIPAddress = IPAddress
        If (LabelTopOffset > -100 AndAlso LabelTopOffset < 100) Then
            mTopMargin = LabelTopOffset
        End If
        If (IsInverted) Then
            mReverse = "I"c
        Else
            mReverse = "N"c
        End If
        If (IsValidPrintSpeed(PrintSpeed)) Then
            mPrintSpeed = PrintSpeed
        End If
    End Sub

    ''' <summary>
    ''' The print speed keeps its default of 3 because this overload takes none.
    ''' </summary>
    Public Sub New(ComPort As String, BaudRate As Integer, LabelTopOffset As Integer, IsInverted As Boolean)
        mIPAddress = Nothing
        mComPort = ComPort
        mBaudrate = BaudRate
        If (LabelTopOffset > -100 AndAlso LabelTopOffset < 100) Then
            mTopMargin = LabelTopOffset
        End If
        If (IsInverted) Then
            mReverse = "I"c
        Else
            mReverse = "N"c
        End If
    End Sub

    Public Sub New(IPAddress As String, IsInverted As Boolean)
        mIPAddress = IPAddress
        If (IsInverted) Then
            mReverse = "I"c
        Else
            mReverse = "N"c
        End If
    End Sub

    Public Sub New(ComPort As String, BaudRate As Integer, IsInverted As Boolean)
        mIPAddress = Nothing
        mComPort = ComPort
        mBaudrate = BaudRate
        If (IsInverted) Then
            mReverse = "I"c
        Else
            mReverse = "N"c
        End If
    End Sub

    Private Shared Function IsValidDarknessSetting(V As Integer) As Boolean
        Return (V >= 1 And V <= 30)
    End Function

    ''' <summary>
    ''' Accepts 1 through 14 except 7, e.g. 6 passes and 7 or 15 fail.
    ''' </summary>
    Private Shared Function IsValidPrintSpeed(V As Integer) As Boolean
        Return (V >= 1 And V <= 14) AndAlso (V <> 7)
    End Function

    Private Shared Function IsValidMediaSpace(V As Integer) As Boolean
        Return (V >= 10 AndAlso V <= 30)
    End Function

    Public Property LabelTop As Integer
        Get
            Return mTopMargin
        End Get
        Set(value As Integer)
            ' Out-of-range values are silently ignored, e.g. setting 100 keeps the previous
            ' margin.
            If (value > -100 AndAlso value < 100) Then
                mTopMargin = value
            End If
        End Set
    End Property

    Public Property IsInverted As Boolean
        Get
            Return (mReverse = "I"c)
        End Get
        Set(value As Boolean)
            If (value) Then
                mReverse = "I"c
            Else
                mReverse = "N"c
            End If
        End Set
    End Property

    Public ReadOnly Property ReaderSetupCommand As String
        Get
            ' Built on every read, e.g. inverted at speed 3 gives "^XA^POI^PR3,3..." with the rest
            ' unchanged.
            Return String.Format(CONFIG_CMD_TEMPLATE, mReverse, mPrintSpeed)
        End Get
    End Property

    Public ReadOnly Property IPAddress As String
        Get
            Return mIPAddress
        End Get
    End Property

    Public ReadOnly Property ComPort As String
        Get
            Return mComPort
        End Get
    End Property

    Public ReadOnly Property Baudrate As Integer
        Get
            Return mBaudrate
        End Get
    End Property
End Class
