' When a tile is clicked, this looks up a ticket log record by the label number in the tile's
' first element, and if that fails it tries once more with an altered number. A found record opens
' in a ticket dialog, and closing it with OK reprints that record's label. If neither lookup finds
' a record, the user sees the lookup error, and any exception is shown and logged.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports RenleTro.Velvalin.Core
Imports RenleTro.Velvalin.Core.LabelPrinting
Imports RenleTro.Files
Imports RenleTro.Logger
Imports RenleTro.Windows.Forms
Imports Westwind.Utilities
Imports Log = RenleTro.Logger.AppLogger

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Tile Control Event Handlers"

    ''' <summary>
    ''' Handles click events on tile items. Uses existing item lookup logic.
    ''' </summary>
    Private Sub HandleTileItemClick(sender As Object, e As TileItemEventArgs)
        Dim tRes As CoreTicketLogResponse = Nothing

        Try
            Dim tileItem As TileItem = e.Item

            ' Reading Elements(0) and Elements(1) requires the tile to have at least two elements;
            ' otherwise the exception is caught below.
            Dim lookupNum As String = tileItem.Elements(0).Text
            Dim itemNum As String = tileItem.Elements(1).Text

            _coreClient.TicketLog_GetByLabelNum(lookupNum, tRes)

            If Not tRes.IsError AndAlso tRes.TicketResponse IsNot Nothing Then
                ' Ticket log record found - show it
                Using tFormShow As New FrmTicket(Me, tRes.TicketResponse, True, True, False, tileItem, False)
                    If tFormShow.ShowDialog = DialogResult.OK Then
                        ' Reprint label
                        _printerControl.SendLabelFormat(BuildVelvalinLabel(tRes.TicketResponse))
                    End If
                End Using
            Else
                ' If length is 6, the next test will remove the first character from it
                If lookupNum.Length = 6 Then
                    ' Six-character numbers lose their first character, e.g. "123456" becomes
                    ' "23456".
                    lookupNum = lookupNum.Substring(1)
                Else
                    ' Any other length gets an "I" prefix, e.g. "12345" becomes "I12345".
                    lookupNum = "I" & lookupNum
                End If
                ' A fresh response object keeps the first lookup's error state from carrying into
                ' the retry.
                tRes = New CoreTicketLogResponse
                _coreClient.TicketLog_GetByLabelNum(lookupNum, tRes)

                If Not tRes.IsError AndAlso tRes.TicketResponse IsNot Nothing Then
                    ' Ticket log record found - show it
                    Using tFormShow As New FrmTicket(Me, tRes.TicketResponse, True, True, False, tileItem, False)
                        If tFormShow.ShowDialog = DialogResult.OK Then
                            ' Reprint label
                            _printerControl.SendLabelFormat(BuildVelvalinLabel(tRes.TicketResponse))
                        End If
                    End Using
                Else
                    ' The error text shown here comes from the retry only.
                    BigMessageBox.Show("Unable to find a record for the item # in the bin.  Error message is - " & tRes.ErrMsg & ".", "Bin Not Found")
                End If
            End If

        Catch ex As Exception
            ' Failures in either lookup, the dialog or label printing all end up here.
            BigMessageBox.Show("{24810} - " & ex.Message, CStr(0), CType(MsgBoxStyle.Exclamation, MessageBoxButtons))
            Log.LogMsg(LogLevel.ERR, "{25330}", New Object() {ex.Message})

        End Try

    End Sub


#End Region

End Class
