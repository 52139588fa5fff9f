' Runs a small settings form that keeps a desktop shortcut named MiniCopy.lnk in step with a
' checkbox, and can also start MINICOPY.EXE directly. On load, the checkbox is set from whether
' the shortcut file exists. When the form closes, by either route, the checkbox state is applied
' by creating or deleting that file. The shortcut runs MiniCopyExecute.exe from this tool's folder
' and takes its icon from MINICOPY.EXE. Both the shortcut step and the launch button find
' MINICOPY.EXE through the same registry lookup, and launching first asks WMI whether the current
' user already runs MINICOPY.EXE.
Imports System.Management
Imports System.IO

Imports Jalnorex.Pap05.Framework.Library
Imports System.Runtime.InteropServices
Imports IWshRuntimeLibrary
Imports Microsoft.Win32

Public Class frmMiniCopyControlTool

    ''' --------------------------------------------------------------------
    ''' <summary>
    ''' 画面ロードイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' --------------------------------------------------------------------
    Private Sub frmMiniCopyControlTool_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Any exception while reading the shortcut state is shown with its full text, including
        ' the stack trace, and the form still opens.
        Try
            Call GetData()

        Catch ex As Exception
            MessageBox.Show("画面ロード時にエラー発生しました。" & ex.ToString(), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    ''' --------------------------------------------------------------------
    ''' <summary>
    ''' 情報取得
    ''' </summary>
    ''' --------------------------------------------------------------------
    Private Sub GetData()

        ' 変数宣言
        Dim sShortCutFilePath As String = ""

        ' デスクトップパス取得
        sShortCutFilePath = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

        ' ショートカットファイルパス編集
        sShortCutFilePath = System.IO.Path.Combine(sShortCutFilePath, "MiniCopy.lnk")

        ' The checkbox reflects only whether a file with this name is on the desktop; its target
        ' is not inspected, so a shortcut pointing elsewhere still shows as checked.
        If (File.Exists(sShortCutFilePath)) Then
            chkAddShortCutFile.Checked = True
        Else
            chkAddShortCutFile.Checked = False
        End If
    End Sub

    ''' --------------------------------------------------------------------
    ''' <summary>
    ''' 画面終了イベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' --------------------------------------------------------------------
    Private Sub frmMiniCopyControlTool_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' FormClosing fires for the exit button and for the window's close box alike, so the
        ' checkbox is applied on every close; an error is shown, but the close is not cancelled.
        Try
            Call SetData()

        Catch ex As Exception
            MessageBox.Show("画面を閉じる時にエラー発生しました。" & ex.ToString(), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    ''' --------------------------------------------------------------------
    ''' <summary>
    ''' 登録処理
    ''' </summary>
    ''' --------------------------------------------------------------------
    Private Sub SetData()

        ' 変数宣言
        Dim sMiniCopyControlToolPath As String = "" ' MiniCopy干渉プログラムパス
        Dim sMiniCopyExePath As String = "" ' MiniCopyパス

        ' ショートカットオブジェクト生成用の変数
        Dim objIWshShell As WshShell = Nothing
        Dim objIWshShortcut As IWshShortcut = Nothing

        ' デスクトップパス取得
        Dim sShortCutFilePath As String = ""

        Try

            ' デスクトップパス取得
            sShortCutFilePath = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

            ' ショートカットファイルパス編集
            sShortCutFilePath = System.IO.Path.Combine(sShortCutFilePath, "MiniCopy.lnk")

            ' When checked and the file already exists, nothing happens, so an existing shortcut
            ' is never rewritten. When unchecked, attributes are reset to Normal before deleting,
            ' because File.Delete throws on a read-only file.
            If (chkAddShortCutFile.Checked = True) Then
                ' デスクトップのショートカットファイルの配置がONの場合

                If (File.Exists(sShortCutFilePath) = False) Then
                    ' ショートカットファイルが存在しない場合

                    ' MiniCopy干渉プログラム実行パス取得
                    sMiniCopyControlToolPath = AppDomain.CurrentDomain.BaseDirectory
                    ' BaseDirectory is the folder this tool runs from, so the launcher must sit
                    ' beside it. Both executables are checked before any COM object is created, so
                    ' an early exit leaves nothing to release.
                    sMiniCopyControlToolPath = System.IO.Path.Combine(sMiniCopyControlToolPath, "MiniCopyExecute.exe")

                    ' ファイル存在チェック
                    If (File.Exists(sMiniCopyControlToolPath) = False) Then
                        ' MiniCopy干渉プログラム呼び出し用プログラムが存在しない場合

                        ' メッセージ表示
                        MessageBox.Show("MiniCopy呼び出し用プログラムが見つかりませんでした。", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        Exit Sub
                    End If

                    ' ショートカットファイルを作成する
                    ' MiniCopyパス取得
                    sMiniCopyExePath = GetMiniCopyPath()

                    ' ファイル存在チェック
                    If (File.Exists(sMiniCopyExePath) = False) Then
                        ' MiniCopyが存在しない場合

                        ' メッセージ表示
                        MessageBox.Show("MiniCopyプログラムが見つかりませんでした。", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        ' Reached when GetMiniCopyPath returned String.Empty (no install key) or a
                        ' path that does not exist; File.Exists is False for an empty string, and
                        ' no shortcut is written.
                        Exit Sub
                    End If

                    ' ショートカットオブジェクト生成
                    objIWshShell = New WshShell()

                    ' デスクトップ上に配置するショートカットの作成先と名称を指定して作成
                    objIWshShortcut = objIWshShell.CreateShortcut(sShortCutFilePath)

                    ' The shortcut launches MiniCopyExecute.exe, not MINICOPY.EXE; MINICOPY.EXE
                    ' only supplies the icon, and the working directory is the launcher's own
                    ' folder. WindowStyle 1 is the WSH normal-window style.
                    With objIWshShortcut

                        '=========================================================================================
                        ' ショートカットに対する設定

                        ' 実行するファイルのパスを設定します(Targetベース)。
                        .TargetPath = sMiniCopyControlToolPath

                        ' 実行時の引数を設定します。
                        .Arguments = String.Empty

                        ' ショートカットからファイルを起動する場合の作業ディレクトリを設定します。
                        .WorkingDirectory = New FileInfo(sMiniCopyControlToolPath).DirectoryName

                        ' ホットキーを設定します。
                        .Hotkey = String.Empty

                        ' ウィンドウの大きさを設定します。
                        .WindowStyle = 1

                        ' ショートカットの説明を設定します。
                        .Description = "MINICOPY へのショートカット"

                        ' ショートカットのアイコンパスを設定します。
                        ' 第2引数はアイコンファイルの中での画像を表す数字です。
                        .IconLocation = sMiniCopyExePath & ",0" ' アイコンパス設定

                        ' 設定内容を保存します。
                        .Save()
                        ' Exit Sub still runs the Finally block, so both COM objects are released
                        ' after Save.
                        Exit Sub
                    End With
                End If

            Else
                ' チェックボックスがOFF状態の場合

                If (File.Exists(sShortCutFilePath) = True) Then
                    ' ショートカットファイルが存在する場合

                    ' 属性解除
                    System.IO.File.SetAttributes(sShortCutFilePath, System.IO.FileAttributes.Normal)

                    ' ファイル削除
                    File.Delete(sShortCutFilePath)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("ショートカットの配置処理でエラー発生しました。" & ex.ToString(), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        Finally

            ' リソースの解放
            If objIWshShortcut IsNot Nothing AndAlso Marshal.IsComObject(objIWshShortcut) Then
                ' ReleaseComObject drops the wrapper's COM reference immediately instead of
                ' waiting for garbage collection; the shortcut is released before the shell object
                ' that created it.
                Marshal.ReleaseComObject(objIWshShortcut)
                objIWshShortcut = Nothing
            End If

            ' リソースの解放
            If objIWshShell IsNot Nothing AndAlso Marshal.IsComObject(objIWshShell) Then
                Marshal.ReleaseComObject(objIWshShell)
                objIWshShell = Nothing
            End If
        End Try
    End Sub

    ''' --------------------------------------------------------------------
    ''' <summary>
    ''' [MiniCopyをすぐ起動]ボタン押下時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' --------------------------------------------------------------------
    Private Sub btnExecMiniCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExecMiniCopy.Click

        ' ExecData reports its own expected failures with messages; only unexpected exceptions
        ' reach this handler.
        Try
            Call ExecData()

        Catch ex As Exception
            MessageBox.Show("[MiniCopy をすぐ起動]ボタン押下時にエラー発生しました。" & ex.ToString(), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    ''' --------------------------------------------------------------------
    ''' <summary>
    ''' [MiniCopyをすぐ起動]ボタン押下処理
    ''' </summary>
    ''' --------------------------------------------------------------------
    Private Sub ExecData()

        ' 変数宣言
        Dim sMiniCopyPath As String = ""
        Dim oProcess As Process = Nothing

        ' MiniCopyが現在起動している場合
        If (IsExecutedProcess("MINICOPY", Environment.UserName) = False) Then
            ' MiniCopyが起動していない場合

            ' パス取得
            sMiniCopyPath = GetMiniCopyPath()

            ' ファイル存在チェック
            If (File.Exists(sMiniCopyPath) = False) Then
                ' MiniCopyが存在しない場合

                ' メッセージ表示
                MessageBox.Show("MiniCopy の起動ができませんでした。", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            ' The working directory is MINICOPY.EXE's own folder, so relative paths it uses
            ' resolve there rather than in this tool's folder.
            oProcess = New Process()
            oProcess.StartInfo.FileName = sMiniCopyPath
            oProcess.StartInfo.WorkingDirectory = New FileInfo(sMiniCopyPath).DirectoryName
            oProcess.Start()

            ' メッセージ表示
            MessageBox.Show("MiniCopy が起動しました。", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        Else
            ' Also reached when IsExecutedProcess hit an exception, because it then returns True
            ' after showing its own error.
            MessageBox.Show("MiniCopy はすでに起動しています。", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End If
    End Sub

    ''' --------------------------------------------------------------------
    ''' <summary>
    ''' MiniCopy実行パス取得
    ''' </summary>
    ''' <returns></returns>
    ''' --------------------------------------------------------------------
    Private Function GetMiniCopyPath() As String

        ' 変数宣言
        Dim sMiniCopyPath As String = ""
        ' Two sources are tried in order. Example: if RegUtil returns "C:\Prog", the result is
        ' "C:\Prog\ePAP\Tools\MiniCopy\MINICOPY.EXE". The HKLM fallback appends only
        ' "Tools\MiniCopy\MINICOPY.EXE" to its InstallPosition.
        Dim regKey As RegistryKey = Nothing

        ' センターを起動したパスを取得
        sMiniCopyPath = RegUtil.GetSettingString("InstallPosition", "InstallInfo")

        ' Only Nothing triggers the fallback. An empty string is combined as is: Path.Combine("",
        ' x) yields the relative "ePAP\Tools\MiniCopy\MINICOPY.EXE", which File.Exists resolves
        ' against the current directory.
        If (IsNothing(sMiniCopyPath) = False) Then
            sMiniCopyPath = Path.Combine(sMiniCopyPath, "ePAP\Tools\MiniCopy\MINICOPY.EXE")
        Else

            ' レジストリオープン
            regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\JalnorexSoftware\ePAPR\InstallInfo")

            ' A missing key yields String.Empty, which both callers' File.Exists checks turn into
            ' an error message.
            If (IsNothing(regKey) = True) Then
                Return String.Empty
            End If

            ' センターのインストールパス取得
            sMiniCopyPath = CStr(regKey.GetValue("InstallPosition"))
            ' If the InstallPosition value is absent, CStr(Nothing) gives an empty string, and the
            ' result is the relative "Tools\MiniCopy\MINICOPY.EXE".
            sMiniCopyPath = Path.Combine(sMiniCopyPath, "Tools\MiniCopy\MINICOPY.EXE")

            ' レジストリクローズ
            regKey.Close()
        End If

        ' 呼び出し元に返却
        Return sMiniCopyPath
    End Function

    ''' --------------------------------------------------------------------
    ''' <summary>
    ''' 起動中プロセスのチェック処理
    ''' </summary>
    ''' <param name="processName"></param>
    ''' <param name="userName">ログインユーザ名称</param>
    ''' <returns></returns>
    ''' --------------------------------------------------------------------
    Private Function IsExecutedProcess(ByVal processName As String, ByVal userName As String) As Boolean

        ' 変数宣言
        Dim oProcessList As Process() = Nothing
        Dim searcher As ManagementObjectSearcher = Nothing
        Dim collection As ManagementObjectCollection = Nothing
        Dim pid As Integer = -1
        ' One-element array: InvokeMethod copies GetOwner's first output parameter, the owning
        ' user name, back into params(0); the domain is not collected.
        Dim params As Object() = New Object(0) {}
        Dim objProcess As Process
        Dim mo As ManagementObject
        Dim isErrorWork As Boolean = False

        Try
            ' 起動しているプロセス一覧を取得
            oProcessList = Process.GetProcesses()

            ' プロセスオブジェクト生成
            searcher = New ManagementObjectSearcher("SELECT * FROM Win32_Process WHERE Name='" & processName & ".EXE'")

            ' コレクションを生成
            collection = searcher.Get()

            ' Each WMI row with the name processName plus ".EXE" is compared against every process
            ' from Process.GetProcesses. A match needs the row's ProcessId to equal a listed
            ' process Id and its owner to equal userName. Example: with rows for pid 100 (another
            ' account) and pid 200 (the caller), True is returned when the outer loop reaches the
            ' process with Id 200.
            For Each objProcess In oProcessList

                For Each mo In collection

                    Try
                        pid = Integer.Parse(mo.Item("ProcessId").ToString())
                        mo.InvokeMethod("GetOwner", params)
                    Catch ex As Exception
                        ' A row whose owner cannot be read gets an empty owner, so it cannot match
                        ' a non-empty userName.
                        params(0) = String.Empty
                    End Try

                    ' String.Equals is ordinal and case-sensitive here, so the owner must match
                    ' Environment.UserName exactly.
                    If objProcess.Id = pid AndAlso userName.Equals(CStr(params(0))) Then
                        ' 呼び出し元のログインユーザで起動されているMiniCopyの場合

                        ' 返り値
                        Return True
                    End If
                Next
            Next

        Catch ex As Exception
            ' This flag becomes the return value, so a failed check reports True, the same as a
            ' match.
            isErrorWork = True
            MessageBox.Show("指定プロセスの常駐チェック処理でエラー発生しました。" & ex.ToString(), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        Finally

            ' リソースの開放
            If (Not collection Is Nothing) Then collection.Dispose()
            If (Not searcher Is Nothing) Then searcher.Dispose()
            oProcessList = Nothing 'リソースの開放
            collection = Nothing 'オブジェクトの開放
            searcher = Nothing 'オブジェクトの開放
        End Try

        ' 呼び出し元に返却
        Return isErrorWork
    End Function

    ''' --------------------------------------------------------------------
    ''' <summary>
    ''' [終了]ボタン押下時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' --------------------------------------------------------------------
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click

        ' Me.Close raises FormClosing, so the exit button also applies the shortcut setting
        ' through SetData.
        Try
            ' 画面終了処理
            Me.Close()

        Catch ex As Exception
            MessageBox.Show("終了ボタン押下時にエラー発生しました。" & ex.ToString(), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

End Class
