' The Velvalin Core stand-in's service (see Program.vb): one instance behind both endpoints,
' called concurrently, its records guarded by one lock. Answers come only from what it holds:
' DBNoRecord where nothing matches (unit queries answer an empty list: the station reads that as a
' unit it does not know yet), NotAuthorized for a token it did not issue (or one logged off
' or dropped by a restart), InvalidActivationKey for an unknown key. Callbacks to management
' clients go out in order on a thread of their own, so a slow client never holds up a call; a
' subscriber whose channel fails is dropped.
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple,
                 IncludeExceptionDetailInFaults:=True)>
Public Class Service
    Implements ICoreService, ICoreUIService

    Private Const NOT_ISSUED As String = "token not issued by this service"
    Private Const NO_RECORD As String = "no matching record"
    Private ReadOnly Lock As New Object
    Private ReadOnly Stations As New List(Of StationInfo)
    Private ReadOnly Tokens As New Dictionary(Of String, StationInfo)
    Private ReadOnly Centers As New List(Of MachineCenter)
    Private ReadOnly FGItems As New List(Of FGItemCode)
    Private ReadOnly Tickets As New List(Of VelvalinLabel)
    Private ReadOnly Units As New List(Of UnitMaster)
    Private ReadOnly Runs As New List(Of ProductionRunMaster)
    Private ReadOnly Tables As New List(Of TableMaster)
    Private ReadOnly StationSubscribers As New List(Of ICoreServiceEvents)
    Private ReadOnly UISubscribers As New List(Of ICoreUIServiceEvents)
    Private ReadOnly Statuses As ServiceStatus() = {
        New ServiceStatus("Station Service", True, "") With {.state = ServiceStatus.ServiceState.Open},
        New ServiceStatus("Data Store", True, "") With {.state = ServiceStatus.ServiceState.Open}}
    Private ReadOnly Outbox As New BlockingCollection(Of Action)
    Private LastId As Long

    Public Sub New()
        Dim sender As New Threading.Thread(Sub()
                                               For Each send As Action In Outbox.GetConsumingEnumerable()
                                                   send()
                                               Next
                                           End Sub) With {.IsBackground = True}
        sender.Start()
    End Sub

