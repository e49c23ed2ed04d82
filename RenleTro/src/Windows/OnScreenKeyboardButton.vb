''' <summary>
''' A keyboard button for the touch screen: pressing it puts the focus back on FocusControl and
''' opens the system's on-screen keyboard where one is installed.
''' </summary>
Public Class OnScreenKeyboardButton : Inherits UserControl

    Public Property FocusControl As Control

    Public Sub New()
        Dim b As New Button With {.Dock = DockStyle.Fill, .Text = "⌨", .Font = New Font("DejaVu Sans", 18), .TabStop = False}
        AddHandler b.Click, AddressOf OnButtonClick
        Controls.Add(b)
    End Sub

    Private Sub OnButtonClick(sender As Object, e As EventArgs)
        FocusControl?.Focus()
        Try
            Process.Start(If(Environment.OSVersion.Platform = PlatformID.Win32NT, "osk.exe", "onboard"))
        Catch ex As Exception
            Logger.AppLogger.LogMsg(Logger.LogLevel.Info, "No on-screen keyboard: {0}", ex.Message)
        End Try
    End Sub

End Class
