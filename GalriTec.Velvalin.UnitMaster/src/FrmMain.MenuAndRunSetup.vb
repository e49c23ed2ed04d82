' Handles the main form's menu, tree viewer, options, device-status and Core service work for unit
' masters, machine centers and production runs. Core calls go through _coreClient, most of them
' only when _coreAuthenticated is set, and App.Configuration is read and written as the store for
' the machine center, printer address and window placement. LoadMachineCenters must set
' mMachineCenter before LoadOrCreateProductionRun runs, because a new run reads
' mMachineCenter.InputQuantityUnit. RemoveOutboundTile keeps the outbound tile group, TotalOutput,
' PrintQueue, ScannedLabels and OutboundCount in step. _currentState decides which tab and buttons
' come back when the tree viewer closes, and ChangeState is where that field changes.
Imports DevExpress.XtraEditors
Imports RenleTro.Velvalin.Core
Imports RenleTro.Logger

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends the record to Core. On success it refreshes the inbound tile, passing the unused
    ''' amount as text. The tile given is passed on, or Nothing when the caller gave none. A False
    ''' return and a thrown exception both show the same message box. They are logged at different
    ''' levels, ERR and CRIT.
    ''' </summary>
    Private Sub SaveUnitMaster(ByRef unitMasterRecord As RenleTro.Velvalin.Core.UnitMaster, unusedMaterialAmt As Integer, Optional tile As TileItem = Nothing)
        Dim coreResp As CoreResponse
        Try
            ' The Boolean result alone decides success. coreResp is read only on failure, for its
            ' ErrMsg.
            If _coreClient.UnitMaster_Update(unitMasterRecord, coreResp) Then
                If tile IsNot Nothing Then
                    UpdateInboundTile(unitMasterRecord.InboundUnit, unusedMaterialAmt.ToString(), tile)
                Else
                    UpdateInboundTile(unitMasterRecord.InboundUnit, unusedMaterialAmt.ToString(), Nothing)
                End If
            Else
                RenleTro.Windows.Forms.BigMessageBox.Show("Unable to update the UnitMaster", "Update Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, 0)
                AppLogger.LogMsg(LogLevel.ERR, "Error updating UnitMaster {0}", coreResp.ErrMsg)
            End If
        Catch ex As Exception
            RenleTro.Windows.Forms.BigMessageBox.Show("Unable to update the UnitMaster", "Update Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, 0)
            AppLogger.LogMsg(LogLevel.CRIT, "Error updating UnitMaser {0}", ex)
        End Try
    End Sub
    ''' <summary>
    ''' title serves two purposes. It is compared with each queued label's LabelNum and used as the
    ''' key removed from ScannedLabels. Each call removes one tile and lowers OutboundCount by
    ''' exactly one, whatever the lookups find.
    ''' </summary>
    Public Sub RemoveOutboundTile(title As String, clickedTile As TileItem)
        Try
            Dim labelNumText As String
            Dim output As Integer
            Dim outboundLabel As VelvalinLabel

            ' The first tile element holds the label number, empty until printed. The second holds
            ' text from which ExtractNumber takes the output amount.
            labelNumText = clickedTile.Elements(0).Text
            output = ExtractNumber(clickedTile.Elements(1).Text)

            ' Output is subtracted only when the tile carries a label number. This keeps
            ' TotalOutput equal to the sum of the remaining tiles.
            If labelNumText <> "" Then
                TotalOutput -= output
                lblUMUsed.Text = "UM Amount Used: " + TotalOutput.ToString + " " + mMachineCenter.OutputQuantityUnit
            End If

            ' The tile is removed from the group before the print queue is searched. An exception
            ' in the later steps therefore still leaves the tile gone, and the Catch only logs it.
            tgOutbound.Items.Remove(clickedTile)

            ' When several queued labels share the number, the last one wins. When none matches,
            ' outboundLabel stays Nothing when it is passed to Remove.
            For Each pq As VelvalinLabel In PrintQueue
                If pq.LabelNum = title Then outboundLabel = pq
            Next
            PrintQueue.Remove(outboundLabel)
            ScannedLabels.Remove(title)
            OutboundCount -= 1

            ' For example, removing the last of three tiles takes the count from 1 to 0. This
            ' shows "No Units" and the empty-list label, and hides the amount-used label.
            If OutboundCount > 0 Then
                lblOutboundUnits.Text = "Outbound Units: " + OutboundCount.ToString + " units"
            Else
                lblOutboundUnits.Text = "No Units"
                lblOutboundNone.Visible = True
                lblUMUsed.Visible = False
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.CRIT, "Error in the Tile_ItemClick function {0}", ex)
        End Try
    End Sub

#Region "Form Events"

    ''' <summary>
    ''' PointToScreen(0,0) is the button's top-left corner in screen coordinates. The menu opens
    ''' upward and to the right from there, so it grows above the button.
    ''' </summary>
    Private Sub ShowContextMenu(sender As Object, e As EventArgs) Handles btnMenu.Click
        Me.cmsMenu.Show(Me.btnMenu.PointToScreen(New Point(0, 0)), ToolStripDropDownDirection.AboveRight)
    End Sub
#End Region

#Region "Repeated Functions from other Velvalin Projects"

#Region "Context Menu Functions"
#Region "CMSMenu Functions"
    ''' <summary>
    ''' Also called directly from LoadMachineCenters with Nothing arguments, since neither argument
    ''' is read. Split does not trim, so "A, B" yields the items "A" and " B".
    ''' </summary>
    Private Sub RefreshMachineCenterList(sender As Object, e As ToolStripDropDownClosedEventArgs) Handles cmsMenu.Closed
        cbMachineCenters.Items.Clear()
        cbMachineCenters.Items.AddRange(App.Configuration.AllowedMachineCenters.Split(","c))
        cbMachineCenters.SelectedItem = App.Configuration.MachineCenter
    End Sub
#End Region
#End Region
#Region "Tree Viewer"
    ''' <summary>
    ''' When authenticated, rebuilds the output-process list with an empty entry first and then
    ''' every machine center name. If the response is missing, flagged as an error or empty, the
    ''' list is left cleared. The tab and button changes happen whether or not Core was reached.
    ''' </summary>
    Private Sub ShowTreeViewer(sender As Object, e As EventArgs) Handles mnuTreeViewer.Click
        Try
            Dim response As CoreMachineCenterResponse
            If _coreAuthenticated Then
                _coreClient.MachineCenterInfo_GetAll(response)
                cbOutputProcess.Items.Clear()
                If response IsNot Nothing AndAlso Not response.IsError AndAlso response.MachineCenterList.Count > 0 Then
                    cbOutputProcess.Items.Add("")
                    For Each center In response.MachineCenterList
                        cbOutputProcess.Items.Add(center.MachineCenter)
                    Next
                End If
            End If
            ' The production run is saved each time the tree viewer opens, before the view
            ' switches. This does not depend on authentication.
            SaveProductionRun()
            lblCoreWaitWarning.Visible = False
            TabControlMain.Visible = True
            TabControlMain.SelectedTabPage = tbpTreeViewer
            btnCreateOutbound.Visible = False
            btnUseRemaining.Visible = False
            btnEndProdRun.Visible = False
            btnStartProductionRun.Visible = False
            btnExitTreeView.Visible = True
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.CRIT, "Error loading Tree View {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Undoes ShowTreeViewer's button changes according to _currentState. Processing restores the
    ''' inbound/outbound tab with the run buttons. Summary restores the summary tab. Any other state
    ''' hides the tab control but preselects the inbound/outbound page.
    ''' </summary>
    Private Sub UpdateViewForState(sender As Object, e As EventArgs) Handles btnExitTreeView.Click
        Try
            btnExitTreeView.Visible = False
            ' Startup shows the Core wait warning and then falls to the Else branch.
            If _currentState = SysState.Startup Then lblCoreWaitWarning.Visible = True
            If _currentState = SysState.Processing Then
                TabControlMain.SelectedTabPage = tbpInboundOutbound
                btnEndProdRun.Visible = True
                btnCreateOutbound.Visible = True
                btnUseRemaining.Visible = True
                ' The button caption follows the machine center's input unit, so a unit of "ft"
                ' reads "Use Remaining ft".
                btnUseRemaining.Text = $"Use Remaining {mMachineCenter.InputQuantityUnit}"
            ElseIf _currentState = SysState.Summary Then
                TabControlMain.SelectedTabPage = tbpSummary
                btnStartProductionRun.Visible = True
            Else
                TabControlMain.Visible = False
                TabControlMain.SelectedTabPage = tbpInboundOutbound
                btnStartProductionRun.Visible = True
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.CRIT, "Error Exiting Tree View {0}", ex)
        End Try
    End Sub
#End Region
#Region "Menu Handlers"

    Private Sub ExitApplication(sender As Object, e As EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens only after CheckPasswordEntry accepts a password hashed against InstalledResourceCode.
    ''' Past that check returnValue is True, so FrmOptions always gets False as its first argument.
    ''' The printer address and allowed list are copied before the dialog so changes can be detected
    ''' after it closes.
    ''' </summary>
    Private Sub OpenOptions(sender As Object, e As EventArgs) Handles mnuOptions.Click
        Try
            Dim tmpResourceCode As String = App.Configuration.InstalledResourceCode
            Dim CancelledWorks As Boolean = False
            Dim returnValue As Boolean = CheckPasswordEntry(tmpResourceCode, CancelledWorks)
            If Not returnValue Then Return
            Using tmpFrmOptions As FrmOptions = New FrmOptions(Not returnValue, _machineCenters)
                Dim previousPrinter As String = App.Configuration.Printer_IP_Address
                Dim allowedMachine As String = App.Configuration.AllowedMachineCenters

                tmpFrmOptions.ShowDialog()
                ' The barcode repeater is always disconnected after the dialog and reconnected
                ' only if still enabled. A changed setting therefore takes effect without a
                ' restart.
                DisconnectBarcodeRepeater()

                If App.Configuration.BarcodeRepeaterEnabled Then ConnectBarcodeRepeater()

                If previousPrinter <> App.Configuration.Printer_IP_Address Then
                    StopPrinter()
                    ' StartPrinter runs only if StopPrinter left _printerControl as Nothing.
                    If _printerControl Is Nothing Then StartPrinter()
                End If

                ' Unlike RefreshMachineCenterList, this rebuild does not reselect the configured
                ' machine center.
                If allowedMachine <> App.Configuration.AllowedMachineCenters Then
                    cbMachineCenters.Items.Clear()
                    cbMachineCenters.Items.AddRange(App.Configuration.AllowedMachineCenters.Split(","c))
                End If

            End Using
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.CRIT, "Error showing FrmMain_MnuOptions_Click() {0}", ex)
        End Try
    End Sub
#End Region

#Region "Connection Indicators"
    ''' <summary>
    ''' Both scanner checks run in turn. When the status text reads "Waiting for Connection!" and no
    ''' scanners are connected, InitBarcodeScanner is called twice in one pass. When _printerControl
    ''' is Nothing, the printer label is not touched.
    ''' </summary>
    Private Sub CheckDeviceStatus(sender As Object, e As EventArgs)
        Try
            CheckBarcodeEngineStatus(False)
            If lblBarcodeStatus.Text = "Waiting for Connection!" Then InitBarcodeScanner()
            If _barcodeEngine.ConnectedScanners.Count = 0 Then InitBarcodeScanner()
            If _printerControl IsNot Nothing Then
                If _printerControl.IsConnected Then
                    ' A label that is already green is left as it is.
                    If lblPrinterStatus.BackColor <> Color.LimeGreen Then
                        lblPrinterStatus.Text = "Printer: Connected"
                        lblPrinterStatus.ForeColor = Color.Black
                        lblPrinterStatus.BackColor = Color.LimeGreen
                    End If
                Else
                    lblPrinterStatus.Text = "Printer: Not Connected"
                    lblPrinterStatus.ForeColor = Color.White
                    lblPrinterStatus.BackColor = Color.Red
                End If
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.CRIT, "Exception thrown in TmrPeriodicUpdate_Tick {0}", ex)
        End Try
    End Sub
#End Region
#Region "Handling Press Event and Controls"
    ''' <summary>
    ''' Only writes the current configuration back to storage. No bounds or window state are applied
    ''' to the form.
    ''' </summary>
    Protected Sub RestoreWindowState()
        Try
            App.Configuration.Write()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.CRIT, "Problems trying to restore the window state & location. {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' When the form is maximized or minimized, RestoreBounds is stored instead of Bounds. The
    ''' saved rectangle is then always the normal-size one. Previous_Time_Interval is stamped with
    ''' the current time on every save.
    ''' </summary>
    Protected Sub SaveWindowState()
        Try
            If Me.WindowState = FormWindowState.Normal Then
                App.Configuration.Bounds = Me.Bounds
            Else
                App.Configuration.Bounds = Me.RestoreBounds
            End If
            App.Configuration.WindowState = Me.WindowState
            App.Configuration.Previous_Time_Interval = DateTime.Now
            App.Configuration.Write()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.CRIT, "Problems trying to save the window state & location. {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The entered text is hashed with SHA-256 and compared with the given value, so callers must
    ''' pass the stored hash, not plain text. Cancelled is only ever set to True, when the dialog is
    ''' not closed with OK. A wrong password leaves it as the caller supplied it and returns False.
    ''' An exception is logged and also returns False.
    ''' </summary>
    Protected Function CheckPasswordEntry(EncryptedValidPassword As String, Optional ByRef Cancelled As Boolean = False) As Boolean
        Dim returnValue As Boolean = False
        Try
            Using passwordForm As New FrmEnterPassword
                If passwordForm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    If RenleTro.Utility.Security.EncryptStringSHA256(passwordForm.Password) = EncryptedValidPassword Then
                        returnValue = True
                    Else
                        MessageBox.Show("Sorry, incorrect password was entered…", "Invalid Password", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                Else
                    Cancelled = True
                End If
            End Using
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.CRIT, "Problems trying to check password entry. {0}", ex)
        End Try
        Return returnValue
    End Function
    ''' <summary>
    ''' Pings the trimmed address with a 5000 ms timeout and returns True only for IPStatus.Success.
    ''' After an exception the message is shown and the function ends without a Return, so it yields
    ''' the Boolean default, False.
    ''' </summary>
    Private Function IsHostReachable(ByVal ip As String) As Boolean
        Try
            Using pinger As System.Net.NetworkInformation.Ping = New System.Net.NetworkInformation.Ping()
                Dim reply As System.Net.NetworkInformation.PingReply
                reply = pinger.Send(ip.Trim(), 5000)
                If reply.Status = System.Net.NetworkInformation.IPStatus.Success Then
                    Return True
                End If
                Return False
            End Using
        Catch ex As Exception
            RenleTro.Windows.Forms.BigMessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, 0)
        End Try
    End Function

