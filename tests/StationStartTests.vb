Imports System.Threading
Imports GalriTec.Velvalin.UnitMaster

''' <summary>
''' J1 start, J13 exit and J14 repeater, through FrmMain as the program runs it.
''' </summary>
<Collection("CoreScanner")>
Public Class StationStartTests
    Implements IClassFixture(Of StationFixture)

    Private ReadOnly Stand As StationFixture

    Public Sub New(fixture As StationFixture)
        Stand = fixture
        ' The port must have been opened by the CoreScanner collection before any station starts.
        Assert.True(CoreScannerPort.Port > 0)
    End Sub

    <Fact>
    Public Sub StartAuthenticatesCreatesTheRunAndExitSavesIt()
        ' A station with the default configuration runs under Rough Mill, where the run is looked
        ' up below.
        Using station As New Station()
            Assert.True(station.WaitState(FrmMain.SysState.WaitingForProductionRun), "station never reached WaitingForProductionRun")
            Assert.Equal(Color.LimeGreen, station.Get(Function() station.Form.lblCoreStatus.BackColor))
            Assert.True(station.Get(Function() station.Form.btnStartProductionRun.Visible))
            Dim run = Stand.LatestRun("Rough Mill")
            Assert.NotNull(run)
            Assert.Equal("Active", run.Status)
            ' The printer has to receive its setup command, and the printer status turns green,
            ' before the run is started.
            Assert.True(SpinWait.SpinUntil(Function() Stand.Labels().Contains("^XA^PON^PR"), 20000), "printer setup command not received")
            Assert.True(SpinWait.SpinUntil(Function() station.Get(Function() station.Form.lblPrinterStatus.BackColor) = Color.LimeGreen, 20000))

            ' A known unit scanned into the run is in the run's unit list once the station exits.
            station.Act(Sub() station.Form.btnStartProductionRun.PerformClick())
            Assert.True(station.WaitState(FrmMain.SysState.Processing))
            station.Act(Sub()
                            station.Form.teBarcode.Text = "100001"
                            station.Form.btnBarcode.PerformClick()
                        End Sub)
            ' Posted so the form closes through its own closing path while the test waits on Core.
            station.Post(Sub() station.Form.Close())
            ' Exit saves the run as Running with the scanned unit framed by commas, keeping the
            ' same run number.
            Assert.True(SpinWait.SpinUntil(Function() Stand.LatestRun("Rough Mill").Status = "Running", 30000))
            Dim saved = Stand.LatestRun("Rough Mill")
            Assert.Equal(",100001,", saved.InboundUnits)
            Assert.Equal(run.ProdRun, saved.ProdRun)
        End Using
        ' After the station is disposed, the saved configuration records a time later than the
        ' start of today.
        Assert.True(AppConfiguration.Load().Previous_Time_Interval > Date.Today, "window state not saved")
    End Sub

    ''' <summary>
    ''' J14 needs a serial device Mono can open (a pty refuses its modem-line calls): the machine's
    ''' first serial port.
    ''' </summary>
    <Fact>
    Public Sub EnabledRepeaterOpensItsSerialPortUntilExit()
        Assert.True(IO.File.Exists("/dev/ttyS0"), "J14 needs the serial device /dev/ttyS0")
        Dim repeater As RenleTro.Communications.SerialConnection
        Using station As New Station(Sub(c)
                                         c.BarcodeRepeaterEnabled = True
                                         c.BarcodeRepeaterComPort = "/dev/ttyS0"
                                     End Sub)
            ' The private connection field is read on the form's thread, and the reference is kept
            ' so it can be checked after disposal.
            repeater = station.Get(Function() CType(GetType(FrmMain).GetField("_repeaterConnection", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(station.Form), RenleTro.Communications.SerialConnection))
            Assert.True(repeater.IsConnected)
        End Using
        ' Disposing the station closes the repeater's serial connection.
        Assert.False(repeater.IsConnected)
    End Sub

End Class
