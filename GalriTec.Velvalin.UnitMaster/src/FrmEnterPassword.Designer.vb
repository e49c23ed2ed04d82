<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEnterPassword
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPrompt = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.oskbPassword = New RenleTro.OnScreenKeyboardButton()
        Me.SuspendLayout()
        Me.lblPrompt.Location = New System.Drawing.Point(12, 12)
        Me.lblPrompt.Size = New System.Drawing.Size(400, 30)
        Me.lblPrompt.Text = "Enter the options password:"
        Me.txtPassword.Location = New System.Drawing.Point(12, 50)
        Me.txtPassword.Size = New System.Drawing.Size(340, 30)
        Me.txtPassword.UseSystemPasswordChar = True
        Me.oskbPassword.FocusControl = Me.txtPassword
        Me.oskbPassword.Location = New System.Drawing.Point(362, 44)
        Me.oskbPassword.Size = New System.Drawing.Size(50, 44)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(132, 100)
        Me.btnOK.Size = New System.Drawing.Size(130, 50)
        Me.btnOK.Text = "OK"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(282, 100)
        Me.btnCancel.Size = New System.Drawing.Size(130, 50)
        Me.btnCancel.Text = "Cancel"
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(424, 162)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblPrompt, Me.txtPassword, Me.oskbPassword, Me.btnOK, Me.btnCancel})
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Password"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblPrompt As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents oskbPassword As RenleTro.OnScreenKeyboardButton
End Class
