' Handles clicks on the main form's tiles, which stand either for labels waiting in PrintQueue or
' for labels already saved on the server. A queued tile opens FrmTicket, and on OK the handler
' numbers the label one past the higher of the server's highest In and Out label numbers. It then
' inserts unit-master rows for the new label and for earlier units with unused material, saves and
' prints the ticket, adds its output to the running total and restyles the tile. Any other tile is
' looked up by its label number and reprinted from the stored ticket when its dialog is confirmed.
' Server failures are logged and shown before the handler returns, and exceptions are caught at
' the end.
Imports DevExpress.XtraEditors
Imports RenleTro.Velvalin.Core
Imports RenleTro.Logger
Imports RenleTro.Windows.Forms

Partial Public Class FrmMain
    Inherits Form

    ''' <summary>
    ''' The tile's Tag decides the path: a tile whose Tag is a label still in PrintQueue goes
    ''' through numbering and saving, and every other tile takes the lookup-and-reprint path below
    ''' the loop. Element 0 is read as the label number and element 1 as the quantity text.
    ''' </summary>
    Private Sub TileItem_ItemClick(ByVal sender As Object, ByVal e As TileItemEventArgs)

        Try

            ' Set only when the tile's Tag matches a queued label, so a saved tile (removed from
            ' the queue further down) falls through to the standard-label lookup on its next
            ' click.
            Dim isQueuedTile As Boolean = False
            Dim clickedTile As TileItem = e.Item
            Dim tileLabelNum As String = clickedTile.Elements(0).Text
            Dim tileQuantityText As String = clickedTile.Elements(1).Text

            ' Maps each queued label to the label object the dialog returned on OK. The Cancel
            ' branch uses it to swap originals for their edited versions in PrintQueue.
            Dim editedLabels As New Dictionary(Of VelvalinLabel, VelvalinLabel)
            Dim DupLabelOrigDetails As New Dictionary(Of VelvalinLabel, VelvalinLabel)

            For Each LabelQueued As VelvalinLabel In PrintQueue.ToList() ' a copy: Remove in FrmTicket takes the label out of PrintQueue
                ' A reference comparison, so only the exact label object stored in the tile's Tag
                ' matches, not an equal copy.
                If LabelQueued Is clickedTile.Tag Then
                    isQueuedTile = True

                    Using tForm As New FrmTicket(Me, LabelQueued, False, False, False, clickedTile, _isAutoClicking)
                        If tForm.ShowDialog() = DialogResult.OK Then

                            ' Recorded before numbering and saving. If the ticket save below
                            ' fails, the entry stays here for a later Cancel on a duplicate match
                            ' in the same loop.
                            editedLabels(LabelQueued) = tForm.mVelvalinLabel

                            'NEED THIS BEFORE INSERTION
                            '************************************************************
                            'SECTION TO CREATE SEQUENTIAL LABEL NUMBERS
                            '************************************************************
                            Dim resHl As New CoreTicketLogResponse

                            ' The In and Out branches run the same two queries and take the same
                            ' maximum, so both directions share one number sequence. A label whose
                            ' Direction is neither value skips numbering and keeps the LabelNum it
                            ' already has.
                            If LabelQueued.Direction = "In" Then

                                'Get the highest line item
                                Dim tHighestLine As Integer = 0
                                Dim HighestLineLabel As Integer = 0
                                ' Fills resHl with the highest label number logged for direction
                                ' In. The reply is then checked in three layers: a usable reply,
                                ' no error (or only "no record"), and a non-blank number.
                                _coreClient.TicketLog_GetHighestLabelNum("In", resHl)
                                ' Goes ahead when a number came back, or when the server reports
                                ' no In records at all. In that case numbering starts from 1.
                                If Not resHl Is Nothing AndAlso (resHl.LabelNum IsNot Nothing OrElse resHl.ErrCode = ErrorCode.DBNoRecord) Then
                                    If Not resHl.IsError OrElse resHl.ErrCode = ErrorCode.DBNoRecord Then
                                        If resHl.ErrCode = ErrorCode.DBNoRecord Then
                                            CurrentLabelNum = 1
                                        Else
                                            ' A blank LabelNum with no error leaves
                                            ' CurrentLabelNum at whatever value it held before
                                            ' this click, and that stale value then takes part in
                                            ' the comparison below.
                                            If Not String.IsNullOrWhiteSpace(resHl.LabelNum) Then
                                                ' A non-numeric LabelNum throws here and ends up in
                                                ' the Catch at the bottom as a critical exception. A
                                                ' value such as "000041" converts to 41 and becomes
                                                ' 42.
                                                CurrentLabelNum = Convert.ToInt32(resHl.LabelNum)
                                                CurrentLabelNum += 1
                                                LabelQueued.LabelNum = CurrentLabelNum.ToString().PadLeft(6, "0")
                                            End If
                                        End If

                                    Else
                                        ' Exiting here disposes the dialog through Using, leaves
                                        ' the label in PrintQueue and leaves the tile unchanged,
                                        ' so the user can click it again.
                                        AppLogger.LogMsg(LogLevel.Error, "Server error getting highest Line Number: {0}", resHl.ErrMsg)
                                        BigMessageBox.Show("Server error retrieving highest label number", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Exit Sub
                                    End If
                                Else
                                    AppLogger.LogMsg(LogLevel.Error, "Server error getting highest Line Number: {0}", resHl.ErrMsg)
                                    BigMessageBox.Show("Server error retrieving highest label number", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If


                                ' Saves the next In number before the Out query overwrites
                                ' CurrentLabelNum.
                                HighestLineLabel = CurrentLabelNum

                                'Now get highest Out item
                                resHl = New CoreTicketLogResponse

                                ' resHl was replaced with a fresh response just above, so an error
                                ' code from the In query cannot leak into the Out checks.
                                _coreClient.TicketLog_GetHighestLabelNum("Out", resHl)
                                If Not resHl Is Nothing AndAlso (resHl.LabelNum IsNot Nothing OrElse resHl.ErrCode = ErrorCode.DBNoRecord) Then

                                    If Not resHl.IsError OrElse resHl.ErrCode = ErrorCode.DBNoRecord Then

                                        If resHl.ErrCode = ErrorCode.DBNoRecord Then
                                            CurrentLabelNum = 1
                                        Else
                                            If Not String.IsNullOrWhiteSpace(resHl.LabelNum) Then
                                                CurrentLabelNum = Convert.ToInt32(resHl.LabelNum)
                                                CurrentLabelNum += 1
                                                LabelQueued.LabelNum = CurrentLabelNum.ToString().PadLeft(6, "0")
                                            End If
                                        End If

                                    Else
                                        AppLogger.LogMsg(LogLevel.Error, "Server error getting highest Line Number: {0}", resHl.ErrMsg)
                                        BigMessageBox.Show("Server error retrieving highest label number", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Exit Sub
                                    End If
                                Else
                                    AppLogger.LogMsg(LogLevel.Error, "Server error getting highest Line Number: {0}", resHl.ErrMsg)
                                    BigMessageBox.Show("Server error retrieving highest label number", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If


                                'Need to compare both
                                tHighestLine = CurrentLabelNum
                                'Now compare which is higher

                                If tHighestLine < HighestLineLabel Then
                                    ' The larger of the two candidates wins. Example: highest In
                                    ' "000041" gives 42 and highest Out "000057" gives 58, so the
                                    ' label becomes "000058". With no In records (1) and highest
                                    ' Out "000009" (10), it becomes "000010".
                                    CurrentLabelNum = HighestLineLabel
                                    LabelQueued.LabelNum = CurrentLabelNum.ToString().PadLeft(6, "0")
                                Else
                                    ' Also taken when both candidates are equal. The number is
                                    ' padded to six digits, matching the six-digit lookup used for
                                    ' standard tiles.
                                    CurrentLabelNum = tHighestLine
                                    LabelQueued.LabelNum = CurrentLabelNum.ToString().PadLeft(6, "0")
                                End If

                            ElseIf LabelQueued.Direction = "Out" Then

                                'Lets try and figure out whats going on:
                                'We need to call this again to get the new highest in In



                                'Get the highest line item
                                Dim tHighestLine As Integer = 0
                                ' Same numbering as the In branch. resHl is not renewed before
                                ' this first query, so it reuses the response created above the
                                ' branch.
                                Dim HighestLineLabel As Integer = 0
                                _coreClient.TicketLog_GetHighestLabelNum("In", resHl)
                                If Not resHl Is Nothing AndAlso (resHl.LabelNum IsNot Nothing OrElse resHl.ErrCode = ErrorCode.DBNoRecord) Then
                                    If Not resHl.IsError OrElse resHl.ErrCode = ErrorCode.DBNoRecord Then
                                        If resHl.ErrCode = ErrorCode.DBNoRecord Then
                                            CurrentLabelNum = 1
                                        Else
                                            If Not String.IsNullOrWhiteSpace(resHl.LabelNum) Then
                                                CurrentLabelNum = Convert.ToInt32(resHl.LabelNum)
                                                CurrentLabelNum += 1
                                                LabelQueued.LabelNum = CurrentLabelNum.ToString().PadLeft(6, "0")
                                            End If
                                        End If

                                    Else
                                        AppLogger.LogMsg(LogLevel.Error, "Server error getting highest Line Number: {0}", resHl.ErrMsg)
                                        BigMessageBox.Show("Server error retrieving highest label number", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Exit Sub
                                    End If
                                Else
                                    AppLogger.LogMsg(LogLevel.Error, "Server error getting highest Line Number: {0}", resHl.ErrMsg)
                                    BigMessageBox.Show("Server error retrieving highest label number", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If

                                ' Holds the next In number while CurrentLabelNum is reused for the
                                ' Out query.
                                HighestLineLabel = CurrentLabelNum

                                'Now get highest Out item
                                resHl = New CoreTicketLogResponse

                                _coreClient.TicketLog_GetHighestLabelNum("Out", resHl)
                                If Not resHl Is Nothing AndAlso (resHl.LabelNum IsNot Nothing OrElse resHl.ErrCode = ErrorCode.DBNoRecord) Then

                                    If Not resHl.IsError OrElse resHl.ErrCode = ErrorCode.DBNoRecord Then

                                        If resHl.ErrCode = ErrorCode.DBNoRecord Then
                                            CurrentLabelNum = 1
                                        Else
                                            If Not String.IsNullOrWhiteSpace(resHl.LabelNum) Then
                                                CurrentLabelNum = Convert.ToInt32(resHl.LabelNum)
                                                CurrentLabelNum += 1
                                                LabelQueued.LabelNum = CurrentLabelNum.ToString().PadLeft(6, "0")
                                            End If
                                        End If

                                    Else
                                        AppLogger.LogMsg(LogLevel.Error, "Server error getting highest Line Number: {0}", resHl.ErrMsg)
                                        BigMessageBox.Show("Server error retrieving highest label number", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Exit Sub
                                    End If
                                Else
                                    AppLogger.LogMsg(LogLevel.Error, "Server error getting highest Line Number: {0}", resHl.ErrMsg)
                                    BigMessageBox.Show("Server error retrieving highest label number", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If


                                'Need to compare both
                                tHighestLine = CurrentLabelNum
                                'Now compare which is higher

                                If tHighestLine < HighestLineLabel Then
                                    ' Takes the higher of the next In and next Out numbers, padded
                                    ' to six digits. CurrentLabelNum keeps that value for the
                                    ' standard-tile fallback below.
                                    CurrentLabelNum = HighestLineLabel
                                    LabelQueued.LabelNum = CurrentLabelNum.ToString().PadLeft(6, "0")
                                Else
                                    CurrentLabelNum = tHighestLine
                                    LabelQueued.LabelNum = CurrentLabelNum.ToString().PadLeft(6, "0")
                                End If

                            End If
                            '************************************************************

                            Dim UnusedMaterialMeas As Integer = 0


                            ' The unused-material figure follows the machine center's output unit:
                            ' LF for FT or LF, BF for BF, and 0 for any other unit.
                            If mMachineCenter.OutputQuantityUnit = "FT" Or mMachineCenter.OutputQuantityUnit = "LF" Then
                                UnusedMaterialMeas = CInt(LabelQueued.LF)
                            ElseIf mMachineCenter.OutputQuantityUnit = "BF" Then
                                UnusedMaterialMeas = CInt(LabelQueued.BF)
                            Else
                                UnusedMaterialMeas = 0
                            End If

                            ' The new label number is passed in both of the first two numeric
                            ' positions. CLng strips the padding, so "000058" becomes 58.
                            Dim UnitMaster As New RenleTro.Velvalin.Core.UnitMaster(_productionRun.ProdRun, CLng(LabelQueued.LabelNum), CLng(LabelQueued.LabelNum), 0, "", UnusedMaterialMeas, mMachineCenter.InputQuantityUnit, "", 0, mMachineCenter.MachineCenter, "", "")


                            Dim UnitRes As CoreResponse

                            ' Only a False return from UnitMaster_Insert stops the handler. The
                            ' ticket has not been saved yet at this point, so the label stays
                            ' queued.
                            If _coreClient.UnitMaster_Insert(UnitMaster, UnitRes) Then
                                If Not UnitRes.IsError Then
                                End If
                            Else
                                BigMessageBox.Show("Failed To Create Label: " & UnitRes.ErrMsg, 0, MsgBoxStyle.Exclamation, MessageBoxIcon.None, ,)
                                AppLogger.LogMsg(LogLevel.Warning, "Error inserting new unit.  Msg: {0}", UnitRes.ErrMsg)
                                Exit Sub
                            End If

                            ' Taken from the quantity text read at click time, before the tile is
                            ' refreshed. It bounds how many earlier units get linked to this
                            ' label.
                            Dim RemainingUnusedMaterial As Integer = ExtractNumber(tileQuantityText)

                            ' Walks _unitMasters in order and links each unit with leftover
                            ' material to the new label number. Example: if the figure above is
                            ' 120 and the amounts are 50, 40 and 60, then 50 is linked (70 left),
                            ' 40 is linked (30 left), and 60 is linked before the loop stops
                            ' because 60 exceeds 30.
                            For Each PrevUnit In _unitMasters

                                ' Units with no leftover get no row, but they still pass the limit
                                ' check below without reducing the remainder.
                                If PrevUnit.UnusedMaterialAmt > 0 Then

                                    Dim NewPreviousUnit As New RenleTro.Velvalin.Core.UnitMaster(_productionRun.ProdRun, CLng(PrevUnit.InboundUnit), CLng(LabelQueued.LabelNum), 0, "", 0, mMachineCenter.InputQuantityUnit, "", 0, mMachineCenter.MachineCenter, "", "")

                                    If _coreClient.UnitMaster_Insert(NewPreviousUnit, UnitRes) Then
                                        If Not UnitRes.IsError Then
                                        End If
                                    Else
                                        BigMessageBox.Show("Failed To Create Label: " & UnitRes.ErrMsg, 0, MsgBoxStyle.Exclamation, MessageBoxIcon.None, ,)
                                        AppLogger.LogMsg(LogLevel.Warning, "Error inserting new unit.  Msg: {0}", UnitRes.ErrMsg)
                                        Exit Sub
                                    End If

                                End If

                                ' The check comes after the insert, so the unit that overruns the
                                ' remainder is still linked. The remainder never goes negative
                                ' because only amounts no larger than it are subtracted.
                                If PrevUnit.UnusedMaterialAmt > RemainingUnusedMaterial Then Exit For

                                RemainingUnusedMaterial -= PrevUnit.UnusedMaterialAmt
                            Next

                            ' Gives every detail row the dialog label's number so that they are
                            ' saved under the same label as the ticket.
                            If Not tForm.mVelvalinLabel.FGDetails Is Nothing Then

                                For i As Integer = 0 To tForm.mVelvalinLabel.FGDetails.Count - 1

                                    tForm.mVelvalinLabel.FGDetails(i).LabelNum = tForm.mVelvalinLabel.LabelNum

                                Next

                            End If

                            Dim r As CoreResponse

                            ' Only after this save succeeds is the label printed, counted and
                            ' taken out of the queue. The unit-master rows above are already
                            ' inserted either way.
                            _coreClient.TicketLog_Insert(tForm.mVelvalinLabel, r)

                            If Not r.IsError Then
                                ' Prints from the label the dialog returned, while the tile text
                                ' below is rebuilt from LabelQueued.
                                _printerControl.SendLabelFormat(BuildVelvalinLabel(tForm.mVelvalinLabel))
                                ScannedLabels.Add(tForm.mVelvalinLabel.LabelNum)
                                clickedTile.AppearanceItem.Normal.BackColor = Color.DarkGreen
                                clickedTile.Checked = True

                                ' Output units other than BF, FT and LF add nothing to TotalOutput
                                ' and consume no material.
                                If mMachineCenter.OutputQuantityUnit = "BF" Then
                                    TotalOutput += CInt(tForm.mVelvalinLabel.BF)
                                    lblUMUsed.Text = "Output Total: " & TotalOutput.ToString & " " & mMachineCenter.OutputQuantityUnit
                                    ' The first argument is True, and the quantity passed is the
                                    ' same one just added to TotalOutput.
                                    ConsumeMaterial(True, CInt(tForm.mVelvalinLabel.BF), Nothing)
                                ElseIf mMachineCenter.OutputQuantityUnit = "FT" Or mMachineCenter.OutputQuantityUnit = "LF" Then
                                    TotalOutput += CInt(tForm.mVelvalinLabel.LF)
                                    lblUMUsed.Text = "Output Total: " & TotalOutput.ToString & " " & mMachineCenter.OutputQuantityUnit
                                    ConsumeMaterial(True, CInt(tForm.mVelvalinLabel.LF), Nothing)
                                End If


                                ' Swaps the tile's first element to the newly assigned number, so
                                ' later clicks look up this label by that number.
                                If clickedTile.Elements.Count > 0 Then clickedTile.Elements(0).Text = LabelQueued.LabelNum

                                If mMachineCenter.OutputQuantityUnit = "FT" Then
                                    tileQuantityText = LabelQueued.LF & " FT"
                                ElseIf mMachineCenter.OutputQuantityUnit = "LF" Then
                                    tileQuantityText = LabelQueued.LF & " LF"
                                ElseIf mMachineCenter.OutputQuantityUnit = "BF" Then
                                    tileQuantityText = LabelQueued.BF & " BF"
                                End If


                                ' Tiles created with only one element get a centered quantity
                                ' element added instead of having a second one updated.
                                If clickedTile.Elements.Count > 1 Then
                                    clickedTile.Elements(1).Text = tileQuantityText
                                Else
                                    Dim newel As New TileItemElement
                                    newel.Text = tileQuantityText
                                    newel.TextAlignment = TileItemContentAlignment.MiddleCenter

                                    clickedTile.Elements.Add(newel)
                                End If

                                clickedTile.AppearanceItem.Normal.Font = New Font("Segoe UI", 11, FontStyle.Regular)
                                clickedTile.Tag = LabelQueued
                                ' Removing the label from the live queue is safe because the loop
                                ' walks a copy. Exit For stops the walk once the tile has been
                                ' handled.
                                PrintQueue.Remove(LabelQueued)
                                Exit For
                            Else
                                ' On a failed save the label stays queued and the tile keeps its
                                ' old look. The loop also continues over any remaining queue
                                ' entries.
                                AppLogger.LogMsg(LogLevel.Error, "Server Error Saving Ticket to Work Group: {0}", r.ErrMsg)
                                BigMessageBox.Show("Error Saving Ticket To Work Group: " & r.ErrMsg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                            End If

                        Else

                            ' editedLabels holds entries only from an earlier match in this same
                            ' click whose ticket save failed. For a single matching label the loop
                            ' does nothing.
                            For Each MappedLabel As KeyValuePair(Of VelvalinLabel, VelvalinLabel) In editedLabels
                                PrintQueue.Remove(MappedLabel.Key)
                                PrintQueue.Add(MappedLabel.Value)
                            Next

                            ' The quantity element is redrawn from the queued label's current LF
                            ' or BF even though nothing was saved. Output units other than FT, LF
                            ' and BF keep the click-time text.
                            If mMachineCenter.OutputQuantityUnit = "FT" Then
                                tileQuantityText = LabelQueued.LF & " FT"
                            ElseIf mMachineCenter.OutputQuantityUnit = "LF" Then
                                tileQuantityText = LabelQueued.LF & " LF"
                            ElseIf mMachineCenter.OutputQuantityUnit = "BF" Then
                                tileQuantityText = LabelQueued.BF & " BF"
                            End If

                            If clickedTile.Elements.Count > 1 Then
                                clickedTile.Elements(1).Text = tileQuantityText
                            Else
                                Dim newel As New TileItemElement
                                newel.Text = tileQuantityText
                                newel.TextAlignment = TileItemContentAlignment.MiddleCenter

                                clickedTile.Elements.Add(newel)
                            End If

                        End If
                    End Using
                End If
            Next

            ' A tile with no label text falls back to CurrentLabelNum, which is the last number
            ' assigned or fetched in this form.
            If Not isQueuedTile Then

                'This is a standard label

                tileLabelNum = If(tileLabelNum = "", CStr(CurrentLabelNum), tileLabelNum)

                Dim r As CoreTicketLogResponse
                ' Tries the six-digit form first. Example: "42" is looked up as "000042". A number
                ' already six or more characters long is sent unchanged.
                _coreClient.TicketLog_GetByLabelNum(tileLabelNum.PadLeft(6, "0"), r)

                If Not r.IsError AndAlso Not r.TicketResponse Is Nothing Then

                    ' Opens the stored ticket from the server, not a queued label. Confirming the
                    ' dialog reprints that stored ticket as it is.
                    Using tForm As New FrmTicket(Me, r.TicketResponse, True, False, False, clickedTile, False)

                        If tForm.ShowDialog() = DialogResult.OK Then

                            _printerControl.SendLabelFormat(BuildVelvalinLabel(r.TicketResponse))

                        End If

                    End Using

                    Exit Sub
                End If

                ' Falls back to a five-digit form ("42" becomes "00042") for labels stored with
                ' shorter numbers. r is overwritten, so only this second reply's ErrMsg reaches
                ' the error box.
                _coreClient.TicketLog_GetByLabelNum(tileLabelNum.PadLeft(5, "0"), r)


                If Not r.IsError AndAlso Not r.TicketResponse Is Nothing Then

                    Using tForm As New FrmTicket(Me, r.TicketResponse, True, False, False, clickedTile, False)

                        If tForm.ShowDialog() = DialogResult.OK Then

                            _printerControl.SendLabelFormat(BuildVelvalinLabel(r.TicketResponse))

                        End If

                    End Using

                    Exit Sub

                Else

                    ' Reached only when neither padded form found a ticket. Nothing is printed or
                    ' changed.
                    BigMessageBox.Show("Could not find labelnum " & tileLabelNum & vbNewLine & r.ErrMsg, "Error", MessageBoxButtons.OK, MessageBoxIcon.None)

                End If

            End If


        Catch ex As Exception
            ' Exceptions whose message contains "already running" are dropped without a message or
            ' a log entry. Every other exception is shown and logged at Warning level.
            If Not ex.Message.Contains("already running") Then
                BigMessageBox.Show("CRITICAL EXCEPTION: " & ex.Message, 0, MsgBoxStyle.Exclamation, MessageBoxIcon.None)
                AppLogger.LogMsg(LogLevel.Warning, "Critical Error.  Message: {0}", ex.Message)
            End If
        End Try


    End Sub

End Class
