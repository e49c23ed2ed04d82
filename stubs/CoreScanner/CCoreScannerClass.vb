' Stand-in for the Zebra CoreScanner SDK's COM class CoreScanner.CCoreScannerClass (the client of the
' machine's CoreScanner service), for BarcodeEngine. No COM: a plain class of that full name, written
' only from BarcodeEngine's calls. It simulates one scanner: id 1, model SIM-DS2208, serial SIM0000001.
' - Open/Close: an open instance receives events; Close stops delivery to it. The first Open in the
'   process starts one shared listener on 127.0.0.1, port from the environment variable
'   CORESCANNER_PORT (default 9250), kept for the life of the process like the machine's one service
'   (if the port cannot be bound, Open answers status 1 and the next Open tries again).
' - ExecCommand: 1001 records the event kinds sent as arg-int (1 barcode, 16 PNP); 5006 answers the
'   topology outArgs/arg-xml/scanners/scanner(scannerID, modelnumber, serialnumber); 1005 raises
'   ImageEvent (type 1) with a PNG of bars, 120x40 pixels times the requested size 1/2/3; claim 1500,
'   release 1501, AIM 2002/2003, trigger 2011/2012, scan disable/enable 2013/2014, defaults 2015,
'   reboot 2019, set action 6000 and host mode 6200 answer status 0 for the simulated scanner's
'   scannerID and 1 for any other; 6000 and 6200 also answer 1 without their arguments in cmdArgs
'   (6000 an arg-int, 6200 an arg-string and two arg-bool). Other opcodes, or any call on a closed
'   instance, answer 1.
' - GetScanners answers scanners/scanner with the simulated scanner.
' - Each text line received on the port raises BarcodeEvent on every open instance registered for
'   barcodes: datalabel holds the characters as space-separated hex ("AB" gives "41 42"), datatype 3
'   (Code128), scannerID 1. Two lines are commands instead: "#detach" raises PNPEvent with status 0
'   (removal) and "#attach" with status 1 (arrival) on instances registered for PNP; while detached
'   the scanner is missing from topology and GetScanners, its commands answer 1 and lines are dropped.
'   Example: echo 123456 > /dev/tcp/127.0.0.1/9250
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class CCoreScannerClass

    Private Const ScannerId As Integer = 1
    Private Const ModelNumber As String = "SIM-DS2208"
    Private Const SerialNumber As String = "SIM0000001"
    Private Shared ReadOnly ScannerCommands As Integer() = {1500, 1501, 2002, 2003, 2011, 2012, 2013, 2014, 2015, 2019, 6000, 6200}
    Private Shared ReadOnly OpenLock As New Object
    Private Shared ReadOnly OpenInstances As New List(Of CCoreScannerClass)
    Private Shared Listener As TcpListener
    Private Shared Attached As Boolean = True
    Private ReadOnly Subscribed As New HashSet(Of Integer)

    Public Event PNPEvent(eventId As Short, ByRef eventXml As String)
    Public Event BarcodeEvent(eventId As Short, ByRef eventXml As String)
    Public Event ImageEvent(eventType As Short, eventID As Integer, dataLen As Short, ByRef pscanData As Object, ByRef pstrResult As String)

    Public Sub Open(appHandle As Integer, sfTypes() As Short, lengthOfTypes As Short, ByRef status As Integer)
        SyncLock OpenLock
            status = If(StartListener(), 0, 1)
            If status = 0 AndAlso Not OpenInstances.Contains(Me) Then OpenInstances.Add(Me)
        End SyncLock
    End Sub

    Public Sub Close(appHandle As Integer, ByRef status As Integer)
        SyncLock OpenLock
            OpenInstances.Remove(Me)
            Subscribed.Clear()
        End SyncLock
        status = 0
    End Sub

    Public Sub ExecCommand(opcode As Integer, ByRef inXML As String, ByRef outXML As String, ByRef status As Integer)
        outXML = ""
        status = 1
        If Not IsOpen() Then Return
        Try
            Dim args As XElement = XElement.Parse(inXML)
            If opcode = 1001 Then
                SyncLock OpenLock
                    For Each a As XElement In args.Descendants("arg-int")
                        Subscribed.Add(CInt(a.Value))
                    Next
                End SyncLock
                status = 0
            ElseIf opcode = 5006 Then
                outXML = New XElement("outArgs", New XElement("arg-xml", ScannersXml())).ToString(SaveOptions.DisableFormatting)
                status = 0
            ElseIf opcode = 1005 Then
                Dim png As Object = PairingImage(CInt(args.Descendants("size").First().Value))
                Dim result As String = ""
                status = 0
                RaiseEvent ImageEvent(1, opcode, CShort(png.Length), png, result)
            ElseIf ScannerCommands.Contains(opcode) AndAlso Attached AndAlso args.Element("scannerID")?.Value = CStr(ScannerId) Then
                Dim given As String() = If(args.Element("cmdArgs")?.Elements().Select(Function(a) a.Name.LocalName).ToArray(), {})
                If opcode = 6000 AndAlso Not given.SequenceEqual({"arg-int"}) Then Return
                If opcode = 6200 AndAlso Not given.SequenceEqual({"arg-string", "arg-bool", "arg-bool"}) Then Return
                status = 0
            End If
        Catch ex As Exception
            status = 1
        End Try
    End Sub

    Public Sub GetScanners(ByRef numberOfScanners As Short, sfScannerIDList() As Integer, ByRef outXML As String, ByRef status As Integer)
        Dim list As XElement = ScannersXml()
        numberOfScanners = CShort(list.Elements().Count())
        If numberOfScanners > 0 Then sfScannerIDList(0) = ScannerId
        outXML = list.ToString(SaveOptions.DisableFormatting)
        status = If(IsOpen(), 0, 1)
    End Sub

    Private Function IsOpen() As Boolean
        SyncLock OpenLock
            Return OpenInstances.Contains(Me)
        End SyncLock
    End Function

    Private Shared Function ScannerXml() As XElement
        Return New XElement("scanner", New XElement("scannerID", ScannerId), New XElement("modelnumber", ModelNumber), New XElement("serialnumber", SerialNumber))
    End Function

    Private Shared Function ScannersXml() As XElement
        Return New XElement("scanners", If(Attached, ScannerXml(), Nothing))
    End Function

    Private Shared Function PairingImage(size As Integer) As Byte()
        Using bmp As New Bitmap(120 * size, 40 * size), g As Graphics = Graphics.FromImage(bmp), ms As New MemoryStream()
            g.Clear(Color.White)
            For x As Integer = 4 To 110 Step 3
                If x Mod 7 < 3 Then g.FillRectangle(Brushes.Black, x * size, 4 * size, 2 * size, 32 * size)
            Next
            bmp.Save(ms, ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

#Region "Shared listener: one per process, like the machine's one CoreScanner service"

    ' Called under OpenLock.
    Private Shared Function StartListener() As Boolean
        If Listener IsNot Nothing Then Return True
        Try
            Dim l As New TcpListener(IPAddress.Loopback, CInt(If(Environment.GetEnvironmentVariable("CORESCANNER_PORT"), "9250")))
            l.Start()
            Listener = l
            Call New Thread(AddressOf AcceptClients) With {.IsBackground = True, .Name = "CoreScanner stand-in"}.Start()
            Return True
        Catch ex As SocketException
            Console.Error.WriteLine("CoreScanner stand-in: cannot listen: " & ex.Message)
            Return False
        End Try
    End Function

    Private Shared Sub AcceptClients()
        Do
            Try
                Dim client As TcpClient = Listener.AcceptTcpClient()
                Call New Thread(Sub() ReadLines(client)) With {.IsBackground = True}.Start()
            Catch ex As SocketException
            End Try
        Loop
    End Sub

    Private Shared Sub ReadLines(client As TcpClient)
        Try
            Using reader As New StreamReader(client.GetStream(), Encoding.UTF8)
                Dim line As String = reader.ReadLine()
                Do While line IsNot Nothing
                    Deliver(line.Trim())
                    line = reader.ReadLine()
                Loop
            End Using
            client.Close()
        Catch ex As IOException
        End Try
    End Sub

    Private Shared Sub Deliver(line As String)
        Dim pnp As Boolean = (line = "#detach" OrElse line = "#attach")
        Dim targets As List(Of CCoreScannerClass)
        SyncLock OpenLock
            If pnp Then Attached = (line = "#attach")
            If line = "" OrElse Not (pnp OrElse Attached) Then Return
            targets = OpenInstances.Where(Function(i) i.Subscribed.Contains(If(pnp, 16, 1))).ToList()
        End SyncLock
        Dim xml As String
        If pnp Then
            xml = New XElement("outArgs", New XElement("arg-xml", New XElement("scanners", ScannerXml()), New XElement("status", If(Attached, 1, 0)))).ToString(SaveOptions.DisableFormatting)
        Else
            Dim hex As String = String.Join(" ", line.Select(Function(c) AscW(c).ToString("X2")))
            xml = New XElement("outArgs", New XElement("scannerID", ScannerId), New XElement("arg-xml", New XElement("scandata",
                New XElement("modelnumber", ModelNumber), New XElement("serialnumber", SerialNumber), New XElement("GUID", ""),
                New XElement("datatype", 3), New XElement("datalabel", hex), New XElement("rawdata", hex)))).ToString(SaveOptions.DisableFormatting)
        End If
        For Each inst As CCoreScannerClass In targets
            Try
                inst.Raise(pnp, xml)
            Catch ex As Exception
            End Try
        Next
    End Sub

    Private Sub Raise(pnp As Boolean, xml As String)
        If pnp Then RaiseEvent PNPEvent(16, xml) Else RaiseEvent BarcodeEvent(1, xml)
    End Sub

#End Region

End Class
