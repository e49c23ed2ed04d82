' Handles end-of-run and core-connection work for a production station form. It replays unit IDs
' stored on an abandoned production run, builds ZPL label text from a VelvalinLabel, closes the
' current production run together with its paired run, and manages the core client's lifecycle and
' its authentication display. Data moves from _productionRun fields into ProcessScannedUnit and
' LoadOutboundTicket, from label objects through SafeReplace into template strings, and from core
' responses into lblCoreStatus and ChangeState. _coreClient, _productionRun, _currentState and
' _coreAuthenticated are shared form state, and InitCoreClient must run before any _coreClient
' call. Exceptions are logged through AppLogger and not rethrown.
Imports RenleTro.Common
Imports RenleTro.Data
Imports RenleTro.Dream
Imports RenleTro.Velvalin
Imports RenleTro.Velvalin.Core
Imports RenleTro.Logger
Imports RenleTro.Security
Imports RenleTro.Windows.Forms
Imports RenleTro.Zebra

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form


#Region " Velvalin Core "

#End Region

    ''' <summary>
    ''' Replays the units recorded on the current run: inbound IDs go back through
    ''' ProcessScannedUnit and outbound IDs through LoadOutboundTicket. It needs _productionRun to
    ''' be set; if it is Nothing, the exception is only logged.
    ''' </summary>
    Public Sub checkIfProdRunWasExitedWithUnits()

        ' use this to treat an abandoned prod run with units as if it were Ended

        Try
            ' get the inbound and outbound units for the cur ProdRun
            ' if there are any, then treat is as an Abn Production Run
            ' in which case we need to Process Output

            If String.IsNullOrWhiteSpace(_productionRun.InboundUnits) = False Then
                ' InboundUnits holds a comma-separated list. Empty entries, as in "12,,34" or from
                ' a trailing comma, are skipped by the check below.
                Dim ids As List(Of String) = _productionRun.InboundUnits.Split(","c).ToList
                For Each sId In ids
                    If String.IsNullOrWhiteSpace(sId) = False Then

                        ' Inbound IDs are left-padded with zeros to six characters, so "123"
                        ' becomes "000123"; IDs of six or more characters are unchanged. Outbound
                        ' IDs are passed to LoadOutboundTicket as stored, without padding.
                        ProcessScannedUnit(sId.PadLeft(6, "0"c))

                    End If
                Next
            End If

            If String.IsNullOrWhiteSpace(_productionRun.OutboundUnits) = False Then

                Dim uids As List(Of String) = _productionRun.OutboundUnits.Split(","c).ToList
                For Each uid In uids
                    If String.IsNullOrWhiteSpace(uid) = False Then
                        LoadOutboundTicket(uid)
                    End If
                Next
            End If

        Catch ex As Exception
            ' An exception stops the loop where it happens; units handled before it stay processed
            ' and the rest are not replayed.
            AppLogger.LogMsg(LogLevel.Exception, "checkIfProdRunWasExitedWithUnits: {0}", ex.Message)
        End Try

    End Sub


#Region " Main Form Events "

#Region " Print Label Logic "

    ''' <summary>
    ''' Builds label text from a template. Direction "Out" uses TEMPLATE_VelvalinLabel plus one
    ''' field line chosen by Type; any other direction uses TEMPLATE_VelvalinFGLabel with detail
    ''' rows, a totals block and a table caption. Returns Nothing if building throws.
    ''' </summary>
    Public Function BuildVelvalinLabel(VelvalinLabel As VelvalinLabel) As String

        Try
            Dim LabelTemplate As String

            ' if FG Show the Fg Details if any
            If VelvalinLabel.Direction = "Out" Then 'FG
                LabelTemplate = TEMPLATE_VelvalinLabel
                ' Appends a ^LL label-length command taken from configuration.
                LabelTemplate = LabelTemplate & ",^LL" & App.Configuration.LabelLength.ToString

                ' Item codes containing "log" in any letter case get a ^BY3 bar code width here
                ' and ^BY7 in the other branch. A Nothing ItemCode throws, and the method then
                ' returns Nothing.
                If (VelvalinLabel.ItemCode.ToLower.Contains("log")) Then
                    LabelTemplate = LabelTemplate & ",^BY3"
                End If

                ' Type picks one field line by position. RWO and CL both use the ~7 field at
                ' different X positions, and types not listed use a smaller 30-dot font at
                ' 345,1060.
                Select Case VelvalinLabel.Type
                    Case "RL"
                        LabelTemplate = LabelTemplate & ",^FT628,1025^A0R,50,50^FH\^FD~1^FS"
                    Case "FG"
                        LabelTemplate = LabelTemplate & ",^FT700,1025^A0R,50,50^FH\^FD~2^FS"
                    Case "VN"
                        LabelTemplate = LabelTemplate & ",^FT633,~2^A0R,50,50^FH\^FD~3^FS"
                    Case "WC"
                        LabelTemplate = LabelTemplate & ",^FT570,1025^A0R,50,50^FH\^FD~4^FS"
                    Case "CB"
                        LabelTemplate = LabelTemplate & ",^FT505,1025^A0R,50,50^FH\^FD~5^FS"
                    Case "DT"
                        LabelTemplate = LabelTemplate & ",^FT437,1025^A0R,50,50^FH\^FD~6^FS"
                    Case "RWO"
                        LabelTemplate = LabelTemplate & ",^FT345,1025^A0R,50,50^FH\^FD~7^FS"
                    Case "CL"
                        LabelTemplate = LabelTemplate & ",^FT265,1025^A0R,50,50^FH\^FD~7^FS"
                    Case Else
                        LabelTemplate = LabelTemplate & "^FT345,1060^A0R,30,30^FH\^FD~9^FS"
                End Select

                ' Every value passes through SafeReplace, so caret and tilde characters in the
                ' data are printed as periods.
                Return String.Format(LabelTemplate, SafeReplace(VelvalinLabel.LabelNum), SafeReplace(VelvalinLabel.ItemCode), SafeReplace(VelvalinLabel.ProductSize), SafeReplace(VelvalinLabel.LF), SafeReplace(VelvalinLabel.BF), SafeReplace(VelvalinLabel.PC), SafeReplace(VelvalinLabel.Lengths), SafeReplace(VelvalinLabel.Vendor), SafeReplace(VelvalinLabel.WorkCenter), SafeReplace(VelvalinLabel.CountedBy), SafeReplace(VelvalinLabel.DateField), SafeReplace(VelvalinLabel.Type), SafeReplace(VelvalinLabel.Ply))
            Else
                LabelTemplate = TEMPLATE_VelvalinFGLabel
                LabelTemplate = LabelTemplate & ",^LL" & App.Configuration.LabelLength.ToString

                If (VelvalinLabel.ItemCode.ToLower.Contains("log")) Then
                    LabelTemplate = LabelTemplate & ",^BY7"
                End If

                ' Starting coordinates for the totals block. They are shifted in the loop below
                ' when there are many detail rows and are then passed into LabelTotalsTemplate.
                Dim iUpFrePiecesY As Integer = 720
                Dim iLFY As Integer = 738
                Dim iLengthsY As Integer = 710
                Dim iUpFrePiecesX As Integer = 720
                Dim iLFX As Integer = 738
                Dim iLengthsX As Integer = 710
                Dim iWorkCenterY As Integer = 770
                Dim iPieceLengthX As Integer = 485
                Dim iPieceLengthY As Integer = 505


                ' A shared header line is appended once, then one line per detail. iPieceLengthX
                ' and iPieceLengthY advance by 45 per row: X runs 485, 530, 575 and Y runs 505,
                ' 550, 595 for the first three rows.
                If VelvalinLabel.FGDetails IsNot Nothing Then
                    If VelvalinLabel.FGDetails.Count > 0 Then
                        LabelTemplate = LabelTemplate & ",^FT490,~1^A0R,25,25^FH\^FD~2^FS^FT510,~1^A0R,25,25^FH\^FD~3^FS^FT490,~1^A0R,25,25^FH\^FD~4^FS"
                        Dim iCount As Integer = 0
                        For Each FGDetail In VelvalinLabel.FGDetails
                            Dim LabelFGTemplate As String = String.Format(",^FT" & ",1025^A0R,30,30^FH\^FD~1^FS^FT" & ",1025^A0R,30,30^FH\^FD~2^FS" & ": Length: " & ", Pieces: " & ", LF: " & "</Text>" & vbLf, SafeReplace(iPieceLengthX), SafeReplace(FGDetail.Length), SafeReplace(iPieceLengthY), SafeReplace(FGDetail.Pieces), SafeReplace(FGDetail.LF))
                            LabelTemplate = LabelTemplate & vbCrLf & LabelFGTemplate
                            iCount = iCount + 1
                            iPieceLengthX = iPieceLengthX + 45
                            iPieceLengthY = iPieceLengthY + 45
                            ' iCount is incremented before this test, so shifting starts with the
                            ' fifth row. With six rows the totals move twice: iUpFrePiecesY ends
                            ' at 810 and iWorkCenterY at 860.
                            If iCount > 4 Then
                                iUpFrePiecesY = iUpFrePiecesY + 45
                                iLFY = iLFY + 45
                                iLengthsY = iLengthsY + 45
                                iUpFrePiecesX = iUpFrePiecesX + 45
                                iLFX = iLFX + 45
                                iLengthsX = iLengthsX + 45
                                iWorkCenterY = iWorkCenterY + 45
                            End If
                        Next
                    End If
                End If

                ' The totals block combines CountedBy, DateField and LabelNum with the coordinates
                ' from the loop, so its position depends on how many detail rows came before.
                Dim LabelTotalsTemplate As String = String.Format(",^FT165,1000^ATB,45,45^FH\^FD~15^FS^FT385,1000^ATB,45,45^FH\^FD~16^FS^FT285,1000^ATB,45,45^FH\^FD~17^FS" & ": UpFrePiece: " & ", LF: " & ", Lengths: " & "</Text>" & vbLf &
                    "^FT105,1000^ATB,45,45^FH\^FD~18^FS^FT305,1000^ATB,45,45^FH\^FD~19^FS^FT500,1000^ATB,45,45^FH\^FD~20^FS" & ": UpFrePiece: " & ", LF: " & ", Lengths: " & "</Text>" & vbLf &
                    "^FT60,1000^ATB,45,45^FH\^FD~21^FS^FT60,830^ATB,45,45^FH\^FD~22^FS^FT480,830^ATB,45,45^FH\^FD~23^FS^FT190,830^ATB,45,45^FH\^FD~24^FS^FT300,830^ATB,45,45^FH\^FD~25^FS" &
                    "^FT430,830^ATB,45,45^FH\^FD~26^FS" & ": WorkCenter: " & "</Text>" & vbLf,
                    SafeReplace(VelvalinLabel.CountedBy), SafeReplace(VelvalinLabel.DateField), SafeReplace(VelvalinLabel.LabelNum), SafeReplace(iUpFrePiecesY), SafeReplace(iLFY), SafeReplace(iLengthsY), SafeReplace(iUpFrePiecesX), SafeReplace(iLFX), SafeReplace(iLengthsX), SafeReplace(iWorkCenterY))
                LabelTemplate = LabelTemplate & vbCrLf & LabelTotalsTemplate

                ' FG, RWO and CL print a fixed table name at 255,1060; any other type uses the ~9
                ' field at 345,1060.
                Select Case VelvalinLabel.Type
                    Case "FG"
                        LabelTemplate = LabelTemplate & "^FT255,1060^A0R,30,30^FH\^FDFG Table^FS"
                    Case "RWO"
                        LabelTemplate = LabelTemplate & "^FT255,1060^A0R,30,30^FH\^FDRW Table^FS"
                    Case "CL"
                        LabelTemplate = LabelTemplate & "^FT255,1060^A0R,30,30^FH\^FDCL Table^FS"
                    Case Else
                        LabelTemplate = LabelTemplate & "^FT345,1060^A0R,30,30^FH\^FD~9^FS"
                End Select

                ' This branch passes ten values and omits Vendor, CountedBy and DateField, which
                ' the totals block has already used.
                Return String.Format(LabelTemplate, SafeReplace(VelvalinLabel.LabelNum), SafeReplace(VelvalinLabel.ItemCode), SafeReplace(VelvalinLabel.ProductSize), SafeReplace(VelvalinLabel.LF), SafeReplace(VelvalinLabel.BF), SafeReplace(VelvalinLabel.PC), SafeReplace(VelvalinLabel.Lengths), SafeReplace(VelvalinLabel.WorkCenter), SafeReplace(VelvalinLabel.Type), SafeReplace(VelvalinLabel.Ply))

            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exception, "Building Velvalin Label: {0}", ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Replaces ^ and ~ with periods, so "A^B~C" becomes "A.B.C". Null or empty input returns
    ''' String.Empty.
    ''' </summary>
    Public Function SafeReplace(value As String) As String

        Try
            If String.IsNullOrEmpty(value) Then
                Return String.Empty
            End If
            Return value.Replace("^"c, "."c).Replace("~"c, "."c)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exception, "Getting Velvalin Value: {0}", ex.Message)
        End Try
        Return Nothing
    End Function

