Imports System.Net
Imports System.Net.Sockets
Imports GalriTec.Velvalin.UnitMaster

''' <summary>
''' ZebraComm, which PrinterControl prints through (J6, J8), against a printer on a local port that
''' answers each query with the bytes given for it, in one write.
''' </summary>
Public Class ZebraCommTests

    <Fact>
    Public Sub ShortMissingAndPrefixedRepliesAreReadAsAnswers()
        Dim stx As String = ChrW(2), etx As String = ChrW(3)
        Dim replies As New Dictionary(Of String, String) From {
            {"device.host_identification", stx & "ZT410-203dpi" & etx},
            {"device.id", stx & "030" & etx},
            {"device.mac_addr", ""},
            {"device.host_status", "}" & stx & "030,0,1" & etx},
            {"SGDjson.", vbCrLf & "{""device.unique_id"":""52J184300123""}"}}
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim printer As Task = Task.Run(Sub()
                                           Using client As TcpClient = listener.AcceptTcpClient(), stream = client.GetStream()
                                               Dim buf(4095) As Byte, n As Integer = stream.Read(buf, 0, buf.Length)
                                               While n > 0
                                                   Dim query As String = Text.Encoding.ASCII.GetString(buf, 0, n)
                                                   Dim answer As Byte() = Text.Encoding.ASCII.GetBytes(replies.First(Function(r) query.StartsWith(r.Key)).Value)
                                                   stream.Write(answer, 0, answer.Length)
                                                   n = stream.Read(buf, 0, buf.Length)
                                               End While
                                           End Using
                                       End Sub)
        Dim zebra As New ZebraComm()
        Try
            Assert.True(zebra.ConnectEthernet("127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port))
            ' A device id without a pause field is a printer that is not paused.
            Assert.False(zebra.CheckIfPrinterPaused())
            ' No answer to the MAC request is no MAC.
            Dim mac As String = Nothing
            Assert.False(zebra.GetMACaddr(mac))
            ' A stray brace before a frame leaves the frame readable.
            Dim status As String = Nothing
            Assert.True(zebra.GetHostStatus(status))
            Assert.StartsWith("030,0,1", status)
            ' A JSON reply after a line break is still the reply.
            Assert.Equal("52J184300123", zebra.GetDeviceUniqueId())
        Finally
            zebra.Disconnect()
            listener.Stop()
        End Try
    End Sub

End Class
