' Reads INI file values through the kernel32 ANSI private-profile functions. GetIni wraps
' GetPrivateProfileStringA with a fixed buffer and returns the value as a .NET string, so callers
' never handle the native buffer themselves. Because the ANSI entry point is used, text goes
' through the system code page on the way in and out.
Imports Microsoft.VisualBasic
Imports System
Imports System.Text
Imports System.Runtime.InteropServices

Public Class IniFileUtil
    ''' <summary> 
    ''' iniファイルに書き込む 
    ''' </summary> 
    ''' <param name="lpApplicationName"></param> 
    ''' <param name="lpKeyName"></param> 
    ''' <param name="lpString"></param> 
    ''' <param name="lpFileName"></param> 
    ''' <returns></returns> 
    Private Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" ( _
                                ByVal lpApplicationName As String, _
                                    ByVal lpKeyName As String, _
                                        ByVal lpString As String, _
                                            ByVal lpFileName As String) As Integer

    ''' <summary> 
    ''' iniファイルから読み込む。(最大1024) 
    ''' </summary> 
    ''' <param name="lpApplicationName"></param> 
    ''' <param name="lpKeyName"></param> 
    ''' <param name="lpDefault"></param> 
    ''' <param name="lpReturnedString"></param> 
    ''' <param name="nSize"></param> 
    ''' <param name="lpFileName"></param> 
    ''' <returns></returns> 
    Private Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" ( _
                        ByVal lpApplicationName As String, _
                            ByVal lpKeyName As String, _
                                ByVal lpDefault As String, _
                                    ByVal lpReturnedString As StringBuilder, _
                                        ByVal nSize As Integer, _
                                            ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' INIファイルより指定セクション/キーの値を取得する
    ''' </summary>
    ''' <param name="Section"></param>
    ''' <param name="Key"></param>
    ''' <param name="DefaultValue"></param>
    ''' <param name="FileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetIni(ByVal Section As String, ByVal Key As String, _
                                    ByVal DefaultValue As String, _
                                    ByVal FileName As String) As String

        ' The 1024-character capacity is passed as nSize. A longer value is cut to fit with its
        ' terminating null, so at most 1023 characters come back.
        Dim rtn As New StringBuilder(1024)
        ' The return count is ignored. A missing section, key or file makes the API copy
        ' DefaultValue into the buffer instead, so the caller still gets a string.
        GetPrivateProfileString( _
            Section, Key, DefaultValue, rtn, rtn.Capacity, FileName)
        ' Only the characters up to the null terminator written by the API are returned.
        Return rtn.ToString()

    End Function


End Class
