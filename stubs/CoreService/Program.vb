' Stand-in for the Velvalin Core server, the WCF service behind Core's CoreClient (station
' contract ICoreService) and CoreUIClient (management contract ICoreUIService). It hosts both over
' net.tcp with security None: net.tcp://127.0.0.1:PORT/Core and net.tcp://127.0.0.1:PORT/CoreUI.
' Stations, machine centers, FG item codes, units, tickets, production runs and table-master rows
' live in memory, seeded from a plain text file (seed.txt beside the program, one record per line:
' a kind, then Member=Value pairs of that Core class). Every answer comes from what it holds (see
' Service.vb); subscribed management clients are called back on station changes and service state.
' Usage: mono CoreService.exe [--port N] [--seed FILE] [--stdin]   (defaults 8731, seed.txt)
' It prints "CoreService listening on 127.0.0.1:PORT" once both endpoints are open, then a line per
' station call ("NAME: Operation", or "not authorized: Operation") and per logon/logoff ("logged on:
' NAME"), and runs until killed. With --stdin it also reads commands from stdin and ends when stdin
' closes; the command "restart" drops every issued token and logs every station off, as a restart
' of the real service would, keeping the data (a real restart would also break the clients' open
' channels, which Mono's client does not notice until a call on them times out).
Imports System.IO
Imports System.ServiceModel.Description

Public Module Program

    Public Function Main(args As String()) As Integer
        Dim port As Integer = 8731, useStdin As Boolean = False
        Dim seed As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "seed.txt")
        Dim i As Integer = 0
        While i < args.Length
            If args(i) = "--port" AndAlso i + 1 < args.Length Then
                port = Integer.Parse(args(i + 1)) : i += 1
            ElseIf args(i) = "--seed" AndAlso i + 1 < args.Length Then
                seed = args(i + 1) : i += 1
            ElseIf args(i) = "--stdin" Then
                useStdin = True
            Else
                Console.Error.WriteLine("usage: CoreService.exe [--port N] [--seed FILE] [--stdin]")
                Return 2
            End If
            i += 1
        End While

        Dim svc As New Service()
        Try
            svc.Load(File.ReadAllLines(seed))
        Catch ex As Exception
            Console.Error.WriteLine("seed " & seed & ": " & ex.Message)
            Return 2
        End Try

        Dim binding As New NetTcpBinding(SecurityMode.None) With {.SendTimeout = TimeSpan.FromSeconds(10)}
        Dim host As New ServiceHost(svc)
        host.AddServiceEndpoint(GetType(ICoreService), binding, $"net.tcp://127.0.0.1:{port}/Core")
        host.AddServiceEndpoint(GetType(ICoreUIService), binding, $"net.tcp://127.0.0.1:{port}/CoreUI")
        Try
            host.Open()
        Catch ex As Exception
            Console.Error.WriteLine("cannot listen on 127.0.0.1:" & port & ": " & ex.Message)
            Return 1
        End Try
        Console.WriteLine("CoreService listening on 127.0.0.1:" & port)
        Console.Out.Flush()

        If Not useStdin Then Threading.Thread.Sleep(Threading.Timeout.Infinite)
        Do
            Dim line As String = Console.ReadLine()
            If line Is Nothing Then Exit Do
            If line.Trim() = "restart" Then
                Console.WriteLine("restarted: " & svc.Restart() & " tokens dropped")
                Console.Out.Flush()
            End If
        Loop
        host.Abort()
        Return 0
    End Function

End Module
