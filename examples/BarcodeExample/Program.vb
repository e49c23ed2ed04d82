' Shows BarcodeEngine on the CoreScanner stand-in (stubs/CoreScanner): opens the engine,
' lists the connected scanners, runs the scanner commands, fetches the pairing image, then prints each
' barcode sent as a line to 127.0.0.1:CORESCANNER_PORT (default 9250) until Enter or, when given,
' the timeout in seconds.
' Usage: mono BarcodeExample.exe [timeoutSeconds]
Imports System.Threading
Imports RenleTro.Zebra.BarcodeEngine

Public Module Program

    Public Function Main(args As String()) As Integer
        Dim timeout As Integer = If(args.Length > 0, CInt(args(0)) * 1000, Threading.Timeout.Infinite)
        Dim engine As New BarcodeEngine
        AddHandler engine.ScannerConnectionChange, Sub(s, connected) Console.WriteLine("Scanner {0} {1}", s.ScannerId, If(connected, "connected", "removed"))
        AddHandler engine.BarcodeRead, Sub(s, b) Console.WriteLine("Barcode from scanner {0}: {1} ({2})", s.ScannerId, b.BarcodeData(), b.BarcodeType())

        Console.WriteLine("Open: {0} scanner(s)", engine.Open())
        For Each s As scanner In engine.ConnectedScanners
            Console.WriteLine("  id {0}, model {1}, serial {2}", s.ScannerId, s.ModelNumber, s.SerialNumber)
        Next
        If engine.NumberOfConnectedScanners > 0 Then
            Dim id As Integer = engine.ConnectedScanners(0).ScannerId
            Console.WriteLine("DeviceClaim: {0}", engine.DeviceClaim(id))
            Console.WriteLine("SetAction beep: {0}", engine.SetAction(id, ActionCommand.ONE_HIGH_SHORT_BEEP))
            Console.WriteLine("SetAction green LED on: {0}", engine.SetAction(id, ActionCommand.GREEN_LED_ON))
            Console.WriteLine("ChangeScannerHostMode USB_SNAPINoImaging: {0}", engine.ChangeScannerHostMode(id, USBHostMode.USB_SNAPINoImaging, True, False))
            Console.WriteLine("ScanDisable: {0}", engine.ScanDisable(id))
            Console.WriteLine("ScanEnable: {0}", engine.ScanEnable(id))
            Console.WriteLine("DeviceRelease: {0}", engine.DeviceRelease(id))
            Console.WriteLine("ScanEnable on unknown scanner {0}: {1}", id + 100, engine.ScanEnable(id + 100))
        End If
        Console.WriteLine("UpdateScanToConnectImage: {0}", engine.UpdateScanToConnectImage(CMDGetPairingBarcode.Protocol.SSI_BT_LE, CMDGetPairingBarcode.DefaultOption.NotApplicaple, CMDGetPairingBarcode.ImageSize.Medium))
        If engine.ScanToConnectImage IsNot Nothing Then Console.WriteLine("Pairing image: {0}x{1}", engine.ScanToConnectImage.Width, engine.ScanToConnectImage.Height)

        Console.WriteLine("Waiting for barcodes on 127.0.0.1:{0} ({1})", If(Environment.GetEnvironmentVariable("CORESCANNER_PORT"), "9250"), If(args.Length > 0, args(0) & " s", "Enter ends"))
        ' A closed stdin (run in the background) waits for the timeout instead of ending at once.
        Task.Run(Sub() If Console.ReadLine() Is Nothing Then Thread.Sleep(Threading.Timeout.Infinite)).Wait(timeout)
        engine.Close()
        Console.WriteLine("Closed")
        Return 0
    End Function

End Module
