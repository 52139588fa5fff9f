' Stand-in for the Windows Script Host Object Model's shortcut objects (IWshRuntimeLibrary), which
' are COM and so missing under Mono. Only the members MiniCopyControlTool calls are here. Save
' writes the shortcut as plain text lines of its properties, not as a Windows .lnk file.
Imports System.IO

Namespace IWshRuntimeLibrary

    Public Class WshShell
        Public Function CreateShortcut(ByVal PathLink As String) As IWshShortcut
            Return New IWshShortcut(PathLink)
        End Function
    End Class

    Public Class IWshShortcut
        Private ReadOnly m_FullName As String

        Friend Sub New(ByVal fullName As String)
            m_FullName = fullName
        End Sub

        Public Property TargetPath As String = ""
        Public Property Arguments As String = ""
        Public Property WorkingDirectory As String = ""
        Public Property Hotkey As String = ""
        Public Property WindowStyle As Integer = 1
        Public Property Description As String = ""
        Public Property IconLocation As String = ""

        Public Sub Save()
            File.WriteAllLines(m_FullName, New String() {
                "TargetPath=" & TargetPath,
                "Arguments=" & Arguments,
                "WorkingDirectory=" & WorkingDirectory,
                "Hotkey=" & Hotkey,
                "WindowStyle=" & WindowStyle,
                "Description=" & Description,
                "IconLocation=" & IconLocation})
        End Sub
    End Class
End Namespace
