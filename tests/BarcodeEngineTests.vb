Imports System.Drawing
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports RenleTro.Zebra.BarcodeEngine

''' <summary>
''' The CoreScanner stand-in listens once per process, on CORESCANNER_PORT as it is at the first Open.
''' Tests that open a BarcodeEngine belong in the collection "CoreScanner" (they would see each
''' other's lines and PNP events) and send through CoreScannerPort, which picks a free port when the
''' variable is unset, so test runs side by side do not share one.
''' </summary>
Public Module CoreScannerPort

    ''' <summary>
    ''' The port is settled at most once per process, through Lazy, so every test and the engine's
    ''' first Open agree on it; a CORESCANNER_PORT that is already set is kept as it stands.
    ''' </summary>
    Private ReadOnly Chosen As New Lazy(Of Integer)(
        Function()
            If Environment.GetEnvironmentVariable("CORESCANNER_PORT") Is Nothing Then
                ' Binding port 0 lets the OS pick an unused port, which is read back from
                ' LocalEndpoint and stored in the variable; the listener is stopped again so the
                ' CoreScanner side can bind that port later.
                Dim free As New TcpListener(IPAddress.Loopback, 0)
                free.Start()
                Environment.SetEnvironmentVariable("CORESCANNER_PORT", CStr(CType(free.LocalEndpoint, IPEndPoint).Port))
                free.Stop()
            End If
            ' CInt throws here when the variable holds text that is not a number.
            Return CInt(Environment.GetEnvironmentVariable("CORESCANNER_PORT"))
        End Function)

    ''' <summary>
    ''' Call before the first Open in the process.
    ''' </summary>
    Public ReadOnly Property Port As Integer
        Get
            Return Chosen.Value
        End Get
    End Property

    ''' <summary>
    ''' Each call opens a fresh connection and ends every line with LF; disposing the writer flushes
    ''' it before the client closes, so even one short line is sent.
    ''' </summary>
    Public Sub Send(ParamArray lines As String())
        Using client As New TcpClient("127.0.0.1", Port), w As New IO.StreamWriter(client.GetStream())
            For Each line As String In lines
                w.Write(line & vbLf)
            Next
        End Using
    End Sub

End Module

<Collection("CoreScanner")>
Public Class BarcodeEngineTests
    Implements IDisposable

    ''' <summary>
    ''' Every engine a test makes is kept here, so Dispose can close it even when an assertion fails
    ''' partway through the test.
    ''' </summary>
    Private ReadOnly engines As New List(Of BarcodeEngine)

    Private Function NewEngine() As BarcodeEngine
        ' Reading Port forces the port choice before this engine's first Open, as the module note
        ' requires.
        Assert.True(CoreScannerPort.Port > 0)
        engines.Add(New BarcodeEngine)
        Return engines.Last()
    End Function

    Private Function OpenEngine() As BarcodeEngine
        Dim engine As BarcodeEngine = NewEngine()
        Assert.Equal(1, engine.Open())
        Return engine
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes every engine the test made, including one the test has already closed itself.
        engines.ForEach(Sub(e) e.Close())
    End Sub

    <Fact>
    Public Sub OpenReportsTheScannerAndRaisesConnectionChange()
        Dim engine As BarcodeEngine = NewEngine()
        Dim seen As New List(Of String)
        ' The handler is attached before Open so that the connection event raised during Open is
        ' caught; the test expects exactly one entry, "<id> True".
        AddHandler engine.ScannerConnectionChange, Sub(s, connected) seen.Add(s.ScannerId & " " & connected)
        Assert.Equal(1, engine.Open())
        Dim scn As scanner = Assert.Single(engine.ConnectedScanners)
        Assert.Equal("SIM-DS2208", scn.ModelNumber)
        Assert.Equal("SIM0000001", scn.SerialNumber)
        Assert.Equal({scn.ScannerId & " True"}, seen)
    End Sub

    <Fact>
    Public Sub LineOnThePortRaisesBarcodeReadWithTextAndType()
        Dim engine As BarcodeEngine = OpenEngine()
        Dim from As scanner = Nothing, read As BarcodeScanData = Nothing
        AddHandler engine.BarcodeRead, Sub(s, b)
                                           from = s
                                           read = b
                                       End Sub
        CoreScannerPort.Send("R-123456")
        ' The read arrives on another thread, so the test polls for up to 5000 ms rather than
        ' checking once.
        Assert.True(SpinWait.SpinUntil(Function() read IsNot Nothing, 5000))
        Assert.Equal("R-123456", read.BarcodeData())
        Assert.Equal(BarcodeDataType.Code128, read.BarcodeType())
        Assert.Equal(engine.ConnectedScanners(0).ScannerId, from.ScannerId)
    End Sub

    <Fact>
    Public Sub CommandsSucceedForTheKnownScannerOnlyAndPairingImageArrives()
        Dim engine As BarcodeEngine = OpenEngine()
        Dim id As Integer = engine.ConnectedScanners(0).ScannerId
        Assert.True(engine.ScanDisable(id))
        ' id + 1 belongs to no connected scanner, so the same command must now return False.
        Assert.False(engine.ScanDisable(id + 1))
        Assert.True(engine.SetAction(id, ActionCommand.ONE_HIGH_SHORT_BEEP))
        Assert.True(engine.ChangeScannerHostMode(id, USBHostMode.USB_SNAPINoImaging, True, False))

        Dim refreshed As Image = Nothing
        AddHandler engine.ScanToConnectImageRefresh, Sub(sender, img) refreshed = img
        ' Assert.Same runs right after this call without any wait, so the refresh event must have
        ' been raised before UpdateScanToConnectImage returns.
        Assert.True(engine.UpdateScanToConnectImage(CMDGetPairingBarcode.Protocol.SSI_BT_LE, CMDGetPairingBarcode.DefaultOption.NotApplicaple, CMDGetPairingBarcode.ImageSize.Large))
        Assert.NotNull(engine.ScanToConnectImage)
        Assert.True(engine.ScanToConnectImage.Width > 0)
        Assert.Same(engine.ScanToConnectImage, refreshed)
    End Sub

    <Fact>
    Public Sub PnpRemovalTakesTheScannerOutOfConnectedScanners()
        Dim engine As BarcodeEngine = OpenEngine()
        Try
            ' "#detach" and "#attach" are control lines to the CoreScanner side that act as a
            ' scanner being removed and plugged back in.
            CoreScannerPort.Send("#detach")
            Assert.True(SpinWait.SpinUntil(Function() engine.NumberOfConnectedScanners = 0, 5000))
            Assert.Empty(engine.ConnectedScanners)
        Finally
            ' Reattaching in Finally leaves a connected scanner for later tests in the collection;
            ' the wait result is not asserted here but by the check after the block.
            CoreScannerPort.Send("#attach")
            SpinWait.SpinUntil(Function() engine.NumberOfConnectedScanners = 1, 5000)
        End Try
        Assert.Equal(1, engine.NumberOfConnectedScanners)
    End Sub

    ''' <summary>
    ''' UnitMaster makes a new engine whenever its status timer finds no scanner; a closed engine must
    ''' go quiet while the newer one reads.
    ''' </summary>
    <Fact>
    Public Sub ClosedEngineReadsNothingWhileTheNextOneReads()
        Dim first As BarcodeEngine = OpenEngine(), second As BarcodeEngine = OpenEngine()
        Dim reads As New Concurrent.ConcurrentQueue(Of String)
        AddHandler first.BarcodeRead, Sub(s, b) reads.Enqueue("first")
        AddHandler second.BarcodeRead, Sub(s, b) reads.Enqueue("second " & b.BarcodeData())
        ' The first engine is closed before the line is sent, so only the second engine's handler
        ' may fire.
        first.Close()
        Assert.Empty(first.ConnectedScanners)
        CoreScannerPort.Send("654321")
        Assert.True(SpinWait.SpinUntil(Function() reads.Count > 0, 5000))
        ' The extra 200 ms gives a late read on the closed engine time to land in the queue before
        ' the queue is compared against one entry.
        Thread.Sleep(200)
        Assert.Equal({"second 654321"}, reads)
    End Sub

End Class
