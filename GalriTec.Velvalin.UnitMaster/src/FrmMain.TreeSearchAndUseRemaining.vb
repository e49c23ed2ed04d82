' Handles the main form's unit master search view and its "use remaining" action. A search by a
' five- or six-digit inbound number, or by a date range, fetches unit master records from the Core
' client, drops repeated root records, and passes them to BuildRelationshipTree. That method
' groups the records by inbound number and, through AddChildRelations, recursively nests each
' output under the input it came from. Clicking a tree node looks that label up, trying five-digit
' and then six-digit padding, and can resend it to the printer; connection changes are moved onto
' the UI thread before the status label changes, and the use-remaining button turns the current
' inbound tile's leftover material into an output tile and clicks it.
Imports RenleTro.Velvalin.Core
Imports RenleTro.Logger
Imports RenleTro.Windows.Forms

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Private Members"

    ''' <summary>
    ''' Startup is pinned to 0 and each later member takes the next integer, WaitingForProductionRun
    ''' = 1 through Connecting = 6, so inserting or reordering members shifts the numbers of every
    ''' member after it.
    ''' </summary>
    Public Enum SysState
        Startup = 0
        [WaitingForProductionRun]
        Processing
        Summary
        Menu
        Fault
        Connecting
    End Enum

#End Region
#Region "Form Events"
    ''' <summary>
    ''' May be raised on any thread; BeginInvoke queues the same call onto the UI thread without
    ''' waiting, and that second pass takes the Else branch to update mCoreConnected and the label.
    ''' </summary>
    Private Sub OnConnectionStatusChanged(sender As Object, connected As Boolean)
        Try
            ' If the sender is on another thread, invoke this method on the UI thread.
            If Me.InvokeRequired = True Then
                Me.BeginInvoke(New CoreClientControl.ConnectionStatusChangedDelegate(AddressOf OnConnectionStatusChanged), New Object() {sender, connected})
            Else
                AppLogger.LogMsg(LogLevel.DEBUG, "Connection Status Changed to {0}", connected.ToString)

                ' Otherwise, update the UI:
                mCoreConnected = connected
                If mCoreConnected Then
                    ' Checking the current color first logs only a real transition, so repeated
                    ' "connected" reports leave a single activity entry.
                    If lblCoreStatus.BackColor <> Color.LimeGreen Then ActivityLogger.Log("CORE IS CONNECTED")

                    ' The label's Tag holds a format string with a {0} slot that receives the
                    ' status word.
                    lblCoreStatus.Text = String.Format(lblCoreStatus.Tag.ToString, "Connected")
                    lblCoreStatus.BackColor = Color.LimeGreen
                    lblCoreStatus.ForeColor = Color.Black
                Else
                    If lblCoreStatus.BackColor <> Color.Red Then ActivityLogger.Log("CORE DISCONNECTED")

                    lblCoreStatus.Text = String.Format(lblCoreStatus.Tag.ToString, "Disconnected")
                    lblCoreStatus.BackColor = Color.Red
                    lblCoreStatus.ForeColor = Color.White
                End If
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "Error in OnConnectionStatusChanged: {0}", ex.Message & vbCrLf & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' VB's / is floating-point division, so 1 of 3 gives 33.33 and prints "33%", 2 of 3 rounds to
    ''' "67%", and a zero total returns "- -" without dividing.
    ''' </summary>
    Public Function GetPercentageString(ByVal part As Integer, ByVal total As Integer) As String
        Try
            If total = 0 Then
                Return "- -"
            Else
                Return ((part / total) * 100).ToString("0") & "%"
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.NOTICE, "Error getting percentage string: {0}", ex.Message)
        End Try
    End Function
    Private Sub OnMachineCenterChanged(sender As Object, e As EventArgs) Handles cbMachineCenters.SelectedIndexChanged
        ' Acts only when the selection differs from the configured machine center, and saves the
        ' current production run before anything switches.
        If (Not (cbMachineCenters.SelectedItem = App.Configuration.MachineCenter)) Then
            SaveProductionRun()

            ' A blank selection skips the config write and the lookup but still falls through to
            ' ChangeState below.
            If Not String.IsNullOrWhiteSpace(CStr(cbMachineCenters.SelectedItem)) Then
                App.Configuration.MachineCenter = cbMachineCenters.SelectedItem.ToString()
                App.Configuration.Write()

                ' Find the Matching Machine Center in the list that we loaded from Core
                ' and set mMachineCenter to this.  

                For Each center As MachineCenter In _machineCenters
                    ' There is no Exit For, so if several centers share the name the last match
                    ' wins; if none matches, mMachineCenter keeps its previous value.
                    If center.MachineCenter = cbMachineCenters.SelectedItem.ToString() Then
                        Me.mMachineCenter = center
                    End If
                Next

            End If
            ChangeState(SysState.Processing)
        End If
    End Sub

    Public Function IsFiveOrSixDigitNumber(input As String) As Boolean
        Try

            ' Only plain digits pass, so "-1234" and "12.34" do not. A Nothing input throws, and
            ' the function returns False after logging.
            If input.Length = 5 OrElse input.Length = 6 Then
                If input.All(AddressOf Char.IsDigit) Then
                    Return True
                End If
            End If
            Return False

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.NOTICE, "Error in IsFiveOrSixDigitNumber {0}", ex.Message)
        End Try
    End Function

    Private Sub OnSearchClicked(sender As Object, e As EventArgs) Handles btnSearch.Click
        Try
            ' If you type a ticket number in the textbox, it will show all the tickets that that ticket is an ancestor of. 
            ' Otherwise, it will show all tickets that were output between two dates. 
            If Not String.IsNullOrWhiteSpace(txTicketNum.Text) Then
                ' The length and digit check runs before CLng, so only five or six plain digits
                ' ever reach the conversion.
                If IsFiveOrSixDigitNumber(txTicketNum.Text) Then
                    Dim rr As CoreUnitMasterResponse : _coreClient.UnitMaster_GetByInboundUnit(CLng(txTicketNum.Text), rr)
                    If Not rr.IsError AndAlso rr.UnitMasterList IsNot Nothing Then
                        If rr.UnitMasterList.Count > 0 Then
                            Dim InboundTickets As New List(Of String)
                            Dim UnitMasters As New List(Of RenleTro.Velvalin.Core.UnitMaster)
                            For Each item As RenleTro.Velvalin.Core.UnitMaster In rr.UnitMasterList
                                ' Skips a root record, one whose input equals its output, when its
                                ' inbound number was already collected, so material entered more
                                ' than once gives one root; every kept record's inbound number is
                                ' added, roots or not.
                                If Not (item.InboundUnit = item.OutboundUnit AndAlso InboundTickets.Contains(item.InboundUnit)) Then
                                    InboundTickets.Add(item.InboundUnit)
                                    UnitMasters.Add(item)
                                End If
                            Next
                            BuildRelationshipTree(UnitMasters)
                        Else
                            treeUnitRelationships.Nodes.Clear()
                            BigMessageBox.Show(String.Format("No Unit Masters Found.", vbCrLf, vbCrLf), vbNullString, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, 0)
                        End If
                    End If
                Else
                    treeUnitRelationships.Nodes.Clear()
                    BigMessageBox.Show(String.Format("Invalid Ticket Number.", vbCrLf, vbCrLf), vbNullString, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, 0)
                End If

            Else
                Dim tmpStartDate As Date = dtpStartDate.Value.Date
                ' The start is midnight of the start day and the end is one tick before midnight
                ' after the end day, so picking the 3rd to the 5th covers all of the 3rd through
                ' 23:59:59.9999999 on the 5th.
                Dim tmpEndDate As Date = dtpEndDate.Value.Date.AddDays(1).AddTicks(-1)

                Dim rr As CoreUnitMasterResponse : _coreClient.UnitMaster_GetByDateRange(tmpStartDate, tmpEndDate, rr)
                If Not rr.IsError AndAlso rr.UnitMasterList IsNot Nothing Then
                    If rr.UnitMasterList.Count > 0 Then
                        Dim InboundTickets As New List(Of String)
                        Dim UnitMasters As New List(Of RenleTro.Velvalin.Core.UnitMaster)
                        For Each item As RenleTro.Velvalin.Core.UnitMaster In rr.UnitMasterList
                            If Not (item.InboundUnit = item.OutboundUnit AndAlso InboundTickets.Contains(item.InboundUnit)) Then
                                InboundTickets.Add(item.InboundUnit)
                                UnitMasters.Add(item)
                            End If
                        Next
                        ' The output process filter runs after the duplicate pass and only in the
                        ' date branch; a number search ignores it.
                        If Not String.IsNullOrWhiteSpace(cbOutputProcess.SelectedItem) Then
                            UnitMasters = UnitMasters.Where(Function(unit) unit.OutputProcess = cbOutputProcess.SelectedItem).ToList()
                        End If
                        BuildRelationshipTree(UnitMasters)
                    Else
                        treeUnitRelationships.Nodes.Clear()
                        BigMessageBox.Show(String.Format("No Unit Masters Found.", vbCrLf, vbCrLf), vbNullString, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, 0)
                    End If
                Else
                    ' An error response just clears the tree, with no message shown.
                    treeUnitRelationships.Nodes.Clear()
                End If
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "Error Searching Zip Code: {0}", ex.Message & vbCrLf & ex.ToString)
        End Try

    End Sub

    Private Sub OnTreeNodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles treeUnitRelationships.NodeMouseClick
        Try
            ' Only handle left-clicks and clicks on the node text.
            If e.Button <> MouseButtons.Left OrElse Not e.Node.Bounds.Contains(e.Location) Then
                Return
            End If

            Dim ticketNumber As String = e.Node.Text
            ' Regex to match numeric portion of the ticket string.
            Dim numberRegex As New System.Text.RegularExpressions.Regex("\d+")
            ' Takes the first run of digits in the node text, e.g. "Material Entered: 00123" gives
            ' "00123".
            Dim match As System.Text.RegularExpressions.Match = numberRegex.Match(ticketNumber)
            If match.Success Then
                ' Convert the numeric string to an integer (trimming leading zeros) and back into a string.
                ticketNumber = Integer.Parse(match.Value).ToString()
                ticketNumber = ticketNumber.PadLeft(5, "0"c)

                Dim ar As CoreTicketLogResponse
                _coreClient.TicketLog_GetByLabelNum(ticketNumber, ar)

                If ar.IsError = False AndAlso ar.TicketResponse IsNot Nothing Then
                    Using itemform As New FrmTicket(Me, ar.TicketResponse, True, True, True, Nothing, False)
                        ' Pressing OK in the ticket dialog sends that label's format to the
                        ' printer again.
                        If itemform.ShowDialog = Windows.Forms.DialogResult.OK Then
                            _printerControl.SendLabelFormat(BuildVelvalinLabel(ar.TicketResponse))
                        End If
                    End Using
                Else
                    ' Retries the same number padded to six digits, e.g. "00123" becomes "000123"
                    ' and "12345" becomes "012345".
                    ticketNumber = ticketNumber.PadLeft(6, "0"c)

                    _coreClient.TicketLog_GetByLabelNum(ticketNumber, ar)

                    If ar.IsError = False AndAlso ar.TicketResponse IsNot Nothing Then
                        Using itemform As New FrmTicket(Me, ar.TicketResponse, True, True, True, Nothing, False)
                            If itemform.ShowDialog = Windows.Forms.DialogResult.OK Then
                                _printerControl.SendLabelFormat(BuildVelvalinLabel(ar.TicketResponse))
                            End If
                        End Using
                    Else
                        BigMessageBox.Show("Unable to get details for selected label: " & ticketNumber & vbCrLf & ar.ErrMsg, vbNullString, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1, 0)
                    End If
                End If
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "Error in NodeMouseClick: {0}", ex.Message & vbCrLf & ex.ToString)
        End Try
    End Sub

    Private Sub BuildRelationshipTree(unitMasters As List(Of RenleTro.Velvalin.Core.UnitMaster))
        Try
            treeUnitRelationships.Nodes.Clear()

            ' Create a dictionary with keys as ticket numbers
            ' that map to a list of unit masters that use the ticket as input.
            Dim tickets As New Dictionary(Of Long, List(Of RenleTro.Velvalin.Core.UnitMaster))
            For Each unit As RenleTro.Velvalin.Core.UnitMaster In unitMasters
                ' The dictionary is keyed by Long, so the string inbound number is converted on
                ' every lookup and "00123" and "123" share key 123; a non-numeric value raises a
                ' conversion error, which is logged before any root node is added.
                Dim key As String = unit.InboundUnit
                ' A list is created only for a new key, and every unit is then appended, so one
                ' inbound number can map to many outputs.
                If Not tickets.ContainsKey(key) And Not tickets.ContainsKey(key.TrimStart("0"c)) Then
                    tickets(key) = New List(Of RenleTro.Velvalin.Core.UnitMaster)()
                End If
                tickets(key).Add(unit)
            Next

            ' Loop over each root node (unit master whose input equals its output).
            For Each rootUnit As RenleTro.Velvalin.Core.UnitMaster In unitMasters.Where(Function(u) u.InboundUnit = u.OutboundUnit)
                Dim rootTicket As String = rootUnit.InboundUnit
                ' Create the root node.
                Dim rootNode As TreeNode = treeUnitRelationships.Nodes.Add(rootTicket, $"Material Entered: {rootTicket}")
                ' Use a local HashSet to avoid cycles in this branch's recursion.
                AddChildRelations(rootNode, CLng(rootUnit.OutboundUnit), tickets, New HashSet(Of Long)())
            Next
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "Error building relationship tree: {0}", ex.Message & vbCrLf & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Depth-first: for each record consuming parentTicket, adds a node for its output and recurses
    ''' on that output. Because seen is shared across siblings and depths within one root, an output
    ''' reachable by two paths is shown only under the first path visited, and a loop such as A to B
    ''' to A stops.
    ''' </summary>
    Private Sub AddChildRelations(parentNode As TreeNode, parentTicket As Long, tickets As Dictionary(Of Long, List(Of RenleTro.Velvalin.Core.UnitMaster)), seen As HashSet(Of Long))
        Try
            ' Look up child unit masters that use 'parentTicket' as their input.
            If tickets.ContainsKey(parentTicket) Then
                For Each outputUnit As RenleTro.Velvalin.Core.UnitMaster In tickets(parentTicket)
                    Dim inboundUnit As String = outputUnit.InboundUnit
                    Dim outboundUnit As String = outputUnit.OutboundUnit

                    Try
                        ' Any exception from this formatting is swallowed, and the raw strings
                        ' read above are kept.
                        inboundUnit = outputUnit.InboundUnit.ToString("0")
                        outboundUnit = outputUnit.OutboundUnit.ToString("0")

                    Catch ex As Exception
                    End Try

                    ' Only add if not already processed in this branch and the pair is not identical.
                    If Not seen.Contains(outboundUnit) AndAlso inboundUnit <> outboundUnit Then
                        ' Add current label to the set of seen labels for this branch.
                        seen.Add(outboundUnit)

                        ' Records whose input equals their output are left out so a root never
                        ' lists itself as its own child; the node's text carries the output number
                        ' that OnTreeNodeMouseClick later reads back.
                        Dim childNode As TreeNode = parentNode.Nodes.Add(outboundUnit, $"Material Entered: {outboundUnit}")
                        ' Recursively add children.
                        AddChildRelations(childNode, outboundUnit, tickets, seen)
                    End If
                Next
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "Error adding child relations: {0}", ex.Message & vbCrLf & ex.ToString)
        End Try
    End Sub


#End Region
#Region "Private Functions"
    Private Sub OnBarcodeSubmitted(sender As Object, e As EventArgs) Handles btnBarcode.Click

        ' The barcode text goes to ProcessScannedTicket unchanged, with no trimming or checks
        ' here.
        ProcessScannedTicket(teBarcode.Text)
    End Sub
    Private Sub OnAddOutputClicked(sender As Object, e As EventArgs) Handles btnUseRemaining.Click
        Try
            Dim inboundTile As Boolean = False
            Dim InboundTxT As String = ""

            ' The loop leaves InboundTxT holding the text of the last inbound tile; inboundTile
            ' only records whether any tile exists.
            For Each item As DevExpress.XtraEditors.TileItem In tgInbound.Items
                InboundTxT = item.Text
                inboundTile = True
            Next

            If Not inboundTile = True Then
                BigMessageBox.Show(String.Format("You need to input two {0}s to initiate the production run. Please input another {0}.", mMachineCenter.InputQuantityUnit), "Input {0}", MessageBoxIcon.Exclamation, MessageBoxIcon.None, MessageBoxDefaultButton.Button1, 0)
                Return
            End If

            ' Zero or a negative MaterialAmtLeft means nothing is left to add, so the action stops
            ' here.
            If Not (MaterialAmtLeft > 0) Then
                BigMessageBox.Show(String.Format("There is not any {0} left to use as an additive. Please input another {0}", mMachineCenter.InputQuantityUnit), "Nothing To Use", MessageBoxIcon.Exclamation, MessageBoxIcon.None, MessageBoxDefaultButton.Button1, 0)
                Return
            End If

            Dim getInputTicket As CoreTicketLogResponse = Nothing

            _coreClient.TicketLog_GetByLabelNum(InboundTxT, getInputTicket)
            Dim ticket As VelvalinLabel = getInputTicket.TicketResponse

            If ticket Is Nothing Then
                BigMessageBox.Show(String.Format("Error researching for label, {0}, failed!", InboundTxT), "Failed Ticket Lookup", MessageBoxIcon.Exclamation, MessageBoxIcon.None, MessageBoxDefaultButton.Button1, 0)
                Return
            End If

            ' The fetched label becomes the template for the new output tile: its number is
            ' replaced with "Input" and both centers are set to the current machine center.
            ticket.LabelNum = "Input"
            ticket.MachineCenter = mMachineCenter.MachineCenter
            ticket.WorkCenter = mMachineCenter.MachineCenter

            ' LF and SF both store the amount in the LF field and BF uses the BF field; any other
            ' output unit adds no tile, so the click below lands on whatever tile was already
            ' last, and with an empty group the index -1 raises an exception that is logged.
            If mMachineCenter.OutputQuantityUnit = "LF" Or mMachineCenter.OutputQuantityUnit = "SF" Then
                ticket.LF = MaterialAmtLeft.ToString()
                AddOutboundTile(ticket.LF & " " & mMachineCenter.OutputQuantityUnit, ticket, False)
            ElseIf mMachineCenter.OutputQuantityUnit = "BF" Then
                ticket.BF = MaterialAmtLeft.ToString
                AddOutboundTile(ticket.BF & " " & mMachineCenter.OutputQuantityUnit, ticket, False)
            End If

            ' _isAutoClicking is true only while the simulated click on the last tile runs, so
            ' code reached from that click can tell it apart from a user's click.
            _isAutoClicking = True
            tgOutbound.Items(tgOutbound.Items.Count - 1).PerformItemClick()
            _isAutoClicking = False

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "Error clicking Use Remaining: {0}", ex.Message & vbCrLf & ex.ToString)
        End Try
    End Sub
#End Region
End Class
