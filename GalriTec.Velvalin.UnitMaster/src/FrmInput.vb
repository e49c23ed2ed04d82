''' <summary>
''' Asks the amount of a unit that Core does not know yet, on the password prompt's layout in plain
''' text; OK returns the typed text in UserInput.
''' </summary>
Public Class FrmInput
    Inherits FrmEnterPassword

    Public ReadOnly Property UserInput As String
        Get
            Return Password
        End Get
    End Property

    Public Sub New(Barcode As String)
        Text = "New Unit"
        lblPrompt.Text = "Unit " & Barcode & " is new. Enter its amount:"
        txtPassword.UseSystemPasswordChar = False
    End Sub

End Class