#End Region

#Region " End Production Run Button "
    ''' <summary>
    ''' Closes the current run, then its paired run if that run is still open, and moves to Summary
    ''' only when the last update made reports no error.
    ''' </summary>
    Private Sub CloseRunButtonClick(senderObject As Object, e As EventArgs) Handles btnEndProdRun.Click

        Try
            Dim resp As CoreResponse
            Dim pairedRunResp As CoreProductionRunMasterResponse

            ' Clearing the unit lists leaves nothing for checkIfProdRunWasExitedWithUnits to
            ' replay on this run.
            _productionRun.InboundUnits = ""
            _productionRun.OutboundUnits = ""
            _productionRun.CloseDate = DateTime.Now
            _productionRun.Status = "Closed"
            _productionRun.TimeStamp = DateTime.Now
            _coreClient.ProductionRunMaster_Update(_productionRun, resp)

            ' A run on "Partner" is paired with the "Eventory" run on the same MachineID, and the
            ' reverse. Closing one also closes the other, once its own update has succeeded.
            If _productionRun.MachineCenter = "Partner" AndAlso Not resp.IsError Then
                ' Only the first run in the returned list is considered, and it is closed only
                ' when its Status is not already "Closed".
                _coreClient.ProductionRunMaster_GetByMachineCenterAndMachineID("Eventory", App.Configuration.MachineID, pairedRunResp)

                If pairedRunResp.IsError = False AndAlso pairedRunResp.ProductionRunList IsNot Nothing Then
                    If pairedRunResp.ProductionRunList.Count > 0 Then

                        If pairedRunResp.ProductionRunList(0).Status <> "Closed" Then

                            ' _productionRun now points to the paired run, so the error message
                            ' below names the paired run if its update fails.
                            _productionRun = pairedRunResp.ProductionRunList(0)
                            resp = Nothing

                            _productionRun.InboundUnits = ""
                            _productionRun.OutboundUnits = ""
                            _productionRun.CloseDate = DateTime.Now
                            _productionRun.Status = "Closed"
                            _productionRun.TimeStamp = DateTime.Now
                            _coreClient.ProductionRunMaster_Update(_productionRun, resp)

                        End If
                    End If
                End If

            ElseIf _productionRun.MachineCenter = "Eventory" AndAlso Not resp.IsError Then
                _coreClient.ProductionRunMaster_GetByMachineCenterAndMachineID("Partner", App.Configuration.MachineID, pairedRunResp)

                If pairedRunResp.IsError = False AndAlso pairedRunResp.ProductionRunList IsNot Nothing Then
                    If pairedRunResp.ProductionRunList.Count > 0 Then

                        If pairedRunResp.ProductionRunList(0).Status <> "Closed" Then

                            _productionRun = pairedRunResp.ProductionRunList(0)
                            resp = Nothing

                            _productionRun.InboundUnits = ""
                            _productionRun.OutboundUnits = ""
                            _productionRun.CloseDate = DateTime.Now
                            _productionRun.Status = "Closed"
                            _productionRun.TimeStamp = DateTime.Now
                            _coreClient.ProductionRunMaster_Update(_productionRun, resp)

                        End If
                    End If
                End If
            End If

            ' resp holds the result of the last update attempted. If the first update fails, the
            ' pairing is skipped and that error is shown here.
            If resp.IsError Then
                Dim omsg As String = "The Current Production Run (" & _productionRun.ProdRun & ", Station: " & App.Configuration.MachineID & ") was not closed properly: " & vbCrLf & resp.ErrMsg
                BigMessageBox.Show(omsg, "End Production Run", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            ' Reached only when the last update succeeded.
            ChangeState(SysState.Summary)

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exception, "Ending Production Run: {0}", ex.Message)
        End Try

    End Sub

