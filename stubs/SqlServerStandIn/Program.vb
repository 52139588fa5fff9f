' Stand-in for the SQL Server instance PAP05, which can't be had here. It answers SQL Server
' Resolution Protocol (SSRP) requests on UDP 1434 with its TCP port, and on that port speaks as much
' TDS as Mono's managed SqlClient uses, handing each statement to an in-memory SQLite database.
' Usage: mono SqlServerStandIn.exe SQLFILE [ADDRESS]    (ADDRESS defaults to 127.0.0.1)
Imports System.Threading
Imports Mono.Data.Sqlite

Module Program

    Sub Main(ByVal args As String())
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: SqlServerStandIn.exe SQLFILE [ADDRESS]")
            Environment.Exit(2)
        End If
        Dim address As IPAddress = IPAddress.Parse(If(args.Length > 1, args(1), "127.0.0.1"))

        ' The SQL file makes the PAP05DB tables and their rows.
        Dim db As New SqliteConnection("Data Source=:memory:")
        db.Open()
        Using cmd As SqliteCommand = db.CreateCommand()
            cmd.CommandText = File.ReadAllText(args(0))
            cmd.ExecuteNonQuery()
        End Using

        Dim listener As New TcpListener(address, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim browser As New Thread(Sub() AnswerBrowser(address, port)) With {.IsBackground = True}
        browser.Start()
        Console.WriteLine("PAP05 on " & address.ToString() & " tcp " & port)

        Do
            Dim session As New TdsSession(listener.AcceptTcpClient(), db)
            Dim worker As New Thread(AddressOf session.Run) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    ''' <summary>
    ''' SSRP: a CLNT_UCAST_INST request (0x04, the instance name, a NUL) for PAP05 gets an SVR_RESP
    ''' (0x05, the length, then the instance's description with its TCP port).
    ''' </summary>
    Private Sub AnswerBrowser(ByVal address As IPAddress, ByVal port As Integer)
        Using udp As New UdpClient(New IPEndPoint(address, 1434))
            Do
                Dim from As New IPEndPoint(IPAddress.Any, 0)
                Dim request As Byte() = udp.Receive(from)
                If request.Length < 2 OrElse request(0) <> 4 Then Continue Do
                Dim instance As String = Encoding.ASCII.GetString(request, 1, request.Length - 1).TrimEnd(Chr(0))
                If Not instance.Equals("PAP05", StringComparison.OrdinalIgnoreCase) Then Continue Do

                Dim text As Byte() = Encoding.ASCII.GetBytes("ServerName;" & Dns.GetHostName() & ";InstanceName;PAP05;IsClustered;No;Version;15.0.2000.5;tcp;" & port & ";;")
                Dim reply(text.Length + 2) As Byte
                reply(0) = 5
                reply(1) = CByte(text.Length And &HFF)
                reply(2) = CByte(text.Length >> 8)
                text.CopyTo(reply, 3)
                udp.Send(reply, reply.Length, from)
            Loop
        End Using
    End Sub
End Module
