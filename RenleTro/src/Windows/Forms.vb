Imports System.Text.RegularExpressions

Namespace Windows.Forms

    ''' <summary>
    ''' A message box in large type for the touch screen. Buttons may carry icon bits, as in
    ''' MessageBoxButtons.OK + MessageBoxIcon.Error: the low four bits pick the buttons and the
    ''' next four the icon.
    ''' </summary>
    Public NotInheritable Class BigMessageBox

        Public Shared Function Show(Text As String, Optional Caption As String = "", Optional Buttons As MessageBoxButtons = MessageBoxButtons.OK,
                                    Optional Icon As MessageBoxIcon = MessageBoxIcon.None, Optional DefaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1,
                                    Optional Options As MessageBoxOptions = 0) As DialogResult
            ' The icon may arrive in the Buttons bits and is used only when Icon is None, e.g.
            ' MessageBoxButtons.OK (0) + MessageBoxIcon.Error (&H10) gives bits &H10: masked with
            ' &HF0 that is Error, masked with &HF that is OK.
            Dim bits As Integer = CInt(Buttons)
            If Icon = MessageBoxIcon.None Then Icon = CType(bits And &HF0, MessageBoxIcon)
            ' Any button value outside the listed cases falls back to a lone OK button.
            Dim results As DialogResult() = ButtonResults(CType(bits And &HF, MessageBoxButtons))
            ' Using disposes the form and its controls once ShowDialog has returned its result.
            Using f As New Form With {.Text = Caption, .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterScreen,
                                      .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False, .Font = New Font("Microsoft Sans Serif", 16),
                                      .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Padding = New Padding(12)}
                ' The top-down panel stacks the icon-and-text line above the button row.
                Dim panel As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True, .Dock = DockStyle.Fill}
                Dim line As New FlowLayoutPanel With {.AutoSize = True}
                Dim img As Image = IconImage(Icon)
                If img IsNot Nothing Then line.Controls.Add(New PictureBox With {.Image = img, .SizeMode = PictureBoxSizeMode.AutoSize})
                ' A maximum width of 700 with height 0 wraps long text at 700 pixels and leaves
                ' its height unbounded.
                line.Controls.Add(New Label With {.Text = Text, .AutoSize = True, .MaximumSize = New Size(700, 0)})
                panel.Controls.Add(line)
                ' Anchored right, so the top-down flow puts the button row against the right edge
                ' of the wider text line.
                Dim row As New FlowLayoutPanel With {.AutoSize = True, .Anchor = AnchorStyles.Right}
                For Each r As DialogResult In results
                    ' The caption is the result's name, e.g. "Yes". Because the button carries a
                    ' DialogResult, clicking it closes the modal form with that result.
                    Dim b As New Button With {.Text = r.ToString(), .DialogResult = r, .AutoSize = True, .MinimumSize = New Size(120, 50)}
                    row.Controls.Add(b)
                Next
                panel.Controls.Add(row)
                f.Controls.Add(panel)
                ' MessageBoxDefaultButton is 0, 256 or 512 for Button1 to Button3, so shifting
                ' right by 8 gives the index 0, 1 or 2. The index is clamped to the last button,
                ' e.g. Button3 with YesNo gives 2, clamped to 1, which is No.
                Dim def As Integer = Math.Min(CInt(DefaultButton) >> 8, results.Length - 1)
                f.AcceptButton = CType(row.Controls(def), Button)
                ' Escape presses the last button only when there is a Cancel (every list above
                ' puts Cancel last) or a single button. With YesNo or AbortRetryIgnore, Escape
                ' presses nothing.
                If results.Contains(DialogResult.Cancel) OrElse results.Length = 1 Then f.CancelButton = CType(row.Controls(results.Length - 1), Button)
                Return f.ShowDialog()
            End Using
        End Function

        ''' <summary>
        ''' The order of each array is the button order from left to right and the index space for
        ''' the default button.
        ''' </summary>
        Private Shared Function ButtonResults(Buttons As MessageBoxButtons) As DialogResult()
            Select Case Buttons
                Case MessageBoxButtons.OKCancel : Return {DialogResult.OK, DialogResult.Cancel}
                Case MessageBoxButtons.AbortRetryIgnore : Return {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
                Case MessageBoxButtons.YesNoCancel : Return {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
                Case MessageBoxButtons.YesNo : Return {DialogResult.Yes, DialogResult.No}
                Case MessageBoxButtons.RetryCancel : Return {DialogResult.Retry, DialogResult.Cancel}
                Case Else : Return {DialogResult.OK}
            End Select
        End Function

        ''' <summary>
        ''' Only these four icons get an image. Hand and Stop share Error's value, and Warning and
        ''' Asterisk share Exclamation's and Information's, so they match these cases too.
        ''' </summary>
        Private Shared Function IconImage(Icon As MessageBoxIcon) As Image
            Select Case Icon
                Case MessageBoxIcon.Error : Return SystemIcons.Error.ToBitmap()
                Case MessageBoxIcon.Exclamation : Return SystemIcons.Exclamation.ToBitmap()
                Case MessageBoxIcon.Information : Return SystemIcons.Information.ToBitmap()
                Case MessageBoxIcon.Question : Return SystemIcons.Question.ToBitmap()
                Case Else : Return Nothing
            End Select
        End Function

    End Class

    ''' <summary>
    ''' Keeps one rule per control, fills the control with its starting value, and checks the
    ''' rule on demand; an invalid control gets the focus.
    ''' </summary>
    Public Class FormValidator

        ''' <summary>
        ''' Raised with the invalid control just before it is given the focus.
        ''' </summary>
        Public Delegate Sub MovingFocusToControlDelegate(Ctrl As Control)
        Public Event MovingFocusToControl As MovingFocusToControlDelegate

        ''' <summary>
        ''' Rules are stored through the indexer, so adding a rule again for the same control
        ''' replaces the earlier one instead of throwing.
        ''' </summary>
        Private ReadOnly _rules As New Dictionary(Of Control, Func(Of String, Boolean))

        Public Sub AddNotBlank(Ctrl As Control, Value As String)
            Ctrl.Text = Value
            ' Text made only of spaces or other whitespace fails this rule.
            _rules(Ctrl) = Function(s) Not String.IsNullOrWhiteSpace(s)
        End Sub

        ''' <summary>
        ''' The whole text must match Pattern; with AllowBlank an empty text passes too.
        ''' </summary>
        Public Sub AddCustomRegEx(Ctrl As Control, Value As String, Pattern As String, AllowBlank As Boolean)
            Ctrl.Text = Value
            ' The pattern is wrapped in a group and anchored, so an alternation must match the
            ' whole text. For "a|b" the test becomes ^(?:a|b)$, which rejects "ax". AllowBlank
            ' admits only empty text, so "  " still goes to the regex.
            _rules(Ctrl) = Function(s) (AllowBlank AndAlso String.IsNullOrEmpty(s)) OrElse Regex.IsMatch(If(s, ""), "^(?:" & Pattern & ")$")
        End Sub

        Public Function IsControlValid(Ctrl As Control) As Boolean
            Dim rule As Func(Of String, Boolean) = Nothing
            ' A control with no rule counts as valid. The rule checks the control's current text,
            ' not the value it was filled with.
            If Not _rules.TryGetValue(Ctrl, rule) OrElse rule(Ctrl.Text) Then Return True
            RaiseEvent MovingFocusToControl(Ctrl)
            Ctrl.Focus()
            Return False
        End Function

    End Class

End Namespace
