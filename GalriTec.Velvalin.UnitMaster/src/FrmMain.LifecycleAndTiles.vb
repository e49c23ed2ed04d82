' Keeps the Unit Master station's working state and its tile display in step. Startup creates the
' inbound unit list and scanned-label list, registers file logging and moves the station through
' Startup into Connecting while the core client signs in. AddInboundTile, AddOutboundTile and the
' Update/Remove methods keep the DevExpress tile groups, their counters and labels, and the
' in-memory unit masters aligned. ConsumeMaterial draws amounts from those unit masters. On close,
' SaveProductionRun writes the inbound and outbound unit lists to the server through the core
' client, before the client is disconnected.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports DevExpress
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports Westwind.Utilities

Imports System.Drawing.Printing

Imports RenleTro
Imports RenleTro.Velvalin.Core
Imports RenleTro.Windows.Forms
Imports RenleTro.Logger

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub OnLoad(e As EventArgs)

        ' The file logger's level depends on the configuration's verbose flag: Informational when
        ' it is set, Warning otherwise.
        If App.Configuration.VerboseLoggingEnabled Then
            AppLogger.Add(New FileLogger(LogLevel.Informational))
        Else
            AppLogger.Add(New FileLogger(LogLevel.Warning))
        End If

        ' Form.OnLoad raises the Load event, so any Load handlers run after a logger is registered
        ' but before window state is restored and the lists are created.
        MyBase.OnLoad(e)

        ' Bring back old window size, location
        RestoreWindowState()

        ' Both lists start empty rather than Nothing, so the tile handlers and SaveProductionRun
        ' can iterate them before any unit is scanned.
        _unitMasters = New List(Of RenleTro.Velvalin.Core.UnitMaster)
        ScannedLabels = New List(Of String)

        Try

            ' start the machine is running...
            ActivityLogger.Log("Starting Unit Master application...")

            ' Enable logging
            If App.Configuration.VerboseLoggingEnabled Then
                AppLogger.Add(New FileLogger(LogLevel.Debug))
            Else
                AppLogger.Add(New FileLogger(LogLevel.Warning))
            End If

            ' don't start until we are connected to velvalin server...
            ' give it SysState.Startup to default all values to null
            ' because how else are we going to get a MachineCenter
            ' from the server if MachineCenter is set to null
            ChangeState(SysState.Startup)

            ' The station authenticates in the background; OnAuthenticationChanged moves on from
            ' Connecting once it has.
            InitCoreClient(App.Configuration.MachineID)
            ' Connecting is set only after InitCoreClient has been started. Startup comes first so
            ' values are defaulted before the core client is created.
            ChangeState(SysState.Connecting)

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Unexpected error during app initialization: {0}", ex.Message + vbCrLf + ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Save the status info for the production run.
    ''' We only need the InboundUnits, OutboundUnits, Status and TimeStamp
    ''' </summary>
    Private Function SaveProductionRun()
        ' Builds comma-wrapped lists with leading zeros trimmed from each entry. For example,
        ' units "00123" and "0456" give ",123,456,". An empty list gives "". The values are then
        ' written to the production run and mirrored to the paired machine center.
        Dim mInboundUnits As String
        Dim lUnit As RenleTro.Velvalin.Core.UnitMaster
        If _unitMasters IsNot Nothing Then
            If _unitMasters.Count > 0 Then
                Dim strInboundUnits As String
                strInboundUnits = String.Empty
                For Each lUnit In _unitMasters
                    strInboundUnits &= ","
                    strInboundUnits &= lUnit.InboundUnit.TrimStart("0"c)

                Next
                ' The closing comma means every entry, the last one included, sits between two
                ' commas.
                mInboundUnits = strInboundUnits & ","

            Else
                mInboundUnits = ""

            End If

        End If

        Dim mOutboundUnits As String
        If ScannedLabels IsNot Nothing Then
            If ScannedLabels.Count > 0 Then
                Dim strOutboundUnits As String
                strOutboundUnits = String.Empty
                Dim lOutbound As String
                For Each lOutbound In ScannedLabels
                    strOutboundUnits &= ","
                    strOutboundUnits &= lOutbound.TrimStart("0"c)

                Next
                mOutboundUnits = strOutboundUnits & ","

            Else
                mOutboundUnits = ""

            End If

        End If

        ' Setting the object

        If _coreAuthenticated AndAlso _productionRun IsNot Nothing Then
            With _productionRun
                .InboundUnits = mInboundUnits
                .OutboundUnits = mOutboundUnits
                .Status = "Running"
                .TimeStamp = Date.Now()
                ' An unset close date is replaced with a fixed placeholder date before the update.
                If .CloseDate = Date.MinValue Or .CloseDate Is Nothing Then
                    .CloseDate = New Date(1901, 1, 1)

                End If


            End With


            Dim updateResp As CoreResponse

            ' updateResp is read after the call, so the call fills it in with the server's result.
            _coreClient.ProductionRunMaster_Update(_productionRun, updateResp)
            If updateResp.IsError Then
                BigMessageBox.Show("Failed to update Production Run Master - " + _productionRun.ProdRun + vbCrLf +
                                   "Location - " + App.Configuration.MachineID + vbCrLf +
                                   "Error - " + updateResp.ErrMsg, "Startup Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            End If

            ' Open Unclosed Production Run for Same Machine, Different Operators
            If _productionRun.MachineCenter = MachineCenters.Board.UnitMaster_Mapped Or _productionRun.MachineCenter = MachineCenters.Board.UnitMasterLogon_Mapped Then
                If _productionRun.MachineCenter = MachineCenters.Board.UnitMaster_Mapped Then
                    _productionRun.MachineCenter = MachineCenters.Board.UnitMasterLogon_Mapped
                    Dim resp As CoreProductionRunMasterResponse = Nothing
                    Dim curProdRun As String = _productionRun.ProdRun
                    _coreClient.ProductionRunMaster_GetByMachineCenterAndMachineID(MachineCenters.Board.UnitMasterLogon_Mapped,
                                                                              App.Configuration.MachineID,
                                                                              resp)
                    If Not resp.IsError Then
                        ' Only the first run in the returned list is checked. With no run found,
                        ' or a Closed one, the update goes out under the current ProdRun with the
                        ' partner's machine center.
                        If resp.ProductionRunList IsNot Nothing AndAlso resp.ProductionRunList.Count > 0 AndAlso resp.ProductionRunList(0).Status <> "Closed" Then
                            _productionRun.ProdRun = resp.ProductionRunList(0).ProdRun
                        End If
                    End If
                    _coreClient.ProductionRunMaster_Update(_productionRun, updateResp)
                    If updateResp.IsError Then
                        BigMessageBox.Show("Failed to update Production Run Master - " + _productionRun.ProdRun + vbCrLf +
                                           "Location - " + App.Configuration.MachineID + vbCrLf +
                                           "Error - " + updateResp.ErrMsg, "Startup Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    End If

                    ' Restoring these fields leaves the in-memory run exactly as it was before the
                    ' mirror update.
                    _productionRun.ProdRun = curProdRun
                    _productionRun.MachineCenter = MachineCenters.Board.UnitMaster_Mapped
                ElseIf _productionRun.MachineCenter = MachineCenters.Board.UnitMasterLogon_Mapped Then
                    _productionRun.MachineCenter = MachineCenters.Board.UnitMaster_Mapped
                    Dim resp As CoreProductionRunMasterResponse = Nothing
                    Dim curProdRun As String = _productionRun.ProdRun
                    _coreClient.ProductionRunMaster_GetByMachineCenterAndMachineID(MachineCenters.Board.UnitMaster_Mapped,
                                                                              App.Configuration.MachineID,
                                                                              resp)
                    If Not resp.IsError Then
                        If resp.ProductionRunList IsNot Nothing AndAlso resp.ProductionRunList.Count > 0 AndAlso resp.ProductionRunList(0).Status <> "Closed" Then
                            _productionRun.ProdRun = resp.ProductionRunList(0).ProdRun
                        End If
                    End If
                    _coreClient.ProductionRunMaster_Update(_productionRun, updateResp)
                    If updateResp.IsError Then
                        BigMessageBox.Show("Failed to update Production Run Master - " + _productionRun.ProdRun + vbCrLf +
                                           "Location - " + App.Configuration.MachineID + vbCrLf +
                                           "Error - " + updateResp.ErrMsg, "Startup Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    End If
                    _productionRun.ProdRun = curProdRun
                    _productionRun.MachineCenter = MachineCenters.Board.UnitMasterLogon_Mapped
                End If
            End If
        End If

        ' The function has no meaningful result and always returns Nothing. Callers use it only
        ' for its side effects.
        Return Nothing

    End Function

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        ' The run is saved before DisconnectCore, because saving goes through _coreClient.
        SaveProductionRun()
        DisconnectCore()
        StopPrinter()
        ShutdownBarcodeEngine()
        DisconnectBarcodeRepeater()

        ' Keeps the Unit Master app from remaining open in the operating system.
        ActivityLogger.Log("Stopping Unit Master application...")
        ' Every other process with this application's name and an empty main window title is
        ' killed. Only windowless instances are ended; this one still has to save its window state.
        Dim proc As Array = Diagnostics.Process.GetProcessesByName(ApplicationName)
        For Each runningProcess As Process In proc
            If runningProcess.MainWindowTitle = "" AndAlso runningProcess.Id <> Process.GetCurrentProcess().Id Then
                runningProcess.Kill()
            End If
        Next

    End Sub
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Window state is saved in OnFormClosed, after closing has finished, so the final size and
        ' location are captured.
        SaveWindowState()

    End Sub

    ''' <summary>
    ''' Each inbound tile holds the unit title as Elements(0) and an optional description as
    ''' Elements(1). UpdateInboundTile and RemoveInboundTile rely on this order.
    ''' </summary>
    Private Sub AddInboundTile(title As String, description As String)

        Try

            ' Update the display
            lblPrevScanUnit.Visible = True
            lblInboundNone.Visible = False
            lblUMAvailable.Visible = True
            ' Create new tile
            Dim tileItem As New TileItem() With {
                .ItemSize = TileItemSize.Medium
            }

            ' TileItemElement is the DevExpress element type that holds each line of text on a
            ' tile.
            Dim titleElement As New TileItemElement() With {
                .Text = title,
                .TextAlignment = TileItemContentAlignment.TopCenter
            }

            Dim descriptionElement As New TileItemElement() With {
                .Text = description,
                .TextAlignment = TileItemContentAlignment.MiddleCenter
            }
            tileItem.Elements.Add(titleElement)
            tileItem.Elements.Add(descriptionElement)
            tileItem.AppearanceItem.Normal.Font = New Font("Verdana", 11, FontStyle.Regular)

            ' Add tiles to the inbound tile group
            tgInbound.Items.Add(tileItem)
            ' InboundCount is the counter shown in lblInboundUnits, and RemoveInboundTile
            ' decrements it. It is changed only here and there, not derived from tgInbound.Items.
            InboundCount += 1
            lblInboundUnits.Text = "Inbound Units: " + InboundCount.ToString() + " units"

        Catch ex As Exception

            AppLogger.LogMsg(LogLevel.Error, "Error loading inbound tile: {0}", ex)
        End Try

    End Sub

    ''' <summary>
    ''' When clickedTile is given, that tile is updated directly. Otherwise the first inbound tile
    ''' whose title matches is updated. In both cases the description gets the machine center's
    ''' input quantity unit appended, for example "40" becomes "40 lf".
    ''' </summary>
    Public Sub UpdateInboundTile(title As String, description As String, Optional clickedTile As TileItem = Nothing)

        Try
            If clickedTile IsNot Nothing Then
                ' Update the clicked inbound tile with outbound units info
                If clickedTile.Elements.Count > 1 Then
                    clickedTile.Elements(1).Text = description + " " + mMachineCenter.InputQuantityUnit
                Else
                    Dim descriptionElement As New TileItemElement() With {
                        .Text = description + " " + mMachineCenter.InputQuantityUnit,
                        .TextAlignment = TileItemContentAlignment.MiddleCenter
                    }

                    clickedTile.Elements.Add(descriptionElement)
                End If
            Else
                For Each tile As TileItem In tgInbound.Items
                    Dim tileTitle As String = tile.Elements(0).Text

                    ' Match the scanned inbound unit with the inbound tiles
                    If tileTitle.TrimStart("0"c) = title Or tileTitle = title Then

                        ' Update the matching inbound tile with outbound units info
                        If tile.Elements.Count > 1 Then
                            tile.Elements(1).Text = description + " " + mMachineCenter.InputQuantityUnit
                        Else
                            ' Add the missing description element
                            Dim descriptionElement As New TileItemElement() With {
                                .Text = description + " " + mMachineCenter.InputQuantityUnit,
                                .TextAlignment = TileItemContentAlignment.MiddleCenter
                            }

                            tile.Elements.Add(descriptionElement)

                        End If
                        ' Only the first matching tile is updated, so any duplicate titles further
                        ' on are left unchanged.
                        Exit For

                    End If

                Next

            End If

        Catch ex As Exception

            AppLogger.LogMsg(LogLevel.Error, "Error updating inbound tile: {0}", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Outbound tiles can be updated only through a clicked tile. Without one, an exception is
    ''' raised and immediately caught, so the call only writes an error log entry.
    ''' </summary>
    Public Sub UpdateOutboundTile(title As String, description As String, Optional clickedTile As TileItem = Nothing)

        Try
            If clickedTile IsNot Nothing Then
                ' Update the clicked outbound tile's description
                If clickedTile.Elements.Count > 1 Then
                    ' Elements(1) exists only when the tile was created with a label element ahead
                    ' of the description.
                    clickedTile.Elements(1).Text = description
                Else
                    ' Add the missing description element
                    Dim descriptionElement As New TileItemElement() With {
                        .Text = description,
                        .TextAlignment = TileItemContentAlignment.MiddleCenter
                    }

                    clickedTile.Elements.Add(descriptionElement)

                End If
            Else
                Throw New Exception(String.Format("LabelNum={0} Tile not found in outbound list", title))

            End If

        Catch ex As Exception

            AppLogger.LogMsg(LogLevel.Error, "Error updating inbound tile: {0}", ex)
        End Try

    End Sub

    Public Sub RemoveInboundTile(title As String, clickedTile As TileItem)

        '' temp work around for the master tile
        Dim desc As Object

        Try
            ' Elements(1) must hold a description that starts with a number followed by a space.
            ' For example, "40 lf" yields 40.
            desc = clickedTile.Elements(1)
            Dim UnusedMaterialAmt As Integer = ExtractNumber(desc.Text)
            ' subtract False only lowers MaterialAmtLeft by the leftover amount and refreshes the
            ' label. The unit masters themselves are not changed.
            ConsumeMaterial(False, UnusedMaterialAmt, clickedTile)

            ' Remove the clicked Inbound tile
            tgInbound.Items.Remove(clickedTile)
            InboundCount -= 1

            Dim toRemove As RenleTro.Velvalin.Core.UnitMaster
            ' The loop has no early exit, so when several units match, the last match is the one
            ' removed.
            For Each unit As RenleTro.Velvalin.Core.UnitMaster In _unitMasters
                If unit.InboundUnit = title.TrimStart("0"c) Or unit.InboundUnit = title Then
                    toRemove = unit
                End If
            Next
            ' If nothing matched, toRemove stays Nothing. List.Remove then finds nothing and
            ' returns False, leaving the list unchanged.
            _unitMasters.Remove(toRemove)

            ' The count label and both visibility flags are reset only when no inbound tiles
            ' remain.
            If InboundCount > 0 Then
                lblInboundUnits.Text = "Inbound Units: " + InboundCount.ToString() + " units"
            Else
                lblInboundUnits.Text = "Inbound Units: "
                lblInboundNone.Visible = True
                lblUMAvailable.Visible = False

            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error removing inbound tile: {0}", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the integer in front of the first space. "40 sq ft" gives 40. "40", with no space,
    ''' gives 0, and so does a leading space, because the index is then 0.
    ''' </summary>
    Public Function ExtractNumber(description As String) As Integer

        Try
            Dim spaceIndex As Integer = description.IndexOf(" "c) ' Find the first space

            If spaceIndex > 0 Then
                Return CInt(description.Substring(0, spaceIndex))

            End If

            Return 0

        Catch ex As Exception

            ' After logging, control falls through the end of the function. Text that CInt cannot
            ' convert therefore yields the Integer default of 0.
            AppLogger.LogMsg(LogLevel.Error, "Error extracting number: {0}", ex)

        End Try

    End Function

    ''' <summary>
    ''' An unprinted label is queued for printing and shown with a blank first element. A printed
    ''' label gets a dark green, checked tile and adds to the output total.
    ''' </summary>
    Public Sub AddOutboundTile(description As String, VelvalinLabel As VelvalinLabel, Optional isPrinted As Boolean = False)

        Try
            Dim tileItem As New TileItem

            If isPrinted = False Then

                PrintQueue.Add(VelvalinLabel)
            Else
                tileItem.AppearanceItem.Normal.BackColor = Color.DarkGreen
                tileItem.Checked = True

                ' The output total sums BF for "sq ft" centers and LF for "lf" or "feet" centers.
                ' Any other unit leaves TotalOutput and lblUMUsed unchanged.
                If mMachineCenter.OutputQuantityUnit = "sq ft" Then
                    TotalOutput += CInt(VelvalinLabel.BF)
                    lblUMUsed.Text = "Sq ft produced: " + TotalOutput.ToString() + " " + mMachineCenter.OutputQuantityUnit
                ElseIf mMachineCenter.OutputQuantityUnit = "lf" Or mMachineCenter.OutputQuantityUnit = "feet" Then
                    TotalOutput += CInt(VelvalinLabel.LF)
                    lblUMUsed.Text = "Lineal ft produced: " + TotalOutput.ToString() + " " + mMachineCenter.OutputQuantityUnit

                End If

            End If
            Dim tileItemElementLabel As New TileItemElement() With {
                .Text = VelvalinLabel.LabelNum,
                .TextAlignment = TileItemContentAlignment.TopCenter
            }

            Dim tileItemElement As New TileItemElement() With {
                .Text = description,
                .TextAlignment = TileItemContentAlignment.MiddleCenter
            }

            If isPrinted Then
                ' Correctly add the elements to the tileItem, not the tileItemElement
                If VelvalinLabel.LabelNum <> "VELVALIN" Then
                    tileItem.Elements.Add(tileItemElementLabel)
                End If
            Else
                tileItemElementLabel.Text = ""
                tileItem.Elements.Add(tileItemElementLabel)
            End If

            ' Add the tileItemElement to the tileItem
            tileItem.Elements.Add(tileItemElement)

            ' Set the font size for the entire tileItem
            tileItem.AppearanceItem.Normal.Font = New Font("Verdana", 11, FontStyle.Regular)

            ' The tile keeps its VelvalinLabel in Tag so handlers can get the label from a clicked
            ' tile.
            tileItem.Tag = VelvalinLabel

            ' Add the tileItem to the tgOutbound.Items collection
            tgOutbound.Items.Add(tileItem)
            ' OutboundCount is the counter shown in lblOutboundUnits, and it rises by one for each
            ' tile added, whether or not the label is printed.
            OutboundCount += 1

            lblOutboundUnits.Text = "Outbound Units: " + OutboundCount.ToString() + " units"
            lblOutboundNone.Visible = False
            lblUMUsed.Visible = True

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error loading outbound tile: {0}", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Draws amt from the unit masters in list order. For example, units holding 30 and 50 with amt
    ''' 40: the first is drained to 0, leaving 10 to take, and the second drops from 50 to 40.
    ''' MaterialAmtLeft falls by 40 in total.
    ''' </summary>
    Private Function ConsumeMaterial(subtract As Boolean, Optional amt As Integer = 0, Optional clickedTile As TileItem = Nothing)
        Try
            ' An amt of zero or less changes nothing, and only the remaining-quantity label is
            ' refreshed.
            If amt > 0 And subtract = True Then

                ' Iterate through the list of Unit_Masters, keeping track of amount
                For Each unit In _unitMasters

                    ' If the unit master has at least as much unused material as the amount being added
                    ' take the amount from the unit master and update both unit master and total unused
                    If unit.UnusedMaterialAmt >= amt Then
                        unit.UnusedMaterialAmt -= amt
                        MaterialAmtLeft -= amt

                        If clickedTile IsNot Nothing Then
                            ' Each unit that changes is saved with its new remaining amount and
                            ' the tile that triggered the draw.
                            SaveUnitMaster(unit, unit.UnusedMaterialAmt, clickedTile)
                        Else
                            SaveUnitMaster(unit, unit.UnusedMaterialAmt, Nothing)
                        End If

                        Exit For
                        ' Else if there is any unused material in the Unit Master
                        ' use the unused material as much as possible, Go to next Unit Master once 0 material is left.
                    ElseIf unit.UnusedMaterialAmt <> 0 Then
                        amt -= unit.UnusedMaterialAmt
                        MaterialAmtLeft -= unit.UnusedMaterialAmt
                        unit.UnusedMaterialAmt = 0

                        If clickedTile IsNot Nothing Then
                            SaveUnitMaster(unit, 0, clickedTile)
                        Else
                            SaveUnitMaster(unit, 0, Nothing)
                        End If

                    End If

                Next
            ElseIf amt > 0 And subtract = False Then

                MaterialAmtLeft -= amt

            End If

            ' The label is refreshed on every path that does not throw, including when nothing was
            ' consumed.
            lblUMAvailable.Text = "Quantity remaining: " + MaterialAmtLeft.ToString() + " " + mMachineCenter.InputQuantityUnit

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error in AdjustForInbound function: {0}", ex)
        End Try

    End Function

End Class