#Region " Seed and restart "

    ''' <summary>
    ''' Each line: a kind (station, center, fgitem, unit, ticket, table), then Member=Value pairs
    ''' naming fields or properties of that Core class, all separated by "|". Blank lines and lines
    ''' starting with # are skipped.
    ''' </summary>
    Public Sub Load(lines As String())
        For n As Integer = 0 To lines.Length - 1
            Dim parts As String() = lines(n).Trim().Split("|"c)
            If parts(0) = "" OrElse parts(0).StartsWith("#") Then Continue For
            Try
                Select Case parts(0)
                    Case "station" : Stations.Add(New StationInfo(Fill(New StationMaster(), parts), New StationStatus()))
                    Case "center" : Centers.Add(Fill(New MachineCenter With {.RecordId = Centers.Count + 1}, parts))
                    Case "fgitem" : FGItems.Add(Fill(New FGItemCode(), parts))
                    Case "unit" : Units.Add(Fill(New UnitMaster With {.RecId = NewId(), .TimeStamp = Now}, parts))
                    Case "ticket" : Tickets.Add(Fill(New VelvalinLabel(), parts))
                    Case "table" : Tables.Add(Fill(New TableMaster With {.RecordId = NewId(), .TimeStamp = Now}, parts))
                    Case Else : Throw New FormatException("unknown kind " & parts(0))
                End Select
            Catch ex As Exception
                Throw New FormatException($"line {n + 1}: {ex.Message}")
            End Try
        Next
    End Sub

    Private Shared Function Fill(Of T)(o As T, parts As String()) As T
        For Each pair As String In parts.Skip(1)
            Dim eq As Integer = pair.IndexOf("="c)
            If eq < 1 Then Throw New FormatException("expected Member=Value: " & pair)
            Dim name As String = pair.Substring(0, eq), value As String = pair.Substring(eq + 1)
            Dim f = GetType(T).GetField(name), p = GetType(T).GetProperty(name)
            If f IsNot Nothing Then
                f.SetValue(o, CTypeDynamic(value, f.FieldType))
            ElseIf p IsNot Nothing Then
                p.SetValue(o, CTypeDynamic(value, p.PropertyType))
            Else
                Throw New FormatException(GetType(T).Name & " has no member " & name)
            End If
        Next
        Return o
    End Function

    ''' <summary>
    ''' What a restart of the real service does to its sessions: every issued token is forgotten and
    ''' every station logged off. The records stay. Returns how many tokens were dropped.
    ''' </summary>
    Public Function Restart() As Integer
        Dim dropped As Integer, offline As List(Of StationInfo)
        SyncLock Lock
            dropped = Tokens.Count
            offline = Tokens.Values.Distinct().ToList()
            Tokens.Clear()
            offline.ForEach(Sub(s) s.StationLoggedOff())
        End SyncLock
        offline.ForEach(Sub(s) Notify(StationEventType.ConnectionStatusChanged, s))
        Return dropped
    End Function

#End Region

#Region " Helpers "

    Private Function NewId() As Long
        Return Threading.Interlocked.Increment(LastId)
    End Function

    ''' <summary>
    ''' The station the token was issued to, with the call noted as its last transaction and printed;
    ''' Nothing for a token this service did not issue.
    ''' </summary>
    Private Function Caller(token As String, <CallerMemberName> Optional tx As String = Nothing) As StationInfo
        Dim s As StationInfo = Nothing
        SyncLock Lock
            If token IsNot Nothing AndAlso Tokens.TryGetValue(token, s) Then s.LogTransaction(tx)
        End SyncLock
        Console.WriteLine(If(s Is Nothing, "not authorized: ", s.Name & ": ") & tx)
        Return s
    End Function

    Private Shared Function Fail(Of T As {CoreMessage, New})(code As ErrorCode, msg As String) As T
        Dim r As New T()
        r.SetError(code, msg)
        Return r
    End Function

    Private Shared Function Denied(Of T As {CoreMessage, New})() As T
        Return Fail(Of T)(ErrorCode.NotAuthorized, NOT_ISSUED)
    End Function

    Private Shared Function Done(ok As Boolean) As CoreResponse
        Return If(ok, New CoreResponse(), Fail(Of CoreResponse)(ErrorCode.DBNoRecord, NO_RECORD))
    End Function

    ''' <summary>
    ''' The rows wrapped by make, or DBNoRecord when there are none.
    ''' </summary>
    Private Shared Function Rows(Of T As {CoreMessage, New}, R)(list As List(Of R), make As Func(Of List(Of R), T)) As T
        Return If(list.Count = 0, Fail(Of T)(ErrorCode.DBNoRecord, NO_RECORD), make(list))
    End Function

    Private Function Query(Of R)(source As List(Of R), match As Func(Of R, Boolean)) As List(Of R)
        SyncLock Lock
            Return source.Where(match).ToList()
        End SyncLock
    End Function

    ''' <summary>
    ''' A unit or label number as a number (leading zeros and blanks ignored), -1 when it is none.
    ''' </summary>
    Private Shared Function Num(s As String) As Long
        Dim n As Long
        Return If(Long.TryParse(s, n), n, -1)
    End Function

    Private Shared Function SameUnit(a As String, b As String) As Boolean
        Return If(Num(a) < 0, a = b, Num(a) = Num(b))
    End Function

    ''' <summary>
    ''' Calls every management subscriber back with the station as it is now.
    ''' </summary>
    Private Sub Notify(kind As StationEventType, s As StationInfo)
        Dim subs As ICoreUIServiceEvents(), snap As StationInfo
        SyncLock Lock
            subs = UISubscribers.ToArray()
            snap = New StationInfo(s.StnMaster, New StationStatus()) With {.LastTxTime = s.LastTxTime,
                .LastTransaction = s.LastTransaction, .LoggedOn = s.LoggedOn, .LoggedOff = s.LoggedOff}
            snap.StnStatus.Copy(s.StnStatus)
        End SyncLock
        For Each cb As ICoreUIServiceEvents In subs
            Send(cb, Sub(c) c.StationChanged(kind, snap))
        Next
    End Sub

    Private Sub Send(cb As ICoreUIServiceEvents, callback As Action(Of ICoreUIServiceEvents))
        Outbox.Add(Sub()
                       Try
                           callback(cb)
                       Catch ex As Exception
                           SyncLock Lock
                               UISubscribers.Remove(cb)
                           End SyncLock
                       End Try
                   End Sub)
    End Sub

