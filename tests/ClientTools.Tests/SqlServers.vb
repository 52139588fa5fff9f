''' <summary>
''' Two SQL Server stand-ins (stubs/SqlServerStandIn) for the tests that reach a server: PAP05 on
''' 127.0.0.1 with the sample database (RemoteKbn "1"), and on 127.0.0.2 with RemoteKbn "0".
''' </summary>
Public Class SqlServers
    Implements IDisposable

    Private ReadOnly servers As New List(Of Process)

    Public Sub New()
        Dim sample As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PAP05DB.sql")
        Dim notRemote As String = NewFolder("sql") & "PAP05DB.sql"
        File.WriteAllText(notRemote, File.ReadAllText(sample).Replace("'Jalnorex00', '1'", "'Jalnorex00', '0'"))
        Start(sample, "127.0.0.1")
        Start(notRemote, "127.0.0.2")
    End Sub

    Private Sub Start(sqlFile As String, address As String)
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServerStandIn.exe")
        Dim server = Process.Start(New ProcessStartInfo("mono", $"""{exe}"" ""{sqlFile}"" {address}") With {
                                       .UseShellExecute = False, .RedirectStandardOutput = True})
        servers.Add(server)
        ' It prints its port once it listens.
        Assert.StartsWith("PAP05 on", server.StandardOutput.ReadLine())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each server In servers
            If Not server.HasExited Then server.Kill()
        Next
    End Sub
End Class

<CollectionDefinition("PAP05 servers")>
Public Class SqlServersCollection
    Implements ICollectionFixture(Of SqlServers)
End Class
