' Lays out the main form for each system state, runs the label printer's lifecycle and status
' display, and routes scanned tickets. ApplyStateUi switches on _currentState. Startup starts the
' printer and scanner, WaitingForProductionRun loads or creates a run, Processing clears all
' per-run data before reloading the run, and Summary builds the summary grid and then drops the
' run. StartPrinter attaches four PrinterControl event handlers and StopPrinter detaches them
' before shutting down; printer events raised off the UI thread are re-posted with BeginInvoke
' before any control is touched. ProcessScannedTicket checks a ticket's format, then either fills
' the tree viewer's ticket box or passes the ticket on to ProcessScannedUnit. Most methods log
' exceptions instead of letting them escape.
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports RenleTro
Imports RenleTro.Velvalin.Core
Imports RenleTro.Logger
Imports RenleTro.Windows
Imports RenleTro.Windows.Forms
Imports GalriTec.Velvalin.UnitMaster.Controls

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Properties"

#End Region


#Region "Methods"

    ''' <summary>
    ''' Sets control visibility and resets data to match whatever _currentState holds; an exception
    ''' inside a branch is logged by the Catch and the completion message below is then skipped.
    ''' </summary>
    Private Sub ApplyStateUi()
        Try
            Select Case _currentState
                Case SysState.Startup
                    AppLogger.LogMsg(LogLevel.Info, My.Resources.Main_SM_LogMsg__10, "Startup")

                    ' The printer is started before the scanner, and the core wait warning shown
                    ' here stays up until the WaitingForProductionRun branch hides it.
                    StartPrinter()
                    lblCoreWaitWarning.Visible = True
                    InitBarcodeScanner()
                    ConnectBarcodeRepeater()
                    Me.Refresh()

                Case SysState.WaitingForProductionRun
                    ' Machine centers load only once the core is authenticated, but a production
                    ' run is loaded or created either way.
                    If _coreAuthenticated Then
                        LoadMachineCenters()
                    End If

                    LoadOrCreateProductionRun()
                    lblCoreWaitWarning.Visible = False
                    lblSummary.Visible = False
                    btnStartProductionRun.Visible = True
                    TabControlMain.Visible = False
                    lblPrevScanUnit.Visible = False
                    btnCreateOutbound.Visible = False
                    btnUseRemaining.Visible = False
                    btnEndProdRun.Visible = False

                    ' When the loaded run already records inbound units, the start button text
                    ' switches to the continue wording so the operator resumes that run.
                    If Not String.IsNullOrWhiteSpace(_productionRun.InboundUnits) Then
                        btnStartProductionRun.Text = My.Resources.Main__FrmMain_SM_btnStartProductionRun_ContinueUnits
                    End If
                Case SysState.Processing
                    ' Both grids, the print queue, the unit masters, the scanned labels and every
                    ' m-prefixed text field are emptied so nothing from the previous run carries
                    ' into this one.
                    tgInbound.Items.Clear()
                    tgOutbound.Items.Clear()

                    tcInbound.Refresh()
                    tcOutbound.Refresh()
                    lblPrevScanUnit.Visible = False
                    lblPrevScanUnit.Text = ""
                    lblMachineCenter.Visible = True
                    cbMachineCenters.Visible = True
                    ' The combo selection follows the configured machine center, not the previous
                    ' run's choice.
                    cbMachineCenters.SelectedItem = App.Configuration.MachineCenter

                    InboundCount = 0
                    OutboundCount = 0
                    TabControlMain.SelectedTabPage = tbpInboundOutbound
                    btnStartProductionRun.Visible = False
                    PrintQueue.Clear()
                    _unitMasters.Clear()
                    ScannedLabels.Clear()
                    mGrade = ""
                    mSpecies = ""
                    mThickness = ""
                    mWidth = ""
                    mWorkCenter = ""
                    mVendor = ""
                    mCountedBy = ""
                    mNumOfFill = ""
                    mPieces = ""
                    mFill = ""

                    mItemCode = ""
                    mAvgLength = ""
                    mLF = ""
                    mBF = ""
                    mPly = ""
                    mCap = ""
                    mLengths = ""
                    mInput = ""
                    lblInboundUnits.Text = My.Resources.Main__FrmMain_SM_lblInboundUnits_0
                    lblOutboundUnits.Text = My.Resources.Main__FrmMain_SM_lblOutboundUnits_0
                    lblProductionRun.Visible = True
                    lblSummary.Visible = False
                    lblInboundNone.Visible = True
                    lblOutboundNone.Visible = True
                    lblUMAvailable.Visible = False
                    lblUMUsed.Visible = False

                    ' Running totals start from zero for each Processing entry, which is what the
                    ' Summary branch later reports as input, output and yield.
                    MaterialAmtLeft = 0
                    TotalInput = 0.0
                    TotalOutput = 0.0

                    ' Both unit labels read their quantity units from mMachineCenter, so it is
                    ' dereferenced here and again in the button text below.
                    lblUMAvailable.Text = My.Resources.Main_SM_lblUMUsed_Text__6 & mMachineCenter.InputQuantityUnit
                    lblUMUsed.Text = My.Resources.Main_SM_lblUMUsed_Text__9 & mMachineCenter.OutputQuantityUnit

                    ' Formatting the current time with the resource pattern and parsing it back
                    ' through CDate keeps only the date and time parts that pattern contains.
                    _lastUpdate = CDate(DateTime.Now.ToString(My.Resources.Main_SM_Processing_Log_Msg__2))

                    TabControlMain.Visible = True
                    btnCreateOutbound.Visible = True
                    btnUseRemaining.Visible = True
                    btnUseRemaining.Text = String.Format(My.Resources.Main_SM_btnUseRemaining_Text__7, mMachineCenter.InputQuantityUnit)
                    btnEndProdRun.Visible = True
                    ' The run is set to Nothing right before LoadOrCreateProductionRun, so the run
                    ' used afterwards, including by checkIfProdRunWasExitedWithUnits, is whatever
                    ' that call supplies rather than the one loaded while waiting.
                    _productionRun = Nothing
                    LoadOrCreateProductionRun()

                    checkIfProdRunWasExitedWithUnits()
                ' Summary rows are added only for the fields whose Required flag is set on
                ' mMachineCenter; machine center, input total and output total are always listed.
                Case SysState.Summary
                    lblMachineCenter.Visible = False
                    cbMachineCenters.Visible = False
                    lblProductionRun.Visible = False
                    btnEndProdRun.Visible = False
                    btnCreateOutbound.Visible = False
                    btnUseRemaining.Visible = False
                    lblPrevScanUnit.Visible = False
                    btnStartProductionRun.Visible = True
                    lblSummary.Visible = True

                    TabControlMain.SelectedTabPage = tbpSummary
                    dgvSummary.Rows.Clear()

                    If mMachineCenter.RunNumberRequired Then
                        dgvSummary.Rows.Add(My.Resources.Summary__FrmMain_SM_dgvSummary_Run_Number, _productionRun.ProdRun)
                    End If

                    If mMachineCenter.MachineIDRequired Then
                        dgvSummary.Rows.Add(My.Resources.Summary__FrmMain_SM_dgvSummary_Machine_ID, _productionRun.MachineID)
                    End If

                    dgvSummary.Rows.Add(My.Resources.Summary__FrmMain_SM_dgvSummary_Machine_Center, App.Configuration.MachineCenter)
                    If mMachineCenter.StartTimeRequired Then
                        ' OpenDate is nullable, so reading Value on an empty one throws; the outer
                        ' Catch then logs it and the rows after this one are not added.
                        dgvSummary.Rows.Add(My.Resources.Summary__FrmMain_SM_dgvSummary_RunOpen_TimeDate, _productionRun.OpenDate.Value.ToString(My.Resources.Main_SM_Processing_Log_Msg__2))
                    End If
                    If mMachineCenter.EndTimeRequired Then
                        ' The close time shown is the moment the summary is built, not a value
                        ' stored on the run.
                        dgvSummary.Rows.Add(My.Resources.Summary__FrmMain_SM_dgvSummary_RunClose_TimeDate, Date.Now.ToString(My.Resources.Main_SM_Processing_Log_Msg__2))
                    End If
                    If mMachineCenter.ThicknessRequired Then
                        dgvSummary.Rows.Add(My.Resources.Summary__FrmMain_SM_dgvSummary_Thickness, mThickness)
                    End If
                    If mMachineCenter.SpeciesRequired Then
                        dgvSummary.Rows.Add(My.Resources.Summary__FrmMain_SM_dgvSummary_Species, mSpecies)
                    End If
                    If mMachineCenter.GradeRequired Then
                        dgvSummary.Rows.Add(My.Resources.Summary__FrmMain_SM_dgvSummary_Grade, mGrade)
                    End If
                    dgvSummary.Rows.Add(My.Resources.Summary__FrmMain_SM_dgvSummary_Material_Input & mMachineCenter.InputQuantityUnit & My.Resources.Summary__FrmMain_SM_dgvSummary_BF_Text, TotalInput)
                    dgvSummary.Rows.Add(My.Resources.Summary__FrmMain_SM_dgvSummary_Material_Output & mMachineCenter.OutputQuantityUnit & My.Resources.Summary__FrmMain_SM_dgvSummary_BF_Text, TotalOutput)

                    If mMachineCenter.OutputProductRequired Then
                        dgvSummary.Rows.Add(My.Resources.Summary__FrmMain_SM_dgvSummary_Output_Product, "")
                    End If

                    If mMachineCenter.YieldRequired Then
                        ' Both totals are rounded to whole numbers by CInt, which rounds halves to
                        ' even, e.g. 812.5 becomes 812 and 813.5 becomes 814, before the
                        ' percentage is formed.
                        dgvSummary.Rows.Add(My.Resources.Summary__FrmMain_SM_dgvSummary_Yield, GetPercentageString(CInt(TotalOutput), CInt(TotalInput)))
                    End If
                    ' The run is dropped once the grid is filled; WaitingForProductionRun and
                    ' Processing both call LoadOrCreateProductionRun again.
                    _productionRun = Nothing

                Case SysState.Menu
                    'Unused
                Case SysState.Fault
                    'Unused
            End Select

            AppLogger.LogMsg(LogLevel.Info, My.Resources.Main_SM_LogMsg__9)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.Main_SM_LogMsg__11, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Logs the current state's name, then a second info message once the Select finishes.
    ''' </summary>
    Private Sub LogState()
        Try
            AppLogger.LogMsg(LogLevel.Info, My.Resources.Main_DoStateExitTasks_LogMsg__2, _currentState.ToString())
            Select Case _currentState
                Case SysState.Startup
                    'Unused

                Case SysState.Fault
                    'Unused
                Case SysState.WaitingForProductionRun
                    'Unused
                Case SysState.Processing
                    'Unused
                Case SysState.Summary
                    'Unused
                Case SysState.Menu
                    'Unused
            End Select

            AppLogger.LogMsg(LogLevel.Info, My.Resources.Main_DoStateExitTasks_LogMsg__3)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.Main_DoStateExitTasks_LogMsg__4, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The printer address comes from configuration; all four handlers are attached before Start so
    ''' status events raised during startup reach the form. A failure is logged as a warning and not
    ''' rethrown.
    ''' </summary>
    Private Sub StartPrinter()
        Try
            Dim printerConfig As New ZebraConfig(App.Configuration.Printer_IP_Address, False)
            _printerControl = New PrinterControl(printerConfig)
            AddHandler _printerControl.ConnectionStatusChanged, AddressOf Me.OnPrinterConnectionStatusChanged
            AddHandler _printerControl.LabelPrinted, AddressOf Me.OnLabelPrinted
            AddHandler _printerControl.PrintQueueEmpty, AddressOf Me.OnPrintQueueEmpty
            AddHandler _printerControl.StatusChange, AddressOf Me.OnPrinterStatusChanged
            _printerControl.Start()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Warning, My.Resources.Main_InitializePrinter_LogMsg__1, Text, ex.Message & vbCrLf & ex.ToString)
        End Try
    End Sub

    Private Sub StopPrinter()
        Try
            ' Handlers are detached first so no status or print event reaches the form while the
            ' control is shutting down.
            RemoveHandler _printerControl.ConnectionStatusChanged, AddressOf Me.OnPrinterConnectionStatusChanged
            RemoveHandler _printerControl.LabelPrinted, AddressOf Me.OnLabelPrinted
            RemoveHandler _printerControl.PrintQueueEmpty, AddressOf Me.OnPrintQueueEmpty
            RemoveHandler _printerControl.StatusChange, AddressOf Me.OnPrinterStatusChanged

            _printerControl?.ShutdownWithWait(2000)
            ' Polls every 500 ms beyond each 2500 ms wait, three times at most, until the control
            ' reports shutdown.
            Dim waits As Integer = 0
            ' Worst case, after the 2000 ms ShutdownWithWait, three 2500 ms waits each followed by
            ' a 500 ms sleep add 9000 ms, about 11000 ms in all; once waits reaches 3, the
            ' short-circuit skips a fourth WaitForShutdown call.
            While _printerControl IsNot Nothing AndAlso waits < 3 AndAlso Not _printerControl.WaitForShutdown(2500)
                waits += 1
                Thread.Sleep(500)
            End While

            ' A control still running after all waits is stopped with a plain Shutdown, and the
            ' reference is then cleared in every case so a later StartPrinter builds a new one.
            If _printerControl IsNot Nothing AndAlso _printerControl.IsRunning Then
                _printerControl.Shutdown()
            End If

            _printerControl = Nothing
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Warning, My.Resources.Main_FinalizePrinter_LogMsg__1, Text, ex.Message & vbCrLf & ex.ToString)
        End Try
    End Sub

    Private Sub OnPrinterConnectionStatusChanged(ByVal Printer As PrinterControl, ByVal IsConnected As Boolean)
        ' Printer events may arrive on a non-UI thread; BeginInvoke queues this same handler with
        ' the same arguments on the form's thread, where the second call takes the Else branch.
        If InvokeRequired Then
            BeginInvoke(New PrinterControl.ConnectionStatusChangedDelegate(AddressOf Me.OnPrinterConnectionStatusChanged), Printer, IsConnected)
        Else
            RefreshPrinterStatus()
        End If
    End Sub

    Private Sub OnPrinterStatusChanged(ByVal Printer As PrinterControl, ByVal State As PrinterControl.CtrlState)
        Try
            If InvokeRequired Then
                BeginInvoke(New PrinterControl.StatusChangeDelegate(AddressOf Me.OnPrinterStatusChanged), Printer, State)
            Else
                ' Serial number and MAC are read only when the control reports Idle; other states
                ' change nothing here.
                If State = PrinterControl.CtrlState.Idle Then
                    _printerSerialNumber = _printerControl.PrinterSerialNbr
                    _printerMac = _printerControl.PrinterMAC

                    ' The tool tip text is the serial number, a resource separator, then the MAC.
                    UpdatePrinterInfo(_printerSerialNumber & My.Resources.Main_UpdatePrinterInfo__2 & _printerMac)
                End If
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.Main_PrinterControl_StatusChange_LogMsg__1, ex.Message & vbCrLf & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The printer's serial number and MAC, shown as the printer label's tool tip.
    ''' </summary>
    Private Sub UpdatePrinterInfo(ByVal Info As String)
        ToolTip1.SetToolTip(lblPrinterStatus, Info)
    End Sub

    ''' <summary>
    ''' Maps a control state to label text and colours, starting from the Initializing look;
    ''' Stopped, Faulted and any unlisted state show white on red, Idle shows light green and
    ''' PrintingLabel green.
    ''' </summary>
    Private Sub ShowPrinterState(ByVal PrinterState As PrinterControl.CtrlState)
        Try
            Dim stateText As String = My.Resources.AppControls_UpdatePrinterInfo_ST_Text_Initializing
            Dim textColor As Color = Color.Black
            Dim fillColor As Color = Color.Yellow
            Select Case PrinterState
                Case PrinterControl.CtrlState.Initializing
                    stateText = My.Resources.AppControls_UpdatePrinterInfo_ST_Text_Initializing
                    textColor = Color.Black
                    fillColor = Color.Yellow
                Case PrinterControl.CtrlState.Stopped
                    stateText = My.Resources.AppControls__UpdatePrinterInfo_Text__2
                    textColor = Color.White
                    fillColor = Color.Red
                Case PrinterControl.CtrlState.Faulted
                    stateText = My.Resources.AppControls__UpdatePrinterInfo_Text__3
                    textColor = Color.White
                    fillColor = Color.Red
                Case PrinterControl.CtrlState.Idle
                    stateText = My.Resources.AppControls_UpdatePrinterInfo_ST_Text_Idle
                    textColor = Color.Black
                    fillColor = Color.LightGreen
                Case PrinterControl.CtrlState.PrintingLabel
                    stateText = My.Resources.AppControls__UpdatePrinterInfo_Text__4
                    textColor = Color.Black
                    fillColor = Color.Green
                Case Else
                    stateText = My.Resources.AppControls__UpdatePrinterInfo_Text__5
                    textColor = Color.White
                    fillColor = Color.Red
            End Select
            ' The label text is a resource prefix followed by the chosen state text.
            lblPrinterStatus.Text = My.Resources.AppControls__UpdatePrinterInfo_Text__6 & stateText
            lblPrinterStatus.ForeColor = textColor
            lblPrinterStatus.BackColor = fillColor
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Warning, My.Resources.AppControls__UpdatePrinterInfo_Text__7, Text, ex.Message & vbCrLf & ex.ToString)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' A missing control counts as disconnected. Each call writes an activity log entry and
    ''' overwrites the label text and colours, whatever ShowPrinterState last put there.
    ''' </summary>
    Private Sub RefreshPrinterStatus()
        Try
            Dim conn As Boolean = False
            If _printerControl IsNot Nothing Then conn = _printerControl.IsConnected
            If conn Then
                ActivityLogger.Log(My.Resources.Main_UpdatePrinterStatus_LogMsg__2)
            Else
                ActivityLogger.Log(My.Resources.Main_UpdatePrinterStatus_LogMsg__6)
            End If

            lblPrinterStatus.Text = String.Format(
                My.Resources.Main_UpdatePrinterStatus_LogMsg_Text__11,
                If(conn, My.Resources.Connection_OK, My.Resources.Not_Connected)
            )
            ' Connected shows black on lime green; disconnected shows white on red.
            lblPrinterStatus.ForeColor = If(conn, System.Drawing.Color.Black, System.Drawing.Color.White)
            lblPrinterStatus.BackColor = If(conn, System.Drawing.Color.LimeGreen, System.Drawing.Color.Red)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Warning, My.Resources.Main_UpdatePrinterStatus_LogMsg__20, Text, ex.Message & vbCrLf & ex.ToString)
        End Try
    End Sub

    Private Sub OnPrintQueueEmpty(ByVal Printer As PrinterControl)

    End Sub

    Private Sub OnLabelPrinted(ByVal Printer As PrinterControl, ByVal Success As Boolean, ByVal Msg As String)

    End Sub

    ''' <summary>
    ''' Rejects tickets that fail IsFiveOrSixDigitNumber with a message box and does nothing more
    ''' for them.
    ''' </summary>
    Private Sub ProcessScannedTicket(ByVal Ticket As String)
        Try
            If Not IsFiveOrSixDigitNumber(Ticket) Then
                ' The four vbCrLf arguments fill the line-break placeholders in the resource
                ' message.
                BigMessageBox.Show(String.Format(My.Resources.Main_ProcessTicket_BigMessageBox_Text__2, vbCrLf, vbCrLf, vbCrLf, vbCrLf), My.Resources.Exclamation, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, 0)
                Return
            End If

            ' On the tree viewer tab the ticket only fills the ticket number box; no unit
            ' processing happens.
            If TabControlMain.SelectedTabPage Is tbpTreeViewer Then
                txTicketNum.Text = Ticket
            Else

                Dim IsSameTicket As Boolean = False
                ' A unit counts as the same ticket only when both its inbound and its outbound
                ' unit match the scan; every matching unit shows its own message box.
                For Each unit In _unitMasters
                    ' Each side is compared both as scanned and with leading zeros stripped, so a
                    ' scan of 012345 matches a stored 12345 or 012345.
                    If (unit.InboundUnit = Ticket.TrimStart("0"c) Or unit.InboundUnit = Ticket) And (unit.OutboundUnit = Ticket.TrimStart("0"c) Or unit.OutboundUnit = Ticket) Then
                        IsSameTicket = True
                        BigMessageBox.Show(My.Resources.Main_ProcessTicket_BigMessageBox_Text__3, My.Resources.Exclamation, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, 0)
                    End If
                Next
                ' Outside Processing, or when a match was found, the ticket is dropped with no
                ' further action.
                If SysState.Processing = _currentState AndAlso Not IsSameTicket Then
                    ProcessScannedUnit(Ticket)
                End If
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.Main_ProcessTicket_LogMsg__3, ex)
        End Try
    End Sub
#End Region
End Class
