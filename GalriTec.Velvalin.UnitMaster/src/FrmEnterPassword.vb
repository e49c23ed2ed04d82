''' <summary>
''' Asks for the options password; OK returns it in Password.
''' </summary>
Public Class FrmEnterPassword

    Public ReadOnly Property Password As String
        Get
            Return txtPassword.Text
        End Get
    End Property

End Class
