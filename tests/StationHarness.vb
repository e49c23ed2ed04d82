Imports System.Threading
Imports GalriTec.Velvalin.UnitMaster
Imports RenleTro.Velvalin.Core

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The stand-ins a running station needs: Core (CoreServiceFixture), the printer on port 9100
''' writing to LabelFile, and a second station (UM02) that reads back what Core holds.
''' </summary>
Public Class StationFixture
    Implements IDisposable

    Public ReadOnly Core As New CoreServiceFixture()
    Public ReadOnly LabelFile As String = IO.Path.GetTempFileName()
    Public ReadOnly Probe As New CoreClientControl("NetTcpBinding_ICoreService", "UM02")
    Private ReadOnly Printer As Process

    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", IO.Path.Combine(IO.Path.GetTempPath(), "um_config_" & Guid.NewGuid().ToString("N")))
        Dim exe As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/ZebraPrinter/bin/Debug/net48/ZebraPrinter.exe"))
        Printer = Process.Start(New ProcessStartInfo("mono", $"""{exe}"" --port 9100 --out ""{LabelFile}""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Assert.StartsWith("ZebraPrinter listening", Printer.StandardOutput.ReadLine())
        Probe.Start()
        Assert.True(SpinWait.SpinUntil(Function() Probe.IsConnected, 30000), "probe station did not authenticate")
    End Sub

    ''' <summary>
    ''' The newest run Core holds for the station UM01 at the machine center.
    ''' </summary>
    Public Function LatestRun(center As String) As ProductionRunMaster
        Dim rsp As CoreProductionRunMasterResponse = Nothing
        Probe.ProductionRunMaster_GetByMachineCenterAndMachineID(center, "UM01", rsp)
        Return rsp.ProductionRunList?.FirstOrDefault()
    End Function

    Public Function Labels() As String
        Return IO.File.ReadAllText(LabelFile)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Probe.ShutdownWithWait(3000)
        Finally
            If Not Printer.HasExited Then Printer.Kill()
            Core.Dispose()
        End Try
    End Sub

End Class

''' <summary>
''' UnitMaster's main form as the program runs it, on a UI thread of its own. Actions that open a
''' dialog are posted; the dialog is then found among the open forms and answered like a user would.
''' </summary>
Public Class Station
    Implements IDisposable

    Public Form As FrmMain
    Private ReadOnly Ui As Thread

    Public Sub New(Optional configure As Action(Of AppConfiguration) = Nothing)
        Dim config As New AppConfiguration()
        configure?.Invoke(config)
        App.Configuration = config
        Dim shown As New ManualResetEvent(False)
        Ui = New Thread(Sub()
                            Form = New FrmMain()
                            AddHandler Form.Shown, Sub(s, e) shown.Set()
                            Application.Run(Form)
                        End Sub) With {.IsBackground = True}
        Ui.SetApartmentState(ApartmentState.STA)
        Ui.Start()
        Assert.True(shown.WaitOne(30000), "main form not shown")
    End Sub

    Public Function [Get](Of T)(f As Func(Of T)) As T
        Return CType(Form.Invoke(f), T)
    End Function

    Public Sub Act(a As Action)
        Form.Invoke(a)
    End Sub

    ''' <summary>
    ''' Runs an action that shows a modal dialog without waiting for it.
    ''' </summary>
    Public Sub Post(a As Action)
        Form.BeginInvoke(a)
    End Sub

    Public ReadOnly Property State As FrmMain.SysState
        Get
            Return [Get](Function() CType(GetType(FrmMain).GetField("_currentState", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Form), FrmMain.SysState))
        End Get
    End Property

    Public Function WaitState(s As FrmMain.SysState, Optional timeout As Integer = 30000) As Boolean
        Return SpinWait.SpinUntil(Function() State = s, timeout)
    End Function

    ''' <summary>
    ''' The newest open form of type T other than the main form (for a message box, T is Form).
    ''' </summary>
    Public Function WaitDialog(Of T As Form)(Optional timeout As Integer = 20000) As T
        Dim found As T = Nothing
        SpinWait.SpinUntil(Function()
                               found = [Get](Function() Application.OpenForms.OfType(Of T)().LastOrDefault(Function(f) f IsNot Form AndAlso f.Visible AndAlso (GetType(T) IsNot GetType(Form) OrElse f.GetType() Is GetType(Form))))
                               Return found IsNot Nothing
                           End Function, timeout)
        Assert.True(found IsNot Nothing, "no " & GetType(T).Name & " dialog")
        Return found
    End Function

    ''' <summary>
    ''' Reads a message box's text and presses its button.
    ''' </summary>
    Public Function AnswerMessage(Optional result As DialogResult = DialogResult.OK) As String
        Dim box As Form = WaitDialog(Of Form)()
        Return [Get](Function()
                         Dim text As String = String.Join(" ", Descendants(box).OfType(Of Label)().Select(Function(l) l.Text))
                         Descendants(box).OfType(Of Button)().First(Function(b) b.DialogResult = result).PerformClick()
                         Return text
                     End Function)
    End Function

    Public Shared Function Descendants(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function

    ''' <summary>
    ''' Closes the open forms other than the main form, newest first; runs on the UI thread.
    ''' </summary>
    Private Sub CloseDialogs()
        For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot Form).Reverse().ToList()
            dialog.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Dialogs that a failed test left open are closed first, so the form can close; so is a
            ' box the form shows while closing (a save Core refuses), so that this UI thread has
            ' ended before the next test starts one: Mono's X11 driver is not safe with two.
            Act(AddressOf CloseDialogs)
            Post(Sub() Form.Close())
            For i = 1 To 30
                If Ui.Join(1000) Then Exit For
                Post(AddressOf CloseDialogs)
            Next
        Catch ex As InvalidOperationException
            ' The form has closed already.
        End Try
        Ui.Join(30000)
    End Sub

End Class
