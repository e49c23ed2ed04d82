''' <summary>
''' Asks the amount of a unit that Core does not know yet; OK returns the typed text in
''' UserInput.
''' </summary>
Public Class FrmInput

    Public ReadOnly Property UserInput As String
        Get
            Return txtInput.Text
        End Get
    End Property

    Public Sub New(Barcode As String)
        InitializeComponent()
        lblPrompt.Text = "Unit " & Barcode & " is new. Enter its amount:"
    End Sub

End Class
