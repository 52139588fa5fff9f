''' <summary>
''' A progress window whose bar maximum and value are set through Double members converted to
''' Integer. A value above the maximum is clamped to it. setText swaps the label for a server-search
''' message. The cancel button only raises the cancel event, leaving the owner to stop its work and
''' close this window.
''' </summary>
Public Class frmProgress

    Public i As Integer = 0

    ''' <summary>
    ''' 処理中止イベント
    ''' </summary>
    Public Event cancel()

    Private closeFlg As Boolean = False

    ''' <summary>
    ''' プログレスバーの上限の設定と取得
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property maximum() As Double
        Get
            Return ProgressBar1.Maximum
        End Get
        Set(ByVal value As Double)
            ProgressBar1.Maximum = CInt(value)
        End Set
    End Property

    ''' <summary>
    ''' 進捗状況の更新
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub setProgressValue(ByVal value As Double)
        If value > ProgressBar1.Maximum Then
            ProgressBar1.Value = ProgressBar1.Maximum
        Else
            ProgressBar1.Value = CInt(value)
        End If

    End Sub

    Public Sub setText()
        lblText1.Text = "只今、e-PAPリモートステーション用のサーバーを検索中です。"
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        RaiseEvent cancel()
    End Sub

End Class