#End Region
#Region "Core Functions"
    ''' <summary>
    ''' Returns False silently when not authenticated. With an error or an empty list it shows a
    ''' message and returns False. On success the list is stored and the combo box is rebuilt.
    ''' mMachineCenter is then set to the entry whose name equals the configured center. If none
    ''' matches, mMachineCenter keeps whatever value it had before.
    ''' </summary>
    Private Function LoadMachineCenters() As Boolean
        If _coreAuthenticated Then
            Dim response As CoreMachineCenterResponse

            _coreClient.MachineCenterInfo_GetAll(response)
            If response IsNot Nothing AndAlso Not response.IsError AndAlso response.MachineCenterList.Count > 0 Then
                _machineCenters = response.MachineCenterList

                If App.Configuration.MachineCenter = "" Then
                    Dim rng As New Random()
                    ' This runs only when no machine center is configured yet. The pick is written
                    ' to the configuration, so later starts reuse it. The upper bound is exclusive,
                    ' so every center can be picked.
                    Dim randomIndex As Integer = rng.Next(0, _machineCenters.Count)
                    App.Configuration.MachineCenter = _machineCenters(randomIndex).MachineCenter
                    App.Configuration.Write()
                End If

                RefreshMachineCenterList(Nothing, Nothing)

                For Each center In _machineCenters
                    If center.MachineCenter = App.Configuration.MachineCenter Then
                        mMachineCenter = center
                        Exit For
                    End If
                Next

                Return True
            End If
            RenleTro.Windows.Forms.BigMessageBox.Show("Failed to load Machine Center Information. " & response.ErrMsg, "Machine Center Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, 0)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Only the first run Core returns is examined. It is reused when its Status is not "Closed"
    ''' and its MachineCenter equals the configured one. Otherwise a new Active run with zero
    ''' amounts is built and inserted.
    ''' </summary>
    Private Function LoadOrCreateProductionRun()
        Try
            Dim createNewRun As Boolean = True

            Dim response As CoreProductionRunMasterResponse
            Dim tmpProdMaster As ProductionRunMaster
            Dim updateResponse As CoreResponse
            _coreClient.ProductionRunMaster_GetByMachineCenterAndMachineID(App.Configuration.MachineCenter, App.Configuration.MachineID, response)

            If Not response.IsError AndAlso response.ProductionRunList IsNot Nothing AndAlso response.ProductionRunList.Count > 0 Then
                If response.ProductionRunList.Item(0).Status <> "Closed" AndAlso response.ProductionRunList.Item(0).MachineCenter = App.Configuration.MachineCenter Then
                    _productionRun = response.ProductionRunList.Item(0)
                    lblProductionRun.Text = "Current Production Run: " + response.ProductionRunList.Item(0).ProdRun.ToString
                    createNewRun = False
                End If
            End If

            If createNewRun Then
                Dim nextRunNumber As Integer

                ' An error response with no list also lands here, so the run is numbered "1".
                If response.ProductionRunList Is Nothing OrElse response.ProductionRunList.Count = 0 Then
                    tmpProdMaster = New ProductionRunMaster() With {
                      .ProdRun = "1",
                      .MachineID = App.Configuration.MachineID,
                      .MachineCenter = App.Configuration.MachineCenter,
                      .StationName = "",
                      .InboundUnits = "",
                      .OutboundUnits = "",
                      .OpenDate = Date.Now,
                      .CloseDate = Nothing,
                      .Status = "Active",
                      .InputMaterial = 0,
                      .OutputMaterial = 0,
                      .ItemCode = "",
                      .MaterialAmtRequired = 0,
                      .MaterialUM = mMachineCenter.InputQuantityUnit,
                      .ProductSize = "",
                      .TimeStamp = Date.Now}
                Else
                    ' All characters except digits and dots are stripped from the first run's
                    ' ProdRun, and one is added. For example, "Run #: 7" becomes "7", then 8,
                    ' giving "Run #: 8". A first run stored as "1" gives "Run #: 2".
                    nextRunNumber = Convert.ToInt32(System.Text.RegularExpressions.Regex.Replace(response.ProductionRunList.Item(0).ProdRun, "[^.0123456789]", "")) + 1
                    tmpProdMaster = New ProductionRunMaster() With {
                      .ProdRun = "Run #: " + nextRunNumber.ToString,
                      .MachineID = App.Configuration.MachineID,
                      .MachineCenter = App.Configuration.MachineCenter,
                      .StationName = "",
                      .InboundUnits = "",
                      .OutboundUnits = "",
                      .OpenDate = Date.Now,
                      .CloseDate = Nothing,
                      .Status = "Active",
                      .InputMaterial = 0,
                      .OutputMaterial = 0,
                      .ItemCode = "",
                      .MaterialAmtRequired = 0,
                      .MaterialUM = mMachineCenter.InputQuantityUnit,
                      .ProductSize = "",
                      .TimeStamp = Date.Now}
                End If
                ' _productionRun is assigned before the insert, so it holds the new run even when
                ' Core reports an error. The label is updated only on success.
                _productionRun = tmpProdMaster
                _coreClient.ProductionRunMaster_Insert(_productionRun, updateResponse)
                If updateResponse.IsError Then
                    RenleTro.Windows.Forms.BigMessageBox.Show("Error Updating Core with NEW Production Run #: " + _productionRun.ProdRun + vbCr + "Machine Center: " + App.Configuration.MachineID + vbCr + "Error Message: " + updateResponse.ErrMsg, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, 0)
                Else
                    lblProductionRun.Text = "Current Production Run: " + _productionRun.ProdRun
                End If
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.CRIT, "Exception Thrown at GetProductionRun {0}", ex)
        End Try
    End Function
#End Region

#Region "Error Handling and State Recognition"

    ''' <summary>
    ''' LogState is called before _currentState changes. _previousState receives the old value, and
    ''' ApplyStateUi is called only after both fields are set. An exception at any step is logged,
    ''' and the steps after it are skipped.
    ''' </summary>
    Private Sub ChangeState(newState As SysState)
        Try
            AppLogger.LogMsg(LogLevel.INFO, "New system state (entered) {0}", newState.ToString)
            ActivityLogger.Log("Screen State: " + newState.ToString)

            LogState()

            _previousState = _currentState
            _currentState = newState

            ApplyStateUi()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.CRIT, "Exception thrown at update control states. {0}", ex)
        End Try
    End Sub

#End Region

#End Region

End Class
