' Keeps one duplex connection to the UI service alive on a worker thread and offers guarded calls
' that return defaults instead of throwing. ThreadMain loops: it rebuilds the proxy whenever the
' restart event is set, subscribes while disconnected, raises ConnectionStatusChanged on each
' change, and while connected sends a keep-alive after each quiet wait. Disconnect is the only
' place the proxy is torn down; it clears oClient and sets the restart event, which drives the
' next rebuild.
Imports System.ServiceModel
Imports System.Threading
Imports RenleTro.Logger
Imports RenleTro.Threading

Public Class CoreUIClientControl : Inherits ThreadManager
  Private Const INTERVAL_CONNECTED = 15000
  Private Const INTERVAL_DISCONNECTED = 60000 \ 12 'Every 5 seconds

  Private Const INTERVAL_UNSUBSCRIBE = 60000 * 60
  Private Const INTERVAL_HISTORY = 60000 * 60 * 24

  Private msRetryDelay As Integer = INTERVAL_DISCONNECTED
  ''' <summary>
  ''' Set by every Disconnect and reset by ThreadMain once it builds the replacement proxy; because
  ''' it is in the wait set, a disconnect also cuts the current wait short.
  ''' </summary>
  Private oRestartEvent As New ManualResetEvent(False)
  Private oSubscribeEvent As ManualResetEvent
  Private oUnsubscribeEvent As ManualResetEvent
  Private oInstanceContext As InstanceContext
  Private oUri As Uri
  Private oClient As CoreUIClient
  Private sEndPointName As String
  Private msHeartbeat As String
  Private oStationMaster As StationMaster
  Private nLastErrCode As ErrorCode = ErrorCode.Success
  Private sLastErrMsg As String = ""

  Private dStartupTime As DateTime
  Private dErrorTime As DateTime

  Public Delegate Sub ConnectionStatusChangedDelegate(sender As Object, IsConnected As Boolean)
  Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate

  Public Overrides ReadOnly Property Name As String = "EntityClient"

  ReadOnly Property IsConnected() As Boolean
    Get
      ' The proxy is never opened explicitly here, so it reaches Opened only through a successful
      ' Subscribe call.
      Return (oClient IsNot Nothing AndAlso oClient.State = CommunicationState.Opened)
    End Get
  End Property
  Public Sub New(EndPointName As String)
    sEndPointName = EndPointName
    oSubscribeEvent = New ManualResetEvent(False)
    oUnsubscribeEvent = New ManualResetEvent(False)
    oInstanceContext = New InstanceContext(New CoreUICallbackHandler)
    oClient = New CoreUIClient(oInstanceContext, sEndPointName)
  End Sub
  Protected Sub Connect()
  End Sub

  Public Function GetAllStations() As List(Of StationInfo)
    Try
      If IsConnected Then
        Return oClient.GetAllStations
      End If
    Catch ex As Exception

    End Try
    Return New List(Of StationInfo)
  End Function
  ''' <summary>
  ''' False when disconnected, on failure, or when the service did not update its list.
  ''' </summary>
  Public Function UpdateStationList() As Boolean
    Try
      If IsConnected Then
        Return oClient.UpdateStationList()
      End If
    Catch ex As Exception

    End Try
    Return False
  End Function

  Public Function GetServiceStatuses() As List(Of ServiceStatus)
    Try
      If IsConnected Then
        Return oClient.GetServiceStatuses
      End If
    Catch ex As Exception

    End Try
    ' Unlike GetAllStations, failure or disconnection yields Nothing rather than an empty list, so
    ' callers must check for it.
    Return Nothing
  End Function

  Protected Overrides Sub ThreadMain()
    dStartupTime = DateTime.Now
    dErrorTime = DateTime.Now.Subtract(New TimeSpan(0, 0, 10))
    Dim hWaitEvents = New WaitHandle() {oUnsubscribeEvent, oRestartEvent, ShutdownEvent}
    Dim bShutdown As Boolean = False
    Dim bConnected As Boolean = False
    Dim nSleepTime = INTERVAL_DISCONNECTED
    Dim oWatch As New Stopwatch
    'Start the thread
    msRetryDelay = 1
    oWatch.Start()
    Do
      Try
        If ShutdownEvent.WaitOne(100, False) Then
          bShutdown = True
          Exit Do
        End If
        If oRestartEvent.WaitOne(0, False) Then
          ' Disconnect sets the restart event again, which is why the Reset follows it; here it
          ' either closes a live proxy or finds oClient already Nothing.
          Disconnect()
          oRestartEvent.Reset()
          RaiseEvent ConnectionStatusChanged(Me, False)
          oClient = New CoreUIClient(oInstanceContext, sEndPointName)
          oWatch = Stopwatch.StartNew
        End If
        If Not IsConnected Then
          ' bConnected remembers the last reported state, so ConnectionStatusChanged(False) fires
          ' once per loss, not on every pass.
          If bConnected Then
            oWatch = Stopwatch.StartNew
            nSleepTime = INTERVAL_DISCONNECTED
            RaiseEvent ConnectionStatusChanged(Me, False)
            bConnected = False
          End If
          If oWatch.ElapsedMilliseconds > msRetryDelay Then
            oWatch.Reset()
            ' A failed Subscribe has already run Disconnect, so this pass ends with oClient
            ' Nothing and the restart event set.
            If Not Subscribe() Then
              oWatch = Stopwatch.StartNew
            Else
              bConnected = True
              RaiseEvent ConnectionStatusChanged(Me, True)
            End If
          End If
        Else
          nSleepTime = INTERVAL_CONNECTED
        End If
        ' For example, after a failed Subscribe, WaitAny returns index 1 at once. The next pass
        ' builds a new proxy and restarts the stopwatch, which has barely run, so normally no
        ' attempt is made and the wait lasts the full 5000 ms. Retries therefore come about every
        ' 5.1 s, counting the 100 ms shutdown check.
        Dim iResult = WaitHandle.WaitAny(hWaitEvents, nSleepTime, False)
        If iResult = WaitHandle.WaitTimeout Then 'Time Wait expired
          If IsConnected Then
            ' Keep-alive call. A failure aborts the client, since Mono leaves a dead channel Opened,
            ' so a later pass subscribes again; the exception is logged below.
            Try
              oClient.GetVersion()
            Catch keepAliveEx As Exception
              oClient.Abort()
              Throw
            End Try
          End If
        End If
      Catch syscaught As Exception
        AppLogger.LogMsg(LogLevel.Exception, "Entity Thread error", syscaught)
      End Try
    Loop While Not bShutdown
    ' Final teardown after shutdown: a live proxy is unsubscribed and closed.
    Disconnect()
  End Sub
  Private Function Subscribe() As Boolean
    Try
      oClient.Subscribe()
      Return True
    Catch unsubyex As Exception
      Disconnect()
    End Try
    Return False
  End Function
  Private Sub Disconnect()
    Try
      If oClient Is Nothing Then

      ElseIf oClient.State <> CommunicationState.Faulted Then
        ' Unsubscribe is sent only on an Opened channel. A faulted one takes the Abort branch,
        ' because Close on a faulted channel throws.
        If IsConnected Then
          oClient.Unsubscribe()
        End If
        oClient.Close()
      Else
        oClient.Abort()
      End If
    Catch ex As Exception
      oClient.Abort()
    Finally
      ' Finally always clears oClient, so IsConnected reads False until ThreadMain builds the next
      ' proxy.
      oClient = Nothing
    End Try
    oRestartEvent.Set()
  End Sub
End Class
