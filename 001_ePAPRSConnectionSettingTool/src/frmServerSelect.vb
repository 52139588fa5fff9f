' Lets the user pick a server found by a network search. On first activation it opens a
' frmProgress window and starts a BackgroundWorker. The worker lists the computers in each WinNT
' domain, queries each one's M_FwkSystemInfo through FwkSystemInfoDac and keeps those whose
' RemoteKbn is "1". When the worker finishes, those names are resolved to IPv4 addresses and shown
' in the grid. Choosing a row stores its IP in ServerIPAddress before closing, and a cancel in the
' progress window stops the worker and closes both forms.
Imports System
Imports System.Net.Sockets
Imports System.Collections
Imports Jalnorex.Framework.Database.Sql
Imports Jalnorex.Framework.DataAccess
Imports System.Net
Imports System.DirectoryServices
Imports System.Data.SqlClient

Public Class frmServerSelect

    ''' <summary>
    ''' This stays Nothing when the form closes without a chosen row, for example after Cancel, a
    ''' cancelled search or an empty list.
    ''' </summary>
    Private m_ServerIPAddress As String
    Public Property ServerIPAddress() As String
        Get
            Return m_ServerIPAddress
        End Get
        Set(ByVal value As String)
            m_ServerIPAddress = value
        End Set
    End Property

    ''' <summary>
    ''' テーブルコンポーネント
    ''' </summary>
    ''' <remarks></remarks>
    Private ServerTable As New DataTable()

    ''' <summary>
    ''' computerNames holds every computer name found and remoteServerNames the ones with RemoteKbn
    ''' "1"; both are filled on the worker thread and read on the UI thread only after it ends.
    ''' </summary>
    Private computerNames As New ArrayList()
    Private remoteServerNames As New ArrayList()

    ''' <summary>
    ''' This makes setText run just once, on the first per-computer report.
    ''' </summary>
    Private textSet As Boolean = False

    Private WithEvents bgWorker As System.ComponentModel.BackgroundWorker
    Private WithEvents myProgress As frmProgress

    ''' <summary>
    ''' Activated fires again whenever the form regains focus, and Shown fires too, so this flag
    ''' keeps the search to a single start.
    ''' </summary>
    Private ProgressFlg As Boolean = False

    Private Sub frmServerSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The form stays disabled during the search so its grid and buttons can't be used.
        ' RunWorkerCompleted or a cancel enables it again.
        Me.Enabled = False
    End Sub

    ' Shown as well: Mono never activates a modal form that Load disabled, so there the search
    ' starts when the form is first shown.
    Private Sub frmServerSelect_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.Shown

        If ProgressFlg Then
            Return
        End If

        ProgressFlg = True

        showProgress(0)

        bgWorker = New System.ComponentModel.BackgroundWorker()

        ' 進捗状況の報告を有効にする.
        bgWorker.WorkerReportsProgress = True

        'キャンセルを有効にする.
        bgWorker.WorkerSupportsCancellation = True

        ' 非同期更新を開始.
        bgWorker.RunWorkerAsync()

    End Sub

    Private Sub bgWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgWorker.DoWork

        ' The root WinNT path lists domains. Each Domain child is then opened by its own path to
        ' list its Computer entries.
        Dim AD As New DirectoryEntry()
        AD.Path = "WinNT:"
        For Each navDomain As DirectoryEntry In AD.Children
            Select Case navDomain.SchemaClassName
                Case "Domain"
                    'WinNTプロバイダを使用したドメイン名を指定
                    Dim Domain As New DirectoryEntry()
                    Domain.Path = "WinNT://" & navDomain.Name
                    'ドメインに登録されているコンピュータを検索
                    For Each navComputer As DirectoryEntry In Domain.Children
                        Select Case navComputer.SchemaClassName
                            Case "Computer"
                                computerNames.Add(navComputer.Name)
                        End Select
                        navComputer.Dispose()
                    Next
                    Domain.Dispose()
            End Select
            navDomain.Dispose()
        Next
        AD.Dispose()

        ' Percentage 0 carries the total as UserState, which ProgressChanged uses as the bar
        ' maximum. With no computers found the total is 0, so it is handled as an ordinary report.
        bgWorker.ReportProgress(0, computerNames.Count)

        Dim count As Integer = 0

        For Each item As String In computerNames
            ' A cancelled search stops before the next computer.
            If bgWorker.CancellationPending Then
                Exit For
            End If
            Try
                ' Any failure to connect to or query one computer drops into the outer Catch, so
                ' the loop moves on to the next name.
                Dim con As SqlConnection = Connection.Create(item)
                Dim FwkSystemInfo As New FwkSystemInfoDac
                Dim FwkSystemInfoDt As DataTable
                FwkSystemInfoDt = FwkSystemInfo.DataSelect("Jalnorex00", con, Nothing, 0)
                ' RemoteKbn defaults to "0". If DataSelect returned Nothing or no rows, the inner
                ' read throws and the computer is left out.
                Dim RemoteKbn As String = "0"
                Try
                    RemoteKbn = FwkSystemInfoDt.Rows(0)("RemoteKbn").ToString()
                Catch ex As Exception

                End Try

                If RemoteKbn = "1" Then
                    remoteServerNames.Add(item)
                End If
            Catch ex As Exception

            Finally
                ' Because the count is taken in Finally, failed computers advance the bar too, so
                ' it ends at exactly computerNames.Count, for example 40 of 40.
                count = count + 1
                bgWorker.ReportProgress(count, 0)
            End Try
        Next
        ' Setting e.Cancel lets RunWorkerCompleted see Cancelled and skip building the table.
        e.Cancel = bgWorker.CancellationPending

    End Sub

    Private Sub bgWorker_ProgressChanged(ByVal sender As Object, _
       ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgWorker.ProgressChanged
        ' A non-zero UserState can only come from the first report and sets the maximum. With 40
        ' computers, the bar gets maximum 40 and value 0, and later reports move it through 1 to
        ' 40.
        If CInt(e.UserState) <> 0 Then
            myProgress.maximum = CInt(e.UserState)
        Else
            If Not textSet Then
                myProgress.setText()
                textSet = True
            End If
        End If
        ' Values above the maximum are clamped inside setProgressValue.
        myProgress.setProgressValue(e.ProgressPercentage)
    End Sub

    Private Sub bgWorker_RunWorkerCompleted(ByVal sender As Object, _
       ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgWorker.RunWorkerCompleted

        ' After a cancel the form is closed already.
        If e.Cancelled Then
            ' myProgress_cancel has already closed both forms.
            Return
        End If

        '接続先テーブルの作成
        ServerTable = New DataTable("RemoteServerTable")
        ServerTable.Columns.Add("ComputerName", GetType(String))
        ServerTable.Columns.Add("IPAddress", GetType(String))
        Dim newRow As DataRow = Nothing

        For Each item As String In remoteServerNames
            Try
                ' A lookup failure is caught below and the computer gets no row.
                Dim hostEntry As IPHostEntry = Dns.GetHostEntry(item)
                Dim ipAddressText As String = String.Empty
                ' Only the first IPv4 address is kept, so a host with only IPv6 addresses is left
                ' out.
                For Each addr As IPAddress In hostEntry.AddressList
                    If addr.AddressFamily = AddressFamily.InterNetwork Then
                        ipAddressText = addr.ToString()
                        Exit For
                    End If
                Next

                If ipAddressText <> String.Empty Then
                    newRow = ServerTable.NewRow
                    newRow("ComputerName") = item
                    newRow("IPAddress") = ipAddressText
                    ServerTable.Rows.Add(newRow)
                End If
            Catch ex As Exception

            End Try
        Next

        ' Grid columns follow the order the table columns were added, so Cells(1) in the OK and
        ' double-click handlers is IPAddress.
        grdServerList.DataSource = ServerTable
        '列名とセルのプロパティを設定する
        grdServerList.Columns(0).HeaderText = "コンピュータ名"
        grdServerList.Columns(0).Width = 210
        grdServerList.Columns(1).HeaderText = "IPアドレス"
        grdServerList.Columns(1).Width = 130

        grdServerList.AllowUserToResizeRows = False

        myProgress.Close()

        Me.Enabled = True

        ' This raises Activated again, but ProgressFlg prevents a second search.
        Me.Activate()

    End Sub

    Private Sub myProgress_cancel() Handles myProgress.cancel
        ' CancelAsync only sets CancellationPending. The worker checks it before the next
        ' computer, so a query already running still finishes in the background.
        bgWorker.CancelAsync()
        myProgress.Close()
        ' Mono ignores Close on a disabled form, and the form is disabled while the search runs.
        Me.Enabled = True
        Me.Close()
    End Sub

    Private Sub showProgress(ByVal maximum As Integer)
        myProgress = New frmProgress()
        myProgress.Owner = Me
        myProgress.maximum = maximum
        myProgress.Show()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The chosen row is the one holding the current cell. With no rows, ServerIPAddress keeps
        ' its earlier value.
        If grdServerList.Rows.Count <> 0 Then
            Dim rowIndex As Integer = grdServerList.CurrentCellAddress.Y
            m_ServerIPAddress = grdServerList.Rows(rowIndex).Cells(1).Value.ToString()
        End If
        Me.Close()
    End Sub

    Private Sub grdServerList_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdServerList.CellDoubleClick
        ' RowIndex is -1 for a double-click on the header row.
        If e.RowIndex >= 0 Then
            If grdServerList.Rows.Count <> 0 Then
                m_ServerIPAddress = grdServerList.Rows(e.RowIndex).Cells(1).Value.ToString()
                Me.Close()
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
