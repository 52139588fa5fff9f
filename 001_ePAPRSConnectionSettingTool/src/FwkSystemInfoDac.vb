' Reads the M_FwkSystemInfo rows for one JimushoID through the DacBase select helper. It returns
' them in a table named FwkSystemInfo, or Nothing when anything fails.
Imports System.Data.SqlClient
Imports Jalnorex.Framework.DataAccess

Public Class FwkSystemInfoDac
    Inherits DacBase

    ''' <summary>
    ''' システム情報の取得
    ''' </summary>
    Public Function DataSelect(ByVal JimushoID As String, _
                               Optional ByVal con As SqlConnection = Nothing, _
                               Optional ByVal trans As SqlTransaction = Nothing, _
                               Optional ByVal DataVersion As Integer = 0) As DataTable
        Dim rtn As DataTable
        Try
            Dim dt As DataTable
            Dim param As New DacBase.ParameterCollection()
            Dim sql As String = "Select * from M_FwkSystemInfo"
            sql &= " WHERE JimushoID = @JimushoID"
            param.Add("@JimushoID", JimushoID, SqlDbType.VarChar)
            dt = New DataTable()
            dt.TableName = "FwkSystemInfo"
            ' The connection, transaction and DataVersion are passed through unchanged, so callers
            ' that omit them get the helper's defaults.
            rtn = ExecSelect(con, trans, CommandType.Text, dt, sql, param, DataVersion)
        Catch ex As Exception
            ' Every exception is swallowed here, so callers must check for Nothing rather than
            ' catch errors.
            rtn = Nothing
        End Try
        Return rtn
    End Function

End Class
