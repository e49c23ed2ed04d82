Imports System.Threading
Imports GalriTec.Velvalin.UnitMaster
Imports RenleTro.Velvalin.Core

''' <summary>
''' J10 tree viewer and J11 options, through FrmMain's menu items and the dialogs they open.
''' </summary>
<Collection("CoreScanner")>
Public Class TreeViewerOptionsTests
    Implements IClassFixture(Of StationFixture)

    ''' <summary>
    ''' Shared fixture from the CoreScanner collection: its Probe writes the unit and ticket rows
    ''' the tests search for, and its Labels list is where reprinted labels show up.
    ''' </summary>
    Private ReadOnly Stand As StationFixture

    Public Sub New(fixture As StationFixture)
        Stand = fixture
        ' Precondition for every test in the class: the core scanner port must already be assigned
        ' by the fixture before any station is started.
        Assert.True(CoreScannerPort.Port > 0)
    End Sub

    ''' <summary>
    ''' Rows as a run writes them: the new unit's own row, and a row from the unit it came from.
    ''' </summary>
    Private Sub AddUnit(parent As Long, unit As Long, process As String, Optional stamp As Date = Nothing)
        Dim r As CoreResponse = Nothing
        For Each row In {New RenleTro.Velvalin.Core.UnitMaster("R1", unit, unit, 0, "", 10, "BF", "", 0, process, "", ""),
                         New RenleTro.Velvalin.Core.UnitMaster("R1", parent, unit, 0, "", 0, "BF", "", 0, process, "", "")}
            If stamp <> Nothing Then row.TimeStamp = stamp
            Assert.True(Stand.Probe.UnitMaster_Insert(row, r))
        Next
    End Sub

    ''' <summary>
    ''' Flattens the tree depth-first, each child right after its parent, and prefixes each text
    ''' with one dot per level. For example, 200002 under 200001 under 100001 is at level 2 and
    ''' becomes "..Material Entered: 200002".
    ''' </summary>
    Private Shared Function Nodes(tree As TreeView) As String()
        Dim walk As Func(Of TreeNodeCollection, IEnumerable(Of String)) =
            Function(c) c.Cast(Of TreeNode)().SelectMany(Function(n) {New String("."c, n.Level) & n.Text}.Concat(walk(n.Nodes)))
        Return walk(tree.Nodes).ToArray()
    End Function

    <Fact>
    Public Sub TreeViewerSearchesByTicketAndByDateAndReprintsANode()
        AddUnit(100001, 200001, "Cut-Off Saw")
        AddUnit(200001, 200002, "High Speed")
        AddUnit(100002, 300001, "Cut-Off Saw", Date.Today.AddDays(-10))
        Dim r As CoreResponse = Nothing
        ' Gives unit 200002 a ticket log entry, so clicking its node later has a ticket to open
        ' and reprint.
        Assert.True(Stand.Probe.TicketLog_Insert(New VelvalinLabel With {.LabelNum = "200002", .Direction = "Out", .ItemCode = "HS1", .ProductSize = "4/4",
                                                  .LF = "90", .BF = "120", .PC = "9", .Lengths = "10", .Vendor = "", .WorkCenter = "High Speed", .Type = "FG"}, r))
        Using station As New Station()
            Dim f = station.Form
            Assert.True(station.WaitState(FrmMain.SysState.WaitingForProductionRun))
            station.Act(Sub() f.mnuTreeViewer.PerformClick())
            ' Tree viewer mode is checked by its visible side effects: the main tab control shows
            ' the tree page, the exit button appears and the start-run button is hidden.
            Assert.True(station.Get(Function() f.TabControlMain.Visible AndAlso f.TabControlMain.SelectedTabPage Is f.tbpTreeViewer AndAlso f.btnExitTreeView.Visible AndAlso Not f.btnStartProductionRun.Visible))
            Assert.Contains("Cut-Off Saw", station.Get(Function() f.cbOutputProcess.Items.Cast(Of String)().ToArray()))

            ' A ticket lists every unit that descends from it; each unit's own row is a root too.
            Dim byTicket = station.Get(Function()
                                           f.txTicketNum.Text = "100001"
                                           f.btnSearch.PerformClick()
                                           Return Nodes(f.treeUnitRelationships)
                                       End Function)
            ' The ticket search returns three roots. The first is 100001 with its whole chain of
            ' descendants. The other two are the self-rows of 200001 and 200002, each with
            ' whatever descends from it.
            Assert.Equal({"Material Entered: 100001", ".Material Entered: 200001", "..Material Entered: 200002",
                          "Material Entered: 200001", ".Material Entered: 200002", "Material Entered: 200002"}, byTicket)

            ' Posted, because the search raises a message box that AnswerMessage then reads and
            ' answers. A ticket with letters in it is refused, and the tree is left empty rather
            ' than keeping the earlier result.
            station.Post(Sub()
                             f.txTicketNum.Text = "12ab"
                             f.btnSearch.PerformClick()
                         End Sub)
            Assert.Contains("Invalid Ticket Number.", station.AnswerMessage())
            Assert.Empty(station.Get(Function() Nodes(f.treeUnitRelationships)))

            ' No ticket: the units of the period made by the chosen process (300001 is older).
            Dim byDate = station.Get(Function()
                                         f.txTicketNum.Text = ""
                                         f.dtpStartDate.Value = Date.Today
                                         f.dtpEndDate.Value = Date.Today
                                         f.cbOutputProcess.SelectedItem = "Cut-Off Saw"
                                         f.btnSearch.PerformClick()
                                         Return Nodes(f.treeUnitRelationships)
                                     End Function)
            ' 200002 is excluded because its process is High Speed, and 300001 because its stamp
            ' is ten days before the period. That leaves only 200001.
            Assert.Equal({"Material Entered: 200001"}, byDate)

            ' Clicking a node opens its ticket; OK prints it again.
            station.Act(Sub()
                            f.txTicketNum.Text = "200001"
                            f.btnSearch.PerformClick()
                        End Sub)
            station.Post(Sub()
                             Dim tree = f.treeUnitRelationships
                             ' The tree is expanded so the child node is laid out. The click point
                             ' sits inside its bounds: 2 pixels from the left edge, at half its
                             ' height.
                             tree.ExpandAll()
                             Dim node = tree.Nodes(0).Nodes(0)
                             Dim at = New Point(node.Bounds.X + 2, node.Bounds.Y + node.Bounds.Height \ 2)
                             ' TreeView has no public way to click a node, so the protected
                             ' OnNodeMouseClick is invoked by reflection with a left click at that
                             ' point. The click then reaches the form's handler.
                             GetType(TreeView).GetMethod("OnNodeMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                                 Invoke(tree, {New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, at.X, at.Y)})
                         End Sub)
            Dim ticket = station.WaitDialog(Of FrmTicket)()
            Assert.Equal("200002", station.Get(Function() ticket.lblTicketNum.Text))
            station.Act(Sub() ticket.Button1.PerformClick())
            ' The reprint is asynchronous, so the test polls the fixture's labels for up to 20
            ' seconds.
            Assert.True(SpinWait.SpinUntil(Function() Stand.Labels().Contains("200002"), 20000), "label not reprinted")

            station.Act(Sub() f.btnExitTreeView.PerformClick())
            ' Leaving the tree viewer reverses each visibility change checked on entry.
            Assert.True(station.Get(Function() Not f.TabControlMain.Visible AndAlso f.btnStartProductionRun.Visible AndAlso Not f.btnExitTreeView.Visible))
        End Using
    End Sub

    ''' <summary>
    ''' Menu click, then password prompt, then options dialog. The password passed must be the one
    ''' currently set; otherwise no FrmOptions opens and WaitDialog does not return it.
    ''' </summary>
    Private Shared Function OpenOptions(station As Station, password As String) As FrmOptions
        station.Post(Sub() station.Form.mnuOptions.PerformClick())
        Dim prompt = station.WaitDialog(Of FrmEnterPassword)()
        station.Act(Sub()
                        prompt.txtPassword.Text = password
                        prompt.btnOK.PerformClick()
                    End Sub)
        Return station.WaitDialog(Of FrmOptions)()
    End Function

    Private Shared Function PrinterControlOf(station As Station) As PrinterControl
        ' Reads FrmMain's private printer control field on the form's thread. Callers compare the
        ' returned reference to detect that the control was replaced.
        Return station.Get(Function() CType(GetType(FrmMain).GetField("_printerControl", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(station.Form), PrinterControl))
    End Function

    <Fact>
    Public Sub OptionsShowAndSaveTheSettingsAndRestartThePrinter()
        Using station As New Station()
            Dim f = station.Form
            Assert.True(station.WaitState(FrmMain.SysState.WaitingForProductionRun))
            ' Captured before any change, so that after saving, a different instance shows the
            ' printer was restarted.
            Dim printer = PrinterControlOf(station)
            Dim o = OpenOptions(station, "velvalin")
            station.Act(Sub()
                            Assert.Equal("NetTcpBinding_ICoreService", o.txtCoreEndpoint.Text)
                            Assert.Equal("127.0.0.1", o.txtPrinterIPAddress.Text)
                            Assert.Equal(6D, o.nudLabelLength.Value)
                            ' Of the nine machine centers listed, seven start checked.
                            Assert.Equal(9, o.chkMachineCenters.Items.Count)
                            Assert.Equal(7, o.chkMachineCenters.CheckedItems.Count)
                        End Sub)
            station.Post(Sub() o.btnPrinterPing.PerformClick())
            Assert.Contains("Printer is Online and Accessible", station.AnswerMessage())

            station.Act(Sub()
                            o.txtCoreEndpoint.Text = "CoreNowhere"
                            o.txtPrinterIPAddress.Text = "127.0.0.2"
                            o.nudLabelLength.Value = 4
                            o.cbEnableVerboseLogging.Checked = True
                            ' Leaves only two centers checked, in list order. The saved setting is
                            ' those names joined by a comma in that order, and the main form's
                            ' machine center list is rebuilt to match.
                            For i = 0 To o.chkMachineCenters.Items.Count - 1
                                o.chkMachineCenters.SetItemChecked(i, {"Rough Mill", "Cut-Off Saw"}.Contains(o.chkMachineCenters.Items(i)))
                            Next
                            o.btnOK.PerformClick()
                        End Sub)
            ' Waits for the dialog to close after OK before reading the settings back.
            Assert.True(SpinWait.SpinUntil(Function() Not station.Get(Function() o.Visible), 20000))
            ' Loads the settings from storage rather than using the in-memory App.Configuration,
            ' so the assert proves they were written.
            Dim saved = AppConfiguration.Load()
            Assert.Equal({"CoreNowhere", "127.0.0.2", "812", "True", "Rough Mill,Cut-Off Saw"},
                         {saved.CoreEndPointName, saved.Printer_IP_Address, CStr(saved.LabelLength), CStr(saved.VerboseLoggingEnabled), saved.AllowedMachineCenters})
            ' The new PrinterControl is created asynchronously after OK, so the test polls until
            ' the reference changes, then checks it took the new address.
            Assert.True(SpinWait.SpinUntil(Function() PrinterControlOf(station) IsNot printer, 20000), "printer control not restarted")
            Assert.Equal("127.0.0.2", PrinterControlOf(station).PrinterAddress)
            Assert.Equal({"Rough Mill", "Cut-Off Saw"}, station.Get(Function() f.cbMachineCenters.Items.Cast(Of String)().ToArray()))
        End Using
    End Sub

    <Fact>
    Public Sub OptionsRefuseABlankEndpointAndAMalformedPrinterAddress()
        Using station As New Station()
            Assert.True(station.WaitState(FrmMain.SysState.WaitingForProductionRun))
            Dim o = OpenOptions(station, "velvalin")
            station.Post(Sub()
                             ' A single space counts as blank. The refusal message names the core
                             ' endpoint field.
                             o.txtCoreEndpoint.Text = " "
                             o.btnOK.PerformClick()
                         End Sub)
            Assert.Contains("core endpoint", station.AnswerMessage())
            station.Post(Sub()
                             o.txtCoreEndpoint.Text = "NetTcpBinding_ICoreService"
                             ' The endpoint is restored first so that only the printer address can
                             ' fail, and an address with three parts is refused. After both
                             ' refusals the dialog stays open, and Cancel leaves the configuration
                             ' as it was.
                             o.txtPrinterIPAddress.Text = "10.0.0"
                             o.btnOK.PerformClick()
                         End Sub)
            Assert.Contains("printer IP Address", station.AnswerMessage())
            Assert.True(station.Get(Function() o.Visible))
            station.Act(Sub() o.btnCancel.PerformClick())
            Assert.Equal({"NetTcpBinding_ICoreService", "127.0.0.1"}, {App.Configuration.CoreEndPointName, App.Configuration.Printer_IP_Address})
        End Using
    End Sub

    <Fact>
    Public Sub ChangedPasswordIsTheOnlyOneTheOptionsPromptTakes()
        Using station As New Station()
            Assert.True(station.WaitState(FrmMain.SysState.WaitingForProductionRun))
            Dim o = OpenOptions(station, "velvalin")
            station.Act(Sub()
                            ' The new password is typed twice and must match. It is set in the
                            ' security section while the dialog is open, and Cancel afterwards
                            ' does not undo it.
                            o.btnSecurity.PerformClick()
                            o.txtCurrentPassword.Text = "velvalin"
                            o.txtNewPassword1.Text = "sawdust"
                            o.txtNewPassword2.Text = "sawdust"
                            o.btnSetNewPassword.PerformClick()
                            o.btnCancel.PerformClick()
                        End Sub)

            ' The old password is refused with a message box and no options.
            station.Post(Sub() station.Form.mnuOptions.PerformClick())
            Dim prompt = station.WaitDialog(Of FrmEnterPassword)()
            station.Act(Sub()
                            prompt.txtPassword.Text = "velvalin"
                            prompt.btnOK.PerformClick()
                        End Sub)
            ' The refusal is a plain message box with no dialog type of its own, so the test finds
            ' it among the open forms by its title. It polls for up to 20 seconds.
            Dim box As Form = Nothing
            Assert.True(SpinWait.SpinUntil(Function()
                                               box = station.Get(Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Text = "Invalid Password"))
                                               Return box IsNot Nothing
                                           End Function, 20000), "wrong password not refused")
            station.Act(Sub() box.Close())
            ' Closing the refusal must not lead on to the options dialog.
            Assert.False(station.Get(Function() Application.OpenForms.OfType(Of FrmOptions)().Any()))

            ' Only the new password now opens the options. Cancel leaves every setting unchanged.
            Dim again = OpenOptions(station, "sawdust")
            station.Act(Sub() again.btnCancel.PerformClick())
        End Using
    End Sub

End Class
