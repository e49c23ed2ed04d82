' Wraps a CoreScanner COM session so callers can open the connection, keep a sorted table of
' attached scanners by ID, send commands, and receive connection, barcode and pairing-image
' notifications as .NET events. Open must run first: it opens the session, registers for PNP and
' barcode events, then fills the table from the device topology. Most commands return False while
' no session is open. Every command serializes a small command object to XML, calls ExecCommand
' and reports success through the shared lastErrorCode field, which each call overwrites. The XML
' classes at the end describe the reply and event documents that XmlHelper deserializes.
Imports System.IO
Imports System.Drawing
Imports System.Xml.Serialization
Imports CoreScanner
Imports RenleTro.Utility
Imports RenleTro.Logger

Public Class BarcodeEngine

#Region "Fields and Declarations"

    Private coreScanner As CCoreScannerClass ' My Core Scanner object
    Private isOpened As Boolean ' Indicates whether a connection with core scanner server is open
    ''' <summary>
    ''' Keyed by ScannerId, so ConnectedScanners comes out in ascending ID order; cascaded scanners
    ''' live inside their parent entry, not as keys of their own.
    ''' </summary>
    Private scannersById As SortedList(Of Integer, scanner) 'contains the currently connected scanners
    ''' <summary>
    ''' Status of the most recent server call; every public command returns True only when it is 0,
    ''' and catch blocks set it to 1 so a thrown exception also reads as failure.
    ''' </summary>
    Private lastErrorCode As Integer
    ''' <summary>
    ''' Reply XML from the last ExecCommand; all commands share it, so its content only means
    ''' something right after the call that wrote it.
    ''' </summary>
    Private OutXML As String
    ''' <summary>
    ''' Set only by OnImageEvent; stays Nothing until the first image event arrives.
    ''' </summary>
    Private pairingImage As Image

    ' Events to advertise status to subscribers
    Public Event ScannerConnectionChange As ScannerConnectionChangeDelegate
    Public Event BarcodeRead As BarcodeReadDelegate
    Public Event ScanToConnectImageRefresh As ScanToConnectImageRefreshDelegate

    Public ReadOnly Property NumberOfConnectedScanners As Integer
        Get
            ' Counts top-level entries only; scanners cascaded under a parent are not included.
            Return scannersById.Count
        End Get

    End Property

    Public ReadOnly Property ConnectedScanners As List(Of scanner)
        Get
            If Me.scannersById.Count = 0 Then
                Return New List(Of scanner)
            Else
                ' ToList copies the values, so callers get a snapshot that later PNP events do not
                ' change, though the scanner objects themselves are shared.
                Return Me.scannersById.Values.ToList
            End If
        End Get
    End Property

    Public ReadOnly Property ScanToConnectImage As Image
        Get
            Return pairingImage
        End Get
    End Property

#End Region

    Public Sub New()
        coreScanner = New CCoreScannerClass
        scannersById = New SortedList(Of Integer, scanner)
        ' Handlers are attached before any session exists; PNP and barcode notifications are
        ' subscribed with the server only later, in Open through RegisterForEvents.
        AddHandler coreScanner.PNPEvent, AddressOf OnScannerPNPEvent
        AddHandler coreScanner.BarcodeEvent, AddressOf OnBarCodeDataEvent
        AddHandler coreScanner.ImageEvent, AddressOf OnImageEvent
    End Sub

#Region "Methods to open and close sessions with Core Scanner Server"

    Public Function Open() As Integer
        If coreScanner Is Nothing Then
            Throw New Exception("oCoreScanner is null")
        End If

        ' Each step runs only if the previous one succeeded, so event registration and topology
        ' are skipped when opening fails.
        Dim IsConnected As Boolean = PerformOpen()


        If IsConnected Then
            IsConnected = RegisterForEvents()
        End If

        If IsConnected Then
            IsConnected = GetDeviceTopology()
        End If

        ' Returns the scanner count, not a success flag: 0 can mean either no scanners or a failed
        ' open, and lastErrorCode is private, so callers cannot tell them apart.
        Return scannersById.Count
    End Function

    Public Sub Close()
        PerformClose()
    End Sub

#End Region

#Region "Scanner Operator Methods and Command Execution"

    Public Function ChangeScannerHostMode(ScannerID As Integer, ScannerMode As USBHostMode, Silent As Boolean, Permanent As Boolean) As Boolean
        Try
            Dim c As CMDDeviceSwitchHostMode
            c = New CMDDeviceSwitchHostMode(ScannerID, ScannerMode, Silent, Permanent)
            ' Builds its XML with the command object's own GetXml rather than XmlHelper, and sends
            ' it whether or not a session is open.
            coreScanner.ExecCommand(Command.DEVICE_SWITCH_HOST_MODE, c.GetXml, OutXML, lastErrorCode)
        Catch ex As Exception
            lastErrorCode = 1
            AppLogger.LogMsg(LogLevel.Error, "An error occurred while changing host mode.", ex)
        End Try
        Return lastErrorCode = 0
    End Function

    Public Function UpdateScanToConnectImage(Prot As CMDGetPairingBarcode.Protocol, dOption As CMDGetPairingBarcode.DefaultOption, Size As CMDGetPairingBarcode.ImageSize) As Boolean
        Try
            Dim c As CMDGetPairingBarcode
            c = New CMDGetPairingBarcode(Prot, dOption, Size)
            ' Success only means the server accepted the request; the image is not read from
            ' OutXML here, and pairingImage changes only when OnImageEvent later receives it.
            coreScanner.ExecCommand(Command.GET_PAIRING_BARCODE, c.GetXml, OutXML, lastErrorCode)
        Catch ex As Exception
            lastErrorCode = 1
            AppLogger.LogMsg(LogLevel.Error, "An error occurred while attempting to update scan-to-connect image.", ex)
        End Try
        Return lastErrorCode = 0
    End Function

    Public Function DeviceClaim(ScannerId As Integer) As Boolean
        ' These one-line wrappers all send the same scanner-ID-only XML and differ only in the
        ' command code.
        Return ExecuteScannerCommand(Command.CLAIM_DEVICE, ScannerId)
    End Function

    Public Function DeviceRelease(ScannerId As Integer) As Boolean
        Return ExecuteScannerCommand(Command.RELEASE_DEVICE, ScannerId)
    End Function


    Public Function AIMOff(ScannerId As Integer) As Boolean
        Return ExecuteScannerCommand(Command.AIM_OFF, ScannerId)
    End Function

    Public Function AIMOn(ScannerId As Integer) As Boolean
        Return ExecuteScannerCommand(Command.AIM_ON, ScannerId)
    End Function

    ''' <summary>
    '''     Sets the trigger lock state
    ''' </summary>
    ''' <param name="ScannerId">Scanner to set release for</param>
    ''' <returns>Boolean</returns>
    Public Function TriggerRelease(ScannerId As Integer) As Boolean
        Return ExecuteScannerCommand(Command.DEVICE_RELEASE_TRIGGER, ScannerId)
    End Function

    Public Function TriggerPull(ScannerId As Integer) As Boolean
        Return ExecuteScannerCommand(Command.DEVICE_PULL_TRIGGER, ScannerId)
    End Function

    Public Function ScanDisable(ScannerID As Integer) As Boolean
        Return ExecuteScannerCommand(Command.SCAN_DISABLE, ScannerID)
    End Function

    Public Function ScanEnable(ScannerID As Integer) As Boolean
        Return ExecuteScannerCommand(Command.SCAN_ENABLE, ScannerID)
    End Function

    Public Function SetParameterDefaults(ScannerId As Integer) As Boolean
        Return ExecuteScannerCommand(Command.SET_PARAMETERS_DEFAULTS, ScannerId)
    End Function

    Public Function RebootScanner(ScannerId As Integer) As Boolean
        Return ExecuteScannerCommand(Command.REBOOT_SCANNER, ScannerId)
    End Function

    Public Function SetAction(ScannerId As Integer, Action As ActionCommand) As Boolean
        Try
            Dim c As CMDSetAction
            c = New CMDSetAction(ScannerId, Action)
            ' SetAction carries an action code besides the ID, so it cannot go through
            ' ExecuteScannerCommand.
            coreScanner.ExecCommand(Command.SET_ACTION, c.GetXml, OutXML, lastErrorCode)
        Catch ex As Exception
            lastErrorCode = 1
            AppLogger.LogMsg(LogLevel.Error, "An error occurred while performing a SET_ACTION command.", ex)
        End Try

        Return lastErrorCode = 0
    End Function

