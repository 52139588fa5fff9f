' Stand-in for System.Management's WMI queries, which Mono lacks (they throw
' NotImplementedException). Only the members the MiniCopy tool calls are here, and only its query:
' SELECT * FROM Win32_Process [WHERE Name='...'], answered from this machine's processes in /proc.
Imports System.Collections
Imports System.Collections.Generic
Imports System.IO
Imports System.Text.RegularExpressions

Namespace System.Management

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly m_Query As String

        Public Sub New(ByVal queryString As String)
            m_Query = queryString
        End Sub

        ''' <summary>The processes that match the query, as they are now.</summary>
        Public Function [Get]() As ManagementObjectCollection
            Dim match As Match = Regex.Match(m_Query, "^\s*SELECT\s+\*\s+FROM\s+Win32_Process(\s+WHERE\s+Name\s*=\s*'([^']*)')?\s*$", RegexOptions.IgnoreCase)
            If Not match.Success Then Throw New NotSupportedException("Only SELECT * FROM Win32_Process [WHERE Name='...'] is served here: " & m_Query)
            Dim found As New List(Of ManagementObject)
            For Each dir As String In Directory.GetDirectories("/proc")
                Dim pid As UInteger
                If Not UInteger.TryParse(Path.GetFileName(dir), pid) Then Continue For
                Try
                    Dim name As String = ProcessName(dir)
                    If match.Groups(2).Success AndAlso Not String.Equals(name, match.Groups(2).Value, StringComparison.OrdinalIgnoreCase) Then Continue For
                    found.Add(New ManagementObject(pid, name, OwnerUid(dir)))
                Catch ex As IOException
                    ' The process ended while it was read.
                Catch ex As UnauthorizedAccessException
                End Try
            Next
            Return New ManagementObjectCollection(found)
        End Function

        ''' <summary>The executable's file name; for a program that mono runs, the .exe it runs.</summary>
        Private Shared Function ProcessName(ByVal dir As String) As String
            Dim args As String() = File.ReadAllText(Path.Combine(dir, "cmdline")).Split(New Char() {ChrW(0)}, StringSplitOptions.RemoveEmptyEntries)
            If args.Length = 0 Then Return File.ReadAllText(Path.Combine(dir, "comm")).Trim()
            Dim program As String = FileName(args(0))
            If program = "mono" OrElse program.StartsWith("mono-") OrElse program = "cli" Then
                For i As Integer = 1 To args.Length - 1
                    If Not args(i).StartsWith("-") Then Return FileName(args(i))
                Next
            End If
            Return program
        End Function

        ' Windows paths may reach here too (MONO_IOMAP), so both separators end a folder.
        Private Shared Function FileName(ByVal path As String) As String
            Return path.Substring(path.LastIndexOfAny(New Char() {"/"c, "\"c}) + 1)
        End Function

        ''' <summary>The real uid, the first number of the Uid line in status.</summary>
        Private Shared Function OwnerUid(ByVal dir As String) As String
            For Each line As String In File.ReadAllLines(Path.Combine(dir, "status"))
                If line.StartsWith("Uid:") Then Return line.Substring(4).Split(New Char() {ControlChars.Tab, " "c}, StringSplitOptions.RemoveEmptyEntries)(0)
            Next
            Return ""
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable, IDisposable

        Private ReadOnly m_Items As List(Of ManagementObject)

        Friend Sub New(ByVal items As List(Of ManagementObject))
            m_Items = items
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Items.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObject
        Private ReadOnly m_ProcessId As UInteger
        Private ReadOnly m_Name As String
        Private ReadOnly m_Uid As String

        Friend Sub New(ByVal processId As UInteger, ByVal name As String, ByVal uid As String)
            m_ProcessId = processId
            m_Name = name
            m_Uid = uid
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Select Case propertyName
                    Case "ProcessId" : Return m_ProcessId
                    Case "Name" : Return m_Name
                    Case Else : Throw New NotSupportedException("Win32_Process." & propertyName & " is not served here.")
                End Select
            End Get
        End Property

        ''' <summary>GetOwner puts the owner's user name, from /etc/passwd, in args(0); 0 is success.</summary>
        Public Function InvokeMethod(ByVal methodName As String, ByVal args As Object()) As Object
            If methodName <> "GetOwner" Then Throw New NotSupportedException("Win32_Process." & methodName & " is not served here.")
            For Each line As String In File.ReadAllLines("/etc/passwd")
                Dim fields As String() = line.Split(":"c)
                If fields.Length > 2 AndAlso fields(2) = m_Uid Then
                    args(0) = fields(0)
                    Return 0UI
                End If
            Next
            Return 2UI ' access denied: no such user
        End Function
    End Class
End Namespace