#End Region

#Region " ICoreService "

    Public Sub Subscribe() Implements ICoreService.Subscribe
        Dim cb = OperationContext.Current.GetCallbackChannel(Of ICoreServiceEvents)()
        SyncLock Lock
            If Not StationSubscribers.Contains(cb) Then StationSubscribers.Add(cb)
        End SyncLock
    End Sub

    Public Sub Unsubscribe() Implements ICoreService.Unsubscribe
        Dim cb = OperationContext.Current.GetCallbackChannel(Of ICoreServiceEvents)()
        SyncLock Lock
            StationSubscribers.Remove(cb)
        End SyncLock
    End Sub

    Public Function GetVersion() As String Implements ICoreService.GetVersion, ICoreUIService.GetVersion
        Return "Velvalin Core stand-in " & GetType(Service).Assembly.GetName().Version.ToString()
    End Function

    Public Function AuthenticateStation(ActivationKey As String) As CoreAuthResponse Implements ICoreService.AuthenticateStation
        Dim token As String = Guid.NewGuid().ToString(), s As StationInfo
        SyncLock Lock
            s = Stations.FirstOrDefault(Function(x) Not String.IsNullOrEmpty(ActivationKey) AndAlso x.StnMaster.ActivationKey = ActivationKey)
            If s Is Nothing Then Return New CoreAuthResponse(ErrorCode.InvalidActivationKey, "unknown activation key")
            Tokens(token) = s
            s.StnMaster.AuthToken = token
            s.StnMaster.AuthTimestamp = Now
            s.StationLoggedOn()
        End SyncLock
        Console.WriteLine("logged on: " & s.Name)
        Notify(StationEventType.ConnectionStatusChanged, s)
        Return New CoreAuthResponse(token, s.StnMaster.StationType, s.StnMaster.Name)
    End Function

    Public Sub StationLogOff(AuthToken As String) Implements ICoreService.StationLogOff
        Dim s As StationInfo = Caller(AuthToken)
        If s Is Nothing Then Return
        SyncLock Lock
            Tokens.Remove(AuthToken)
            s.StationLoggedOff()
        End SyncLock
        Console.WriteLine("logged off: " & s.Name)
        Notify(StationEventType.ConnectionStatusChanged, s)
    End Sub

    ''' <summary>
    ''' The station stays on line; management clients hear of it only when a flag changed, not on
    ''' every heartbeat.
    ''' </summary>
    Public Function SetStationStatus(AuthToken As String, Status As StationStatus) As CoreResponse Implements ICoreService.SetStationStatus
        Dim s As StationInfo = Caller(AuthToken), changed As Boolean
        If s Is Nothing Then Return Denied(Of CoreResponse)()
        SyncLock Lock
            Dim now As New StationStatus(Status.UpTime, Status.IsEnabled, Status.IsRunning)
            changed = New StationStatusEvent(s.StnMaster, s.StnStatus, now).AnyStateChanges()
            s.StnStatus = now
        End SyncLock
        If changed Then Notify(StationEventType.StatusChanged, s)
        Return New CoreResponse()
    End Function

    Public Function TicketLog_Insert(AuthToken As String, pTicketLog As VelvalinLabel) As CoreResponse Implements ICoreService.TicketLog_Insert
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreResponse)()
        SyncLock Lock
            If Tickets.Any(Function(t) t.LabelNum = pTicketLog.LabelNum) Then
                Return Fail(Of CoreResponse)(ErrorCode.RecordExists, "label " & pTicketLog.LabelNum & " exists")
            End If
            Tickets.Add(pTicketLog)
        End SyncLock
        Return New CoreResponse()
    End Function

    Public Function TicketLog_GetByLabelNum(AuthToken As String, LabelNum As String) As CoreTicketLogResponse Implements ICoreService.TicketLog_GetByLabelNum
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreTicketLogResponse)()
        Dim found = Query(Tickets, Function(t) t.LabelNum = LabelNum)
        Return Rows(found, Function(l) New CoreTicketLogResponse(AuthToken, l(0)))
    End Function

    Public Function TicketLog_GetHighestLabelNum(AuthToken As String, Direction As String) As CoreTicketLogResponse Implements ICoreService.TicketLog_GetHighestLabelNum
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreTicketLogResponse)()
        Dim found = Query(Tickets, Function(t) t.Direction = Direction AndAlso Num(t.LabelNum) >= 0)
        Return Rows(found, Function(l) New CoreTicketLogResponse(AuthToken, l.OrderByDescending(Function(t) Num(t.LabelNum)).First()))
    End Function

    Public Function UnitMaster_Insert(AuthToken As String, pUnitMaster As UnitMaster) As CoreResponse Implements ICoreService.UnitMaster_Insert
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreResponse)()
        pUnitMaster.RecId = NewId()
        SyncLock Lock
            Units.Add(pUnitMaster)
        End SyncLock
        Return New CoreResponse()
    End Function

    ''' <summary>
    ''' By RecId when it is set; otherwise the latest row of the same inbound and outbound unit, as
    ''' the client keeps RecId 0 for rows it inserted itself.
    ''' </summary>
    Public Function UnitMaster_Update(AuthToken As String, pUnitMaster As UnitMaster) As CoreResponse Implements ICoreService.UnitMaster_Update
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreResponse)()
        SyncLock Lock
            Dim i As Integer = If(pUnitMaster.RecId <> 0, Units.FindIndex(Function(u) u.RecId = pUnitMaster.RecId),
                Units.FindLastIndex(Function(u) SameUnit(u.InboundUnit, pUnitMaster.InboundUnit) AndAlso SameUnit(u.OutboundUnit, pUnitMaster.OutboundUnit)))
            If i < 0 Then Return Done(False)
            pUnitMaster.RecId = Units(i).RecId
            Units(i) = pUnitMaster
        End SyncLock
        Return Done(True)
    End Function

    ''' <summary>
    ''' Every row that descends from the unit: rows whose inbound unit is n, then rows whose inbound
    ''' unit is one of their outbound units, and so on.
    ''' </summary>
    Public Function UnitMaster_GetByInboundUnit(AuthToken As String, InboundUnit As Long) As CoreUnitMasterResponse Implements ICoreService.UnitMaster_GetByInboundUnit
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreUnitMasterResponse)()
        Dim found As New List(Of UnitMaster), todo As New Queue(Of Long)({InboundUnit}), seen As New HashSet(Of Long)
        SyncLock Lock
            Do While todo.Count > 0
                Dim n As Long = todo.Dequeue()
                If Not seen.Add(n) Then Continue Do
                For Each u As UnitMaster In Units.Where(Function(x) Num(x.InboundUnit) = n)
                    found.Add(u)
                    If Num(u.OutboundUnit) >= 0 Then todo.Enqueue(Num(u.OutboundUnit))
                Next
            Loop
        End SyncLock
        Return New CoreUnitMasterResponse(AuthToken, found)
    End Function

    Public Function UnitMaster_GetByInboundAndOutboundUnit(AuthToken As String, InboundUnit As Long, OutboundUnit As Long) As CoreUnitMasterResponse Implements ICoreService.UnitMaster_GetByInboundAndOutboundUnit
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreUnitMasterResponse)()
        Dim found = Query(Units, Function(u) Num(u.InboundUnit) = InboundUnit AndAlso Num(u.OutboundUnit) = OutboundUnit)
        found.Reverse()
        Return New CoreUnitMasterResponse(AuthToken, found)
    End Function

    Public Function UnitMaster_GetByDateRange(AuthToken As String, StartDate As Date, EndDate As Date) As CoreUnitMasterResponse Implements ICoreService.UnitMaster_GetByDateRange
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreUnitMasterResponse)()
        Dim found = Query(Units, Function(u) u.TimeStamp >= StartDate AndAlso u.TimeStamp <= EndDate)
        Return New CoreUnitMasterResponse(AuthToken, found)
    End Function

    Public Function FGItemCode_GetAll(AuthToken As String) As CoreFGItemCodeLogResponse Implements ICoreService.FGItemCode_GetAll
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreFGItemCodeLogResponse)()
        Return Rows(Query(FGItems, Function(f) True), Function(l) New CoreFGItemCodeLogResponse(AuthToken, l))
    End Function

    Public Function ProductionRunMaster_Insert(AuthToken As String, pProductionRunMaster As ProductionRunMaster) As CoreResponse Implements ICoreService.ProductionRunMaster_Insert
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreResponse)()
        pProductionRunMaster.RecordId = NewId()
        SyncLock Lock
            Runs.Add(pProductionRunMaster)
        End SyncLock
        Return New CoreResponse()
    End Function

    ''' <summary>
    ''' Matches the run by center, machine and run number, not RecordId: the client re-labels one run
    ''' object to update its paired run.
    ''' </summary>
    Public Function ProductionRunMaster_Update(AuthToken As String, pProductionRunMaster As ProductionRunMaster) As CoreResponse Implements ICoreService.ProductionRunMaster_Update
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreResponse)()
        Dim p = pProductionRunMaster
        SyncLock Lock
            Dim i As Integer = Runs.FindLastIndex(Function(r) r.MachineCenter = p.MachineCenter AndAlso r.MachineID = p.MachineID AndAlso r.ProdRun = p.ProdRun)
            If i < 0 Then Return Done(False)
            p.RecordId = Runs(i).RecordId
            Runs(i) = p
        End SyncLock
        Return Done(True)
    End Function

    Public Function ProductionRunMaster_GetByMachineCenterAndMachineID(AuthToken As String, MachineCenter As String, MachineID As String) As CoreProductionRunMasterResponse Implements ICoreService.ProductionRunMaster_GetByMachineCenterAndMachineID
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreProductionRunMasterResponse)()
        Dim found = Query(Runs, Function(r) r.MachineCenter = MachineCenter AndAlso r.MachineID = MachineID)
        found.Reverse()
        Return Rows(found, Function(l) New CoreProductionRunMasterResponse(AuthToken, l))
    End Function

    Public Function MachineCenterInfo_GetByMachineCenter(AuthToken As String, MachineCenter As String) As CoreMachineCenterResponse Implements ICoreService.MachineCenterInfo_GetByMachineCenter
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreMachineCenterResponse)()
        Return Rows(Query(Centers, Function(c) c.CenterCode = MachineCenter), Function(l) New CoreMachineCenterResponse(AuthToken, l))
    End Function

    Public Function MachineCenterInfo_GetAll(AuthToken As String) As CoreMachineCenterResponse Implements ICoreService.MachineCenterInfo_GetAll
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreMachineCenterResponse)()
        Return Rows(Query(Centers, Function(c) True), Function(l) New CoreMachineCenterResponse(AuthToken, l))
    End Function

    Public Function TableMaster_Insert(AuthToken As String, pTableMaster As TableMaster) As CoreResponse Implements ICoreService.TableMaster_Insert
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreResponse)()
        Return Done(UI_TableMaster_Insert(pTableMaster))
    End Function

    Public Function TableMaster_Update(AuthToken As String, pTableMaster As TableMaster) As CoreResponse Implements ICoreService.TableMaster_Update
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreResponse)()
        Return Done(UI_TableMaster_Update(pTableMaster))
    End Function

    Public Function TableMaster_GetByRecordId(AuthToken As String, RecordId As Integer) As CoreTableMasterResponse Implements ICoreService.TableMaster_GetByRecordId
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreTableMasterResponse)()
        Return Rows(UI_TableMaster_GetByRecordId(RecordId), Function(l) New CoreTableMasterResponse(AuthToken, l))
    End Function

    Public Function TableMaster_GetByTableName(AuthToken As String, TableName As String) As CoreTableMasterResponse Implements ICoreService.TableMaster_GetByTableName
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreTableMasterResponse)()
        Return Rows(UI_TableMaster_GetByTableName(TableName), Function(l) New CoreTableMasterResponse(AuthToken, l))
    End Function

    Public Function TableMaster_GetAll(AuthToken As String) As CoreTableMasterResponse Implements ICoreService.TableMaster_GetAll
        If Caller(AuthToken) Is Nothing Then Return Denied(Of CoreTableMasterResponse)()
        Return Rows(UI_TableMaster_GetAll(), Function(l) New CoreTableMasterResponse(AuthToken, l))
    End Function