#End Region

#Region "XML specific Command Execution methods"

    ''' <summary>
    '''     Launches the Execute Command API with the "Get Device Topology" Input XML
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Function GetDeviceTopology() As Boolean
        ' Requires an open session; when none is open nothing is sent and the result is False.
        Dim com As New CMDGetDeviceTopology

        If isOpened Then
            Try
                coreScanner.ExecCommand(Command.GET_DEVICE_TOPOLOGY, com.GetXml, OutXML, lastErrorCode)
                Dim t As ScannerTopology = XmlHelper.XmlDeserialize(Of ScannerTopology)(OutXML)

                ' The table is rebuilt from scratch, and ScannerConnectionChange fires as
                ' connected for every scanner in the reply, including ones already known.
                scannersById.Clear()
                For Each scn As scanner In t.FirstTier.scanners
                    ' Add throws on a repeated ScannerId; the catch then sets lastErrorCode to 1
                    ' and the table keeps only the scanners added before the duplicate.
                    scannersById.Add(scn.ScannerId, scn)
                    RaiseEvent ScannerConnectionChange(scn, True)
                Next
            Catch ex As Exception
                lastErrorCode = 1
                AppLogger.LogMsg(LogLevel.Error, "An error occurred while attempting to get the device topology.", ex)
            End Try
        End If

        Return isOpened AndAlso lastErrorCode = 0
    End Function

    ''' <summary>
    '''     Executes a generic method on the supplied ScannerId
    ''' </summary>
    ''' <param name="CoreScannerRequest">Command code</param>
    ''' <param name="ScannerId">Scanner to execute command with.</param>
    ''' <returns>Boolean</returns>
    Private Function ExecuteScannerCommand(ByVal CoreScannerRequest As Integer, ByVal ScannerId As Integer) As Boolean
        Dim InXML As String

        ' Without a session nothing is sent and lastErrorCode is left as it was, but the result is
        ' still False because of the isOpened test.
        If isOpened Then
            Try
                Dim d As CMDScannerID
                d = New CMDScannerID(ScannerId)
                ' XmlHelper turns the ID-only command object into the input XML for whichever
                ' command code was passed.
                InXML = XmlHelper.XmlSerialize(d)
                coreScanner.ExecCommand(CoreScannerRequest, InXML, OutXML, lastErrorCode)
            Catch ex As Exception
                lastErrorCode = 1
                AppLogger.LogMsg(LogLevel.Error, "An error occured while executing a scanner command.", ex)
            End Try

        End If

        Return isOpened AndAlso lastErrorCode = 0
    End Function

