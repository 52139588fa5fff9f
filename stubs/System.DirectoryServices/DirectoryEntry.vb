' Stand-in for System.DirectoryServices' DirectoryEntry on the WinNT provider, which Mono lacks.
' Only the members the server search calls are here. The network it reports is read from the text
' file that EPAP_WINNT_DIRECTORY names: one line a domain, "DOMAIN: COMPUTER COMPUTER ...", and
' lines starting with # left out.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Namespace System.DirectoryServices

    Public Class DirectoryEntry
        Inherits ComponentModel.Component

        Private m_Name As String = ""
        Private m_SchemaClassName As String = ""

        Public Property Path As String = ""

        Public ReadOnly Property Name As String
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property SchemaClassName As String
            Get
                Return m_SchemaClassName
            End Get
        End Property

        ''' <summary>"WinNT:" holds the domains; "WinNT://DOMAIN" holds that domain's computers.</summary>
        Public ReadOnly Property Children As IEnumerable(Of DirectoryEntry)
            Get
                Dim network As Dictionary(Of String, String()) = ReadNetwork()
                Dim result As New List(Of DirectoryEntry)
                If Path = "WinNT:" Then
                    For Each domain As String In network.Keys
                        result.Add(New DirectoryEntry With {.Path = "WinNT://" & domain, .m_Name = domain, .m_SchemaClassName = "Domain"})
                    Next
                ElseIf Path.StartsWith("WinNT://") AndAlso network.ContainsKey(Path.Substring(8)) Then
                    For Each computer As String In network(Path.Substring(8))
                        result.Add(New DirectoryEntry With {.Path = Path & "/" & computer, .m_Name = computer, .m_SchemaClassName = "Computer"})
                    Next
                Else
                    Throw New COMException("The network path was not found: " & Path)
                End If
                Return result
            End Get
        End Property

        Private Shared Function ReadNetwork() As Dictionary(Of String, String())
            Dim network As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)
            Dim file As String = Environment.GetEnvironmentVariable("EPAP_WINNT_DIRECTORY")
            If String.IsNullOrEmpty(file) Then Return network
            For Each line As String In IO.File.ReadAllLines(file)
                Dim colon As Integer = line.IndexOf(":"c)
                If line.TrimStart().StartsWith("#") OrElse colon < 0 Then Continue For
                network(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Next
            Return network
        End Function
    End Class
End Namespace
