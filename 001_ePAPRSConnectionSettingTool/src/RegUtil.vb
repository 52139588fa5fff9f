Imports Microsoft.Win32
''' <summary>
''' Reads and writes typed values under one fixed key in HKEY_LOCAL_MACHINE; each method opens the
''' key, does one read or write, then closes it, so no handle is kept between calls.
''' </summary>
Public Class RegUtil
    ''' <summary>
    ''' A non-Nothing Path is appended after a backslash, so Path "Conn" resolves to
    ''' SOFTWARE\JalnorexSoftware\Conn.
    ''' </summary>
    Private Const REGISTRYPATH As String = "SOFTWARE\JalnorexSoftware"
    Public Shared Function GetSettingString(ByVal Key As String, Optional ByVal Path As String = "") As String
        Dim Settings As RegistryKey
        ' The default Path is "", which takes the Else branch. Only an explicit Nothing opens
        ' REGISTRYPATH directly.
        If Path Is Nothing Then
            Settings = Registry.LocalMachine.OpenSubKey(REGISTRYPATH, False)
        Else
            Settings = Registry.LocalMachine.OpenSubKey(REGISTRYPATH + "\" + Path, False)
        End If
        If Settings Is Nothing Then Return Nothing
        ' GetValue yields Nothing for a missing value name and CStr keeps Nothing, so callers see
        ' Nothing for an absent key and an absent value alike.
        Dim result As String = CStr(Settings.GetValue(Key))
        Settings.Close()
        Return (result)
    End Function
    Public Shared Function GetSettingInteger(ByVal Key As String, Optional ByVal Path As String = "") As Integer
        Dim Settings As RegistryKey
        If Path Is Nothing Then
            Settings = Registry.LocalMachine.OpenSubKey(REGISTRYPATH, False)
        Else
            Settings = Registry.LocalMachine.OpenSubKey(REGISTRYPATH + "\" + Path, False)
        End If
        ' A missing value also gives 0, since CInt(Nothing) is 0, so a stored 0 looks the same as
        ' an unset one; a string value such as "12" is converted to 12.
        If Settings Is Nothing Then Return 0
        GetSettingInteger = CInt(Settings.GetValue(Key))
        Settings.Close()
    End Function
    Public Shared Function GetSettingBool(ByVal Key As String, Optional ByVal Path As String = "") As Boolean
        Dim Settings As RegistryKey
        If Path Is Nothing Then
            Settings = Registry.LocalMachine.OpenSubKey(REGISTRYPATH, False)
        Else
            Settings = Registry.LocalMachine.OpenSubKey(REGISTRYPATH + "\" + Path, False)
        End If
        ' CBool(Nothing) is False; SaveSettingBool stores the text "True" or "False", which CBool
        ' converts back.
        If Settings Is Nothing Then Return False
        GetSettingBool = CBool(Settings.GetValue(Key))
        Settings.Close()
    End Function
    Public Shared Function GetSettingBytes(ByVal Key As String, Optional ByVal Path As String = "") As Byte()
        Dim Settings As RegistryKey
        If Path Is Nothing Then
            Settings = Registry.LocalMachine.OpenSubKey(REGISTRYPATH, False)
        Else
            Settings = Registry.LocalMachine.OpenSubKey(REGISTRYPATH + "\" + Path, False)
        End If
        If Settings Is Nothing Then Return Nothing
        ' CType of Nothing gives Nothing; a value stored as anything other than binary fails the
        ' cast.
        GetSettingBytes = CType(Settings.GetValue(Key), Byte())
        Settings.Close()
    End Function
    Public Shared Sub SaveSettingString(ByVal Key As String, ByVal setData As String, Optional ByVal Path As String = "")
        Dim Settings As RegistryKey
        If Path Is Nothing Then
            ' CreateSubKey creates the key and any missing parents, then opens it writable;
            ' writing under HKEY_LOCAL_MACHINE usually needs administrator rights.
            Settings = Registry.LocalMachine.CreateSubKey(REGISTRYPATH)
        Else
            Settings = Registry.LocalMachine.CreateSubKey(REGISTRYPATH + "\" + Path)
        End If
        Settings.SetValue(Key, setData)
        Settings.Close()
    End Sub
    Public Shared Sub SaveSettingInteger(ByVal Key As String, ByVal setData As Integer, Optional ByVal Path As String = "")
        Dim Settings As RegistryKey
        If Path Is Nothing Then
            Settings = Registry.LocalMachine.CreateSubKey(REGISTRYPATH)
        Else
            Settings = Registry.LocalMachine.CreateSubKey(REGISTRYPATH + "\" + Path)
        End If
        ' An Integer is stored as a DWORD value.
        Settings.SetValue(Key, setData)
        Settings.Close()
    End Sub
    ''' <summary>
    ''' Unlike the string and integer saves, Path defaults to Nothing here, so omitting it writes to
    ''' the root key itself.
    ''' </summary>
    Public Shared Sub SaveSettingBool(ByVal Key As String, ByVal setData As Boolean, Optional ByVal Path As String = Nothing)
        Dim Settings As RegistryKey
        If Path Is Nothing Then
            Settings = Registry.LocalMachine.CreateSubKey(REGISTRYPATH)
        Else
            Settings = Registry.LocalMachine.CreateSubKey(REGISTRYPATH + "\" + Path)
        End If
        ' SetValue stores a Boolean as a string value holding its text form.
        Settings.SetValue(Key, setData)
        Settings.Close()
    End Sub
    Public Shared Sub SaveSettingBytes(ByVal Key As String, ByVal setData As Byte(), Optional ByVal Path As String = Nothing)
        Dim Settings As RegistryKey
        If Path Is Nothing Then
            Settings = Registry.LocalMachine.CreateSubKey(REGISTRYPATH)
        Else
            Settings = Registry.LocalMachine.CreateSubKey(REGISTRYPATH + "\" + Path)
        End If
        ' A byte array is stored as a binary value, which GetSettingBytes reads back.
        Settings.SetValue(Key, setData)
        Settings.Close()
    End Sub
End Class