#End Region

#Region "Open and Close a session with the core scanner server"

    ''' <summary>
    '''     Call the Open API to open a session with the server
    ''' </summary>
    ''' <returns>Boolean</returns>
    Private Function PerformOpen() As Boolean
        ' Opening twice does not call the server again: an open session simply returns True.
        If isOpened Then
            Return True
        End If

        Dim Types() As Short = {1}


        Try
            coreScanner.Open(0, Types, 1, lastErrorCode)
            ' A failure code leaves isOpened False; if Open throws, isOpened keeps its previous
            ' False value and lastErrorCode is not changed.
            isOpened = (lastErrorCode = 0)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "An error occured while openning connection type allusb.", ex)
        End Try

        Return isOpened
    End Function

    ''' <summary>
    '''     Close the session with the server by calling the Close API
    ''' </summary>
    Private Sub PerformClose()
        If Not isOpened Then
            Exit Sub
        End If

        Try
            coreScanner.Close(0, lastErrorCode)
            ' On a failed close isOpened stays True, so Close can be called again and the scanner
            ' table is kept.
            isOpened = (lastErrorCode <> 0)    ' if close is successful lastErrorCode will be 0 
            If Not isOpened Then           ' So session close is successful
                scannersById.Clear()
            End If
        Catch ex As Exception
            lastErrorCode = 1
            AppLogger.LogMsg(LogLevel.Error, "An error occured while closing the session.", ex)
        End Try
    End Sub

#End Region

#Region "Enable Device events together"


    ''' <summary>
    '''     Enables Barcode PNP and SingleScanDecodedEvents together by registering for both in a single call
    ''' </summary>
    ''' <returns>Boolean</returns>
    Private Function RegisterForEvents() As Boolean
        Dim com As New CMDRegisterForEvents

        ' Both subscriptions go in one command, so a single failure code covers PNP and barcode
        ' events together.
        com.cmdArgs = New List(Of String)

        com.cmdArgs.Add(Constants.SCANNER_PNP)
        com.cmdArgs.Add(Constants.BARCODE_EVENT)

        Try
            Dim InXML As String = XmlHelper.XmlSerialize(Of CMDRegisterForEvents)(com)
            coreScanner.ExecCommand(Command.REGISTER_FOR_EVENTS, InXML, OutXML, lastErrorCode)
        Catch ex As Exception
            lastErrorCode = 1
            AppLogger.LogMsg(LogLevel.Error, "An error occured while attempting to register for events.", ex)
        End Try

        Return lastErrorCode = 0
    End Function

#End Region

#Region "Additional methods - GetScanners method and Execute Command methods independent of scanner-id"

    ''' <summary>
    '''     Get a list of connected scanners by calling get scanner API
    ''' </summary>
    ''' <returns>Boolean</returns>
    Private Function GetScanners() As Boolean
        Dim numScanners As Short = 0
        ' Fixed buffer of 255 IDs handed to GetScanners; only the XML reply is used to fill the
        ' table.
        Dim scannerIDList(254) As Integer

        If isOpened Then
            Try
                coreScanner.GetScanners(numScanners, scannerIDList, OutXML, lastErrorCode)

                Dim ScannerList As ScannersList = XmlHelper.XmlDeserialize(Of ScannersList)(OutXML)
                ' Same rebuild as GetDeviceTopology, but from the flat scanners list reply rather
                ' than the topology tree.
                scannersById.Clear()
                For Each scn As scanner In ScannerList
                    scannersById.Add(scn.ScannerId, scn)
                    RaiseEvent ScannerConnectionChange(scn, True)
                Next
            Catch ex As Exception
                lastErrorCode = 1
                AppLogger.LogMsg(LogLevel.Error, "An error occured while enumerating devices.", ex)
            End Try
        End If

        ' When no session is open nothing is sent, and the result reflects whatever lastErrorCode
        ' the previous call left.
        Return lastErrorCode = 0
    End Function

#End Region

#Region "Helper functions"

    ''' <summary>
    '''      Processes XML event regarding the plug-in or plug-out of scanner.
    ''' </summary>
    ''' <param name="eventId">Integer Event ID</param>
    ''' <param name="eventXml">String XML</param>
    Private Sub OnScannerPNPEvent(eventId As Short, ByRef eventXml As String)
        Try
            Dim ev As ScannerPNPEvent = XmlHelper.XmlDeserialize(Of ScannerPNPEvent)(eventXml)

            If Not (ev Is Nothing) Then
                For Each scanner As scanner In ev.EventData.scanners
                    ' The event is raised before the table is updated, so a handler that reads
                    ' ConnectedScanners still sees the state before this change.
                    RaiseEvent ScannerConnectionChange(scanner, ev.EventData.IsConnected)
                    If ev.EventData.IsConnected Then
                        If scannersById.ContainsKey(scanner.ScannerId) Then
                            ' A reconnecting ID replaces the stored object, which also replaces
                            ' its cascaded list.
                            scannersById(scanner.ScannerId) = scanner
                        Else
                            scannersById.Add(scanner.ScannerId, scanner)
                        End If
                    Else
                        If scannersById.ContainsKey(scanner.ScannerId) Then
                            ' Equal cascaded counts mean the whole device left; otherwise only the
                            ' listed cascaded scanners are removed from the stored parent.
                            ' Example: the stored parent has 3 cascaded and the event lists it
                            ' with 1, so the counts 1 and 3 differ, that one is removed and 2
                            ' remain; an event listing all 3 removes the parent.
                            If (scanner.cascadedScanners.Count = scannersById(scanner.ScannerId).cascadedScanners.Count) Then
                                scannersById.Remove(scanner.ScannerId)
                            Else
                                For Each cascaded As scanner In scanner.cascadedScanners
                                    ' Remove deletes only the first match and returns False
                                    ' without error for an ID that is not in the stored list.
                                    scannersById(scanner.ScannerId).cascadedScanners.Remove(cascaded)
                                Next
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any parse or table error is logged and not rethrown into the COM callback.
            AppLogger.LogMsg(LogLevel.Error, "An error occured receiving a PNP Event.", ex)
        End Try

    End Sub

    ''' <summary>
    '''     Processes XML events regarding the input barcode from a scanner
    ''' </summary>
    ''' <param name="eventId">Integer EventId</param>
    ''' <param name="eventXml">String XML</param>
    Private Sub OnBarCodeDataEvent(ByVal eventId As Short, ByRef eventXml As String)
        Try
            Dim ev As BarCodeDataEvent = XmlHelper.XmlDeserialize(Of BarCodeDataEvent)(eventXml)

            If Not (ev Is Nothing) Then
                ' The indexer throws KeyNotFoundException for an ID not in the table, so barcodes
                ' from unknown scanners are only logged by the catch and no BarcodeRead is raised.
                RaiseEvent BarcodeRead(scannersById(ev.scannerID), ev.Data.scandata)
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "An error occured receiving barcode data.", ex)
        End Try
    End Sub

    ''' <summary>
    '''     Processes XML events regarding the image transfer event of a scanner
    ''' </summary>
    ''' <param name="eventType">Short</param>
    ''' <param name="eventID">Integer</param>
    ''' <param name="dataLen">Short</param>
    ''' <param name="pscanData">Object</param>
    ''' <param name="pstrResult">String</param>
    Private Sub OnImageEvent(eventType As Short, eventID As Integer, dataLen As Short, ByRef pscanData As Object, ByRef pstrResult As String)
        ' Only eventType 1 is handled; any other image event type is ignored.
        If eventType = 1 Then
            Dim B As Byte()
            B = DirectCast(pscanData, Byte())
            ' The stream is not disposed because Image.FromStream needs its source stream open for
            ' the life of the image; the previous pairingImage is simply replaced.
            Dim ms As MemoryStream = New MemoryStream(B, False)
            pairingImage = Image.FromStream(ms)
            RaiseEvent ScanToConnectImageRefresh(Me, pairingImage)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Handlers receive the raw scan data; the decoded text comes from its BarcodeData method.
    ''' </summary>
    Public Delegate Sub BarcodeReadDelegate(Scanner As scanner, Barcode As BarcodeScanData)
    Public Delegate Sub ScanToConnectImageRefreshDelegate(sender As Object, img As Image)
    Public Delegate Sub ScannerConnectionChangeDelegate(Scanner As scanner, IsConnected As Boolean)

