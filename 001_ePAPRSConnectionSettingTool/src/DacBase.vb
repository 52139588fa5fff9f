' Provides base helpers for data-access classes that run parameterised SQL against SQL Server.
' Callers fill a ParameterCollection with name, value and SqlDbType entries, then pass it with a
' connection, an optional transaction and command text to ExecSelect or ExecScalar. Those copy
' every entry onto a new SqlCommand. Both rewrite the "%NENDO%" placeholder through
' ReplaceDataVersion before running, set no command time limit, and rethrow SqlException wrapped
' in a generic Exception.
Imports System.Data.SqlClient

Public Class DacBase
    Protected Delegate Function GetDataSet() As System.Data.DataSet

    ' パラメータを設定するためのクラス
    Protected Class Parameter
        Private m_ParameterName As String
        Private m_Value As Object
        Private m_DbType As SqlDbType

        ' パラメータ名
        Public Property ParameterName() As String
            Get
                Return Me.m_ParameterName
            End Get
            Set(ByVal value As String)
                Me.m_ParameterName = value
            End Set
        End Property

        ' パラメータ値
        Public Property Value() As Object
            Get
                Return Me.m_Value
            End Get
            Set(ByVal value As Object)
                Me.m_Value = value
            End Set
        End Property

        ' パラメータのデータタイプ
        Public Property DbType() As SqlDbType
            Get
                Return Me.m_DbType
            End Get
            Set(ByVal value As SqlDbType)
                Me.m_DbType = value
            End Set
        End Property
    End Class

    ' パラメータのコレクション
    Protected Class ParameterCollection
        ''' <summary>
        ''' Starts empty, never Nothing, so Length and the loops below are valid before any Add.
        ''' </summary>
        Private m_Parameters As Parameter()

        ' コンストラクタ
        Public Sub New()
            Me.m_Parameters = New Parameter() {}
        End Sub

        Default Public Property Items(ByVal n As Integer) As Parameter
            Get
                Return Me.m_Parameters(n)
            End Get
            Set(ByVal value As Parameter)
                Me.m_Parameters(n) = value
            End Set
        End Property

        ''' <summary>
        ''' Name lookup returns the first entry whose name matches exactly, or Nothing when no entry
        ''' matches.
        ''' </summary>
        Default Public Property Items(ByVal n As String) As Parameter
            Get
                For Each item As Parameter In Me.m_Parameters
                    If item.ParameterName = n Then
                        Return item
                    End If
                Next

                Return Nothing
            End Get
            Set(ByVal value As Parameter)
                ' When no entry has the name, the assignment is silently ignored rather than
                ' appended.
                For i As Integer = 0 To Me.m_Parameters.Length - 1
                    If Me.m_Parameters(i).ParameterName = n Then
                        Me.m_Parameters(i) = value
                        Return
                    End If
                Next
            End Set
        End Property

        Public ReadOnly Property Length() As Integer
            Get
                Return Me.m_Parameters.Length
            End Get
        End Property

        ' パラメータを追加
        Public Sub Add(ByVal parameterName As String)
            ' A name-only parameter gets a Nothing value and BigInt type; these can be overwritten
            ' later through the indexers.
            Add(parameterName, Nothing, SqlDbType.BigInt)
        End Sub

        ' パラメータを追加
        Public Sub Add(ByVal parameterName As String, ByVal value As Object, ByVal dbType As SqlDbType)


            Dim param As Parameter = New Parameter()
            param.ParameterName = parameterName
            param.Value = value
            param.DbType = dbType

            ' Grows the array by one slot while keeping existing entries, so adding N parameters
            ' reallocates N times and preserves insertion order.
            ReDim Preserve Me.m_Parameters(Me.m_Parameters.Length)
            Me.m_Parameters(Me.m_Parameters.Length - 1) = param
        End Sub

        ' すべてのパラメータを無効にする
        Public Sub Clear()
            Me.m_Parameters = New Parameter() {}
        End Sub
    End Class

    ' select文実行関数
    Protected Function ExecSelect(ByVal con As SqlConnection, ByVal trans As SqlTransaction, ByVal comType As CommandType, _
                                 ByVal dt As DataTable, ByVal sql As String, ByVal parameters As ParameterCollection, Optional ByVal dataVersion As Integer = 0) As DataTable
        Dim da As SqlDataAdapter

        da = New SqlDataAdapter()
        Try
            Dim i As Integer

            ' パラメータを設定
            da.SelectCommand = New SqlCommand()
            da.SelectCommand.CommandType = comType
            ' Zero means the command waits indefinitely.
            da.SelectCommand.CommandTimeout = 0
            da.SelectCommand.CommandText = ReplaceDataVersion(dataVersion, sql)
            da.SelectCommand.Connection = con

            If trans IsNot Nothing Then
                da.SelectCommand.Transaction = trans
            End If

            ' parameters must not be Nothing; pass an empty collection when the SQL needs none.
            For i = 0 To parameters.Length - 1
                da.SelectCommand.Parameters.Add(parameters(i).ParameterName, parameters(i).DbType)
                da.SelectCommand.Parameters(parameters(i).ParameterName).Value = parameters(i).Value
            Next

            ' データセットを設定
            da.Fill(dt)

            Return dt
        Catch expSql As SqlException
            ' The original SqlException is kept as InnerException; other exception types propagate
            ' unchanged.
            Throw New Exception("データベースアクセス時にエラーが発生しました。", expSql)
        Finally
            ' 終了処理
            da.Dispose()
        End Try
    End Function

    ' Scalar実行関数
    Protected Function ExecScalar(ByVal con As SqlConnection, ByVal trans As SqlTransaction, ByVal comType As CommandType, _
                                 ByVal sql As String, ByVal parameters As ParameterCollection, Optional ByVal DataVersion As Integer = 0) As Object
        ' Unlike the select path, ExecuteScalar needs con already open.
        Dim cmd As SqlCommand = con.CreateCommand()

        Try
            Dim i As Integer

            If trans IsNot Nothing Then
                cmd.Transaction = trans
            End If
            ' パラメータを設定
            cmd.CommandType = comType
            cmd.CommandTimeout = 0
            cmd.CommandText = ReplaceDataVersion(DataVersion, sql)
            For i = 0 To parameters.Length - 1
                cmd.Parameters.Add(parameters(i).ParameterName, parameters(i).DbType)
                cmd.Parameters(parameters(i).ParameterName).Value = parameters(i).Value
            Next

            ' Returns the first column of the first row, or Nothing when the result set is empty.
            Return cmd.ExecuteScalar()
        Catch expSql As SqlException
            Throw New Exception("データベースアクセス時にエラーが発生しました。", expSql)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' A non-zero value is inserted as text and zero removes the marker, e.g. "T_%NENDO%" becomes
    ''' "T_5" for 5 and "T_" for 0.
    ''' </summary>
    Protected Function ReplaceDataVersion(ByVal DataVersion As Integer, ByVal sql As String) As String
        If DataVersion <> 0 Then
            Return sql.Replace("%NENDO%", DataVersion.ToString)
        Else
            Return sql.Replace("%NENDO%", "")
        End If
    End Function


End Class
