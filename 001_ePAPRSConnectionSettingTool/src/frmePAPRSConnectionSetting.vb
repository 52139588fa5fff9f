''' <summary>
''' Lets the user choose a line-speed level and a server address, and writes both into one or two
''' remote-desktop profile files found under an install folder read from the registry. Load reads
''' that folder, sets RemoteAppFlg and RDPFlg from which profiles exist, and parses them with
''' RDPCheck to fill the slider and the address box. btnOK_Click later validates the address, may
''' probe the server with ConnectionTest, and rewrites the same profiles with RDPChange. RDPPath and
''' the two flags are set once in Load and read again on the OK path, while IconFlg tracks whether
''' the server-change group is expanded.
''' </summary>
Public Class frmePAPRSConnectionSetting

    '/********************************************************************************

    '     関数名 : frmePAPRSConnectionSetting_Load()
    '     機能　 : フォームロードイベント

    '********************************************************************************/
    Dim IconFlg As Boolean = False
    ''' <summary>
    ''' These flags are set in Load from file existence and decide which files RDPCheck and
    ''' RDPChange touch.
    ''' </summary>
    Dim RemoteAppFlg As Boolean = False
    Dim RDPFlg As Boolean = False
    ''' <summary>
    ''' The registry value is used as a raw prefix, because the file names are appended with no
    ''' separator; it has to end in one for the profiles to be found inside the folder.
    ''' </summary>
    Dim RDPPath As String = ""

    Private Sub frmePAPRSConnectionSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Stays 0 unless a profile is parsed, so with no profiles the slider is set to the
        ' low-speed position.
        Dim Ret As Integer

        '　＜初期レジストリ＞
        RDPPath = RegUtil.GetSettingString("InstallPosition", "ePAPR\InstallInfo")

        'ファイル存在チェック
        If System.IO.File.Exists(RDPPath & "ePAPRS.rdp") Then
            RemoteAppFlg = True
        End If

        'ファイル存在チェック
        If System.IO.File.Exists(RDPPath & "ePapTSC.rdp") Then
            RDPFlg = True
        End If

        ' Close does not end Load, so the remaining steps still run here; with both flags False no
        ' profile is read.
        If RDPFlg = False And RemoteAppFlg = False Then
            Dim msg As String = "e-PAP リモートステーション クライアントセットアップが正しくおこなわれておりません。"
            msg &= vbNewLine
            msg &= "e-PAP リモートステーション クライアント接続設定を終了します。"
            MsgBox(msg, MsgBoxStyle.OkOnly, "e-PAPリモートステーション　クライアント接続設定")
            Me.Close()
        End If

        'RDPファイル解析（RemoteAppファイル）
        If RemoteAppFlg = True Then
            Ret = RDPCheck(RDPPath & "ePAPRS.rdp")
        End If
        'RDPファイル解析（RDPファイル）
        If RDPFlg = True Then
            ' When both profiles exist this call runs last, so its speed level and its server
            ' address replace those read from the first file.
            Ret = RDPCheck(RDPPath & "ePapTSC.rdp")
        End If

        '　＜回線速度＞
        trkKaisenSokudo.Value = Ret

        '　＜クライアント接続設定＞

        'オプションの▼▲設定
        IconFlg = False
        btnOption.Image = My.Resources.WS000052
        ' Max and Min equal to Size lock the form at the collapsed height; btnOption_Click
        ' switches between this 280-pixel height and 425.
        Me.Size = New System.Drawing.Size(452, 280)
        Me.MaximumSize = New System.Drawing.Size(452, 280)
        Me.MinimumSize = New System.Drawing.Size(452, 280)
        grpServerChange.Visible = False

        '顧問先であれば、検索ボタンと接続のテストは非表示にする
        If RegUtil.GetSettingString("InstallMedia", "ePAPR\InstallInfo") = "K" Then
            btnKensaku.Visible = False
            btnConnectionTest.Visible = False
            Me.Text = Me.Text & "　（顧問先用）"
        End If

    End Sub

    '/********************************************************************************

    '     関数名 : btnOption_Click()
    '     機能　 : ボタンクリック時のイベント

    '********************************************************************************/
    Private Sub btnOption_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                                        Handles btnOption.Click

        ' IconFlg True means expanded; each click flips it and swaps the arrow image, the size
        ' lock and which control takes focus.
        If IconFlg = True Then
            'アイコンを閉じる時の処理
            Me.Size = New System.Drawing.Size(452, 280)
            Me.MaximumSize = New System.Drawing.Size(452, 280)
            Me.MinimumSize = New System.Drawing.Size(452, 280)
            grpServerChange.Visible = False
            btnOption.Image = My.Resources.WS000052
            trkKaisenSokudo.Focus()
            IconFlg = False
        Else
            'アイコンを開く時の処理
            Me.Size = New System.Drawing.Size(452, 425)
            Me.MaximumSize = New System.Drawing.Size(452, 425)
            Me.MinimumSize = New System.Drawing.Size(452, 425)
            grpServerChange.Visible = True
            btnOption.Image = My.Resources.WS000053
            txtServerIPAddress.Focus()
            IconFlg = True
        End If
        Me.Refresh()

    End Sub

    '/********************************************************************************

    '     関数名 : btnCancel_Click()
    '     機能　 : キャンセルボタンクリック時のイベント

    '********************************************************************************/
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                    Handles btnCancel.Click

        '▼　＜クライアント接続設定実行＞を閉じる
        Me.Close()

    End Sub

    '/********************************************************************************

    '     関数名 : btnKensaku_Click()
    '     機能　 : サーバー検索ボタンイベント

    '********************************************************************************/
    Private Sub btnKensaku_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                                    Handles btnKensaku.Click

        '▼　接続先サーバ検索を呼び出す
        Dim frmServerSelect As New frmServerSelect
        ' The form is hidden while the modal search dialog runs and shown again afterwards; an
        ' empty ServerIPAddress, meaning nothing was chosen, leaves the current text untouched.
        Me.Hide()
        frmServerSelect.ShowDialog()

        '選択した接続先サーバのIPアドレスを追加します。
        If frmServerSelect.ServerIPAddress <> "" Then
            txtServerIPAddress.Text = frmServerSelect.ServerIPAddress
        End If
        Me.Show()

    End Sub

    '/********************************************************************************

    '     関数名 : btnConnectionTest_Click()
    '     機能　 : 接続のテストをおこなうボタンイベント

    '********************************************************************************/
    Private Sub btnConnectionTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                            Handles btnConnectionTest.Click
        ' Same checks as ConnectionTest, but each failure reports its own message instead of
        ' returning False.
        If txtServerIPAddress.Text = "" Then
            MsgBox("接続先サーバのIPアドレスに記載がありません。", MsgBoxStyle.OkOnly, "e-PAPリモートステーション　クライアント接続設定")
            Exit Sub
        End If

        'IPアドレスの形式変換
        If IPcheck() = False Then
            MsgBox("接続先サーバのIPアドレスの記載が正しくありません。", MsgBoxStyle.OkOnly, "e-PAPリモートステーション　クライアント接続設定")
            Exit Sub
        End If

        'サーバに接続できるかどうか確認
        Dim ServerConnection As System.Data.SqlClient.SqlConnection

        '▼　データベース接続（Create）
        ServerConnection = Connection.Create(txtServerIPAddress.Text)

        '▼　データ取得
        Dim FwkSystemInfo As New FwkSystemInfoDac
        Dim FwkSystemInfoDt As DataTable
        ' Reads system information through the new connection; the first row's RemoteKbn must be
        ' "1" for the server to count as a remote-station server.
        FwkSystemInfoDt = FwkSystemInfo.DataSelect("Jalnorex00", ServerConnection, Nothing, 0)

        'システム情報マスタが取得できない場合
        Dim Kubun As String = "0"
        ' An empty table or a missing result throws on Rows(0) or on the column lookup, and either
        ' case is reported as a failed connection.
        Try
            Kubun = FwkSystemInfoDt.Rows(0).Item("RemoteKbn").ToString()
        Catch ex As Exception
            MsgBox("サーバに接続できませんでした。", MsgBoxStyle.OkOnly, "e-PAPリモートステーション")
            Exit Sub
        End Try

        If Kubun <> "1" Then
            MsgBox("e-PAPリモートステーション用のサーバではありません。", MsgBoxStyle.OkOnly, "e-PAPリモートステーション　クライアント接続設定")
            Exit Sub
        End If

        MsgBox("サーバに接続できました。", MsgBoxStyle.OkOnly, "e-PAPリモートステーション")

    End Sub

    '/********************************************************************************

    '     関数名 : IPcheck()
    '     機能　 : IPアドレス形式が正しいか

    '********************************************************************************/
    Private Function IPcheck() As Boolean

        '正規表現で判定
        Return System.Text.RegularExpressions.Regex.IsMatch(txtServerIPAddress.Text, _
                                                 "^[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}$", _
                                                 System.Text.RegularExpressions.RegexOptions.ECMAScript)

    End Function


    '/********************************************************************************

    '     関数名 : btnOK_Click()
    '     機能　 : OKボタン

    '********************************************************************************/
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                Handles btnOK.Click


        Dim RetCheck As Boolean

        ' The whole OK path runs with the form disabled; Finally re-enables it on every exit,
        ' including the Exit Sub branches and failures.
        Try
            '処理が完了するまで入力を無効にする
            Me.Enabled = False

            '======================================================================
            '接続先サーバが存在している場合は接続先サーバのチェック
            '======================================================================
            RetCheck = ConnectionTest()

            ' A server that passes ConnectionTest is accepted silently; otherwise the address must
            ' still be non-empty and well-formed, and the user has to confirm saving an unverified
            ' server.
            If RetCheck = False Then
                '未入力は確認
                If txtServerIPAddress.Text = "" Then
                    MsgBox("接続先サーバのIPアドレスが空欄です。", MsgBoxStyle.OkOnly, "e-PAPリモートステーション　クライアント接続設定")
                    Exit Sub
                End If
                'IPアドレス形式が正しいか確認
                If IPcheck() = False Then
                    MsgBox("接続先サーバのIPアドレスの記載が正しくありません。", MsgBoxStyle.OkOnly, "e-PAPリモートステーション　クライアント接続設定")
                    Exit Sub
                End If
                'OKならば変換
                Dim msg As String = "接続先サーバは" & txtServerIPAddress.Text & "です。" & vbNewLine & _
                                    "処理を実行しますか？"
                Dim ret As Integer = MsgBox(msg, MsgBoxStyle.YesNo, "e-PAPリモートステーション　クライアント接続設定")

                'キャンセルの場合は処理しない
                If ret = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If

            '=====================================================================================
            '顧問先ユーザであれば接続するIPアドレスがPCのIPと一致していないかチェック
            '=====================================================================================
            If RegUtil.GetSettingString("InstallMedia", "ePAPR\InstallInfo") = "K" Then
                Dim TargetPcName As String
                Dim TargetPcHostEntry As System.Net.IPHostEntry
                Dim IPString As String
                Dim SplitString() As String
                Dim Networks() As System.Net.NetworkInformation.NetworkInterface
                Dim Network As System.Net.NetworkInformation.NetworkInterface
                Dim Properties As System.Net.NetworkInformation.IPInterfaceProperties
                Dim paddress As System.Net.NetworkInformation.UnicastIPAddressInformation
                Dim PCSplitString() As String
                Dim PCIPString As String
                TargetPcName = System.Environment.MachineName
                ' Any failure while resolving the host or reading interfaces is swallowed, which
                ' skips the check and goes on to writing the profiles.
                Try
                    TargetPcHostEntry = System.Net.Dns.GetHostEntry(TargetPcName)


                    '入力されたIPアドレス形式を取得
                    '-------------------------------------------------------------------------
                    SplitString = txtServerIPAddress.Text.Split(New Char() {"."c})
                    IPString = CInt(SplitString(0)) & "." & CInt(SplitString(1)) & "." & CInt(SplitString(2))

                    'ネットワーク情報を取得
                    Networks = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                    ' Every interface that is up and is neither loopback nor tunnel is scanned; a
                    ' PC IPv4 address sharing the first three octets with the entered server
                    ' blocks the save.
                    For Each Network In Networks
                        '動作中のイーサネットor無線LAN
                        If (Network.OperationalStatus = System.Net.NetworkInformation.OperationalStatus.Up) AndAlso _
                            (Network.NetworkInterfaceType <> System.Net.NetworkInformation.NetworkInterfaceType.Loopback) AndAlso _
                            (Network.NetworkInterfaceType <> System.Net.NetworkInformation.NetworkInterfaceType.Tunnel) Then

                            'IPアドレスなどの情報を取得する
                            Properties = Network.GetIPProperties()
                            ' Interfaces whose upper-cased name starts with the fixed prefix are
                            ' left out of the comparison.
                            If Properties IsNot Nothing AndAlso Not Network.Name.ToUpper.StartsWith("BEATリモートアクセス") Then

                                For Each paddress In Properties.UnicastAddresses
                                    If paddress.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork AndAlso _
                                                System.Text.RegularExpressions.Regex.IsMatch(paddress.Address.ToString(), _
                                                     "^[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}$", _
                                                         System.Text.RegularExpressions.RegexOptions.ECMAScript) Then

                                        'PC がIPアドレス形式を取得
                                        '-------------------------------------------------------------------------
                                        PCSplitString = paddress.Address.ToString().Split(New Char() {"."c})
                                        PCIPString = CInt(PCSplitString(0)) & "." & CInt(PCSplitString(1)) & "." & CInt(PCSplitString(2))

                                        If PCIPString = IPString Then
                                            MsgBox("現在指定されている接続先サーバのIPアドレスは、顧問先ユーザでは指定できないIPアドレスです。", MsgBoxStyle.OkOnly, "e-PAPリモートステーション")
                                            Exit Sub
                                        End If


                                    End If
                                Next

                            End If

                        End If
                    Next

                Catch ex As Exception
                    'PC情報が変なら気にしない

                End Try
            End If

            '======================================================================
            'RDPファイル書き込み（RemoteAppファイル）
            '======================================================================
            If RemoteAppFlg = True Then
                ' Each profile that existed at Load time is rewritten with the current slider
                ' value and the address box text.
                RDPChange(RDPPath & "ePAPRS.rdp")
            End If

            'RDPファイル書き込み（RDPファイル）
            If RDPFlg = True Then
                RDPChange(RDPPath & "ePapTSC.rdp")
            End If

            ' Choosing Cancel keeps the form open after a successful save, so the user can adjust
            ' the values and save again.
            If MsgBox("処理が完了しました。クライアント接続設定を終了しますか？", MsgBoxStyle.OkCancel, "e-PAPリモートステーション　クライアント接続設定") = MsgBoxResult.Ok Then
                '▼　＜クライアント接続設定実行＞を閉じる
                ' Mono ignores Close on a disabled form, and the form is disabled while OK runs.
                Me.Enabled = True
                Me.Close()
            End If

        Catch ex As Exception
            ' Failures not caught inside, such as reading or writing a profile, end here; a
            ' profile already rewritten before the failure stays rewritten.
            MsgBox("登録処理に失敗しました。", MsgBoxStyle.OkOnly, "e-PAPリモートステーション　クライアント接続設定")
        Finally
            Me.Enabled = True
        End Try


    End Sub

    '/********************************************************************************

    '     関数名 : ConnectionTest()
    '     機能　 : ConnectionTest

    '********************************************************************************/
    Private Function ConnectionTest() As Boolean
        'サーバに接続できるかどうか確認
        Dim ServerConnection As System.Data.SqlClient.SqlConnection


        'テキストボックスが未入力であれば抜ける
        If txtServerIPAddress.Text = "" Then
            ' False covers empty input, a bad format, an unreadable system-info row and a
            ' RemoteKbn other than "1"; btnOK_Click treats all of them alike as an unverified
            ' server.
            Return False
        End If

        'IPアドレスの形式エラーなら抜ける
        If IPcheck() = False Then
            Return False
        End If

        '▼　データベース接続（Create）
        ServerConnection = Connection.Create(txtServerIPAddress.Text)

        '▼　データ取得
        Dim FwkSystemInfo As New FwkSystemInfoDac
        Dim FwkSystemInfoDt As DataTable
        FwkSystemInfoDt = FwkSystemInfo.DataSelect("Jalnorex00", ServerConnection, Nothing, 0)
        'システム情報マスタが取得できない場合
        Dim Kubun As String = "0"
        Try
            Kubun = FwkSystemInfoDt.Rows(0).Item("RemoteKbn").ToString()
        Catch ex As Exception
            Return False
        End Try

        If Kubun <> "1" Then
            Return False
        End If

        Return True

    End Function

    '/********************************************************************************

    '     関数名 : RDPChange()
    '     機能　 : 回線速度と接続先を設定

    '********************************************************************************/
    Private Sub RDPChange(ByVal RDPpath As String)

        '▼アクセス属性を標準にする
        Try
            ' Clears read-only and other attributes so the write at the end can replace the file;
            ' a failure here is ignored, and a real problem then surfaces at the read below.
            System.IO.File.SetAttributes(RDPpath, IO.FileAttributes.Normal)
        Catch ex As Exception
            'RDPファイルがない場合
        End Try


        ' Filled by the Select below from the slider value; a value outside 0 to 2 leaves them all
        ' empty.
        Dim cWallPaper As String = ""
        Dim cFontSmoothing As String = ""
        Dim cDesktopComposition As String = ""
        Dim cFullWindowDrag As String = ""
        Dim cMenuAnimation As String = ""
        Dim cVisualStyles As String = ""
        Dim cBitmapCache As String = ""

        ' These values must match the patterns in RDPCheck so a saved profile reads back as the
        ' same slider position. Low and standard differ only in desktop composition.
        Select Case trkKaisenSokudo.Value

            Case 0
                '回線速度「低速」
                cWallPaper = "1"
                cFontSmoothing = "0"
                cDesktopComposition = "0"
                cFullWindowDrag = "1"
                cMenuAnimation = "1"
                cVisualStyles = "0"
                cBitmapCache = "1"

            Case 1
                '回線速度「標準」
                cWallPaper = "1"
                cFontSmoothing = "0"
                cDesktopComposition = "1"
                cFullWindowDrag = "1"
                cMenuAnimation = "1"
                cVisualStyles = "0"
                cBitmapCache = "1"

            ' High speed stops disabling wallpaper and full-window drag and allows font smoothing;
            ' menu animations stay disabled as in the other levels.
            Case 2
                '回線速度「高速」
                cWallPaper = "0"
                cFontSmoothing = "1"
                cDesktopComposition = "1"
                cFullWindowDrag = "0"
                cMenuAnimation = "1"
                cVisualStyles = "0"
                cBitmapCache = "1"

        End Select


        ' The profile is read and rewritten with the same UTF-16 encoding, so the rewritten file
        ' keeps the format it was read in.
        Dim FileLines As String() = System.IO.File.ReadAllLines(RDPpath, System.Text.Encoding.GetEncoding("UTF-16"))
        Dim OneStr As String
        Dim BackStr As String = ""
        Dim CheckStr As String = ""


        For Each OneStr In FileLines

            ' Dropping the last character lets a one-character value be matched by key: "disable
            ' wallpaper:i:1" gives "disable wallpaper:i:", which is then rebuilt with the new
            ' value. Keys whose value is longer than one character never match and pass through
            ' unchanged.
            CheckStr = OneStr.Remove(OneStr.Length - 1, 1)

            If CheckStr = "disable wallpaper:i:" Then
                OneStr = CheckStr & cWallPaper
            ElseIf CheckStr = "allow font smoothing:i:" Then
                OneStr = CheckStr & cFontSmoothing
            ElseIf CheckStr = "allow desktop composition:i:" Then
                OneStr = CheckStr & cDesktopComposition
            ElseIf CheckStr = "disable full window drag:i:" Then
                OneStr = CheckStr & cFullWindowDrag
            ElseIf CheckStr = "disable menu anims:i:" Then
                OneStr = CheckStr & cMenuAnimation
            ElseIf CheckStr = "disable themes:i:" Then
                OneStr = CheckStr & cVisualStyles
            ElseIf CheckStr = "bitmapcachepersistenable:i:" Then
                OneStr = CheckStr & cBitmapCache
            End If

            'サーバ名
            If OneStr.Length > "full address:s:".Length Then
                If OneStr.Substring(0, "full address:s:".Length) = "full address:s:" Then
                    OneStr = OneStr.Remove("full address:s:".Length, OneStr.Length - "full address:s:".Length) & txtServerIPAddress.Text
                End If
            End If

            ' Lines are rejoined with CRLF and no break after the last one, and the joined text
            ' replaces the whole file.
            If BackStr <> "" Then
                BackStr = BackStr & vbCrLf
            End If

            BackStr = BackStr & OneStr

        Next


        '体験版　評価版　（標準RDPファイル）
        System.IO.File.WriteAllText(RDPpath, BackStr, System.Text.Encoding.GetEncoding("UTF-16"))


    End Sub

    '/********************************************************************************

    '     関数名 : RDPCheck()
    '     機能　 : 現在の回線速度を反映させる
    '     戻り　 : 0=低速　1=標準　2=高速

    '********************************************************************************/
    Private Function RDPCheck(ByVal RDPpath As String) As Integer

        Dim cWallPaper As String = ""
        Dim cFontSmoothing As String = ""
        Dim cDesktopComposition As String = ""
        Dim cFullWindowDrag As String = ""
        Dim cMenuAnimation As String = ""
        Dim cVisualStyles As String = ""
        Dim cBitmapCache As String = ""


        ' Parses lines the same way as RDPChange, but captures the one-character values instead of
        ' replacing them and copies the full address value into the address box.
        Dim FileLines As String() = System.IO.File.ReadAllLines(RDPpath, System.Text.Encoding.GetEncoding("UTF-16"))
        Dim OneStr As String
        Dim CheckStr As String = ""


        For Each OneStr In FileLines

            CheckStr = OneStr.Remove(OneStr.Length - 1, 1)

            If CheckStr = "disable wallpaper:i:" Then
                ' Remove(0, Length - 1) keeps only the last character, which is the value.
                cWallPaper = OneStr.Remove(0, OneStr.Length - 1)
            ElseIf CheckStr = "allow font smoothing:i:" Then
                cFontSmoothing = OneStr.Remove(0, OneStr.Length - 1)
            ElseIf CheckStr = "allow desktop composition:i:" Then
                cDesktopComposition = OneStr.Remove(0, OneStr.Length - 1)
            ElseIf CheckStr = "disable full window drag:i:" Then
                cFullWindowDrag = OneStr.Remove(0, OneStr.Length - 1)
            ElseIf CheckStr = "disable menu anims:i:" Then
                cMenuAnimation = OneStr.Remove(0, OneStr.Length - 1)
            ElseIf CheckStr = "disable themes:i:" Then
                cVisualStyles = OneStr.Remove(0, OneStr.Length - 1)
            ElseIf CheckStr = "bitmapcachepersistenable:i:" Then
                cBitmapCache = OneStr.Remove(0, OneStr.Length - 1)
            End If

            'サーバ名
            If OneStr.Length > "full address:s:".Length Then
                If OneStr.Substring(0, "full address:s:".Length) = "full address:s:" Then
                    txtServerIPAddress.Text = OneStr.Remove(0, "full address:s:".Length)
                End If
            End If


        Next

        ' Matches the collected values against the three sets written by RDPChange: wallpaper
        ' disabled ("1") leads to low or standard, told apart by desktop composition, while "0"
        ' can only be high.
        Select Case cWallPaper
            Case "1"

                If cFontSmoothing = "0" And _
                    cDesktopComposition = "0" And _
                    cFullWindowDrag = "1" And _
                    cMenuAnimation = "1" And _
                    cVisualStyles = "0" And _
                    cBitmapCache = "1" Then
                    '回線速度「低速」
                    Return (0)

                ElseIf cFontSmoothing = "0" And _
                    cDesktopComposition = "1" And _
                    cFullWindowDrag = "1" And _
                    cMenuAnimation = "1" And _
                    cVisualStyles = "0" And _
                    cBitmapCache = "1" Then
                    '回線速度「標準」
                    Return (1)

                End If
            Case "0"

                ' The high pattern does not test menu animations, so any value there still reads
                ' as high.
                If cFontSmoothing = "1" And _
                    cDesktopComposition = "1" And _
                    cFullWindowDrag = "0" And _
                    cVisualStyles = "0" And _
                    cBitmapCache = "1" Then
                    '回線速度「高速」
                    Return (2)

                End If

        End Select

        ' Any other combination, including keys missing from the file, reads as standard.
        Return (1)

    End Function

End Class