End Class

#Region "Additional class"

''' <summary>
''' Maps the outArgs, arg-xml, scanners, scanner nesting of the topology reply, which
''' GetDeviceTopology reads as FirstTier.scanners.
''' </summary>
<XmlRoot("outArgs")>
Public Class ScannerTopology
    <XmlElement("arg-xml")>
    Public FirstTier As ScannerData

End Class

<XmlRoot("arg-xml")>
Public Class ScannerData
    Public scanners As ScannersList

End Class

<Serializable()>
<XmlRoot("outArgs")>
Public Class BarCodeDataEvent
    ''' <summary>
    ''' Read from the scannerID element and used as the key into scannersById.
    ''' </summary>
    Public scannerID As Integer
    <XmlElement("arg-xml")>
    Public Data As BarcodeData

End Class

<Serializable()>
<XmlRoot("arg-xml")>
Public Class BarcodeData
    <XmlElement("scandata")>
    Public scandata As BarcodeScanData

End Class

<Serializable()>
<XmlRoot("scandata")>
Public Class BarcodeScanData

    Public modelnumber As String
    Public serialnumber As String
    Public GUID As String
    Public datatype As Integer
    Public datalabel As String
    Public rawdata As String

    Public Function BarcodeData() As String
        Dim data As String = ""
        ' Expects datalabel as space-separated hex byte values; Convert.ToInt32 with base 16
        ' accepts an optional 0x prefix. Example: "0x41 0x42" gives 65 and 66, so the result is
        ' "AB".
        Dim bytes As String() = datalabel.Split(" "c)
        For Each byt As String In bytes
            ' Stops at the first empty token, so a trailing or doubled space ends decoding and any
            ' bytes after it are dropped.
            If String.IsNullOrEmpty(byt) Then
                Exit For
            End If
            ' Each value becomes one UTF-16 character; multi-byte sequences are not recombined, so
            ' each byte of a non-ASCII label comes out as its own character.
            data += ChrW(Convert.ToInt32(byt, 16))
        Next
        Return data
    End Function

    Public Function BarcodeType() As BarcodeDataType
        ' Codes not defined in BarcodeDataType map to Unknown instead of producing an undefined
        ' enum value.
        If [Enum].IsDefined(GetType(BarcodeDataType), datatype) Then
            Return CType(datatype, BarcodeDataType)
        Else
            Return BarcodeDataType.Unknown
        End If
    End Function

End Class

''' <summary>
''' Inheriting List lets XmlHelper read a scanners root straight into a list of scanner elements.
''' </summary>
<XmlRoot("scanners")>
Public Class ScannersList : Inherits List(Of scanner)
End Class

