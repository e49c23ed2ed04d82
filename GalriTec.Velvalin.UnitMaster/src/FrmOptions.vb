' Shows an options dialog that loads settings from App.Configuration into its controls, checks the
' required fields and writes them back when OK is pressed. OnLoad enables or disables the tab
' pages, highlights the General menu button and shows its page, and creates the FormValidator
' before PopulateOptions registers fields with it. Menu buttons and tab pages are paired by name:
' the three-letter prefix is swapped, so "btnGeneral" pairs with "tabGeneral". MCurrentTabPage
' holds the page on screen so that selecting it again does nothing. Changing the password writes
' to the configuration at once, whatever button later closes the dialog.
Imports RenleTro
Imports RenleTro.Velvalin.Core
Imports RenleTro.Logger
Imports System.Net.NetworkInformation
Imports DevExpress.XtraEditors
Imports System.Windows.Forms
Imports DevExpress.XtraEditors.DXErrorProvider
Imports RenleTro.Windows.Forms


Public Class FrmOptions

    ''' <summary>
    ''' Supplied by the caller and may be Nothing, in which case the machine-center checklist stays
    ''' empty.
    ''' </summary>
    Private _machineCenterInfoList As List(Of MachineCenter)
    ''' <summary>
    ''' When True, OnLoad disables every tab page so that none of the settings can be edited.
    ''' </summary>
    Private ReadOnly _viewOnly As Boolean = False
    ''' <summary>
    ''' ShowTabPage compares against this to skip a switch to the page already shown.
    ''' </summary>
    Private MCurrentTabPage As TabPage = Nothing
    Private ReadOnly MOHKButton As New OnScreenKeyboardButton
    ''' <summary>
    ''' Created in OnLoad. PopulateOptions and IsValidated both need it, so neither may run earlier.
    ''' </summary>
    Private MValidator As FormValidator


    ''' <summary>
    ''' Only stores the arguments. The controls are filled later, in OnLoad.
    ''' </summary>
    Public Sub New(ViewOnly As Boolean, MachineCenterInfoList As List(Of MachineCenter))
        Me.InitializeComponent()
        _machineCenterInfoList = MachineCenterInfoList
        _viewOnly = ViewOnly
    End Sub

    ''' <summary>
    ''' Raises the <see cref="E:System.Windows.Forms.Form.Load" /> event.
    ''' </summary>
    ''' <param name="e">An <see cref="T:System.EventArgs" /> that contains the event data.</param>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        lblVersion.Text = "Version: " & My.Application.Info.Version.ToString()
        For Each M As Control In tbcPanels.TabPages
            M.Enabled = Not _viewOnly
        Next

        ' Cleared so that the first ShowTabPage call always selects a page and sets the header.
        MCurrentTabPage = Nothing
        SetActiveAction(btnGeneral)
        ShowTabPage(btnGeneral)

        MValidator = New FormValidator
        ' Brings forward the page that holds a field the validator moves focus to.
        AddHandler MValidator.MovingFocusToControl, AddressOf MValidator_MovingFocusToControl
        PopulateOptions()
    End Sub

    ''' <summary>
    ''' Any exception is logged and skips the steps after it, so controls that come later stay
    ''' unset.
    ''' </summary>
    Private Sub PopulateOptions()
        Try

            cbEnableVerboseLogging.Checked = App.Configuration.VerboseLoggingEnabled
            MValidator.AddNotBlank(txtCoreEndpoint, App.Configuration.CoreEndPointName)
            MValidator.AddCustomRegEx(txtPrinterIPAddress, App.Configuration.Printer_IP_Address, "\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}", False)
            lblMachineID.Text = App.Configuration.MachineID

            If _machineCenterInfoList IsNot Nothing Then
                For Each machineCenterInfo In _machineCenterInfoList
                    chkMachineCenters.Items.Add(machineCenterInfo.MachineCenter)
                Next

            End If

            ' LabelLength is stored in printer dots at 203 dpi, so 1218 dots shows as 6.00 inches.
            ' A result above the control's 5000 maximum shows as that maximum, so the machine-center
            ' steps below still run.
            nudLabelLength.Value = Math.Min(CDec(App.Configuration.LabelLength / 203), nudLabelLength.Maximum) 'Convert to inches 203 dpi printers.

            ' Split keeps spaces, so "A, B" gives " B", which matches no item named "B".
            ' SaveConfiguration joins with a bare comma to match.
            Dim allowedCenters = App.Configuration.AllowedMachineCenters.Split(","c)

            For i = 0 To chkMachineCenters.Items.Count - 1
                If allowedCenters.Contains(chkMachineCenters.Items(i).ToString()) Then
                    chkMachineCenters.SetItemChecked(i, True)
                End If
            Next



            ' The stored machine center is selected only if it is one of the listed items.
            ' Otherwise the selection is left as it is.
            If chkMachineCenters.Items.Contains(App.Configuration.MachineCenter) Then
                chkMachineCenters.SelectedItem = App.Configuration.MachineCenter
            End If



        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Error, ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' DialogResult is set only after validation passes, so a failed check keeps the dialog open.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If IsValidated() Then
            SaveConfiguration()
            DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel

    End Sub
    ''' <summary>
    ''' Shared by both menu buttons. A sender that is not a Button becomes Nothing, which only
    ''' resets the highlight.
    ''' </summary>
    Private Sub SetActiveAction(sender As Object, e As EventArgs) Handles btnSecurity.Click _
        , btnGeneral.Click

        Dim clickedButton = TryCast(sender, Button)

        SetActiveAction(clickedButton)
    End Sub

    ''' <summary>
    ''' Changes are written with Write straight away, so pressing Cancel afterwards does not undo
    ''' them.
    ''' </summary>
    Private Sub btnSetNewPassword_Click(sender As Object, e As EventArgs) _
        Handles btnSetNewPassword.Click
        ' Setting the Options password.

        Dim editDBPassword As Boolean
        ' The typed current password is run through the same transform as the stored
        ' InstalledResourceCode before the two are compared.
        If RenleTro.Utility.Security.EncryptStringSHA256(txtCurrentPassword.Text) = App.Configuration.InstalledResourceCode Then
            If txtNewPassword1.Text = txtNewPassword2.Text Then
                editDBPassword = True
            Else
                ' passwords didn't match
                BigMessageBox.Show("New passwords do not match", "Security", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, 0)
                Exit Sub
            End If
        Else
            BigMessageBox.Show("The incorrect current password was entered.", "Security",
                                     MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, 0)
            Exit Sub
        End If

        If editDBPassword Then
            App.Configuration.InstalledResourceCode = RenleTro.Utility.Security.EncryptStringSHA256(txtNewPassword1.Text).ToString
            App.Configuration.Write()
            txtCurrentPassword.Text = Nothing
            txtNewPassword1.Text = Nothing
            txtNewPassword2.Text = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Only a control whose direct parent is a TabPage changes the page. A control nested inside a
    ''' panel gives Nothing, and nothing happens.
    ''' </summary>
    Public Sub MValidator_MovingFocusToControl(Ctrl As Control)
        Dim newTabPage = TryCast(Ctrl.Parent, TabPage)
        ShowTabPage(newTabPage, Nothing)
    End Sub

    Private Sub ShowTabPage(clickedButton As Button)
        If clickedButton IsNot Nothing Then
            ' Example: btnSecurity gives "tabSecurity", which is found by a recursive search of
            ' tbcPanels.
            Dim selectedTabPage = TryCast(_FindControl(tbcPanels, "tab" & clickedButton.Name.Substring(3)), TabPage)

            ShowTabPage(selectedTabPage, clickedButton)
        End If
    End Sub

    Private Sub ShowTabPage(newTabPage As TabPage, clickedButton As Button)

        ' Equals returns False while MCurrentTabPage is Nothing, so the first call always
        ' switches.
        If newTabPage IsNot Nothing AndAlso Not newTabPage.Equals(MCurrentTabPage) Then 'prevent switching to same tab
            tbcPanels.SelectedTab = newTabPage
            MCurrentTabPage = newTabPage
            If clickedButton Is Nothing Then
                ' Reverse mapping for calls from the validator: tabGeneral leads to a search for
                ' btnGeneral in tlpMenu.
                clickedButton = _FindTabButton(tlpMenu, GetButtonName(newTabPage))
            End If

            If clickedButton IsNot Nothing Then
                ' A button with the text "General" makes the header "General OPTIONS".
                lblOptionName.Text = clickedButton.Text & " OPTIONS"
            Else
                lblOptionName.Text = "OPTIONS"
            End If
        End If
    End Sub
    ''' <summary>
    ''' The file logger is switched as soon as the box changes, including when PopulateOptions sets
    ''' it. The stored flag itself is written only by SaveConfiguration.
    ''' </summary>
    Private Sub cbEnableVerboseLogging_CheckedChanged(sender As Object, e As EventArgs) Handles _
        cbEnableVerboseLogging.CheckedChanged
        If cbEnableVerboseLogging.Checked Then
            cbEnableVerboseLogging.ImageIndex = 0
            AppLogger.Add(New FileLogger(LogLevel.Info))
            AppLogger.Remove(New FileLogger(LogLevel.Error))
        Else
            cbEnableVerboseLogging.ImageIndex = 1
            AppLogger.Add(New FileLogger(LogLevel.Error))
            AppLogger.Remove(New FileLogger(LogLevel.Info))
        End If

    End Sub
    ''' <summary>
    ''' Stops at the first invalid field, shows tabGeneral and focuses that field, so only one
    ''' message appears per attempt.
    ''' </summary>
    Private Function IsValidated() As Boolean

        If Not MValidator.IsControlValid(txtCoreEndpoint) Then
            BigMessageBox.Show("You must provide a core endpoint Name. Your UnitMaster may not operate properly unless this setting is configured.", "Missing Required Value",
                                      MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, 0)
            tbcPanels.SelectedTab = tbcPanels.TabPages("tabGeneral")
            txtCoreEndpoint.Select()
            Return False

        End If

        If Not MValidator.IsControlValid(txtPrinterIPAddress) Then
            BigMessageBox.Show("You must provide a valid printer IP Address. Your UnitMaster may not operate properly unless this setting is configured.", "Missing Required Value",
                                      MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, 0)
            tbcPanels.SelectedTab = tbcPanels.TabPages("tabGeneral")
            txtPrinterIPAddress.Select()
            Return False

        End If

        Return True
    End Function

    Private Sub SaveConfiguration()


        App.Configuration.CoreEndPointName = txtCoreEndpoint.Text
        App.Configuration.VerboseLoggingEnabled = cbEnableVerboseLogging.Checked
        App.Configuration.Printer_IP_Address = txtPrinterIPAddress.Text
        ' Turns inches back into 203-dpi dots. For example, 6.00 gives 1218, and CInt rounds 6.01
        ' × 203 = 1220.03 to 1220.
        App.Configuration.LabelLength = CInt(nudLabelLength.Value * 203)

        ' With nothing checked, an empty string is saved.
        App.Configuration.AllowedMachineCenters = String.Join(",", chkMachineCenters.CheckedItems.Cast(Of String)())

        ' The label cannot be edited, so this writes back the value PopulateOptions loaded.
        App.Configuration.MachineID = lblMachineID.Text

        App.Configuration.Write()

    End Sub

    Private Function _FindTabButton(tlp As TableLayoutPanel, controlName As String) As Button
        If tlp Is Nothing Then Return Nothing
        Return TryCast(_FindControl(tlp, controlName), Button)

    End Function
    ''' <summary>
    ''' Checks direct children first, then searches each child's subtree. It returns the first
    ''' match, or Nothing when no control has that name.
    ''' </summary>
    Private Function _FindControl(parentControl As Control, controlName As String) As Control
        For Each ctrl As Control In parentControl.Controls
            If ctrl.Name = controlName Then Return ctrl
        Next

        For Each ctrl As Control In parentControl.Controls
            Dim childControl = _FindControl(ctrl, controlName)
            If childControl IsNot Nothing Then Return childControl
        Next

        Return Nothing
    End Function

    Private Function GetButtonName(tabPage As TabPage) As String
        ' Names shorter than three characters make Substring throw.
        Return "btn" & tabPage.Name.Substring(3)
    End Function
    Private Sub SetActiveAction(button As Button)


        ' Declaring the loop variable As Button means every control in tlpMenu must be a Button.
        ' Any other control type throws InvalidCastException.
        For Each ctrl As Button In tlpMenu.Controls
            ctrl.BackColor = SystemColors.Control
        Next ctrl

        If button IsNot Nothing Then
            button.BackColor = Color.LightGreen
            ShowTabPage(button)
        End If
    End Sub
    Private Sub btnPrinterPing_Click(sender As Object, e As EventArgs) Handles btnPrinterPing.Click
        ' Send runs on the UI thread and blocks for up to the 5000 ms timeout, so the button is
        ' disabled until it returns.
        btnPrinterPing.Enabled = False
        PingPrinter(txtPrinterIPAddress.Text)
        btnPrinterPing.Enabled = True

    End Sub
    Private Sub PingPrinter(ipAddress As String)
        Try

            Using pingSender As New Ping
                Dim pingResult As PingReply
                ' A reply such as TimedOut goes to the failure message, while an exception, such
                ' as one from a malformed address, goes to the catch.
                pingResult = pingSender.Send(ipAddress.Trim(), 5000)
                If pingResult.Status = IPStatus.Success Then
                    BigMessageBox.Show("Printer is Online and Accessible", "Ping Printer",
                                          MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, 0)
                Else
                    BigMessageBox.Show("Printer IP Failed to respond to ping: " & pingResult.ToString(), "Ping Printer", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, 0)
                End If
            End Using
        Catch ex As Exception
            BigMessageBox.Show(ex.Message, "Error Occurred", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, 0)
        End Try
    End Sub
    ''' <summary>
    ''' Handles the Load event of the Me control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub FrmOptions_Load(sender As Object, e As EventArgs) Handles Me.Load
    End Sub
End Class
