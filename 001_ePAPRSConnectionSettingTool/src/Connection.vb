' Builds an unopened SqlConnection to the PAP05 named instance on the given server, using database
' PAP05DB and a fixed SQL Server login.
Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security


Public Class Connection

    Public Shared Function Create(ByVal Server As String) As SqlConnection
        Dim conStr As String

        conStr = "Server="
        ' Only the host name should be passed, because the instance suffix is appended here, e.g.
        ' "db01" becomes "db01\PAP05".
        conStr = conStr & Server & "\PAP05"
        conStr = conStr & ";Database="
        conStr = conStr & "PAP05DB"
        conStr = conStr & ";password="
        conStr = conStr & "YOUR_PASSWORD"
        conStr = conStr & ";user id="
        conStr = conStr & "pap_user"

        Return New SqlConnection(conStr)
    End Function
End Class