<Serializable()>
<XmlRoot("outArgs")>
Public Class ScannerPNPEvent
    <XmlElement("arg-xml")>
    Public EventData As ScannerPNPArguments

End Class

<Serializable()>
<XmlRoot("arg-xml")>
Public Class ScannerPNPArguments
    <XmlArray("scanners"), XmlArrayItem("scanner")>
    Public scanners As List(Of scanner)
    Public status As Integer

    <XmlIgnore()>
    Public ReadOnly Property IsConnected As Boolean
        Get
            ' Only status 1 counts as connected; OnScannerPNPEvent treats every other value as a
            ' disconnect.
            Return (status = 1)
        End Get
    End Property

End Class

''' <summary>
''' One scanner as the topology reply, GetScanners and PNP events carry it; cascaded scanners sit in
''' its own scanners element.
''' </summary>
<Serializable()>
<XmlRoot("scanner")>
Public Class scanner
    <XmlElement("scannerID")>
    Public ScannerId As Integer
    <XmlElement("modelnumber")>
    Public ModelNumber As String
    <XmlElement("serialnumber")>
    Public SerialNumber As String
    <XmlArray("scanners"), XmlArrayItem("scanner")>
    Public cascadedScanners As New List(Of scanner)

    ''' <summary>
    ''' Equal by ScannerId, so a cascaded scanner read from a PNP event removes the stored one.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Return TypeOf obj Is scanner AndAlso CType(obj, scanner).ScannerId = ScannerId
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Returns the ID so hashing agrees with Equals: two scanner objects with the same ID hash
        ' alike.
        Return ScannerId
    End Function

End Class

''' <summary>
''' Event kinds to register for; RegisterForEvents adds them to its string list, so they go out as
''' arg-int text ("16", "1").
''' </summary>
Friend NotInheritable Class Constants
    Public Const SCANNER_PNP As Integer = ScannerEventID.Subscribe_PNP
    Public Const BARCODE_EVENT As Integer = ScannerEventID.Subscribe_Barcode
End Class

#End Region
