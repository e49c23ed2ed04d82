Imports System.Threading
Imports DevExpress.XtraEditors
Imports GalriTec.Velvalin.UnitMaster
Imports RenleTro.Velvalin.Core

''' <summary>
''' The production jobs J2–J9 and J12 through FrmMain's own handlers and dialogs, answered as an
''' operator would, checking what Core and the printer received; then the rules they rest on.
''' </summary>
<Collection("CoreScanner")>
Public Class StationProductionTests
    Implements IClassFixture(Of StationFixture)

    ''' <summary>
    ''' The shared fixture supplies the Core probe that seeds and reads units, tickets and runs, and
    ''' it also holds the printer output that tests search for label text.
    ''' </summary>
    Private ReadOnly Stand As StationFixture

    ''' <summary>
    ''' xUnit hands the same fixture instance to each construction of this class, and the
    ''' CoreScanner collection keeps these tests from running in parallel with the others that share
    ''' the scanner port and Core.
    ''' </summary>
    Public Sub New(fixture As StationFixture)
        Stand = fixture
        ' Every test here drives CoreScannerPort or Core through it, so a port of zero or less
        ' fails the test before anything is started.
        Assert.True(CoreScannerPort.Port > 0)
    End Sub

    ''' <summary>
    ''' Polls the condition until it holds or timeout milliseconds pass (20 s by default). It
    ''' returns False on timeout, which is why each call sits inside Assert.True.
    ''' </summary>
    Private Shared Function Until(condition As Func(Of Boolean), Optional timeout As Integer = 20000) As Boolean
        Return SpinWait.SpinUntil(condition, timeout)
    End Function

    ''' <summary>
    ''' Starts a station for the given machine center and clicks Start Production Run, returning
    ''' only once FrmMain reports Processing so the caller can scan at once. The caller owns the
    ''' station and disposes it.
    ''' </summary>
    Private Shared Function Processing(center As String) As Station
        Dim station As New Station(Sub(c) c.MachineCenter = center)
        Assert.True(station.WaitState(FrmMain.SysState.WaitingForProductionRun))
        station.Act(Sub() station.Form.btnStartProductionRun.PerformClick())
        Assert.True(station.WaitState(FrmMain.SysState.Processing))
        Return station
    End Function

    Private Shared Sub Scan(station As Station, code As String)
        ' The click is posted rather than acted, so a message box or FrmInput it raises can be
        ' answered afterwards through AnswerMessage or WaitDialog.
        station.Post(Sub()
                         station.Form.teBarcode.Text = code
                         station.Form.btnBarcode.PerformClick()
                     End Sub)
    End Sub

    Private Shared Function Tiles(station As Station, group As Func(Of TileGroup)) As List(Of TileItem)
        ' The tile items are copied to a list on the form's thread, so the result is a snapshot
        ' and each later count needs a fresh call.
        Return station.Get(Function() group().Items.Cast(Of TileItem)().ToList())
    End Function

    Private Shared Function TileText(station As Station, tile As TileItem) As String
        ' Joins the element texts with a bar, so an inbound tile reads as label then amount, e.g.
        ' "310001|300 BF".
        Return station.Get(Function() String.Join("|", tile.Elements.Cast(Of TileItemElement)().Select(Function(e) e.Text)))
    End Function

    Private Function Unit(n As Long) As RenleTro.Velvalin.Core.UnitMaster
        Dim rsp As CoreUnitMasterResponse = Nothing
        ' Receive stores a unit with the same number as inbound and outbound, so passing n for
        ' both finds it. A missing unit gives Nothing.
        Stand.Probe.UnitMaster_GetByInboundAndOutboundUnit(n, n, rsp)
        Return rsp.UnitMasterList?.FirstOrDefault()
    End Function

    ''' <summary>
    ''' A received unit of this test's own, with its ticket, so tests don't share material.
    ''' </summary>
    Private Sub Receive(n As Long, bf As Integer)
        Dim r As CoreResponse = Nothing
        ' Each test receives its own number range (310001, 320001, 340001, …), so a unit consumed
        ' in one test is never scanned by another.
        Assert.True(Stand.Probe.UnitMaster_Insert(New RenleTro.Velvalin.Core.UnitMaster("RCV", n, n, 0, "", bf, "BF", "", 8, "Receiving", "Mill", ""), r))
        ' The ticket's LF is twice its BF, e.g. 600 LF for 300 BF.
        Assert.True(Stand.Probe.TicketLog_Insert(New VelvalinLabel With {.LabelNum = CStr(n), .Direction = "In", .BF = CStr(bf), .LF = CStr(bf * 2),
                                                 .Vendor = "Mill", .Width = "5", .Species = "Red Oak", .Grade = "FAS", .Thickness = "4/4", .ItemCode = "No"}, r))
    End Sub

    Private Function Highest(direction As String) As Integer
        Dim rsp As CoreTicketLogResponse = Nothing
        Stand.Probe.TicketLog_GetHighestLabelNum(direction, rsp)
        ' With no ticket of that direction yet the result is 0, so the next label number counts
        ' from 1.
        Return If(rsp.LabelNum Is Nothing, 0, CInt(rsp.LabelNum))
    End Function

    Private Function Ticket(labelNum As String) As VelvalinLabel
        Dim rsp As CoreTicketLogResponse = Nothing
        Stand.Probe.TicketLog_GetByLabelNum(labelNum, rsp)
        ' The ticket as Core stored it, read back to check what FrmTicket saved.
        Return rsp.TicketResponse
    End Function

    ''' <summary>
    ''' Fills FrmOutboundCreate's rows by their labels (a combo takes the text of one of its items)
    ''' and presses Create.
    ''' </summary>
    Private Shared Function CreateOutbound(station As Station, values As Dictionary(Of String, String), Optional fg As Boolean = False) As FrmOutboundCreate
        ' Posted because the click shows FrmOutboundCreate modally; WaitDialog then returns the
        ' open instance.
        station.Post(Sub() station.Form.btnCreateOutbound.PerformClick())
        Dim dlg = station.WaitDialog(Of FrmOutboundCreate)()
        station.Act(Sub()
                        ' The rows are copied before looping. Each row whose first cell matches a
                        ' key gets that value in its second cell, and rows without a key keep the
                        ' dialog's defaults.
                        For Each row As DataGridViewRow In dlg.dgvInputs.Rows.Cast(Of DataGridViewRow)().ToList()
                            Dim label As String = CStr(row.Cells(0).Value)
                            If label IsNot Nothing AndAlso values.ContainsKey(label) Then row.Cells(1).Value = values(label)
                        Next
                        dlg.chkFG.Checked = fg
                    End Sub)
        ' Create is left to the caller, which posts btnCreate so it can answer a refusal or wait
        ' for the outbound tile.
        Return dlg
    End Function

    <Fact>
    Public Sub J2_StartingTheRunBringsBackItsUnits()
        Receive(310001, 300)
        Using station As New Station(Sub(c) c.MachineCenter = "Ultra Sander")
            Assert.True(station.WaitState(FrmMain.SysState.WaitingForProductionRun))
            ' The run was created when the station started. Writing the unit into its
            ' InboundUnits, framed by commas, before Start makes Start load it back as a tile.
            Dim run = Stand.LatestRun("Ultra Sander")
            run.InboundUnits = ",310001,"
            Dim rsp As CoreResponse = Nothing
            Assert.True(Stand.Probe.ProductionRunMaster_Update(run, rsp))
            station.Act(Sub() station.Form.btnStartProductionRun.PerformClick())
            Assert.True(station.WaitState(FrmMain.SysState.Processing))
            Assert.True(station.Get(Function() station.Form.TabControlMain.Visible))
            Dim tile = Assert.Single(Tiles(station, Function() station.Form.tgInbound))
            ' The restored unit appears as exactly one inbound tile carrying its 300 BF.
            Assert.Equal("310001|300 BF", TileText(station, tile))
        End Using
    End Sub

    <Fact>
    Public Sub J3_ScannedUnitsBecomeInboundTiles()
        Receive(320001, 500)
        Using station = Processing("Flooring / Lateral Crosscut")
            ' A scan arriving from the device port, not the barcode box, also becomes a tile.
            CoreScannerPort.Send("320001")
            Assert.True(Until(Function() Tiles(station, Function() station.Form.tgInbound).Count = 1))
            Assert.Equal("320001|500 BF", TileText(station, Tiles(station, Function() station.Form.tgInbound)(0)))

            ' A second scan of the same unit is refused and adds no tile; a code containing
            ' letters is refused as not valid.
            Scan(station, "320001")
            Assert.Contains("already been scanned", station.AnswerMessage())
            Scan(station, "12AB5")
            Assert.Contains("not valid", station.AnswerMessage())

            ' An unknown number opens FrmInput for its amount. Typing 75 creates a unit with 75 BF
            ' unused, so the material left becomes 500 + 75 = 575.
            Scan(station, "320099")
            Dim input = station.WaitDialog(Of FrmInput)()
            station.Act(Sub()
                            input.txtPassword.Text = "75"
                            input.btnOK.PerformClick()
                        End Sub)
            Assert.True(Until(Function() Tiles(station, Function() station.Form.tgInbound).Count = 2))
            Assert.Equal(75, Unit(320099).UnusedMaterialAmt)
            Assert.Equal(575, station.Get(Function() station.Form.MaterialAmtLeft))
        End Using
    End Sub

    Private Shared Function OtherVisibleForms(station As Station) As Integer
        ' Counts visible forms other than the main one, so 0 means no dialog or message was left
        ' open.
        Return station.Get(Function() Application.OpenForms.Cast(Of Form)().Count(Function(f) f IsNot station.Form AndAlso f.Visible))
    End Function

    ''' <summary>
    ''' The device check runs while the scanner is unplugged; once it is back, one scan is one tile.
    ''' </summary>
    <Fact>
    Public Sub J3_AScanAfterTheScannerIsPluggedInAgainCountsOnce()
        Receive(321001, 100)
        Using station = Processing("Ultra Sander")
            ' Counted first so that the check after the scan is relative to what the station
            ' already shows.
            Dim before As Integer = Tiles(station, Function() station.Form.tgInbound).Count
            ' The non-public handler is fetched by reflection so the test can run it directly,
            ' three times, while the scanner is detached.
            Dim check = GetType(FrmMain).GetMethod("CheckDeviceStatus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Try
                CoreScannerPort.Send("#detach")
                Assert.True(Until(Function() station.Get(Function() station.Form.lblBarcodeStatus.BackColor) = Color.Red))
                For i = 1 To 3
                    ' Invoked on the form's thread with a null sender and empty arguments, as an
                    ' event would call it.
                    station.Act(Sub() check.Invoke(station.Form, {Nothing, EventArgs.Empty}))
                Next
            Finally
                ' Reattaching in Finally keeps a failed assertion from leaving the scanner
                ' detached for later tests in the collection.
                CoreScannerPort.Send("#attach")
            End Try
            Assert.True(Until(Function() station.Get(Function() station.Form.lblBarcodeStatus.BackColor) = Color.LimeGreen))
            CoreScannerPort.Send("321001")
            Assert.True(Until(Function() Tiles(station, Function() station.Form.tgInbound).Count = before + 1))
            ' After two more seconds the count must still be one higher, so the single scan
            ' produced exactly one tile, and no form is left open.
            Thread.Sleep(2000)
            Assert.Equal(before + 1, Tiles(station, Function() station.Form.tgInbound).Count)
            Assert.Equal(0, OtherVisibleForms(station))
        End Using
    End Sub

    <Fact>
    Public Sub J4_RemovingAnInboundTileTakesTheUnitOut()
        Receive(330001, 240)
        Using station = Processing("High Speed")
            Scan(station, "330001")
            Assert.True(Until(Function() Tiles(station, Function() station.Form.tgInbound).Count = 1))
            Dim tile = Tiles(station, Function() station.Form.tgInbound)(0)
            ' Posted because the click opens FrmTicket modally.
            station.Post(Sub() tile.PerformItemClick())
            Dim ticketForm = station.WaitDialog(Of FrmTicket)()
            Assert.Contains("BF: 240", station.Get(Function() ticketForm.lblText.Text))
            ' Remove drops the tile and returns its 240 BF, so nothing is left to consume.
            station.Act(Sub() ticketForm.btnRemove.PerformClick())
            Assert.True(Until(Function() Tiles(station, Function() station.Form.tgInbound).Count = 0))
            Assert.Equal(0, station.Get(Function() station.Form.MaterialAmtLeft))
        End Using
    End Sub

    <Fact>
    Public Sub J5_to_J8_CreatePrintReprintAndUseRemaining()
        Receive(340001, 500)
        Using station = Processing("Rough Mill")
            Scan(station, "340001")
            Assert.True(Until(Function() Tiles(station, Function() station.Form.tgInbound).Count = 1))

            ' J5: more than the remaining 500 BF is refused; 10 pieces of 8 ft at 5 in wide, rough
            ' trimmed, give 80 LF and 34 BF.
            Dim dlg = CreateOutbound(station, New Dictionary(Of String, String) From {{"Finished Goods?", "Rough Trim"}, {"Common Length", "8"}, {"PCs", "1000"}})
            ' 1000 pieces of 8 ft is 8000 LF, far beyond the 500 BF available, so Create answers
            ' with a refusal and the dialog stays open.
            station.Post(Sub() dlg.btnCreate.PerformClick())
            Assert.Contains("Not enough material", station.AnswerMessage())
            ' The PCs row of the same dialog is corrected to 10 before Create is pressed again.
            station.Act(Sub() dlg.dgvInputs.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(0).Value) = "PCs").Cells(1).Value = "10")
            station.Post(Sub() dlg.btnCreate.PerformClick())
            Assert.True(Until(Function() Tiles(station, Function() station.Form.tgOutbound).Count = 1))
            Dim tile = Tiles(station, Function() station.Form.tgOutbound)(0)
            ' Single proves exactly one label was queued. The object is kept, so its label number
            ' can be checked after it is accepted.
            Dim queued As VelvalinLabel = station.Get(Function() station.Form.PrintQueue.Single())
            Assert.Equal("80", queued.LF)
            Assert.Equal("34", queued.BF)
            Assert.Equal("Out", queued.Direction)

            ' J6: the operator edits the vendor and accepts: the label takes the next number after
            ' the highest In and Out, Core stores its unit rows and ticket, the printer gets it.
            Dim expected As String = (Math.Max(Highest("In"), Highest("Out")) + 1).ToString("000000")
            station.Post(Sub() tile.PerformItemClick())
            Dim ticketForm = station.WaitDialog(Of FrmTicket)()
            station.Act(Sub()
                            ticketForm.btnEdit.PerformClick()
                            ' Row 7 of the edit grid is the vendor, as the stored ticket shows.
                            ' btnEdit is pressed before and after the change, then Button1
                            ' accepts.
                            ticketForm.dgvTicketEdit.Rows(7).Cells(1).Value = "Mill Yard"
                            ticketForm.btnEdit.PerformClick()
                            ticketForm.Button1.PerformClick()
                        End Sub)
            ' The tile becomes Checked once the label is accepted.
            Assert.True(Until(Function() station.Get(Function() tile.Checked)))
            ' The queued object itself now carries the new number.
            Assert.Equal(expected, queued.LabelNum)
            Assert.Equal("Mill Yard", Ticket(expected).Vendor)
            Assert.NotNull(Unit(CLng(expected)))
            Assert.True(Until(Function() Stand.Labels().Contains("^FDTicket " & expected & "^FS")))
            Assert.Contains("^FDVendor: Mill Yard^FS", Stand.Labels())
            ' 500 − 34 = 466 BF remain, both on the form and as unit 340001's unused amount in
            ' Core.
            Assert.Equal(466, station.Get(Function() station.Form.MaterialAmtLeft))
            Assert.True(Until(Function() Unit(340001).UnusedMaterialAmt = 466))

            ' J8: the printed tile prints its label again.
            Dim copies As Func(Of Integer) = Function() Stand.Labels().Split({"^FDTicket " & expected & "^FS"}, StringSplitOptions.None).Length
            Dim printed As Integer = copies()
            station.Post(Sub() tile.PerformItemClick())
            Dim reprint = station.WaitDialog(Of FrmTicket)()
            station.Act(Sub() reprint.Button1.PerformClick())
            Assert.True(Until(Function() copies() > printed))

            ' J7: the remaining 466 BF become one more label, clicked and accepted on their own.
            station.Act(Sub() station.Form.btnUseRemaining.PerformClick())
            Assert.True(Until(Function() station.Get(Function() station.Form.tgOutbound.Items.Count = 2 AndAlso CType(station.Form.tgOutbound.Items(1), TileItem).Checked)))
            Assert.Equal(0, station.Get(Function() station.Form.MaterialAmtLeft))
            ' The label after expected holds all 466 BF.
            Assert.Equal("466", Ticket((CInt(expected) + 1).ToString("000000")).BF)
        End Using
    End Sub

    <Fact>
    Public Sub J6_RemovingAQueuedOutboundTileTakesItOffTheQueue()
        Receive(341001, 200)
        Using station = Processing("Board Line")
            Scan(station, "341001")
            Assert.True(Until(Function() Tiles(station, Function() station.Form.tgInbound).Count = 1))
            ' 24 LF at 5 in wide is 24 × 5 / 12 = 10 BF, well within the unit's 200.
            Dim dlg = CreateOutbound(station, New Dictionary(Of String, String) From {{"Finished Goods?", "Rough Trim"}, {"LF", "24"}})
            station.Post(Sub() dlg.btnCreate.PerformClick())
            Assert.True(Until(Function() Tiles(station, Function() station.Form.tgOutbound).Count = 1))
            Dim tile = Tiles(station, Function() station.Form.tgOutbound)(0)
            station.Post(Sub() tile.PerformItemClick())
            Dim ticketForm = station.WaitDialog(Of FrmTicket)()
            station.Act(Sub() ticketForm.btnRemove.PerformClick())
            Assert.True(Until(Function() Tiles(station, Function() station.Form.tgOutbound).Count = 0))
            ' The extra second lets a late print or re-queue show up before the queue is checked.
            Thread.Sleep(1000)
            Assert.Equal(0, station.Get(Function() station.Form.PrintQueue.Count))
            Assert.Equal(0, OtherVisibleForms(station))
        End Using
    End Sub

    <Fact>
    Public Sub J9_EndingTheRunClosesItAndItsPairAndShowsTheSummary()
        Dim r As CoreResponse = Nothing
        ' A second active run on machine UM01 under the Eventory center. Ending the Partner run is
        ' expected to close it too.
        Assert.True(Stand.Probe.ProductionRunMaster_Insert(New ProductionRunMaster With {.ProdRun = "E-1", .MachineID = "UM01", .MachineCenter = "Eventory",
                                                           .Status = "Active", .OpenDate = Now, .InboundUnits = "", .OutboundUnits = "", .User = ""}, r))
        Using station = Processing("Partner")
            ' A run whose own update fails is reported, and its pair stays open.
            Dim run = station.Get(Function() CType(GetType(FrmMain).GetField("_productionRun", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(station.Form), ProductionRunMaster))
            Dim number As String = run.ProdRun
            ' A run number Core doesn't hold makes the update fail.
            run.ProdRun = "Run #: 999"
            station.Post(Sub() station.Form.btnEndProdRun.PerformClick())
            Assert.Contains("was not closed properly", station.AnswerMessage())
            ' On failure the station stays Processing and the paired run stays Active.
            Assert.Equal(FrmMain.SysState.Processing, station.State)
            Assert.Equal("Active", Stand.LatestRun("Eventory").Status)
            run.ProdRun = number

            ' With the number restored, ending succeeds, both runs close and the Summary state is
            ' shown.
            station.Act(Sub() station.Form.btnEndProdRun.PerformClick())
            Assert.True(station.WaitState(FrmMain.SysState.Summary))
            Assert.Equal("Closed", Stand.LatestRun("Partner").Status)
            Assert.Equal("Closed", Stand.LatestRun("Eventory").Status)
            ' The new-row placeholder is skipped, and each row is read as "name=value".
            Dim rows = station.Get(Function() station.Form.dgvSummary.Rows.Cast(Of DataGridViewRow)().Where(Function(x) Not x.IsNewRow).Select(Function(x) x.Cells(0).Value & "=" & x.Cells(1).Value).ToList())
            ' With no units in or out both totals are 0, and yield shows "- -" instead of a ratio.
            Assert.Equal({"Machine ID=UM01", "Machine Center=Partner", "Material Input (BF)=0", "Material Output (BF)=0", "Yield=- -"}, rows)
        End Using
    End Sub

    <Fact>
    Public Sub J12_AnotherCenterSavesTheRunAndStartsProcessingThere()
        Using station = Processing("Cut-Off Saw")
            ' Choosing another center in the combo writes it to the configuration. The station
            ' stays Processing under the new center, and the old run is saved as Running.
            station.Act(Sub() station.Form.cbMachineCenters.SelectedItem = "High Speed")
            Assert.Equal("High Speed", App.Configuration.MachineCenter)
            Assert.Equal(FrmMain.SysState.Processing, station.State)
            Assert.Equal("High Speed", station.Get(Function() station.Form.mMachineCenter.MachineCenter))
            Assert.Equal("Running", Stand.LatestRun("Cut-Off Saw").Status)
            Assert.NotEqual("Closed", Stand.LatestRun("High Speed").Status)
        End Using
    End Sub

    ''' <summary>
    ''' An output larger than the first unit's rest takes the rest of that unit and part of the next,
    ''' links both units to the label, and numbers the label after the higher of In and Out.
    ''' </summary>
    <Fact>
    Public Sub MaterialIsConsumedAcrossUnitsInScanOrder()
        Receive(350001, 500)
        Receive(350002, 250)
        Dim r As CoreResponse = Nothing
        ' outNum lies 500 above the highest label of either direction. Storing an Out ticket at it
        ' makes it the highest, so the new label must be outNum + 1.
        Dim outNum As Integer = Math.Max(Highest("In"), Highest("Out")) + 500
        Assert.True(Stand.Probe.TicketLog_Insert(New VelvalinLabel With {.LabelNum = CStr(outNum), .Direction = "Out"}, r))
        Using station = Processing("Eventory")
            Scan(station, "350001")
            Assert.True(Until(Function() Tiles(station, Function() station.Form.tgInbound).Count >= 1))
            Scan(station, "350002")
            Assert.True(Until(Function() Tiles(station, Function() station.Form.tgInbound).Count >= 2))
            ' 1440 LF at 5 in wide, rough trimmed, is 600 BF.
            Dim dlg = CreateOutbound(station, New Dictionary(Of String, String) From {{"Finished Goods?", "Rough Trim"}, {"LF", "1440"}})
            station.Post(Sub() dlg.btnCreate.PerformClick())
            Assert.True(Until(Function() Tiles(station, Function() station.Form.tgOutbound).Count = 1))
            Dim tile = Tiles(station, Function() station.Form.tgOutbound)(0)
            station.Post(Sub() tile.PerformItemClick())
            Dim ticketForm = station.WaitDialog(Of FrmTicket)()
            station.Act(Sub() ticketForm.Button1.PerformClick())
            Assert.True(Until(Function() station.Get(Function() tile.Checked)))
            Dim label As Long = outNum + 1
            Assert.Equal(label.ToString("000000"), station.Get(Function() tile.Elements(0).Text))
            ' The 600 BF is taken in scan order: all 500 of 350001, then 100 of 350002's 250,
            ' leaving 150.
            Assert.True(Until(Function() Unit(350002).UnusedMaterialAmt = 150))
            Assert.Equal(0, Unit(350001).UnusedMaterialAmt)
            For Each inbound In {350001L, 350002L}
                Dim rsp As CoreUnitMasterResponse = Nothing
                ' Exactly one unit row links each inbound unit to the new label.
                Stand.Probe.UnitMaster_GetByInboundAndOutboundUnit(inbound, label, rsp)
                Assert.Single(rsp.UnitMasterList)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Opens FrmOutboundCreate for the center as FrmMain does (a center Core doesn't hold is made
    ''' here), fills its rows by their labels, presses Create and returns the label it queued.
    ''' </summary>
    Private Function CreateAt(station As Station, center As String, entries As Dictionary(Of String, String)) As VelvalinLabel
        Dim rsp As CoreMachineCenterResponse = Nothing
        Stand.Probe.MachineCenterInfo_GetByMachineCenter(center, rsp)
        ' A center missing from Core is built in BF units with item codes off, so any center name
        ' can be tried.
        Dim mc As MachineCenter = If(rsp.MachineCenterList?.FirstOrDefault(), New MachineCenter With {.CenterCode = center, .InputQuantityUnit = "BF", .OutputQuantityUnit = "BF", .ItemCodes = "No"})
        ' The queue is counted first, so the new label is recognised by the count rising by one.
        Dim queued As Integer = station.Get(Function() station.Form.PrintQueue.Count)
        ' The dialog is constructed on the form's thread with the latest Cut-Off Saw run and an
        ' empty finished-goods item code list.
        Dim dlg = station.Get(Function() New FrmOutboundCreate(station.Form, mc, Stand.LatestRun("Cut-Off Saw"), New List(Of FGItemCode)))
        ' ShowDialog blocks, so it is posted, and WaitDialog waits until the dialog is up.
        station.Post(Sub() dlg.ShowDialog())
        station.WaitDialog(Of FrmOutboundCreate)()
        station.Act(Sub()
                        For Each row As DataGridViewRow In dlg.dgvInputs.Rows.Cast(Of DataGridViewRow)().ToList()
                            Dim label As String = CStr(row.Cells(0).Value)
                            If label IsNot Nothing AndAlso entries.ContainsKey(label) Then row.Cells(1).Value = entries(label)
                        Next
                    End Sub)
        station.Post(Sub() dlg.btnCreate.PerformClick())
        ' The center is the failure message, so a timeout names the center that queued nothing.
        Assert.True(Until(Function() station.Get(Function() station.Form.PrintQueue.Count) = queued + 1), center)
        Return station.Get(Function() station.Form.PrintQueue.Last())
    End Function

    ''' <summary>
    ''' The item code each center builds from the same entries; Flooring's lineal feet from board
    ''' feet; whole numbers only in the length details; and the 5–6 digit ticket rule.
    ''' </summary>
    <Fact>
    Public Sub ItemCodesFollowTheCenterAndTicketsHaveFiveOrSixDigits()
        Receive(360001, 500)
        Using station = Processing("Cut-Off Saw")
            Scan(station, "360001")
            Assert.True(Until(Function() Tiles(station, Function() station.Form.tgInbound).Count = 1))
            Dim entries As New Dictionary(Of String, String) From {{"Finished Goods?", "Rough Trim"}, {"Priority?", "High"}, {"Box Height", "AS1"},
                {"Width", "5"}, {"Lengths", "8"}, {"Common Length", "8"}, {"PCs", "1"}, {"LF", "24"}}
            ' One inbound unit of 500 BF serves every center, and each CreateAt call queues a new
            ' label.
            Dim expected As New Dictionary(Of String, String) From {{"Rough Mill", "HighR50008"}, {"Cut-Off Saw", "HighR5000NO_LEN"},
                {"High Speed", "HighRAS1_5000X_8LML"}, {"Rough Mill i", "HighR50008_RI"}}
            For Each center In expected.Keys
                Assert.Equal(expected(center), CreateAt(station, center, entries).ItemCode)
            Next

            ' 100 BF at 4 in wide, SBCDT (2) thick, is 100 x 12 / (4 x 2) = 150 LF.
            Assert.Equal("150", CreateAt(station, "Flooring / Lateral Crosscut", New Dictionary(Of String, String) From {
                {"Finished Goods?", "SBCDT"}, {"BDFT", "100"}, {"Width", "4"}, {"LF", ""}}).LF)

            ' Length details refuse text that only starts with a digit.
            Dim details = station.Get(Function() New FrmFGOutboundDetails("000001"))
            For Each typed In {"12", "12ab", ""}
                ' The event arguments come from their non-public constructor for column 0, row 0
                ' and the typed text. OnCellValidating then runs the grid's handlers, which may
                ' set Cancel.
                Dim check = CType(Activator.CreateInstance(GetType(DataGridViewCellValidatingEventArgs), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance,
                                                           Nothing, {0, 0, CObj(typed)}, Nothing), DataGridViewCellValidatingEventArgs)
                station.Act(Sub() GetType(DataGridView).GetMethod("OnCellValidating", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(details.dgvInputs, {check}))
                ' Only "12ab" is refused; a whole number and empty text both pass.
                Assert.Equal(typed = "12ab", check.Cancel)
            Next
            For Each ticketNumber In {"12345", "123456"}
                ' Exactly five or six digits pass; four or seven digits, or a letter among digits,
                ' are refused.
                Assert.True(station.Get(Function() station.Form.IsFiveOrSixDigitNumber(ticketNumber)))
            Next
            For Each ticketNumber In {"1234", "1234567", "12a45"}
                Assert.False(station.Get(Function() station.Form.IsFiveOrSixDigitNumber(ticketNumber)))
            Next
        End Using
    End Sub

End Class
