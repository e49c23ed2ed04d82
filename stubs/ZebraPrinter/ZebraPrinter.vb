' Stand-in for a Zebra label printer on TCP port 9100 (raw ZPL/SGD port), for ZebraComm and
' PrinterControl. It listens on 127.0.0.1 only, serves each connection on its own thread and reads
' the byte stream without terminators: the plain queries device.host_identification,
' device.host_status, device.mac_addr and device.id, `! U1 getvar "NAME"`, `SGDjson.{...}` and
' ^XA...^XZ formats; anything else (CR/LF, ~ commands, stray bytes) is skipped. Text replies are
' STX text ETX frames; a JSON reply is one write of a single flat object beginning with '{'.
' Answers come from the printer state it holds: a fixed model/firmware id, a MAC, a unique id and
' the settings (SGD names) that SGDjson sets. device.pause "1" makes the pause flag 1.
' Every complete format is appended, on one line (CR/LF inside become spaces), to the out file.
' Usage: mono ZebraPrinter.exe [--port N] [--out FILE]   (defaults 9100 and ./labels.zpl)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Web.Script.Serialization

Public Module Program
    Private Const STX As Char = ChrW(2)
    Private Const ETX As Char = ChrW(3)
    Private Const GETVAR_PREFIX As String = "! U1 getvar """
    Private Const SGD_PREFIX As String = "SGDjson."
    Private ReadOnly PlainNames As String() = {"device.host_identification", "device.host_status", "device.mac_addr", "device.id"}
    Private ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)
    Private ReadOnly Settings As New Dictionary(Of String, String)
    Private ReadOnly StateLock As New Object
    Private ReadOnly FileLock As New Object
    Private OutFile As String = "labels.zpl"

    Public Function Main(args As String()) As Integer
        Dim port As Integer = 9100
        Dim i As Integer = 0
        While i < args.Length
            If args(i) = "--port" AndAlso i + 1 < args.Length Then
                port = Integer.Parse(args(i + 1)) : i += 1
            ElseIf args(i) = "--out" AndAlso i + 1 < args.Length Then
                OutFile = args(i + 1) : i += 1
            Else
                Console.Error.WriteLine("usage: ZebraPrinter.exe [--port N] [--out FILE]")
                Return 2
            End If
            i += 1
        End While
        OutFile = Path.GetFullPath(OutFile)

        ' The printer's own state; SGDjson sets may add to or change it.
        Settings("device.host_identification") = "ZT410-203dpi,V75.20.01Z,8,8192KB"
        Settings("device.mac_addr") = "00:07:4D:5A:3C:21"
        Settings("device.unique_id") = "52J184300123"
        Settings("head.test_fail") = "no"
        Settings("rfid.log.enabled") = "no"
        Settings("device.pause") = "0"
        Settings("zpl.label_length") = "1218"

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("ZebraPrinter listening on 127.0.0.1:" & port)
        Console.Out.Flush()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(AddressOf Serve)
            t.IsBackground = True
            t.Start(client)
        Loop
    End Function

    Private Sub Serve(state As Object)
        Dim client As TcpClient = DirectCast(state, TcpClient)
        Try
            client.NoDelay = True
            Dim stream As NetworkStream = client.GetStream()
            Dim buf(4095) As Byte
            Dim pending As String = ""
            Do
                Dim n As Integer = stream.Read(buf, 0, buf.Length)
                If n <= 0 Then Exit Do
                pending &= Latin1.GetString(buf, 0, n)
                Do While pending.Length > 0
                    Dim used As Integer = Handle(pending, stream)
                    If used = 0 Then Exit Do ' incomplete: wait for more bytes
                    pending = pending.Substring(used)
                Loop
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception ' a failure ends this connection only, never the stand-in
            Console.Error.WriteLine("ZebraPrinter: " & ex.Message)
        Finally
            client.Close()
        End Try
    End Sub

    ' Handles the command at the start of s; returns the characters consumed, 0 when incomplete.
    Private Function Handle(s As String, stream As NetworkStream) As Integer
        If s.StartsWith("^XA", StringComparison.Ordinal) Then
            Dim e As Integer = s.IndexOf("^XZ", 3, StringComparison.Ordinal)
            If e < 0 Then Return 0
            SaveFormat(s.Substring(0, e + 3))
            Return e + 3
        End If
        If s.StartsWith(SGD_PREFIX, StringComparison.Ordinal) Then
            If s.Length = SGD_PREFIX.Length Then Return 0
            If s(SGD_PREFIX.Length) <> "{"c Then Return SGD_PREFIX.Length
            Dim e As Integer = JsonEnd(s, SGD_PREFIX.Length)
            If e < 0 Then Return 0
            Dim reply As String = SgdJson(s.Substring(SGD_PREFIX.Length, e - SGD_PREFIX.Length + 1))
            If reply IsNot Nothing Then Send(stream, reply) ' its own write, first byte '{'
            Return e + 1
        End If
        If s.StartsWith(GETVAR_PREFIX, StringComparison.Ordinal) Then
            Dim q As Integer = s.IndexOf(""""c, GETVAR_PREFIX.Length)
            If q < 0 Then Return 0
            Dim v As String = GetSetting(s.Substring(GETVAR_PREFIX.Length, q - GETVAR_PREFIX.Length))
            Send(stream, STX & If(v, "?") & ETX)
            Return q + 1
        End If
        For Each name As String In PlainNames
            If s.StartsWith(name, StringComparison.Ordinal) Then
                Send(stream, String.Concat(Array.ConvertAll(PlainReply(name), Function(l) STX & l & ETX)))
                Return name.Length
            End If
        Next
        For Each tok As String In PlainNames.Concat({"^XA", SGD_PREFIX, GETVAR_PREFIX})
            If tok.StartsWith(s, StringComparison.Ordinal) Then Return 0 ' a command still arriving
        Next
        Return 1 ' skip a byte that starts nothing known
    End Function

    Private Function PlainReply(name As String) As String()
        SyncLock StateLock
            ' ~HS lines: comm settings, paper out, pause, label length, ...; then function
            ' settings, head up, ribbon out, ...; then password, static RAM.
            Dim line1 As String = String.Format("030,0,{0},{1},000,0,0,0,000,0,0,0",
                If(Settings("device.pause") = "1", 1, 0), Settings("zpl.label_length").PadLeft(4, "0"c))
            Select Case name
                Case "device.host_status" : Return {line1, "001,0,0,0,1,2,6,0,00000000,1,000", "1234,0"}
                Case "device.id" : Return {line1}
                Case Else : Return {Settings(name)}
            End Select
        End SyncLock
    End Function

    Private Function GetSetting(name As String) As String
        SyncLock StateLock
            Dim v As String = Nothing
            Settings.TryGetValue(name, v)
            Return v
        End SyncLock
    End Function

    ' Index of the '}' closing the object that opens at start, or -1 when not yet complete.
    Private Function JsonEnd(s As String, start As Integer) As Integer
        Dim depth As Integer = 0, inStr As Boolean = False, esc As Boolean = False
        For i As Integer = start To s.Length - 1
            Dim c As Char = s(i)
            If inStr Then
                If esc Then
                    esc = False
                ElseIf c = "\"c Then
                    esc = True
                ElseIf c = """"c Then
                    inStr = False
                End If
            ElseIf c = """"c Then
                inStr = True
            ElseIf c = "{"c Then
                depth += 1
            ElseIf c = "}"c Then
                depth -= 1
                If depth = 0 Then Return i
            End If
        Next
        Return -1
    End Function

    ' A null value reads the setting, any other value sets it; the reply holds the same keys.
    Private Function SgdJson(json As String) As String
        Dim ser As New JavaScriptSerializer()
        Dim req As Dictionary(Of String, Object)
        Try
            req = TryCast(ser.DeserializeObject(json), Dictionary(Of String, Object))
        Catch ex As Exception ' not JSON: no reply, as the printer ignores it
            Return Nothing
        End Try
        If req Is Nothing Then Return Nothing
        Dim parts As New List(Of String)
        SyncLock StateLock
            For Each kv As KeyValuePair(Of String, Object) In req
                Dim v As String = Nothing
                If kv.Value Is Nothing Then
                    Settings.TryGetValue(kv.Key, v)
                Else
                    v = If(TypeOf kv.Value Is String, CStr(kv.Value), ser.Serialize(kv.Value))
                    Settings(kv.Key) = v
                End If
                parts.Add(JsonText(ser, kv.Key) & ":" & JsonText(ser, v))
            Next
        End SyncLock
        Return "{" & String.Join(",", parts) & "}"
    End Function

    ' Braces inside strings are escaped so ZebraComm's brace framing cannot end early.
    Private Function JsonText(ser As JavaScriptSerializer, v As String) As String
        If v Is Nothing Then Return "null"
        Return ser.Serialize(v).Replace("{", "\u007b").Replace("}", "\u007d")
    End Function

    Private Sub SaveFormat(fmt As String)
        Dim line As String = fmt.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ") & vbLf
        SyncLock FileLock
            File.AppendAllText(OutFile, line, Latin1)
        End SyncLock
    End Sub

    Private Sub Send(stream As NetworkStream, text As String)
        Dim bytes As Byte() = Latin1.GetBytes(text)
        stream.Write(bytes, 0, bytes.Length)
    End Sub
End Module
