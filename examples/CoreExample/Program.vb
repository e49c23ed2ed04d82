' Example for the Core library against the Core server stand-in (stubs/CoreService),
' endpoints from App.config (127.0.0.1:8731). A management client (CoreUIClientControl) lists the
' stations and service statuses and prints the events it is called back with; a station client
' (CoreClientControl, serial "UM01") authenticates, asks the highest Out label number, stores the next
' one as a ticket and a unit and reads them back, and logs an observation, which goes to the local
' store on shutdown. Run the stand-in first: mono stubs/CoreService/bin/Debug/net48/CoreService.exe
Module Program

    Function Main() As Integer
        ' The handlers are attached before either client starts, so no callback that arrives while
        ' connecting goes unprinted.
        AddHandler CoreUICallbackHandler.StationEvent, Sub(kind, info) Console.WriteLine($"  event: station {info.Name} {kind}, online {info.IsOnLine}")
        AddHandler CoreUICallbackHandler.ServiceStateStateChanged, Sub(st) Console.WriteLine($"  event: service {st.ServiceName} open {st.IsOpen}")

        Dim ui As New CoreUIClientControl("NetTcpBinding_ICoreUIService")
        Dim uiUp As New ManualResetEvent(False)
        ' Only an up status sets the event. The wait below gives the connection 10 s and ends with
        ' exit code 1 otherwise.
        AddHandler ui.ConnectionStatusChanged, Sub(s, up) If up Then uiUp.Set()
        ui.Start()
        If Not uiUp.WaitOne(10000) Then Console.WriteLine("management client: no connection (is the stand-in running?)") : Return 1
        For Each s As StationInfo In ui.GetAllStations()
            Console.WriteLine($"station: {s.Name} ({s.StnMaster.StationType}), online {s.IsOnLine}")
        Next
        For Each st As ServiceStatus In ui.GetServiceStatuses()
            Console.WriteLine($"service: {st.ServiceName}, open {st.IsOpen}")
        Next

        Dim core As New CoreClientControl("NetTcpBinding_ICoreService", "UM01")
        Dim authed As New ManualResetEvent(False)
        ' Every authentication response is printed, but only one without an error releases the 15
        ' s wait below.
        AddHandler core.AuthenticationChanged, Sub(s, rsp)
                                                   Console.WriteLine($"authentication: {rsp.ErrCode} {rsp.Name}")
                                                   If Not rsp.IsError Then authed.Set()
                                               End Sub
        core.Start()
        If Not authed.WaitOne(15000) Then Console.WriteLine("station client: not authenticated") : Return 1
        Console.WriteLine("version: " & core.GetVersion())

        Dim reply As CoreResponse = Nothing, ticketRsp As CoreTicketLogResponse = Nothing, unitRsp As CoreUnitMasterResponse = Nothing
        ' Responses come back through ByRef arguments. ticketRsp and reply are reused, so each
        ' call overwrites the previous result.
        core.TicketLog_GetHighestLabelNum("Out", ticketRsp)
        Console.WriteLine($"highest Out label: {ticketRsp.ErrCode} {ticketRsp.LabelNum}")
        ' If the query failed, numbering starts at 200001. Otherwise it takes the next number,
        ' e.g. a highest label of "200007" gives "200008".
        Dim labelNum As String = If(ticketRsp.IsError, 200001, CLng(ticketRsp.LabelNum) + 1).ToString()
        Dim ticket As New VelvalinLabel With {.LabelNum = labelNum, .Direction = "Out", .ItemCode = "RM1", .BF = "120",
                                              .LF = "90", .MachineCenter = "Rough Mill", .MachineID = "UM01", .Species = "Red Oak"}
        core.TicketLog_Insert(ticket, reply)
        Console.WriteLine($"ticket {labelNum} insert: {reply.ErrCode}")
        core.TicketLog_GetByLabelNum(labelNum, ticketRsp)
        Console.WriteLine($"ticket {labelNum} read back: {ticketRsp.ErrCode}, {ticketRsp.TicketResponse?.ItemCode} {ticketRsp.TicketResponse?.BF} BF {ticketRsp.TicketResponse?.Species}")

        ' The unit links inbound unit 100001 to the new outbound label. The read-back below uses
        ' the same pair.
        core.UnitMaster_Insert(New UnitMaster("EX-1", 100001, CLng(labelNum), 0, "example", 120, "BF", "RM1", 8, "Rough Mill", "", ""), reply)
        Console.WriteLine($"unit 100001 -> {labelNum} insert: {reply.ErrCode}")
        core.UnitMaster_GetByInboundAndOutboundUnit(100001, CLng(labelNum), unitRsp)
        ' The null-conditional operators print blanks instead of throwing when no unit comes back.
        Console.WriteLine($"unit read back: {unitRsp.ErrCode}, {unitRsp.UnitMasterList?.FirstOrDefault()?.UnusedMaterialAmt} {unitRsp.UnitMasterList?.FirstOrDefault()?.MaterialUM}")

        ' If the ticket insert succeeded, the highest label should now be labelNum.
        core.TicketLog_GetHighestLabelNum("Out", ticketRsp)
        Console.WriteLine($"highest Out label now: {ticketRsp.ErrCode} {ticketRsp.LabelNum}")

        Dim obs As New Observation With {.ObservationTime = Date.Now, .SerializedTID = "EX-" & labelNum, .StationName = "UnitMaster 1",
                                         .ObsType = Observation.ObservationType.ItemAdded, .FieldValue = labelNum}
        Console.WriteLine("observation logged: " & core.LogObservation(obs))

        ' The results of both waits are ignored, so the program returns 0 even if a client has not
        ' finished stopping.
        core.ShutdownWithWait(10000)
        Thread.Sleep(500)
        ui.ShutdownWithWait(10000)
        Return 0
    End Function

End Module