#End Region

#End Region

#Region " Core Connection  "


    ''' <summary>
    ''' Replaces any existing client: it shuts the old one down, waits 500 ms, then creates, wires
    ''' and starts a new one for machineNm on the configured endpoint.
    ''' </summary>
    Private Sub InitCoreClient(machineNm As String)

        Try
            If _coreClient IsNot Nothing Then
                _coreClient.Shutdown()
                Threading.Thread.Sleep(500)
                _coreClient = Nothing
            End If
            AppLogger.LogMsg(LogLevel.Debug, "{0} is initializing core client connection to endpoint {1}", Name(), App.Configuration.CoreEndPointName)

            ' Create a new core client for the configured endpoint
            _coreClient = New CoreClientControl(App.Configuration.CoreEndPointName, machineNm)

            ' Bind some event handlers to monitor our core connection
            AddHandler _coreClient.ConnectionStatusChanged, AddressOf OnConnectionStatusChanged
            ' Both handlers are attached before Start, so events raised when the client starts
            ' reach the form.
            AddHandler _coreClient.AuthenticationChanged, AddressOf OnAuthenticationChanged

            ' Basic logging so we can see what's going on
            AppLogger.LogMsg(LogLevel.Debug, "Started core client and checking connection status...")

            ' Start the core client
            _coreClient.Start()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Critical, "Initializing CoreClient: {0}", ex.Message & vbCrLf & ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Shuts down the current core client (if present) and releases the resources associated
    ''' </summary>
    Private Sub DisconnectCore()

        Try
            ' The steps run in order: handlers are removed first so shutdown events do not reach
            ' the form, then ShutdownWithWait(2000), a 2.5-second sleep on the calling thread, and
            ' a final Shutdown. Together these block the caller for several seconds.
            If _coreClient IsNot Nothing Then
                ' Remove the event handlers and shut down the core client
                RemoveHandler _coreClient.ConnectionStatusChanged, AddressOf OnConnectionStatusChanged

                RemoveHandler _coreClient.AuthenticationChanged, AddressOf OnAuthenticationChanged

                ' Signal a controlled shutdown of the core client connection
                _coreClient.ShutdownWithWait(2000)

                ' Give the core client time to shut down gracefully
                Threading.Thread.Sleep(2500)

                ' Then finally shut it down
                _coreClient.Shutdown()
            End If

            ' Ensure the reference can be garbage collected
            _coreClient = Nothing

            ' Update our status display
            lblCoreStatus.Text = String.Format(lblCoreStatus.Tag.ToString(), "Connecting...")
            ' The label goes red with "Connecting..." formatted into the pattern kept in its Tag.
            ' A Nothing Tag throws, and the exception is logged at Critical level.
            lblCoreStatus.BackColor = Color.Red
            lblCoreStatus.ForeColor = Color.White

            ActivityLogger.Log("Core Connection LOST - Attempting Reconnect...")
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Critical, "Shutting down CoreClient: {0}", ex.Message & vbCrLf & ex.ToString())
        End Try
    End Sub

#Region " Core Connection Handlers "

    ''' <summary>
    ''' Runs on the UI thread; calls from other threads are re-posted with BeginInvoke. It sets
    ''' _coreAuthenticated from the response and updates the status label, the state and the logs.
    ''' </summary>
    Private Sub OnAuthenticationChanged(sender As Object, response As CoreAuthResponse)

        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New CoreClientControl.AuthenticationChangedDelegate(AddressOf OnAuthenticationChanged), sender, response)
            Else
                ' A missing response is replaced by a CredentialsRequired error, so the
                ' not-authenticated path runs.
                If response Is Nothing Then
                    response = New CoreAuthResponse(ErrorCode.CredentialsRequired, "This core client does not have a current identity")
                End If

                AppLogger.LogMsg(LogLevel.Debug, "Core client auth response: {0}", response.ErrMsg.ToString())
                ' When mCoreConnected is False, a note is appended to ErrMsg after ErrMsg has
                ' already been logged.
                If mCoreConnected = False Then
                    response.ErrMsg += ", first-time core client connection. "
                End If

                _coreAuthenticated = Not response.IsError

                If _coreAuthenticated Then
                    ' The label colour serves as the last known state, so this log line is written
                    ' only when the label changes from another colour to green.
                    If lblCoreStatus.BackColor <> Color.LimeGreen Then
                        ActivityLogger.Log("Core Connection AUTHENTICATED...")
                    End If

                    ' Only the Connecting state advances to WaitingForProductionRun; any other
                    ' state is left as it is.
                    If _currentState = SysState.Connecting Then
                        ChangeState(SysState.WaitingForProductionRun)
                    End If

                    lblCoreStatus.Text = "CORE AUTHENTICATED"
                    lblCoreStatus.BackColor = Color.LimeGreen
                    lblCoreStatus.ForeColor = Color.Black

                    Dim Message As String = "The Unit Master Station: " & App.Configuration.StationName & " is online."
                    ' Writes an Information entry with event ID 1 under elog.Source on every
                    ' authenticated callback, not only on the first one.
                    EventLog.WriteEntry(elog.Source, Message, EventLogEntryType.Information, 1)
                Else
                    ' This log line follows the same colour test, but the unconditional log below
                    ' means every callback that is not authenticated writes at least one entry.
                    If lblCoreStatus.BackColor <> Color.Red Then
                        ActivityLogger.Log("Core Connection LOST - Attempting Reconnect...")
                    End If

                    lblCoreStatus.Text = String.Format(lblCoreStatus.Tag.ToString(), "Connecting...")
                    lblCoreStatus.BackColor = Color.Red
                    lblCoreStatus.ForeColor = Color.White

                    ActivityLogger.Log("Core Connection LOST - Attempting Reconnect...")

                    Dim Message As String = "The Unit Master Station: " & App.Configuration.StationName & " is NOT AUTHENTICATED."
                End If
            End If
        Catch ex As Exception
            ' Exceptions here, including a Nothing ErrMsg, are logged at Critical level and leave
            ' the label as it was.
            AppLogger.LogMsg(LogLevel.Critical, "Core Client Auth Info Response: {0}", ex.Message & vbCrLf & ex.ToString())
        End Try
    End Sub

#End Region
#End Region


End Class
