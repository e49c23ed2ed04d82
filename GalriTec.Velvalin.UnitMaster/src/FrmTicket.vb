''' <summary>
''' Touch-screen view and editor for one finished-goods label. Tab page 1 shows the label as text
''' and tab page 2 is the edit grid. The caller sets mVelvalinLabel, mfrmMain and mClickedTile before
''' showing the form, because every handler here dereferences them.
''' </summary>
Public Class FrmTicket

    ''' <summary>
    ''' btnEdit_Click writes the grid's values back into this object's properties, and ShowLabelText
    ''' reads them from here, so the text view always reflects the last commit.
    ''' </summary>
    Public mVelvalinLabel As RenleTro.Velvalin.Core.VelvalinLabel
    Public mIsReprintOnly As Boolean
    ''' <summary>
    ''' Decides whether btnRemove_Click removes an inbound tile or an outbound tile from mfrmMain.
    ''' </summary>
    Public mIsInbound As Boolean
    Public mfrmMain As UnitMaster.FrmMain
    ''' <summary>
    ''' Passed unchanged to mfrmMain's tile update and remove calls; when it is Nothing, the
    ''' constructor hides btnRemove.
    ''' </summary>
    Public mClickedTile As DevExpress.XtraEditors.TileItem

    ''' <summary>
    ''' Shows the label as text and fills the edit grid in the row order btnEdit_Click reads back.
    ''' A reprint can't be edited and only a ticket opened from a tile can be removed. An automatic
    ''' click accepts the ticket as soon as it is shown.
    ''' </summary>
    Public Sub New(frm As UnitMaster.FrmMain, Label As RenleTro.Velvalin.Core.VelvalinLabel, IsReprintOnly As Boolean, IsInbound As Boolean,
                   IsTreeView As Boolean, ClickedTile As DevExpress.XtraEditors.TileItem, IsAutoClick As Boolean)
        InitializeComponent()
        mfrmMain = frm
        mVelvalinLabel = Label
        mIsReprintOnly = IsReprintOnly
        mIsInbound = IsInbound
        mClickedTile = ClickedTile
        lblTicketNum.Text = Label.LabelNum
        ' The position of each pair becomes the grid row index that btnEdit_Click maps back to a
        ' property, so "Item Code" is row 0 and "Vendor" is row 7. Reordering this list means
        ' changing the index checks there too.
        For Each field In {({"Item Code", Label.ItemCode}), ({"Size", Label.ProductSize}), ({"LF", Label.LF}), ({"BF", Label.BF}), ({"PC", Label.PC}),
                           ({"Lengths", Label.Lengths}), ({"Type", Label.Type}), ({"Vendor", Label.Vendor}), ({"Work Center", Label.WorkCenter}),
                           ({"User", Label.CountedBy}), ({"Date", Label.DateField})}
            ' If(field(1), "") stores an empty string for a missing value, so every cell starts
            ' with a non-null Value that btnEdit_Click can call ToString on.
            dgvTicketEdit.Rows.Add(field(0), If(field(1), ""))
        Next
        ShowLabelText()
        btnEdit.Visible = Not IsReprintOnly
        btnRemove.Visible = Not IsTreeView AndAlso ClickedTile IsNot Nothing
        ' Setting DialogResult on a form shown with ShowDialog closes it, so an automatic click
        ' returns OK as soon as the form appears.
        If IsAutoClick Then AddHandler Shown, Sub(sender, e) DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Rebuilds lblText from scratch using the same captions as the grid, then appends one block
    ''' per length detail.
    ''' </summary>
    Private Sub ShowLabelText()
        lblText.Text = "------Finished Goods------" & vbCrLf & "Item Code: " & mVelvalinLabel.ItemCode & vbCrLf & "Size: " & mVelvalinLabel.ProductSize & vbCrLf & "LF: " & mVelvalinLabel.LF & vbCrLf & "BF: " & mVelvalinLabel.BF & vbCrLf & "PC: " & mVelvalinLabel.PC & vbCrLf & "Lengths: " & mVelvalinLabel.Lengths & vbCrLf & "Type: " & mVelvalinLabel.Type & vbCrLf & "Vendor: " & mVelvalinLabel.Vendor & vbCrLf & "Work Center: " & mVelvalinLabel.WorkCenter & vbCrLf & "User: " & mVelvalinLabel.CountedBy & vbCrLf & "Date: " & mVelvalinLabel.DateField
        If mVelvalinLabel.FGDetails IsNot Nothing Then
            ' Each FGDetails entry adds its own block, so a label with two lengths ends with two
            ' "Length" sections. Without details, only the header fields appear.
            For Each length In mVelvalinLabel.FGDetails
                lblText.Text += vbCrLf & "------Length------" & vbCrLf & "Length: " & length.Length & vbCrLf & "PC: " & length.Pieces & vbCrLf & "LF: " & length.LF
            Next
        End If
    End Sub

    ''' <summary>
    ''' The caption of Button1 works as its mode. After a commit it reads "Exit", and a click closes
    ''' the form with OK. Any other caption, such as the one set on entering edit mode, opens the
    ''' length-details dialog for this label.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If Button1.Text = "Exit" Or Button1.Text = "Done" Then
            Me.DialogResult = DialogResult.OK
            Exit Sub
        End If
        Using Form As New FrmFGOutboundDetails(mVelvalinLabel.LabelNum)
            Form.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' One button toggles between two modes, chosen by the tab page currently selected. On the text
    ''' page it enters edit mode; on the grid page it commits the grid and returns to the text page.
    ''' </summary>
    Private Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click
        If XtraTabControl1.SelectedTabPage Is XtraTabPage1 Then
            XtraTabControl1.SelectedTabPage = XtraTabPage2
            ' The label's length details are placed in FrmFGOutboundDetails.FGData, where the
            ' details dialog opened by Button1 works on them. The commit branch copies FGData back
            ' into the label.
            FrmFGOutboundDetails.FGData = mVelvalinLabel.FGDetails

            ' Button1 is offered for adding lengths only when details exist. Otherwise it is
            ' hidden until the commit branch makes it visible again.
            If Not FrmFGOutboundDetails.FGData Is Nothing AndAlso FrmFGOutboundDetails.FGData.Count > 0 Then
                ' The longer caption uses a 12-point font; the commit branch restores 20 points.
                Button1.Font = New Font(Button1.Font.FontFamily, 12, FontStyle.Regular)
                Button1.Text = "Add Length for Lengths"
            Else
                Button1.Visible = False
            End If
            btnEdit.Text = "Done"
        ElseIf XtraTabControl1.SelectedTabPage Is XtraTabPage2 Then
            ' Each row is matched by its index to one property, in the order the constructor added
            ' them. A cell holding only whitespace or nothing becomes an empty string on the
            ' label.
            For Each row As DataGridViewRow In dgvTicketEdit.Rows
                If row.Index = 0 Then
                    ' ToString would throw if a cell's Value were Nothing. The constructor and
                    ' CellEndEdit keep every edited or initial value non-null.
                    If Not String.IsNullOrEmpty(row.Cells(1).Value.ToString) AndAlso
                        Not row.Cells(1).Value.ToString Is "" Then

                        mVelvalinLabel.ItemCode = row.Cells(1).Value.ToString

                    Else
                        mVelvalinLabel.ItemCode = ""
                    End If
                End If
                If row.Index = 1 Then
                    If Not String.IsNullOrEmpty(row.Cells(1).Value.ToString) AndAlso
                        Not row.Cells(1).Value.ToString Is "" Then

                        mVelvalinLabel.ProductSize = row.Cells(1).Value.ToString

                    Else
                        mVelvalinLabel.ProductSize = ""
                    End If
                End If
                If row.Index = 2 Then
                    If Not String.IsNullOrEmpty(row.Cells(1).Value.ToString) AndAlso
                        Not row.Cells(1).Value.ToString Is "" Then

                        mVelvalinLabel.LF = row.Cells(1).Value.ToString

                    Else
                        mVelvalinLabel.LF = ""
                    End If
                End If
                If row.Index = 3 Then
                    If Not String.IsNullOrEmpty(row.Cells(1).Value.ToString) AndAlso
                        Not row.Cells(1).Value.ToString Is "" Then

                        mVelvalinLabel.BF = row.Cells(1).Value.ToString

                    Else
                        mVelvalinLabel.BF = ""
                    End If
                End If
                If row.Index = 4 Then
                    If Not String.IsNullOrEmpty(row.Cells(1).Value.ToString) AndAlso
                        Not row.Cells(1).Value.ToString Is "" Then

                        mVelvalinLabel.PC = row.Cells(1).Value.ToString

                    Else
                        mVelvalinLabel.PC = ""
                    End If
                End If
                If row.Index = 5 Then
                    If Not String.IsNullOrEmpty(row.Cells(1).Value.ToString) AndAlso
                        Not row.Cells(1).Value.ToString Is "" Then

                        mVelvalinLabel.Lengths = row.Cells(1).Value.ToString

                    Else
                        mVelvalinLabel.Lengths = ""
                    End If
                End If
                If row.Index = 6 Then
                    If Not String.IsNullOrEmpty(row.Cells(1).Value.ToString) AndAlso
                        Not row.Cells(1).Value.ToString Is "" Then

                        mVelvalinLabel.Type = row.Cells(1).Value.ToString

                    Else
                        mVelvalinLabel.Type = ""
                    End If
                End If
                If row.Index = 7 Then
                    If Not String.IsNullOrEmpty(row.Cells(1).Value.ToString) AndAlso
                        Not row.Cells(1).Value.ToString Is "" Then

                        mVelvalinLabel.Vendor = row.Cells(1).Value.ToString

                    Else
                        mVelvalinLabel.Vendor = ""
                    End If
                End If
                If row.Index = 8 Then
                    If Not String.IsNullOrEmpty(row.Cells(1).Value.ToString) AndAlso
                        Not row.Cells(1).Value.ToString Is "" Then

                        mVelvalinLabel.WorkCenter = row.Cells(1).Value.ToString

                    Else
                        mVelvalinLabel.WorkCenter = ""
                    End If
                End If
                If row.Index = 9 Then
                    If Not String.IsNullOrEmpty(row.Cells(1).Value.ToString) AndAlso
                        Not row.Cells(1).Value.ToString Is "" Then

                        mVelvalinLabel.CountedBy = row.Cells(1).Value.ToString

                    Else
                        mVelvalinLabel.CountedBy = ""
                    End If
                End If
                If row.Index = 10 Then
                    If Not String.IsNullOrEmpty(row.Cells(1).Value.ToString) AndAlso
                        Not row.Cells(1).Value.ToString Is "" Then

                        mVelvalinLabel.DateField = row.Cells(1).Value.ToString

                    Else
                        mVelvalinLabel.DateField = ""
                    End If
                End If
            Next

            ' Button1 is reset to "Exit" and made visible, so its next click closes the form
            ' instead of opening the details dialog.
            XtraTabControl1.SelectedTabPage = XtraTabPage1
            Button1.Font = New Font(Button1.Font.FontFamily, 20, FontStyle.Regular)
            Button1.Text = "Exit"
            Button1.Visible = True
            btnEdit.Text = "Edit"

            ' The tile shows the quantity in the machine center's output unit, so LF "120" becomes
            ' "120 LF". For any unit other than LF or BF, the tile is not updated.
            If mfrmMain.mMachineCenter.OutputQuantityUnit = "LF" Then
                mfrmMain.UpdateOutboundTile("", mVelvalinLabel.LF & " LF", mClickedTile)
            ElseIf mfrmMain.mMachineCenter.OutputQuantityUnit = "BF" Then
                mfrmMain.UpdateOutboundTile("", mVelvalinLabel.BF & " BF", mClickedTile)
            End If
            ' The copy back is needed because the details dialog may have changed FGData while the
            ' grid was being edited.
            mVelvalinLabel.FGDetails = FrmFGOutboundDetails.FGData

            ' The text is refreshed only after both the properties and the length details are
            ' written, so it shows the committed state.
            ShowLabelText()
        End If
    End Sub

    ''' <summary>
    ''' Before editing, the " Pcs" suffix is removed from the cell value itself, so "12 Pcs" becomes
    ''' "12". The suffix stays gone even if the user then cancels the edit.
    ''' </summary>
    Private Sub dgvTicketEdit_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles dgvTicketEdit.CellBeginEdit
        Dim c As DataGridViewCell = dgvTicketEdit.Rows(e.RowIndex).Cells(e.ColumnIndex)
        If Not c.Value Is Nothing Then
            c.Value = c.Value.ToString.Replace(" Pcs", "")
        End If
    End Sub

    Private Sub dgvTicketEdit_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgvTicketEdit.CellEndEdit

        ' Indices below zero belong to header cells, which have no row or column to read.
        If dgvTicketEdit Is Nothing OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub

        Dim oCell As DataGridViewCell = dgvTicketEdit.Rows(e.RowIndex).Cells(e.ColumnIndex)
        If oCell Is Nothing Then Exit Sub

        ' Check if null or whitespace
        If oCell.Value Is Nothing OrElse String.IsNullOrWhiteSpace(oCell.Value.ToString()) Then
            ' A blank cell is normalized to an empty string, so the commit stores "" instead of
            ' failing on a missing Value.
            oCell.Value = ""
        End If
    End Sub

    Private Sub dgvTicketEdit_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvTicketEdit.CellContentClick

    End Sub

    Private Sub btnoskb_Load(sender As Object, e As EventArgs) Handles btnoskb.Load

    End Sub

    ''' <summary>
    ''' The tile is removed from mfrmMain by label number and tile, choosing the inbound or outbound
    ''' list by mIsInbound. The form then closes.
    ''' </summary>
    Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        If mIsInbound Then
            mfrmMain.RemoveInboundTile(mVelvalinLabel.LabelNum, mClickedTile)
            ' Close without setting DialogResult makes a modal ShowDialog return Cancel, not OK,
            ' so the caller can tell a removal from an accepted ticket.
            Me.Close()
            Exit Sub
        End If
        mfrmMain.RemoveOutboundTile(mVelvalinLabel.LabelNum, mClickedTile)
        Me.Close()
    End Sub

End Class
