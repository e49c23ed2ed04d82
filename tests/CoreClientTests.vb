Imports System.Threading
Imports RenleTro.Velvalin.Core
Imports TagObservationStorage

''' <summary>
''' Runs the Core server stand-in (stubs/CoreService, built beside the tests) on port 18731, the port
''' of the endpoints in App.config, for as long as the test class runs.
''' </summary>
Public Class CoreServiceFixture
    Implements IDisposable

    ''' <summary>
    ''' The service runs with stdin and stdout redirected; each stdout line goes into Lines, and the
    ''' tests count those lines to learn what the service did.
    ''' </summary>
    Private ReadOnly Service As Process
    Private ReadOnly Lines As New List(Of String)

    Public Sub New()
        ' The path climbs four folders from the test output directory to reach the built service
        ' executable.
        Dim exe As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
                                                                "../../../../stubs/CoreService/bin/Debug/net48/CoreService.exe"))
        ' --stdin lets RestartService send commands to the process on its standard input.
        Service = Process.Start(New ProcessStartInfo("mono", $"""{exe}"" --port 18731 --stdin") With {
                                .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        ' OutputDataReceived fires on another thread, so Lines is locked here and in Count;
        ' Nothing marks the end of the stream and is skipped.
        AddHandler Service.OutputDataReceived, Sub(s, e)
                                                   SyncLock Lines
                                                       If e.Data IsNot Nothing Then Lines.Add(e.Data)
                                                   End SyncLock
                                               End Sub
        Service.BeginOutputReadLine()
        ' The wait ends as soon as the listening line appears or the process exits, and gives up
        ' after 20 s.
        SpinWait.SpinUntil(Function() Count("CoreService listening") > 0 OrElse Service.HasExited, 20000)
        ' A constructor that throws leaves no instance for the test framework to dispose, so the
        ' process is killed here before the exception.
        If Count("CoreService listening") = 0 Then Dispose() : Throw New InvalidOperationException("CoreService did not start on port 18731")
    End Sub

    ''' <summary>
    ''' How many lines the stand-in has printed that start with the text.
    ''' </summary>
    Public Function Count(start As String) As Integer
        SyncLock Lines
            ' Each call rescans every line received so far, so the result only grows over the
            ' fixture's life.
            Return Lines.Where(Function(l) l.StartsWith(start)).Count()
        End SyncLock
    End Function

    Public Function WaitFor(start As String, Optional atLeast As Integer = 1) As Boolean
        ' Counts are cumulative, so a caller takes Count before acting and then waits for that
        ' number plus one, as RestartService does.
        Return SpinWait.SpinUntil(Function() Count(start) >= atLeast, 20000)
    End Function

    ''' <summary>
    ''' The stand-in forgets every token it issued, as after a restart of the service.
    ''' </summary>
    Public Sub RestartService()
        ' The count is taken before the command is written, so an earlier "restarted" line cannot
        ' satisfy the wait.
        Dim before As Integer = Count("restarted")
        Service.StandardInput.WriteLine("restart")
        Service.StandardInput.Flush()
        Assert.True(WaitFor("restarted", before + 1))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill throws on a process that has already exited, hence the HasExited check; the wait
        ' then allows up to 5 s for the exit.
        If Not Service.HasExited Then Service.Kill()
        Service.WaitForExit(5000)
    End Sub

End Class

''' <summary>
''' The station client (J15, J16) and the management client (J17) against the Core stand-in.
''' </summary>
Public Class CoreClientTests
    Implements IClassFixture(Of CoreServiceFixture)

    ''' <summary>
    ''' The name of an endpoint in App.config.
    ''' </summary>
    Private Const Station As String = "NetTcpBinding_ICoreService"
    Private ReadOnly Core As CoreServiceFixture

    Public Sub New(fixture As CoreServiceFixture)
        Core = fixture
    End Sub

    ''' <summary>
    ''' Starts a station client and waits for its first authentication answer from the service.
    ''' </summary>
    Private Shared Function StartStation(serial As String, ByRef answer As CoreAuthResponse) As CoreClientControl
        Dim client As New CoreClientControl(Station, serial)
        Dim got As CoreAuthResponse = Nothing, answered As New ManualResetEvent(False)
        AddHandler client.AuthenticationChanged, Sub(s, rsp)
                                                     ' CredentialsRequired answers and every answer after
                                                     ' the first are ignored, so answer receives the
                                                     ' first real outcome of the logon.
                                                     If rsp.ErrCode = ErrorCode.CredentialsRequired OrElse got IsNot Nothing Then Return
                                                     got = rsp
                                                     answered.Set()
                                                 End Sub
        client.Start()
        ' When no answer comes within 20 s, answer stays Nothing and the caller's first use of it
        ' throws.
        answered.WaitOne(20000)
        answer = got
        Return client
    End Function

    <Fact>
    Public Sub SeededStationAuthenticatesAndTicketRoundTrips()
        Dim auth As CoreAuthResponse = Nothing
        Dim client As CoreClientControl = StartStation("UM01", auth)
        Try
            Assert.False(auth.IsError)
            Assert.Equal("UnitMaster 1", auth.Name)
            Assert.True(client.IsConnected)
            Dim label As New VelvalinLabel With {.LabelNum = "300001", .Direction = "Out", .ItemCode = "RM1", .BF = "120", .Species = "Red Oak"}
            Dim reply As CoreResponse = Nothing, back As CoreTicketLogResponse = Nothing
            Assert.True(client.TicketLog_Insert(label, reply))
            Assert.True(client.TicketLog_GetByLabelNum("300001", back))
            Assert.Equal("RM1", back.TicketResponse.ItemCode)
            Assert.Equal("120", back.TicketResponse.BF)
            Assert.Equal("Red Oak", back.TicketResponse.Species)
            ' Each call closes its own channel once answered, so more calls than the ten sessions the
            ' service keeps open by default all get through.
            Dim answered As Integer = 0
            ' Only this task updates answered, and it is read only after Wait; the loop stops at
            ' the first call that fails.
            Dim calls As Task = Task.Run(Sub()
                                             Dim again As CoreTicketLogResponse = Nothing
                                             While answered < 12 AndAlso client.TicketLog_GetByLabelNum("300001", again)
                                                 answered += 1
                                             End While
                                         End Sub)
            ' Twelve calls is two more than the ten default sessions, so any session left open by
            ' a call would stall the loop before it reaches 12.
            Assert.True(calls.Wait(30000) AndAlso answered = 12, answered & " of 12 calls answered")
            ' Shutting down logs the station off and closes its channel without waiting out Mono's close.
            Dim logoffs As Integer = Core.Count("logged off: UnitMaster 1")
            Assert.True(client.ShutdownWithWait(5000))
            Assert.True(Core.WaitFor("logged off: UnitMaster 1", logoffs + 1))
        Finally
            ' This second shutdown is the cleanup when an earlier assertion failed before the
            ' first shutdown ran.
            client.ShutdownWithWait(10000)
        End Try
    End Sub

    <Fact>
    Public Sub UnknownActivationKeyLeavesClientUnauthenticated()
        Dim auth As CoreAuthResponse = Nothing
        ' This serial is not seeded in the service, so the first answer must be
        ' InvalidActivationKey and the client must stay disconnected.
        Dim client As CoreClientControl = StartStation("NO-SUCH-SERIAL", auth)
        Try
            Assert.Equal(ErrorCode.InvalidActivationKey, auth.ErrCode)
            Assert.False(client.IsConnected)
        Finally
            client.ShutdownWithWait(10000)
        End Try
    End Sub

    <Fact>
    Public Sub CallWhileUnauthenticatedAnswersNotAuthorizedWithoutServer()
        ' Nothing listens at this endpoint: a call that went out would end as ServerFault.
        Dim client As New CoreClientControl("CoreNowhere", "UM01")
        Dim reply As CoreResponse = Nothing
        ' The client is never started, so it holds no authentication; the call must fail with
        ' NotAuthorized rather than trying the endpoint.
        Assert.False(client.TicketLog_Insert(New VelvalinLabel With {.LabelNum = "300002"}, reply))
        Assert.Equal(ErrorCode.NotAuthorized, reply.ErrCode)
    End Sub

    <Fact>
    Public Sub CallAfterServiceRestartReauthenticatesOnce()
        Dim auth As CoreAuthResponse = Nothing, sent As Integer = Core.Count("UnitMaster 1: SetStationStatus")
        Dim client As CoreClientControl = StartStation("UM01", auth)
        Try
            Assert.False(auth.IsError)
            ' Once the status that follows a logon is in, the client's loop stays quiet for 15 s.
            Assert.True(Core.WaitFor("UnitMaster 1: SetStationStatus", sent + 1))
            ' After the restart the service no longer knows the client's token, so the next call
            ' has to log on again before it can succeed.
            Core.RestartService()
            ' Logons are counted only after the restart, so the assertion below requires exactly
            ' one new logon caused by the call.
            Dim logons As Integer = Core.Count("logged on: UnitMaster 1")
            Dim reply As CoreTicketLogResponse = Nothing
            Assert.True(client.TicketLog_GetByLabelNum("100001", reply))
            Assert.Equal("North Ridge Lumber", reply.TicketResponse.Vendor)
            Assert.Equal(logons + 1, Core.Count("logged on: UnitMaster 1"))
        Finally
            client.ShutdownWithWait(10000)
        End Try
    End Sub

    <Fact>
    Public Sub LoggedObservationReachesLocalStore()
        ' A random 20-character tag keeps this run from finding a tag stored by an earlier run in
        ' the same store.
        Dim tag As String = "TID-" & Guid.NewGuid().ToString("N").Substring(0, 20)
        Dim client As New CoreClientControl(Station, "UM01")
        client.Start()
        Assert.True(client.LogObservation(New Observation With {.ObservationTime = Date.Now, .SerializedTID = tag,
                                          .StationName = "UnitMaster 1", .ObsType = Observation.ObservationType.ItemAdded}))
        ' The client is shut down before the test opens the store file itself.
        Assert.True(client.ShutdownWithWait(10000))

        ' The client keeps its store in a folder of its own under GetCommonAppDataPath.
        Dim file As String = IO.Directory.GetFiles(CoreClientControl.GetCommonAppDataPath(), "TagObservationStore.sdf", IO.SearchOption.AllDirectories).Single()
        ' The store is opened from the folder that holds the file found by the search.
        Dim store As New TagObservationStore(IO.Path.GetDirectoryName(file))
        store.Initialize()
        Try
            Assert.True(store.ContainsTag(tag))
        Finally
            store.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ManagementClientListsStationAndHearsItLogOn()
        Dim heard As New ManualResetEvent(False), up As New ManualResetEvent(False)
        Dim onStation As StationChangedDelegate = Sub(kind, info)
                                                      If kind = StationEventType.ConnectionStatusChanged AndAlso info.Name = "UnitMaster 2" AndAlso info.IsOnLine Then heard.Set()
                                                  End Sub
        ' StationEvent is attached on the class rather than on an instance, so the handler is
        ' removed in Finally to keep it from outliving this test.
        AddHandler CoreUICallbackHandler.StationEvent, onStation
        Dim ui As New CoreUIClientControl("NetTcpBinding_ICoreUIService")
        AddHandler ui.ConnectionStatusChanged, Sub(s, connected) If connected Then up.Set()
        Dim station As CoreClientControl = Nothing
        Try
            ui.Start()
            Assert.True(up.WaitOne(20000))
            Assert.Contains(ui.GetAllStations(), Function(s) s.Name = "UnitMaster 2" AndAlso s.StnMaster.StationType = "UnitMaster")
            ' Nothing is passed for the ByRef answer, so the logon result is dropped; the test
            ' relies on the heard event instead.
            station = StartStation("UM02", Nothing)
            Assert.True(heard.WaitOne(10000))
        Finally
            RemoveHandler CoreUICallbackHandler.StationEvent, onStation
            ' station is still Nothing when an assertion fails before StartStation runs, hence the
            ' null-conditional call.
            station?.ShutdownWithWait(10000)
            ui.ShutdownWithWait(10000)
        End Try
    End Sub

End Class