#End Region

#Region " ICoreUIService "

    ''' <summary>
    ''' Keeps the caller's callback channel and tells it the state of each service.
    ''' </summary>
    Public Sub UI_Subscribe() Implements ICoreUIService.Subscribe
        Dim cb = OperationContext.Current.GetCallbackChannel(Of ICoreUIServiceEvents)()
        SyncLock Lock
            If Not UISubscribers.Contains(cb) Then UISubscribers.Add(cb)
        End SyncLock
        For Each st As ServiceStatus In Statuses
            Send(cb, Sub(c) c.ServiceStateChanged(st))
        Next
    End Sub

    Public Sub UI_Unsubscribe() Implements ICoreUIService.Unsubscribe
        Dim cb = OperationContext.Current.GetCallbackChannel(Of ICoreUIServiceEvents)()
        SyncLock Lock
            UISubscribers.Remove(cb)
        End SyncLock
    End Sub

    Public Function GetAllStations() As List(Of StationInfo) Implements ICoreUIService.GetAllStations
        Return Query(Stations, Function(s) True)
    End Function

    ''' <summary>
    ''' The real service reloads its list from the database; this one's list is always current.
    ''' </summary>
    Public Function UpdateStationList() As Boolean Implements ICoreUIService.UpdateStationList
        Return True
    End Function

    Public Function GetServiceStatuses() As List(Of ServiceStatus) Implements ICoreUIService.GetServiceStatuses
        Return Statuses.ToList()
    End Function

    Public Function GetStationList() As List(Of StationMaster) Implements ICoreUIService.GetStationList
        Return Query(Stations, Function(s) True).Select(Function(s) s.StnMaster).ToList()
    End Function

    Public Function InsertStation(StnMaster As StationMaster) As Boolean Implements ICoreUIService.InsertStation
        Dim s As New StationInfo(StnMaster, New StationStatus())
        SyncLock Lock
            If Stations.Any(Function(x) x.Name = StnMaster.Name) Then Return False
            Stations.Add(s)
        End SyncLock
        Notify(StationEventType.Added, s)
        Return True
    End Function

    Public Function UpdateStation(StnMaster As StationMaster) As Boolean Implements ICoreUIService.UpdateStation
        Dim s As StationInfo
        SyncLock Lock
            s = Stations.FirstOrDefault(Function(x) x.Name = StnMaster.Name)
            If s Is Nothing Then Return False
            s.StnMaster = StnMaster
        End SyncLock
        Notify(StationEventType.Modified, s)
        Return True
    End Function

    ''' <summary>
    ''' Removes the station of that name; its tokens stop working.
    ''' </summary>
    Public Function DeleteStation(LineNumber As String) As Boolean Implements ICoreUIService.DeleteStation
        Dim s As StationInfo
        SyncLock Lock
            s = Stations.FirstOrDefault(Function(x) x.Name = LineNumber)
            If s Is Nothing Then Return False
            Stations.Remove(s)
            For Each token As String In Tokens.Where(Function(t) t.Value Is s).Select(Function(t) t.Key).ToList()
                Tokens.Remove(token)
            Next
        End SyncLock
        Notify(StationEventType.Removed, s)
        Return True
    End Function

    Public Function UI_TableMaster_Insert(pTableMaster As TableMaster) As Boolean Implements ICoreUIService.TableMaster_Insert
        pTableMaster.RecordId = NewId()
        SyncLock Lock
            Tables.Add(pTableMaster)
        End SyncLock
        Return True
    End Function

    Public Function UI_TableMaster_Update(pTableMaster As TableMaster) As Boolean Implements ICoreUIService.TableMaster_Update
        SyncLock Lock
            Dim i As Integer = Tables.FindIndex(Function(t) t.RecordId = pTableMaster.RecordId)
            If i < 0 Then Return False
            Tables(i) = pTableMaster
        End SyncLock
        Return True
    End Function

    Public Function UI_TableMaster_GetByRecordId(RecordId As Integer) As List(Of TableMaster) Implements ICoreUIService.TableMaster_GetByRecordId
        Return Query(Tables, Function(t) t.RecordId = RecordId)
    End Function

    Public Function UI_TableMaster_GetByTableName(TableName As String) As List(Of TableMaster) Implements ICoreUIService.TableMaster_GetByTableName
        Return Query(Tables, Function(t) t.TableName = TableName)
    End Function

    Public Function UI_TableMaster_GetAll() As List(Of TableMaster) Implements ICoreUIService.TableMaster_GetAll
        Return Query(Tables, Function(t) True)
    End Function

#End Region

End Class
