' Handles barcode scans for one machine center. An inbound unit barcode is looked up through
' _coreClient, its stored amount is matched to the ticket log's LF or BF value, and it is shown as
' an inbound tile and added to TotalInput and MaterialAmtLeft before ConsumeMaterial runs. An
' unknown unit is created from an amount the operator types. An outbound barcode is resolved to a
' ticket and shown as an outbound tile in the machine center's output unit. The scanner engine
' raises events that are marshalled onto the UI thread, and mMachineCenter must be set by
' LoadMachineCenter before any scan is processed, since both scan paths read its units.
Imports System.IO.Ports
Imports RenleTro.Communications
Imports RenleTro.Velvalin.Core
Imports RenleTro.Logger
Imports RenleTro.Windows.Forms
Imports RenleTro.Zebra.BarcodeEngine
Imports GalriTec.Velvalin.UnitMaster.App


Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The barcode must parse as a Long. A non-numeric or overflowing barcode throws at the first
    ''' CLng and is only logged by the catch below, so nothing is added.
    ''' </summary>
    Private Sub ProcessScannedUnit(barcode As String)
        Try
            Dim ur As New CoreUnitMasterResponse
            ' With no client the scan is dropped silently, without a message or a log entry.
            If _coreClient IsNot Nothing Then
                ' The same number is passed as both the inbound and the outbound unit, so a unit
                ' is matched by either field. Only the first entry of the returned list is used.
                _coreClient.UnitMaster_GetByInboundAndOutboundUnit(CLng(barcode), CLng(barcode), ur)
                If Not ur.IsError Then
                    If ur.UnitMasterList IsNot Nothing AndAlso
                        ur.UnitMasterList.Count > 0 Then
                        Dim cUnit As RenleTro.Velvalin.Core.UnitMaster = ur.UnitMasterList(0)
                        If cUnit IsNot Nothing Then


                            Dim tickResponse As New CoreTicketLogResponse
                            ' The ticket lookup uses the barcode as scanned, with no padding. A
                            ' missing ticket shows up only as a Nothing TicketResponse.
                            _coreClient.TicketLog_GetByLabelNum(barcode, tickResponse)
                            Dim useTickLF As Boolean = False
                            Dim useTickBF As Boolean = False

                            ' Only a positive unused amount can set either flag. Zero or a
                            ' negative amount leaves both flags False, so the stored amount is
                            ' kept.
                            If cUnit.UnusedMaterialAmt > 0 Then
                                ' Units differ. A board-feet unit takes the ticket's LF value.
                                ' When both the machine center's unit and the unit's own contain
                                ' LF, LF is used. Any other mix takes BF.
                                If mMachineCenter.InputQuantityUnit <> cUnit.MaterialUM Then
                                    'measurements are different
                                    If tickResponse.TicketResponse IsNot Nothing Then
                                        If cUnit.MaterialUM = UM_BoardFeet Then
                                            useTickLF = True
                                        ElseIf mMachineCenter.InputQuantityUnit.Contains(UM_LinearFeet) And cUnit.MaterialUM.Contains(UM_LinearFeet) Then
                                            useTickLF = True
                                        Else
                                            useTickBF = True
                                        End If
                                    End If
                                Else
                                    ' Units match. A board-feet unit stays in BF and anything
                                    ' else in LF. No ticket means neither flag is set, and the
                                    ' stored amount is used as it stands.
                                    If tickResponse.TicketResponse IsNot Nothing Then
                                        If cUnit.MaterialUM = UM_BoardFeet Then
                                            useTickBF = True

                                        Else
                                            useTickLF = True
                                        End If
                                    End If
                                End If
                            End If
                            ' The stored amount is replaced only when it equals one of the
                            ' ticket's two values. For example, with ticket LF 120 and BF 80, a
                            ' stored 80 becomes 120. A stored 95 matches neither value and stays
                            ' 95.
                            If useTickLF Then

                                If cUnit.UnusedMaterialAmt <> tickResponse.TicketResponse.LF Then
                                    If cUnit.UnusedMaterialAmt = tickResponse.TicketResponse.BF Then
                                        'this unit was previously scanned, but not associated with a prodRun
                                        cUnit.UnusedMaterialAmt = CInt(tickResponse.TicketResponse.LF)
                                    End If
                                Else
                                    cUnit.UnusedMaterialAmt = CInt(tickResponse.TicketResponse.LF)
                                End If
                            ElseIf useTickBF Then
                                ' This mirrors the LF case. With ticket LF 120 and BF 80, a stored
                                ' 120 becomes 80, and any other value that is not 80 is left
                                ' alone.
                                If cUnit.UnusedMaterialAmt <> tickResponse.TicketResponse.BF Then
                                    If cUnit.UnusedMaterialAmt = tickResponse.TicketResponse.LF Then
                                        'this unit was previously scanned, but not associated with a prodRun
                                        cUnit.UnusedMaterialAmt = CInt(tickResponse.TicketResponse.BF)
                                    End If
                                Else
                                    cUnit.UnusedMaterialAmt = CInt(tickResponse.TicketResponse.BF)
                                End If

                            End If
                            'ensure that total input is correct by using correct unit
                            If tickResponse.TicketResponse IsNot Nothing Then
                                ' TotalInput takes the ticket value in the input unit, not the
                                ' reconciled unit amount. With a BF input unit, ticket BF 80 and a
                                ' stored 95, TotalInput grows by 80 while MaterialAmtLeft grows by
                                ' 95.
                                If mMachineCenter.InputQuantityUnit = UM_BoardFeet Then
                                    TotalInput += tickResponse.TicketResponse.BF
                                Else
                                    TotalInput += tickResponse.TicketResponse.LF
                                End If
                            Else
                                ' Without a ticket, both totals grow by the same stored amount.
                                TotalInput += cUnit.UnusedMaterialAmt
                            End If


                            ' The tile is labelled with the machine center's input unit, even when
                            ' the unit's own MaterialUM differs.
                            AddInboundTile(barcode, cUnit.UnusedMaterialAmt.ToString & " " & mMachineCenter.InputQuantityUnit)
                            _unitMasters.Add(cUnit)
                            'label in second column should show previously scanned unit
                            lblPrevScanUnit.Text = "Previously Scanned Unit: " & barcode
                            MaterialAmtLeft += cUnit.UnusedMaterialAmt
                            ' ConsumeMaterial is called only after _unitMasters and both totals
                            ' include the new unit, so it sees the updated amounts.
                            ConsumeMaterial(False, 0, Nothing)
                            'here we want to check the ticketLog to show dimensional qualities of input
                            If Not ur.IsError Then
                                ' Each scan that has a ticket overwrites these fields, so they
                                ' describe the most recent such unit. A scan without a ticket
                                ' leaves the earlier values in place.
                                If tickResponse.TicketResponse IsNot Nothing Then
                                    mVendor = tickResponse.TicketResponse.Vendor
                                    mWidth = tickResponse.TicketResponse.Width
                                    mSpecies = tickResponse.TicketResponse.Species
                                    mGrade = tickResponse.TicketResponse.Grade
                                    mThickness = tickResponse.TicketResponse.Thickness
                                End If

                            End If
                        End If

                    Else
                        ' This branch runs when the lookup succeeds but finds no units. A
                        ' non-empty list whose first entry is Nothing adds nothing and shows no
                        ' dialog.
                        Using fi As New FrmInput(barcode)
                            If fi.ShowDialog() = DialogResult.OK Then
                                Dim userInputAmt As String = fi.UserInput
                                If userInputAmt IsNot Nothing Then
                                    Dim cRes As New CoreResponse
                                    ' CInt on a non-numeric entry throws and is only logged by the
                                    ' outer catch. The new unit takes the current production run,
                                    ' the barcode for both unit numbers, and the machine center's
                                    ' input unit, so _productionRun must be set.
                                    Dim newUnit As New RenleTro.Velvalin.Core.UnitMaster(_productionRun.ProdRun, CLng(barcode), CLng(barcode), Nothing, "", CInt(userInputAmt), mMachineCenter.InputQuantityUnit, "", 0, mMachineCenter.MachineCenter, "", "")
                                    ' The unit is added to local state only after the insert
                                    ' succeeds. Both totals then grow by the typed amount, with no
                                    ' ticket involved.
                                    If _coreClient.UnitMaster_Insert(newUnit, cRes) Then
                                        _unitMasters.Add(newUnit)
                                        AddInboundTile(barcode, newUnit.UnusedMaterialAmt.ToString & " " & mMachineCenter.InputQuantityUnit)

                                        'label in second column should show previously scanned unit
                                        lblPrevScanUnit.Text = "Previously Scanned Unit: " & barcode
                                        MaterialAmtLeft += newUnit.UnusedMaterialAmt
                                        TotalInput += newUnit.UnusedMaterialAmt
                                        ConsumeMaterial(False, 0, Nothing)
                                    Else
                                        ' When the insert fails, no tile is added and neither
                                        ' total changes.
                                        BigMessageBox.Show("Error Saving Data: Trying to Save New Unit", 0, buttons:=MessageBoxButtons.OK + MessageBoxIcon.Error)
                                        AppLogger.LogMsg(LogLevel.Warning, "Error Saving Data on Trying to Save New Unit: {0}", cRes.ErrMsg)
                                    End If
                                End If
                            End If
                        End Using
                    End If
                Else
                    ' A lookup error is shown to the operator and logged, and nothing is added.
                    BigMessageBox.Show("Error Scanning Barcode: " & ur.ErrMsg, 0, buttons:=MessageBoxButtons.OK + MessageBoxIcon.Error)
                    AppLogger.LogMsg(LogLevel.Warning, "Error Scanning Barcode: {0}", ur.ErrMsg)
                End If
            End If
        Catch ex As Exception
            ' Exceptions here reach only the log, with no message to the operator.
            AppLogger.LogMsg(LogLevel.Error, "Error Getting Unit After Inbound Barcode: {0}", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Resolves an outbound label to a ticket by trying the label padded to six digits, then to
    ''' five. For example, "123" is looked up as "000123" and then as "00123". A label that is
    ''' already longer is passed through unchanged.
    ''' </summary>
    Private Sub LoadOutboundTicket(barcode As String)
        Try

            Dim tickResponse As New CoreTicketLogResponse
            _coreClient.TicketLog_GetByLabelNum(barcode.PadLeft(6, "0"c), tickResponse)
            If Not tickResponse.IsError AndAlso tickResponse.TicketResponse IsNot Nothing Then
                If mMachineCenter.OutputQuantityUnit = UM_LinearFeet Then
                    AddOutboundTile(tickResponse.TicketResponse.LF & " " & "LF", tickResponse.TicketResponse, True)
                ElseIf mMachineCenter.OutputQuantityUnit = UM_Pieces Then
                    ' The Pieces case shows the ticket's LF value with a Pieces label.
                    AddOutboundTile(tickResponse.TicketResponse.LF & " Pieces", tickResponse.TicketResponse, True)
                ElseIf mMachineCenter.OutputQuantityUnit = UM_BoardFeet Then
                    AddOutboundTile(tickResponse.TicketResponse.BF & " " & "BF", tickResponse.TicketResponse, True)
                Else
                    ' An output unit that is not LF, Pieces or BF still gets a tile, but with no
                    ' quantity.
                    AddOutboundTile("Scanned", tickResponse.TicketResponse, True)
                End If
                ' ScannedLabels records the barcode as scanned, not in its padded form.
                ScannedLabels.Add(barcode)
            Else
                ' The second lookup fills the same response object that the failed first attempt
                ' used.
                _coreClient.TicketLog_GetByLabelNum(barcode.PadLeft(5, "0"c), tickResponse)
                If Not tickResponse.IsError AndAlso tickResponse.TicketResponse IsNot Nothing Then
                    If mMachineCenter.OutputQuantityUnit = UM_LinearFeet Then
                        AddOutboundTile(tickResponse.TicketResponse.LF & " " & "LF", tickResponse.TicketResponse, True)
                    ElseIf mMachineCenter.OutputQuantityUnit = UM_Pieces Then
                        AddOutboundTile(tickResponse.TicketResponse.LF & " Pieces", tickResponse.TicketResponse, True)
                    ElseIf mMachineCenter.OutputQuantityUnit = UM_BoardFeet Then
                        AddOutboundTile(tickResponse.TicketResponse.BF & " " & "BF", tickResponse.TicketResponse, True)
                    Else
                        AddOutboundTile("Scanned", tickResponse.TicketResponse, True)
                    End If
                    ScannedLabels.Add(barcode)
                Else
                    ' The error is shown only when both the six-digit and the five-digit lookups
                    ' fail, and it reports the second attempt's ErrMsg.
                    BigMessageBox.Show("Error Getting Ticket Info For Scanned Barcode: " & tickResponse.ErrMsg & " Tile was not created.", "Error: Ticket Not Found.", buttons:=MessageBoxButtons.OK + MessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error Getting Unit After Outbound Barcode: {0}", ex)
        End Try
    End Sub
    Private Sub InitBarcodeScanner()
        Try
            ' The engine being replaced is closed, so that only one engine delivers each scan.
            If _barcodeEngine IsNot Nothing Then ShutdownBarcodeEngine()
            ' A new engine is created on every call, so the handlers below are attached only to
            ' this instance.
            _barcodeEngine = New BarcodeEngine

            _barcodeEngine.Open()
            AddHandler _barcodeEngine.ScannerConnectionChange, AddressOf OnScannerConnectionChange
            AddHandler _barcodeEngine.BarcodeRead, AddressOf OnBarcodeRead
            If _barcodeEngine.NumberOfConnectedScanners > 0 Then
                ' Every connected scanner is switched to the host mode and enabled. _activeScanner
                ' ends as the last scanner in the list.
                For Each sc In _barcodeEngine.ConnectedScanners
                    _activeScanner = sc
                    _barcodeEngine.ChangeScannerHostMode(_activeScanner.ScannerId, USBHostMode.USB_SNAPINoImaging, True, True)
                    _barcodeEngine.ScanEnable(_activeScanner.ScannerId)
                Next
                ' The status label is refreshed here only when a scanner is present. Otherwise it
                ' keeps its previous text.
                UpdateBarcodeStatus()
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error Connecting to Barcode Scanner: {0}", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Engine events may arrive off the UI thread. BeginInvoke re-enters this method on the UI
    ''' thread asynchronously, and only that second pass processes the data.
    ''' </summary>
    Private Sub OnBarcodeRead(device As scanner, scanData As BarcodeScanData)
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New BarcodeEngine.BarcodeReadDelegate(AddressOf OnBarcodeRead), device, scanData)
            Else
                ' The decoded text goes to ProcessScannedTicket, and any exception it throws is
                ' logged by the catch below.
                ProcessScannedTicket(scanData.BarcodeData())
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error Occured While Attempting To Add Tile After Scanning Was Completed: {0}", ex)
        End Try
    End Sub
    Private Sub UpdateBarcodeStatus(Optional isConnected As Boolean = False)
        Try
            ' The calling thread pauses for half a second before the status is read. When the call
            ' comes from a connection event, that thread is the UI thread.
            System.Threading.Thread.Sleep(500)
            Dim scannerConnected As Boolean = False
            ' A True argument decides the result directly. False falls back to the engine's
            ' scanner count, so a disconnect event can still show OPERATIONAL if another scanner
            ' remains.
            If isConnected Then
                scannerConnected = isConnected
            ElseIf _barcodeEngine IsNot Nothing Then
                scannerConnected = _barcodeEngine.NumberOfConnectedScanners > 0

            End If
            If scannerConnected Then
                ' Activity is logged only when the state changes, judged by the label's current
                ' suffix. "Waiting for Connection!" ends with neither word, so either state is
                ' logged after it.
                If Not lblBarcodeStatus.Text.EndsWith("OPERATIONAL") Then
                    ActivityLogger.Log("Barcode Scanner Connection Detected.")
                End If
            Else
                If Not lblBarcodeStatus.Text.EndsWith("DISCONNECTED") Then
                    ActivityLogger.Log("Barcode Scanner Connection Lost.")
                End If
            End If
            lblBarcodeStatus.Text = String.Format("BARCODE SCANNER" & vbCrLf & "{0}", If(scannerConnected, "OPERATIONAL", "DISCONNECTED"))
            lblBarcodeStatus.ForeColor = If(scannerConnected, Color.Black, Color.White)
            lblBarcodeStatus.BackColor = If(scannerConnected, Color.LimeGreen, Color.Red)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error Updating Bar Code Status: {0}", ex)
        End Try

    End Sub
    ''' <summary>
    ''' With no scanner connected the label asks for one, which makes CheckDeviceStatus start the
    ''' engine again.
    ''' </summary>
    Private Sub CheckBarcodeEngineStatus(isConnected As Boolean)
        ' While the engine has at least one scanner connected, the label is left untouched.
        If _barcodeEngine Is Nothing OrElse _barcodeEngine.NumberOfConnectedScanners = 0 Then
            lblBarcodeStatus.Text = "Waiting for Connection!"
            lblBarcodeStatus.ForeColor = Color.White
            lblBarcodeStatus.BackColor = Color.Red
        End If
    End Sub
    Private Sub OnScannerConnectionChange(device As scanner, connected As Boolean)
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New BarcodeEngine.ScannerConnectionChangeDelegate(AddressOf OnScannerConnectionChange), device, connected)
            Else
                If connected Then
                    ' _activeScanner follows the device in the latest event. A disconnect clears
                    ' it even if other scanners are still connected.
                    _activeScanner = device
                Else
                    _activeScanner = Nothing
                End If
                UpdateBarcodeStatus(connected)
                AppLogger.LogMsg(LogLevel.Debug, "ScannerId: {0}  ModelNumber: {1}  SerialNumber: {2}  Connected: {3}", device.ScannerId, device.ModelNumber, device.SerialNumber, IIf(connected, "Y", "N"))
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error occured while Updating Barcode Scanner Connection Status: {0}", ex)
        End Try

    End Sub
    Private Sub ConnectBarcodeRepeater()
        Try
            If App.Configuration.BarcodeRepeaterEnabled Then
                Try

                    ' The repeater port runs at 9600 baud, 8 data bits, no parity and one stop
                    ' bit, on the port named in the configuration.
                    _repeaterConnection = New SerialConnection(App.Configuration.BarcodeRepeaterComPort, 9600, Parity.None, 8, StopBits.One)

                    ' The field is assigned before Connect, so after a failed Connect it still
                    ' holds the connection object. DisconnectBarcodeRepeater will then disconnect
                    ' and dispose that object.
                    _repeaterConnection.Connect()
                Catch ex As Exception
                    ' A failure to open the port is logged as a warning and does not stop startup.
                    ' The outer catch covers errors from reading the configuration.
                    AppLogger.LogMsg(LogLevel.Warning, "Failed to Establish Repeater Serial connection: {0}", ex)
                End Try
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error Occured while Starting Repeater Serial Connection: {0}", ex)
        End Try

    End Sub
    Private Sub DisconnectBarcodeRepeater()
        Try
            If _repeaterConnection IsNot Nothing Then
                ' The order is disconnect, then dispose, then clear the field, so a second call
                ' does nothing. If Disconnect throws, the dispose is skipped and the field keeps
                ' its value.
                _repeaterConnection.Disconnect()
                _repeaterConnection.Dispose()
                _repeaterConnection = Nothing
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error Occured while Disconnecting Repeater Serial Connection: {0}", ex)
        End Try


    End Sub
    Private Sub ShutdownBarcodeEngine()
        Try
            ' The same handlers that InitBarcodeScanner attached are removed before Close, so the
            ' closed engine no longer calls into the form. _barcodeEngine must be set, and the
            ' field is not cleared here.
            RemoveHandler _barcodeEngine.ScannerConnectionChange, AddressOf OnScannerConnectionChange
            RemoveHandler _barcodeEngine.BarcodeRead, AddressOf OnBarcodeRead
            _barcodeEngine.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error Occured while Starting Closing Barcode Engine: {0}", ex)
        End Try

    End Sub
    Private Sub LoadMachineCenter()
        Try
            'Try getting current machine center
            If _machineCenters Is Nothing Then
                ' The list is loaded only on first use. If it is still Nothing afterwards, the
                ' method returns silently and leaves the state unchanged.
                LoadMachineCenters()
            End If
            If _machineCenters Is Nothing Then Return
            Dim machineCenterCheck As Boolean = False
            ' The loop does not stop at the first match, so if several centers match, the last one
            ' wins.
            For Each mac In Me._machineCenters
                If mac.MachineCenter = App.Configuration.MachineCenter Then
                    machineCenterCheck = True
                    mMachineCenter = mac
                End If
            Next
            ' When nothing matches, mMachineCenter keeps any earlier value and the state stays as
            ' it was.
            If Not machineCenterCheck Then
                BigMessageBox.Show("Current Machine Did Not Match Any Machine Centers. Machine Center: " & App.Configuration.MachineCenter, "No Matching Machine Center", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            ' Processing starts only after a matching machine center has been assigned.
            ChangeState(SysState.Processing)
        Catch ex As Exception
            BigMessageBox.Show("Error Starting Processing: " & ex.Message, 0, buttons:=MessageBoxButtons.OK + MessageBoxIcon.Exclamation)
            AppLogger.LogMsg(LogLevel.Error, "Error Starting Operations. Error: {0}", ex)

        End Try
    End Sub
    Private Sub btnStartProductionRun_Click(sender As Object, e As EventArgs) Handles btnStartProductionRun.Click
        ' The caption changes before loading, so it reads RESTART OPERATIONS even if the load
        ' fails.
        btnStartProductionRun.Text = "RESTART OPERATIONS"
        LoadMachineCenter()
    End Sub

    Private Sub OnCreateOutboundClick(sender As Object, e As EventArgs) Handles btnCreateOutbound.Click
        Try
            ' Outbounds require at least one inbound tile.
            If tgInbound.Items.Count = 0 Then
                BigMessageBox.Show("No Inputs Were Scanned. Please Scan Inputs Before Creating Production Run", "No Outputs On Record", buttons:=MessageBoxButtons.OK + MessageBoxIcon.Warning)
                Return
            End If
            Dim fgIcRes As CoreFGItemCodeLogResponse = Nothing
            ' If this call leaves fgIcRes as Nothing, reading FGItemCodeList throws, and the catch
            ' shows and logs the error.
            _coreClient.FGItemCode_GetAll(fgIcRes)
            Using frmCreateOutbound = New FrmOutboundCreate(Me, mMachineCenter, _productionRun, fgIcRes.FGItemCodeList)
                frmCreateOutbound.ShowDialog()
            End Using
        Catch ex As Exception
            BigMessageBox.Show("Error Starting Processing: " & ex.Message, buttons:=MessageBoxButtons.OK + MessageBoxIcon.Error)
            ' Only the exception message is logged here, not the stack trace.
            AppLogger.LogMsg(LogLevel.Error, "Error Creating Outbounds: {0}", ex.Message)
        End Try
    End Sub
End Class
