' Keeps one authenticated connection to the core service alive on a background thread, and offers
' one wrapper method per service call that other threads can use. ThreadMain loops until shutdown.
' When a reconnect is requested it rebuilds _Client. While disconnected it re-authenticates on a
' backoff chosen from the last error code. While connected it sends station status and moves
' queued observations toward the on-disk store. LogObservation only puts copies into a bounded
' in-memory queue, which the loop drains into TagObservationStore. The wrappers open their own
' short-lived CoreClient on the shared InstanceContext and pass the token that ReAuthenticate
' stores under _AuthLock. Restart, a failed wrapper call and errors in authentication or status
' updates all lead the loop back to a fresh connection.
Imports System.IO
Imports System.ServiceModel
Imports System.Threading
Imports System.Text
Imports RenleTro.Logger
Imports RenleTro.Threading
Imports RenleTro.Utility

''' <summary>
''' Overrides ThreadMain and Name from ThreadManager, so the base class decides when the loop below
''' starts and when ShutdownEvent is signalled.
''' </summary>
Public Class CoreClientControl

    Inherits ThreadManager

    ''' <summary>
    ''' Capacity of _ObservationQueue; once it holds 1000 items, LogObservation refuses new
    ''' observations and returns False.
    ''' </summary>
    Const MAX_QUEUE_SIZE As Integer = 1000
    ''' <summary>
    ''' Used here only as the capacity of _EventLogQueue.
    ''' </summary>
    Const MAX_OBS_BATCH_SIZE As Integer = 2500
    ''' <summary>
    ''' Wait in milliseconds at the end of a connected pass, so a quiet connection wakes every 15
    ''' seconds.
    ''' </summary>
    Const ObsThreadDelay As Integer = 15000
    ''' <summary>
    ''' Retry delay in milliseconds after a database or server fault. It is also the wait used on a
    ''' disconnected pass.
    ''' </summary>
    Const SERVER_FAULT_RETRY_DELAY As Integer = 5000
    ''' <summary>
    ''' Wait before authenticating again after a NotAuthorized reply: 60000 ms is one minute.
    ''' </summary>
    Const NOT_AUTHORIZED_RETRY_DELAY As Integer = 60000
    ''' <summary>
    ''' Wait before authenticating again after an invalid activation key: 1440000 / 60000 = 24
    ''' minutes.
    ''' </summary>
    Const INVALID_ACTKEY_RETRY_DELAY As Integer = 1440000

    ''' <summary>
    ''' Milliseconds the disconnected branch lets the stopwatch run before the next authentication
    ''' attempt. The error code of the last auth reply sets it; codes with no Case in the Select
    ''' leave the earlier value in place.
    ''' </summary>
    Private ThdMainWaitTimeOut As Integer
    Private _EndPoint As String
    Private _RemoteUri As String
    ''' <summary>
    ''' The long-lived connection used by ThreadMain, ReAuthenticate, UpdateStationStatus and
    ''' GetVersion. It doubles as their lock object. DisconnectCoreSvc sets it to Nothing, and only
    ''' the reconnect branch of ThreadMain builds a new one.
    ''' </summary>
    Private _Client As CoreClient
    ''' <summary>
    ''' Holds the duplex callback handler. It is created once and handed to the main client and to
    ''' every per-call client, so all of them share one callback object.
    ''' </summary>
    Private _ClientContext As InstanceContext
    Private _OurSerialNumber As String
    ''' <summary>
    ''' Base64 of the serial number's UTF-8 bytes, which is the value ReAuthenticate sends. It is
    ''' Nothing if encoding failed.
    ''' </summary>
    Private _OurSerialNumberEncoded As String
    ''' <summary>
    ''' The last authentication reply. IsAuthenticated is True only while it is non-Nothing and not
    ''' an error.
    ''' </summary>
    Private _AuthRsp As CoreAuthResponse
    ''' <summary>
    ''' Guards _AuthRsp and _AuthToken; _AuthRsp itself is replaced inside the lock, so it can't be
    ''' the lock.
    ''' </summary>
    Private ReadOnly _AuthLock As New Object
    ''' <summary>
    ''' Token from the last authentication, passed to every service call. It is stored even when the
    ''' reply is an error, and DisconnectCoreSvc clears it.
    ''' </summary>
    Private _AuthToken As String
    Private _EncryptedSerialNumber As String
    ''' <summary>
    ''' Overwritten by HandleMessage after each authentication, and set to NoResponse when
    ''' authentication throws.
    ''' </summary>
    Private _LastErrorCode As ErrorCode
    Private _LastErrorMessage As String
    ''' <summary>
    ''' Set once when ThreadMain starts; a reconnect does not reset it, so UpTime counts from thread
    ''' start.
    ''' </summary>
    Private _TimeConnected As DateTime
    Private _LastObsFlushTime As DateTime
    ''' <summary>
    ''' One shared object whose fields SetStationStatus changes in place. UpdateStationStatus sends
    ''' this same instance.
    ''' </summary>
    Private _StationStatus As StationStatus
    ''' <summary>
    ''' Manual-reset event: it stays set until ThreadMain has torn down and rebuilt the client.
    ''' Restart and the failure paths in ReAuthenticate and UpdateStationStatus set it.
    ''' </summary>
    Private _ReconnectEvent As ManualResetEvent
    Private _ObsThreadEvent As ManualResetEvent
    ''' <summary>
    ''' Set by SetStationStatus and after a successful authentication. The connected pass resets it
    ''' and sends the status once.
    ''' </summary>
    Private _StationStatusEvent As ManualResetEvent
    ''' <summary>
    ''' Disk-backed observation store under _APP_DATA_PATH. ThreadMain calls Initialize on it before
    ''' the first AddObservation.
    ''' </summary>
    Private _ObservationStore As TagObservationStorage.TagObservationStore
    ''' <summary>
    ''' Filled by LogObservation and drained by ProcessObsData. Its WaitDequeue handle is one of the
    ''' handles ThreadMain waits on.
    ''' </summary>
    Private _ObservationQueue As BlockingQueue(Of Observation)
    Private _EventLogQueue As BlockingQueue(Of Observation)
    Private _APP_DATA_PATH As String

    ''' <summary>
    ''' Raised with False on a reconnect request and on each connected-to-disconnected transition,
    ''' and with True after a successful authentication pass.
    ''' </summary>
    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
    ''' <summary>
    ''' ThreadMain raises this after every evaluated attempt; ReAuthenticate raises it only when the
    ''' error code changed.
    ''' </summary>
    Public Event AuthenticationChanged As AuthenticationChangedDelegate

    ''' <summary>
    ''' AuthRsp is the same reply object held in _AuthRsp, not a copy.
    ''' </summary>
    Public Delegate Sub AuthenticationChangedDelegate(sender As Object, AuthRsp As CoreAuthResponse)
    ''' <summary>
    ''' IsConnected carries the new state, not the previous one.
    ''' </summary>
    Public Delegate Sub ConnectionStatusChangedDelegate(sender As Object, IsConnected As Boolean)


    ''' <summary>
    ''' Makes the events and the status the thread loop reads, with no authentication yet, then
    ''' initialises the client for the endpoint and serial number. Start runs the loop.
    ''' </summary>
    Public Sub New(EndPointName As String, SerialNumber As String)
        _StationStatus = New StationStatus()
        ' Starting with an error reply keeps IsAuthenticated False, so every wrapper answers
        ' NotAuthorized without touching the network until ReAuthenticate succeeds.
        _AuthRsp = New CoreAuthResponse(ErrorCode.CredentialsRequired, MessageTable.StringTable.GetString(1662))
        _ReconnectEvent = New ManualResetEvent(False)
        _ObsThreadEvent = New ManualResetEvent(False)
        _StationStatusEvent = New ManualResetEvent(False)
        ' InitializeClient logs and swallows its own exceptions and may return early. If it does,
        ' the queues, store and callback context it would have created remain Nothing.
        InitializeClient(EndPointName, SerialNumber)
    End Sub

    ''' <summary>
    ''' Returns the Base64 form of the UTF-8 bytes. For example, "AB" becomes bytes 0x41 0x42, which
    ''' encode to "QUI=". On any exception, such as a Nothing input, it logs and returns Nothing
    ''' instead of throwing.
    ''' </summary>
    Private Function EncodeSerialNumber(DecStr As String) As String
        Dim ret As String = Nothing

        Try
            ret = Convert.ToBase64String(Encoding.UTF8.GetBytes(DecStr))

        Catch exp As Exception

            AppLogger.LogMsg(LogLevel.ERR, MessageTable.StringTable.GetString(812), DecStr, exp.Message)

        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Builds CommonApplicationData\company\product from the assembly's info. Illegal file-name
    ''' characters are handled by Misc.RemoveIllegalCharsInFileName.
    ''' </summary>
    Public Shared Function GetCommonAppDataPath() As String

        ' A Static local in a Shared method lives for the whole process, so the folder lookup runs
        ' once and later calls return the cached string.
        Static _Path As String = Nothing

        If _Path Is Nothing Then

            _Path = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)

            _Path = IO.Path.Combine(_Path, Misc.RemoveIllegalCharsInFileName(My.Application.Info.CompanyName,
                                                                             MessageTable.StringTable.GetString(894)))

            _Path = IO.Path.Combine(_Path, Misc.RemoveIllegalCharsInFileName(My.Application.Info.ProductName,
                                                                             MessageTable.StringTable.GetString(894)))

        End If

        Return _Path

    End Function

    ''' <summary>
    ''' Sets up everything ThreadMain and LogObservation depend on: serial, endpoint, callback
    ''' context, both queues, the data folder and the store. It does all of this in order inside one
    ''' Try, so a failure partway leaves the later fields unset.
    ''' </summary>
    Private Sub InitializeClient(EndPointName As String,
                                 SerialNumber As String)

        ' When this flag is set, nothing is initialised and the constructor still completes.
        If MessageTable.StringTable.CheckFlag(16) Then
            Return
        End If

        Try

            AppLogger.LogMsg(LogLevel.INFO,
                             MessageTable.StringTable.GetString(900))

            _OurSerialNumber = SerialNumber
            _OurSerialNumberEncoded = EncodeSerialNumber(_OurSerialNumber)

            _EndPoint = EndPointName
            ' WCF sends callbacks from the service to the CoreCallbackHandler wrapped in this
            ' context.
            _ClientContext = New InstanceContext(New CoreCallbackHandler)

            _ObservationQueue = New BlockingQueue(Of Observation)(MAX_QUEUE_SIZE)
            ' Its capacity comes from the batch-size constant, not from MAX_QUEUE_SIZE.
            _EventLogQueue = New BlockingQueue(Of Observation)(MAX_OBS_BATCH_SIZE)

            _APP_DATA_PATH = IO.Path.GetFullPath(IO.Path.Combine(GetCommonAppDataPath(),
                                                                 MessageTable.StringTable.GetString(964)))

            If Not IO.Directory.Exists(_APP_DATA_PATH) Then
                ' CreateDirectory also creates any missing parent folders, such as the company and
                ' product levels.
                IO.Directory.CreateDirectory(_APP_DATA_PATH)
            End If

            ' The store gets the full path so its files live inside the data folder just created.
            _ObservationStore = New TagObservationStorage.TagObservationStore(_APP_DATA_PATH)

            AppLogger.LogMsg(LogLevel.INFO,
                             MessageTable.StringTable.GetString(976))

        Catch ex As Exception

            AppLogger.LogMsg(LogLevel.ERR,
                             MessageTable.StringTable.GetString(1036),
                             ex.Message + MessageTable.StringTable.GetString(1128) + ex.ToString())

        End Try

    End Sub

    ''' <summary>
    ''' Only records the new endpoint and serial and signals _ReconnectEvent. The actual teardown
    ''' and rebuild happen on ThreadMain's next pass, not on the caller's thread.
    ''' </summary>
    Public Sub Restart(EndPointName As String,
                       RemoteUri As String,
                       SerialNumber As String)

        Me._EndPoint = EndPointName
        Me._RemoteUri = RemoteUri
        ' _OurSerialNumber keeps the old value; only the encoded form sent to the service changes.
        _OurSerialNumberEncoded = EncodeSerialNumber(SerialNumber)
        _ReconnectEvent.Set()

    End Sub

    ''' <summary>
    ''' Needs all three conditions: a client exists, its channel is Opened, and the last auth reply
    ''' was a success. A freshly built client is in the Created state, so it reads False until a
    ''' call has opened it. The reasons are logged on every read, and ThreadMain reads this on every
    ''' pass.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get

            If _Client Is Nothing Then
                AppLogger.LogMsg(LogLevel.INFO, MessageTable.StringTable.GetString(1414))
            End If

            If Not IsAuthenticated() Then
                AppLogger.LogMsg(LogLevel.INFO, MessageTable.StringTable.GetString(1526), IsAuthenticated().ToString)
            End If

            ' AndAlso short-circuits, so _Client.State is not read when _Client is Nothing.
            Return (_Client IsNot Nothing AndAlso _Client.State = CommunicationState.Opened AndAlso IsAuthenticated())

        End Get
    End Property

    Public ReadOnly Property UpTime() As TimeSpan
        Get
            ' Before ThreadMain runs, _TimeConnected is DateTime's default, so the span returned
            ' is very large.
            Return (DateTime.Now - _TimeConnected)
        End Get
    End Property

    Public ReadOnly Property LastErrorCode() As ErrorCode
        Get
            Return _LastErrorCode
        End Get
    End Property

    Public ReadOnly Property LastErrorMessage() As String
        Get
            Return _LastErrorMessage
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return MessageTable.StringTable.GetString(1626)
        End Get
    End Property

    ''' <summary>
    ''' Returns the service version while connected and fixed message text otherwise. On any
    ''' exception it returns a different message and drops the main connection, so the loop
    ''' reconnects.
    ''' </summary>
    Public Function GetVersion() As String
        Dim ret As String = String.Empty

        Try
            If IsConnected Then
                ' Locking _Client makes this call wait while ThreadMain re-authenticates on the
                ' same client, which also holds this lock.
                SyncLock _Client
                    ret = _Client.GetVersion
                End SyncLock
            Else
                ret = MessageTable.StringTable.GetString(1662)
            End If
        Catch ex As Exception
            ret = MessageTable.StringTable.GetString(1758)
            Call DisconnectCoreSvc()
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Stores a clone, so the caller may reuse or change its object after the call. Returns False
    ''' without queuing once the queue is full, for example at the 1000th waiting item. The full
    ''' case is logged unconditionally, with the current count.
    ''' </summary>
    Public Function LogObservation(Obs As Observation) As Boolean

        Dim Ret As Boolean

        If Not _ObservationQueue.IsFull Then

            AppLogger.LogMsg(LogLevel.INFO, MessageTable.StringTable.GetString(1806))
            ' Only the background loop dequeues, moving items into the store.
            _ObservationQueue.Enqueue(Obs.Clone)
            Ret = True

        Else
            AppLogger.LogMsgUncond(LogLevel.INFO, MessageTable.StringTable.GetString(1944) + _ObservationQueue.Count.ToString)
            Ret = False
        End If

        Return Ret

    End Function

    ''' <summary>
    ''' This is the pattern every service call below follows. It creates its own CoreClient on
    ''' the shared InstanceContext and endpoint, and closes it after the call. When not
    ''' authenticated it returns a NotAuthorized reply without calling the service. On
    ''' NotAuthorized it re-authenticates and retries once with the fresh token. Any exception
    ''' aborts this client and drops the main connection so ThreadMain reconnects. reply is never
    ''' Nothing on return, and the result equals Not reply.IsError.
    ''' </summary>
    Public Function TicketLog_Insert(ByVal pTicketLog As VelvalinLabel, ByRef reply As CoreResponse) As Boolean
        ' The client is built outside the Try, so a failure in its constructor reaches the caller
        ' instead of becoming a ServerFault reply.
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.TicketLog_Insert(_AuthToken, pTicketLog)
                ' Example: the first call returns NotAuthorized and ReAuthenticate succeeds; the
                ' second call's reply decides the result. If ReAuthenticate fails, reply stays the
                ' first NotAuthorized reply and the method returns False.
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        ' ReAuthenticate authenticates over the main _Client, not this local one,
                        ' and refreshes the _AuthToken field, which is why the field is read again
                        ' here.
                        reply = client.TicketLog_Insert(_AuthToken, pTicketLog)
                    End If
                End If
            Else
                reply = New CoreResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            ' Close runs only after a normal reply; Abort is used on the exception path because
            ' closing a faulted channel throws.
            client.Close()
        Catch exp As Exception
            client.Abort()
            ' A failure in one call also drops the shared connection. IsConnected then reads False
            ' until the loop rebuilds and re-authenticates.
            DisconnectCoreSvc()
        End Try

        ' reply is still Nothing only when an exception came before any assignment, so the caller
        ' sees a ServerFault reply instead of Nothing.
        If reply Is Nothing Then reply = New CoreResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function


    ''' <summary>
    ''' Same pattern as TicketLog_Insert, with a CoreTicketLogResponse reply. Direction is passed to
    ''' the service unchanged.
    ''' </summary>
    Public Function TicketLog_GetHighestLabelNum(ByVal Direction As String, ByRef reply As CoreTicketLogResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.TicketLog_GetHighestLabelNum(_AuthToken, Direction)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.TicketLog_GetHighestLabelNum(_AuthToken, Direction)
                    End If
                End If
            Else
                reply = New CoreTicketLogResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreTicketLogResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern, looking up one label. LabelNum is passed as a string, unchanged.
    ''' </summary>
    Public Function TicketLog_GetByLabelNum(ByVal LabelNum As String, ByRef reply As CoreTicketLogResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.TicketLog_GetByLabelNum(_AuthToken, LabelNum)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.TicketLog_GetByLabelNum(_AuthToken, LabelNum)
                    End If
                End If
            Else
                reply = New CoreTicketLogResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreTicketLogResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern with no query argument; only the token is sent.
    ''' </summary>
    Public Function FGItemCode_GetAll(ByRef reply As CoreFGItemCodeLogResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.FGItemCode_GetAll(_AuthToken)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.FGItemCode_GetAll(_AuthToken)
                    End If
                End If
            Else
                reply = New CoreFGItemCodeLogResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreFGItemCodeLogResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern for an insert. The UnitMaster object is sent as given and may be sent twice if
    ''' a retry happens.
    ''' </summary>
    Public Function UnitMaster_Insert(ByVal pUnitMaster As UnitMaster, ByRef reply As CoreResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.UnitMaster_Insert(_AuthToken, pUnitMaster)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.UnitMaster_Insert(_AuthToken, pUnitMaster)
                    End If
                End If
            Else
                reply = New CoreResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern for an update. A NotAuthorized reply leads to one retry with the same object.
    ''' </summary>
    Public Function UnitMaster_Update(ByVal pUnitMaster As UnitMaster, ByRef reply As CoreResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.UnitMaster_Update(_AuthToken, pUnitMaster)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.UnitMaster_Update(_AuthToken, pUnitMaster)
                    End If
                End If
            Else
                reply = New CoreResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern, filtered by the inbound unit number.
    ''' </summary>
    Public Function UnitMaster_GetByInboundUnit(ByVal InboundUnit As Long, ByRef reply As CoreUnitMasterResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.UnitMaster_GetByInboundUnit(_AuthToken, InboundUnit)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.UnitMaster_GetByInboundUnit(_AuthToken, InboundUnit)
                    End If
                End If
            Else
                reply = New CoreUnitMasterResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreUnitMasterResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern, filtered by both unit numbers; the argument order is kept in the service call.
    ''' </summary>
    Public Function UnitMaster_GetByInboundAndOutboundUnit(ByVal InboundUnit As Long, ByVal OutboundUnit As Long, ByRef reply As CoreUnitMasterResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.UnitMaster_GetByInboundAndOutboundUnit(_AuthToken, InboundUnit, OutboundUnit)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.UnitMaster_GetByInboundAndOutboundUnit(_AuthToken, InboundUnit, OutboundUnit)
                    End If
                End If
            Else
                reply = New CoreUnitMasterResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreUnitMasterResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern over a date range. StartDate and EndDate go to the service unchecked, so their
    ''' order is not checked here.
    ''' </summary>
    Public Function UnitMaster_GetByDateRange(ByVal StartDate As Date, ByVal EndDate As Date, ByRef reply As CoreUnitMasterResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.UnitMaster_GetByDateRange(_AuthToken, StartDate, EndDate)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.UnitMaster_GetByDateRange(_AuthToken, StartDate, EndDate)
                    End If
                End If
            Else
                reply = New CoreUnitMasterResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreUnitMasterResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern, filtered by machine center.
    ''' </summary>
    Public Function MachineCenterInfo_GetByMachineCenter(ByVal MachineCenter As String, ByRef reply As CoreMachineCenterResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.MachineCenterInfo_GetByMachineCenter(_AuthToken, MachineCenter)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.MachineCenterInfo_GetByMachineCenter(_AuthToken, MachineCenter)
                    End If
                End If
            Else
                reply = New CoreMachineCenterResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreMachineCenterResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern, returning every machine center.
    ''' </summary>
    Public Function MachineCenterInfo_GetAll(ByRef reply As CoreMachineCenterResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.MachineCenterInfo_GetAll(_AuthToken)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.MachineCenterInfo_GetAll(_AuthToken)
                    End If
                End If
            Else
                reply = New CoreMachineCenterResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreMachineCenterResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern for an insert. Like the other inserts, the retry sends the same record again.
    ''' </summary>
    Public Function ProductionRunMaster_Insert(ByVal pProductionRunMaster As ProductionRunMaster, ByRef reply As CoreResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.ProductionRunMaster_Insert(_AuthToken, pProductionRunMaster)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.ProductionRunMaster_Insert(_AuthToken, pProductionRunMaster)
                    End If
                End If
            Else
                reply = New CoreResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern for an update.
    ''' </summary>
    Public Function ProductionRunMaster_Update(ByVal pProductionRunMaster As ProductionRunMaster, ByRef reply As CoreResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.ProductionRunMaster_Update(_AuthToken, pProductionRunMaster)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.ProductionRunMaster_Update(_AuthToken, pProductionRunMaster)
                    End If
                End If
            Else
                reply = New CoreResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern, filtered by machine center and machine ID together.
    ''' </summary>
    Public Function ProductionRunMaster_GetByMachineCenterAndMachineID(ByVal MachineCenter As String, ByVal MachineID As String, ByRef reply As CoreProductionRunMasterResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.ProductionRunMaster_GetByMachineCenterAndMachineID(_AuthToken, MachineCenter, MachineID)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.ProductionRunMaster_GetByMachineCenterAndMachineID(_AuthToken, MachineCenter, MachineID)
                    End If
                End If
            Else
                reply = New CoreProductionRunMasterResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreProductionRunMasterResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern for an insert.
    ''' </summary>
    Public Function TableMaster_Insert(ByVal TblMstr As TableMaster, ByRef reply As CoreResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.TableMaster_Insert(_AuthToken, TblMstr)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.TableMaster_Insert(_AuthToken, TblMstr)
                    End If
                End If
            Else
                reply = New CoreResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern for an update.
    ''' </summary>
    Public Function TableMaster_Update(ByVal TblMstr As TableMaster, ByRef reply As CoreResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.TableMaster_Update(_AuthToken, TblMstr)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.TableMaster_Update(_AuthToken, TblMstr)
                    End If
                End If
            Else
                reply = New CoreResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern, looking up one record by its integer id.
    ''' </summary>
    Public Function TableMaster_GetByRecordId(ByVal RecordId As Integer, ByRef reply As CoreTableMasterResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.TableMaster_GetByRecordId(_AuthToken, RecordId)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.TableMaster_GetByRecordId(_AuthToken, RecordId)
                    End If
                End If
            Else
                reply = New CoreTableMasterResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreTableMasterResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern, looking up a table by name.
    ''' </summary>
    Public Function TableMaster_GetByTableName(ByVal TableName As String, ByRef reply As CoreTableMasterResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.TableMaster_GetByTableName(_AuthToken, TableName)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.TableMaster_GetByTableName(_AuthToken, TableName)
                    End If
                End If
            Else
                reply = New CoreTableMasterResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreTableMasterResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern, returning all tables.
    ''' </summary>
    Public Function TableMaster_GetAll(ByRef reply As CoreTableMasterResponse) As Boolean
        Dim client As CoreClient = New CoreClient(_ClientContext, _EndPoint)
        reply = Nothing

        Try
            If IsAuthenticated() Then
                reply = client.TableMaster_GetAll(_AuthToken)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        reply = client.TableMaster_GetAll(_AuthToken)
                    End If
                End If
            Else
                reply = New CoreTableMasterResponse(ErrorCode.NotAuthorized, MessageTable.StringTable.GetString(1662))
            End If
            client.Close()
        Catch exp As Exception
            client.Abort()
            DisconnectCoreSvc()
        End Try

        If reply Is Nothing Then reply = New CoreTableMasterResponse(ErrorCode.ServerFault, MessageTable.StringTable.GetString(2064))

        Return Not reply.IsError

    End Function

    ''' <summary>
    ''' Changes the shared status object in place and signals the loop. The service sees the change
    ''' on the next connected pass, or at the next heartbeat.
    ''' </summary>
    Public Sub SetStationStatus(IsEnabled As Boolean,
                                IsRunning As Boolean)

        _StationStatus.IsEnabled = IsEnabled
        _StationStatus.IsRunning = IsRunning

        ' The event stays set until the connected branch resets it, so several calls before that
        ' pass cause a single send of the latest values.
        _StationStatusEvent.Set()

    End Sub

    ''' <summary>
    ''' Runs on the managed thread until ShutdownEvent is seen. Each pass first handles a reconnect
    ''' request. It then either authenticates on a timer (disconnected) or sends status and handles
    ''' observations (connected). Finally it waits on the handles or for the timeout. An exception
    ''' is logged and the loop carries on.
    ''' </summary>
    Protected Overrides Sub ThreadMain()

        ' Without this flag the thread ends at once, without initialising the store or connecting.
        If Not MessageTable.StringTable.CheckFlag(28) Then
            Return
        End If

        _TimeConnected = DateTime.Now
        ' Starts ten seconds in the past.
        _LastObsFlushTime = DateTime.Now.Subtract(New TimeSpan(0, 0, 10))

        ' Must run before any AddObservation made by ProcessObsData in the loop.
        _ObservationStore.Initialize()

        Dim idx As Integer = 0

        ' WaitAny's result is only compared with WaitTimeout below, so the order of the handles
        ' does not choose an action; any signal just ends the wait early.
        Dim WaitHandles As WaitHandle() = {_StationStatusEvent,
                                           _ObservationQueue.WaitDequeue,
                                           _ObsThreadEvent,
                                           _ReconnectEvent,
                                           ShutdownEvent}

        Dim Shutdown As Boolean = False
        Dim LastAuthStatus As Boolean = False
        ' ObsThreadDelay on a connected pass; back to the retry delay once the connection is lost.
        Dim WaitMS As Integer = SERVER_FAULT_RETRY_DELAY

        Dim sw As New Stopwatch
        ' Starting at 1 ms means the first authentication attempt comes on the first disconnected
        ' pass that finds the stopwatch past 1 ms.
        ThdMainWaitTimeOut = 1

        sw.Start()

        AppLogger.LogMsg(LogLevel.INFO, MessageTable.StringTable.GetString(2122))

        Do
            '--------------------------------------------------------------------------------
            Try
                ' idx is reset each pass, so every pass gets a fresh batch limit.
                idx = 0

                ' A 10 ms poll. On shutdown the whole in-memory queue is flushed to disk before
                ' the loop exits and disconnects.
                If ShutdownEvent.WaitOne(10, False) Then
                    Shutdown = True

                    If Not _ObservationQueue.IsEmpty Then
                        ProcessObsData(_ObservationQueue.Count)
                    End If

                Else

                    ' A zero timeout only checks the event without blocking.
                    If _ReconnectEvent.WaitOne(0, False) Then

                        DisconnectCoreSvc()
                        ' Reset after the teardown, so the rebuild runs once per request.
                        _ReconnectEvent.Reset()

                        RaiseEvent ConnectionStatusChanged(Me, False)

                        AppLogger.LogMsg(LogLevel.INFO, MessageTable.StringTable.GetString(2198))

                        ' The new client starts in the Created state, so IsConnected reads False
                        ' and the disconnected branch below authenticates on it. WCF opens the
                        ' channel on that first call.
                        _Client = New CoreClient(_ClientContext, _EndPoint)
                        ' Restarting the stopwatch makes the first attempt on the new client wait
                        ' ThdMainWaitTimeOut.
                        sw = Stopwatch.StartNew

                    End If


                    If IsConnected = False Then
                        AppLogger.LogMsg(LogLevel.INFO, MessageTable.StringTable.GetString(2358))

                        ' True only on the first disconnected pass after a success. The
                        ' disconnection event is raised once, and the wait drops back to 5
                        ' seconds.
                        If LastAuthStatus Then
                            sw = Stopwatch.StartNew
                            WaitMS = SERVER_FAULT_RETRY_DELAY

                            RaiseEvent ConnectionStatusChanged(Me, False)

                            LastAuthStatus = False
                        End If

                        AppLogger.LogMsg(LogLevel.INFO, MessageTable.StringTable.GetString(2464), LastAuthStatus.ToString, sw.ElapsedMilliseconds.ToString)

                        ' Example: after NotAuthorized, ThdMainWaitTimeOut is 60000. Passes then
                        ' come every 5000 ms or on a signal, so the next attempt comes after about
                        ' twelve waits.
                        If sw.ElapsedMilliseconds > ThdMainWaitTimeOut Then

                            'reset stopwatch
                            sw.Reset()

                            ' sw.Reset also stops the stopwatch. The attempt outcomes below
                            ' restart it, except success; after a success the loss check above
                            ' restarts it.
                            AppLogger.LogMsg(LogLevel.INFO, MessageTable.StringTable.GetString(2724))


                            '--------------------------------------------------------------------------------
                            If _Client IsNot Nothing Then

                                'Try to get the lock for Client quickly,
                                'since we could be blocking the UI or some other thread
                                'see if we're already authenticated, or try to take care of it now.
                                SyncLock _Client
                                    ' The return value is not used here; the outcome is read from
                                    ' _AuthRsp below.
                                    ReAuthenticate()
                                End SyncLock

                            Else
                                ' With no client yet, a reconnect request is raised, and the next
                                ' pass builds one.
                                _ReconnectEvent.Set()
                            End If

                            If _AuthRsp Is Nothing Then
                                AppLogger.LogMsg(LogLevel.INFO, MessageTable.StringTable.GetString(2970))
                                sw = Stopwatch.StartNew()

                            Else

                                'If the response has been set, evaluate it.
                                'ELSE IF it is nothing, that implies that a user
                                'has forced the logout, or that the client has not even connected yet.
                                'IN THAT CASE, don't do anything, and just make a note to 
                                'reset the stopwatch at the top of the process.


                                AppLogger.LogMsg(LogLevel.INFO, MessageTable.StringTable.GetString(3126), _AuthRsp.ErrMsg)
                                ' Raised on every evaluated attempt, so listeners may see the
                                ' same response both here and from ReAuthenticate.
                                RaiseEvent AuthenticationChanged(Me, _AuthRsp)

                                If _AuthRsp.IsError Then

                                    ' Maps the error code to the wait before the next attempt.
                                    ' Codes with no Case here, such as CredentialsRequired, keep
                                    ' the previous delay.
                                    Select Case _AuthRsp.ErrCode


                                        Case ErrorCode.NotAuthorized

                                            ThdMainWaitTimeOut = NOT_AUTHORIZED_RETRY_DELAY


                                        Case ErrorCode.InvalidActivationKey

                                            ThdMainWaitTimeOut = INVALID_ACTKEY_RETRY_DELAY


                                        Case ErrorCode.DatabaseError

                                            ' A database error is retried like a server fault,
                                            ' every 5 seconds.
                                            ThdMainWaitTimeOut = SERVER_FAULT_RETRY_DELAY


                                        Case ErrorCode.ServerFault
                                            ThdMainWaitTimeOut = SERVER_FAULT_RETRY_DELAY


                                        ' No Case body, so the delay stays as it was.
                                        Case ErrorCode.NoRowsFound
                                            'Stay in this loop to keep attempting to obtain a data record

                                        Case ErrorCode.InvalidStationNumber
                                            'Stay in this loop to keep attempting to obtain a data record


                                    End Select

                                    ' Restarting here means the chosen delay is measured from this
                                    ' failed attempt.
                                    sw = Stopwatch.StartNew()

                                Else
                                    'Reset this so that the heartbeat can take care of set/reset
                                    LastAuthStatus = True

                                    AppLogger.LogMsg(LogLevel.INFO, MessageTable.StringTable.GetString(3334))

                                    ' Setting the event makes the first connected pass send the
                                    ' station status straight away instead of waiting for the
                                    ' heartbeat.
                                    _StationStatusEvent.Set()

                                    AppLogger.LogMsg(LogLevel.INFO, MessageTable.StringTable.GetString(3424))

                                    RaiseEvent ConnectionStatusChanged(Me, True)

                                End If

                            End If
                        End If

                        'See if we have actions to perform
                        If Not _ObservationQueue.IsEmpty Then
                            ' While disconnected, up to 25 queued observations per pass go to
                            ' disk, so LogObservation keeps accepting while the service is down.
                            AppLogger.LogMsg(LogLevel.INFO, MessageTable.StringTable.GetString(3618))
                            ProcessObsData(25)
                        End If


                    Else

                        ' Consumes the signal from SetStationStatus or from authentication, so
                        ' each signal produces one send.
                        If _StationStatusEvent.WaitOne(0, False) Then
                            _StationStatusEvent.Reset()

                            UpdateStationStatus()

                        End If

                        'Queue up what we can so we don't miss an 
                        'observation
                        If Not _ObservationStore.IsEmpty() Then
                            ' Moves up to 25 items from the RAM queue to disk first, so newer
                            ' observations queue up behind those already stored.
                            ProcessObsData(25) 'Arbitrary but should be enough

                            Dim obsIndex As Integer = 0
                            Dim obs As Observation = Nothing
                            Dim rsp As CoreResponse = Nothing

                            'Now that we've dumped what we have in the RAM queue to disk
                            'Lets work on what is already on disk
                            Do While Not _ObservationStore.IsEmpty() AndAlso idx <= 25

                                ' idx starts at 0 and the test is idx <= 25, so this loop runs at
                                ' most 26 times per pass.
                                idx += 1

                                ' Index 0 is the head of the store.
                                If _ObservationStore.TryGetObservation(obsIndex, obs) Then
                                    If rsp IsNot Nothing AndAlso Not rsp.IsError Then
                                        _ObservationStore.RemoveObservation(obsIndex)
                                    End If
                                End If

                            Loop
                        End If

                        'Put this up here so that the stored observations will be
                        'dequeued first
                        If _ObservationStore.IsEmpty() Then

                            'Dequeue at most 25 of them (so avoid locking out other requests)
                            idx = 0

                            ' Runs only when the store is empty. Like the loop above, it is capped
                            ' at 26 iterations by idx <= 25.
                            Do While Not _ObservationQueue.IsEmpty AndAlso idx <= 25

                                idx += 1

                                Dim rsp As CoreResponse = Nothing

                                If rsp IsNot Nothing AndAlso Not rsp.IsError Then
                                    _ObservationQueue.Dequeue()
                                End If
                            Loop

                        End If

                        '******* No sense in detaching this process because all we will
                        'be doing is waiting for a reply
                        WaitMS = ObsThreadDelay

                    End If

                    ' While connected WaitMS is 15000, so a quiet connection still resends
                    ' station status about every 15 seconds as a heartbeat.
                    If WaitHandle.WaitAny(WaitHandles, WaitMS, False) = WaitHandle.WaitTimeout Then

                        ' Reached only on timeout; when a handle is signalled, that pass sends no
                        ' heartbeat.
                        If IsConnected Then
                            UpdateStationStatus()

                        End If


                    End If
                End If

            Catch ex As Exception

                ' The pass's exception is logged as a warning, Shutdown is unchanged, and the next
                ' pass starts straight away.
                AppLogger.LogMsg(LogLevel.WARN, MessageTable.StringTable.GetString(3772), ex)

            End Try
            '--------------------------------------------------------------------------------

        Loop Until Shutdown


        ' Logs off when the connection is still authenticated, then closes the main client.
        DisconnectCoreSvc()

    End Sub

    ''' <summary>
    ''' Moves items from the RAM queue to the store, one at a time, until MaxWrites is reached or
    ''' the queue is empty. It returns how many it moved. Example: 40 queued with MaxWrites 25 moves
    ''' 25, leaves 15 and returns 25. Shutdown passes the current Count to move everything queued at
    ''' that moment.
    ''' </summary>
    Private Function ProcessObsData(ByVal MaxWrites As Integer) As Integer

        Dim Writes As Integer = 0

        '***** MUST BE A SEPARATE WAIT EVENT THAT THEN DUMPS THE QUEUE OF EVENTS
        Do While Not _ObservationQueue.IsEmpty AndAlso Writes < MaxWrites


            Writes += 1
            _ObservationStore.AddObservation(_ObservationQueue.Dequeue)

        Loop

        Return Writes

    End Function

    Private Function IsAuthenticated() As Boolean

        Dim ret As Boolean

        ' The lock makes the two reads of _AuthRsp see the same reply object, even while
        ' ReAuthenticate is replacing it.
        SyncLock _AuthLock
            ret = (_AuthRsp IsNot Nothing AndAlso Not _AuthRsp.IsError)
        End SyncLock

        Return ret

    End Function

    ''' <summary>
    ''' Keeps only the most recent code and message; earlier ones are overwritten, not collected.
    ''' </summary>
    Private Sub HandleMessage(ByVal Err As CoreMessage)
        'Overwrite the old value
        _LastErrorCode = Err.ErrCode
        _LastErrorMessage = Err.ErrMsg
    End Sub

    ''' <summary>
    ''' Tears down the main client. It logs off only when the channel is not Faulted and IsConnected
    ''' is True, closes gracefully unless faulted, and aborts on any exception. Finally sets _Client
    ''' to Nothing on every path, and the token is cleared afterwards. _AuthRsp is left as it was.
    ''' </summary>
    Private Sub DisconnectCoreSvc()

        Try
            If _Client IsNot Nothing Then

                ' Close on a faulted channel throws, so a faulted one goes straight to Abort.
                If _Client.State <> CommunicationState.Faulted Then

                    If IsConnected Then
                        'OK the Station Control is running
                        'tell the control to log off (the isConnected test
                        'should account for the control disconnecting gracefully,
                        'though this determination does not appear to be quite fast 
                        'enough.
                        'I'm trying to guard against the station control being
                        'in the process of shutting down.
                        _Client.StationLogOff(_AuthToken)
                    End If
                    _Client.Close()
                Else
                    _Client.Abort()
                End If
            End If

        Catch e As Exception
            _Client.Abort()
        Finally
            _Client = Nothing
        End Try

        ' Outside the Try, so the token is cleared even when the teardown threw.
        _AuthToken = Nothing

    End Sub

    ''' <summary>
    ''' Sends the encoded serial over the main _Client and stores the reply and its token under
    ''' _AuthLock. It returns True only for a non-error reply. On an exception, such as no client or
    ''' no response, it records NoResponse, asks the loop to reconnect and returns False, leaving
    ''' _AuthRsp unchanged.
    ''' </summary>
    Private Function ReAuthenticate() As Boolean

        Dim bRet As Boolean = False

        Try

            ' Read before taking the lock; it is used only to decide whether to raise
            ' AuthenticationChanged.
            Dim prevError As ErrorCode = _AuthRsp.ErrCode

            SyncLock _AuthLock

                AppLogger.LogMsg(LogLevel.INFO, MessageTable.StringTable.GetString(3870), _Client.Endpoint.Address.ToString, _OurSerialNumberEncoded)

                _AuthRsp = _Client.AuthenticateStation(_OurSerialNumberEncoded)

                bRet = Not _AuthRsp.IsError
                ' The token is stored whatever the reply, so an error reply replaces the old token
                ' too.
                _AuthToken = _AuthRsp.AuthToken

                ' Example: CredentialsRequired followed by a success raises the event; two
                ' successes in a row do not.
                If prevError <> _AuthRsp.ErrCode Then
                    RaiseEvent AuthenticationChanged(Me, _AuthRsp)
                End If

                HandleMessage(_AuthRsp)

                AppLogger.LogMsg(LogLevel.INFO, MessageTable.StringTable.GetString(4010), _AuthRsp.IsError.ToString, _AuthRsp.ErrMsg)

            End SyncLock


        Catch ex As Exception
            _LastErrorCode = ErrorCode.NoResponse
            _LastErrorMessage = ex.Message
            ' The loop reacts on its next pass by rebuilding the client.
            _ReconnectEvent.Set()
        End Try

        Return bRet

    End Function

    ''' <summary>
    ''' Sends the shared status over the main client, only while authenticated. A NotAuthorized
    ''' reply leads to one re-authentication and one resend, whose reply is ignored. Any exception
    ''' logs an error and requests a reconnect.
    ''' </summary>
    Private Sub UpdateStationStatus()

        Try
            If IsAuthenticated() Then

                If _Client.SetStationStatus(_AuthToken, _StationStatus).ErrCode = ErrorCode.NotAuthorized Then
                    If ReAuthenticate() Then
                        _Client.SetStationStatus(_AuthToken, _StationStatus)
                    End If
                End If
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, MessageTable.StringTable.GetString(4156))
            _ReconnectEvent.Set()
        End Try

    End Sub

End Class
