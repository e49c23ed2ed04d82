' Collects finished-goods length entries for a label in an editable grid and returns them through
' the shared FGData list. The constructor loads FGData into the grid. Edits to length or pieces
' recompute each row's lineal feet, and validation rejects non-numeric text in those two columns.
' Submit checks lengths for duplicates, rebuilds FGData from the grid, and closes with
' DialogResult.OK only when at least one length is filled.
Imports RenleTro.Velvalin.Core
Imports RenleTro.Windows.Forms

Public Class FrmFGOutboundDetails
    ''' <summary>
    ''' Shared by every instance, so it still holds the submitted details after the dialog closes.
    ''' </summary>
    Public Shared FGData As List(Of VelvalinFGDetails)

    ''' <summary>
    ''' Lists the length details already held in FGData for the label.
    ''' </summary>
    Public Sub New(LabelNum As String)
        InitializeComponent()
        lblLabelNum.Text = LabelNum
        If FGData Is Nothing Then FGData = New List(Of VelvalinFGDetails)
        For Each fg In FGData
            dgvInputs.Rows.Add(fg.Length, fg.Pieces, fg.LF)
        Next
        AddHandler dgvInputs.CellValidating, AddressOf dgvInputs_CellValidating
    End Sub

    Private Sub dgvInputs_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvInputs.CellValueChanged
        Try
            For Each row As DataGridViewRow In dgvInputs.Rows.Cast(Of DataGridViewRow).ToList()
                ' An unset cell (Nothing) compares equal to "" here, so a fresh or blank row is
                ' treated as empty.
                If row.Cells(0).Value <> "" And row.Cells(1).Value <> "" Then
                    ' Lineal feet is length times pieces, e.g. 12 x 50 = 600. Every filled row is
                    ' recomputed on any cell change, and a row missing either is cleared.
                    row.Cells(2).Value = row.Cells(0).Value * row.Cells(1).Value
                ElseIf row.Cells(2).Value IsNot Nothing Then
                    row.Cells(2).Value = Nothing
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub dgvInputs_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs)
        Dim value As Int32

        If e.ColumnIndex = 0 Or e.ColumnIndex = 1 Then
            If e.FormattedValue IsNot Nothing Then
                ' Empty text gets past this check, and so do digit-only strings too long for
                ' Int32. Only other non-numeric text cancels the edit.
                If Not Int32.TryParse(Convert.ToString(e.FormattedValue), value) Then

                    If Not Convert.ToString(e.FormattedValue).All(AddressOf Char.IsDigit) And e.FormattedValue <> "" Then
                        e.Cancel = True
                    End If

                    dgvInputs.ClearSelection()
                End If
            End If
        End If


    End Sub

    Private Sub btnSubmit_Click(sender As Object, e As EventArgs) Handles btnSubmit.Click
        Dim values As New List(Of String)

        For Each row As DataGridViewRow In dgvInputs.Rows
            ' Blank lengths are exempt, so multiple empty rows never count as duplicates. For
            ' example, lengths 12, 8, 12 stop at the third row.
            If values.Contains(row.Cells(0).Value) AndAlso row.Cells(0).Value <> "" Then
                BigMessageBox.Show("Duplicate values identified. Please revise selection.", "Inventory - Production Output", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, 0)
                Exit Sub
            Else
                values.Add(row.Cells(0).Value)
            End If
        Next


        ' Cleared before the empty check below, so a submit with no lengths leaves FGData empty
        ' while the form stays open.
        FGData.Clear()
        For Each row As DataGridViewRow In dgvInputs.Rows
            ' A row with a length but no pieces is still kept.
            If row.Cells(0).Value <> "" Then
                Dim detail As New VelvalinFGDetails
                detail.Length = row.Cells(0).Value
                detail.Pieces = row.Cells(1).Value
                detail.LF = row.Cells(2).Value
                FGData.Add(detail)
            End If
        Next

        If FGData.Count = 0 Then
            BigMessageBox.Show("Cannot proceed with 0 entries for production.", "Inventory - Production Output", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, 0)
            Exit Sub
        Else
            RemoveHandler dgvInputs.CellValidating, AddressOf dgvInputs_CellValidating
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If

    End Sub

End Class
