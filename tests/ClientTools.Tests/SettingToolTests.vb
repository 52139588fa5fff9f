Imports ePAPRSConnectionSettingTool

''' <summary>The settings tool's jobs, through frmePAPRSConnectionSetting as the program opens it.</summary>
<Collection("PAP05 servers")>
Public Class SettingToolTests
    Implements IDisposable

    ' The seven keys the tool reads, and their values for low, standard and high speed.
    Private Shared ReadOnly Keys As String() = {"disable wallpaper:i:", "allow font smoothing:i:", "allow desktop composition:i:",
        "disable full window drag:i:", "disable menu anims:i:", "disable themes:i:", "bitmapcachepersistenable:i:"}
    ''' <summary>
    ''' Character i of each pattern is the value for Keys(i); low "1001101" gives disable wallpaper
    ''' 1 and allow font smoothing 0, while high "0110101" gives allow font smoothing 1, which
    ''' OkWithYesRewritesBothFiles checks after choosing speed 2.
    ''' </summary>
    Private Shared ReadOnly Speeds As String() = {"1001101", "1011101", "0110101"}

    Private ReadOnly install As String = NewFolder("install")
    Private form As frmePAPRSConnectionSetting

    Public Sub New()
        ' InstallMedia "C" keeps the search and test buttons; AClientUserHasNoSearchOrTestButton
        ' sets "K" instead.
        SetRegistry("ePAPR\InstallInfo", "InstallPosition", install, "InstallMedia", "C")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If form IsNot Nothing AndAlso Not form.IsDisposed Then form.Dispose()
    End Sub

    Private Sub WriteRdp(name As String, speed As Integer, address As String)
        ' Lines are written as screen mode, the seven speed keys in Keys order, the address and
        ' the credentials prompt.
        Dim lines As New List(Of String) From {"screen mode id:i:2"}
        For i = 0 To Keys.Length - 1
            ' Speeds(speed)(i) is a Char, so speed 2 and i 1 yields "allow font smoothing:i:1".
            lines.Add(Keys(i) & Speeds(speed)(i))
        Next
        lines.Add("full address:s:" & address)
        lines.Add("prompt for credentials:i:0")
        ' UTF-16 little-endian with a byte order mark, the encoding the rewritten files are
        ' checked for.
        File.WriteAllLines(install & name, lines, Text.Encoding.Unicode)
    End Sub

    ''' <summary>Opens the form as the program does and returns the messages its start showed.</summary>
    Private Function Open() As List(Of String)
        form = New frmePAPRSConnectionSetting()
        ' The messages are returned rather than asserted empty, because with no .rdp file the
        ' start itself shows one.
        Return Answering(Sub() form.Show())
    End Function

    Private ReadOnly Property Speed As Integer
        Get
            ' The track bar value 0, 1 or 2 is compared directly with the Speeds index the file
            ' was written from.
            Return Find(Of TrackBar)(form, "trkKaisenSokudo").Value
        End Get
    End Property

    Private ReadOnly Property Address As TextBox
        Get
            Return Find(Of TextBox)(form, "txtServerIPAddress")
        End Get
    End Property

    Private Function Click(button As String, ParamArray answers As DialogResult()) As List(Of String)
        ' The answers go to Answering with the click; OkWithYesRewritesBothFiles passes Yes then
        ' OK for the two boxes its click shows.
        Return Answering(Sub() Find(Of Button)(form, button).PerformClick(), answers)
    End Function

    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    <InlineData(2)>
    Public Sub OpeningShowsTheFilesSpeedAndAddress(fileSpeed As Integer)
        WriteRdp("ePAPRS.rdp", fileSpeed, "127.0.0.9")
        Assert.Empty(Open())
        Assert.Equal(fileSpeed, Speed)
        Assert.Equal("127.0.0.9", Address.Text)
    End Sub

    <Fact>
    Public Sub WithBothFilesePapTSCDecides()
        WriteRdp("ePAPRS.rdp", 2, "127.0.0.8")
        ' Both files exist with different speeds and addresses, and the values read back are those
        ' of ePapTSC.rdp.
        WriteRdp("ePapTSC.rdp", 0, "127.0.0.9")
        Open()
        Assert.Equal(0, Speed)
        Assert.Equal("127.0.0.9", Address.Text)
    End Sub

    <Fact>
    Public Sub AnUnknownSpeedPatternShowsStandard()
        WriteRdp("ePapTSC.rdp", 0, "127.0.0.9")
        ' Flipping disable themes in the low pattern gives "1001111", which matches none of the
        ' three patterns, so the track bar falls back to 1.
        File.WriteAllText(install & "ePapTSC.rdp", File.ReadAllText(install & "ePapTSC.rdp").Replace("disable themes:i:0", "disable themes:i:1"), Text.Encoding.Unicode)
        Open()
        Assert.Equal(1, Speed)
    End Sub

    <Fact>
    Public Sub NoRdpFileGivesTheMessageAndCloses()
        Dim texts = Open()
        ' Only part of the message is compared, so the rest of its wording may change.
        Assert.Contains("クライアントセットアップが正しくおこなわれておりません", Assert.Single(texts))
        ' Closing after the message may happen after Show returns, so either a disposed or a
        ' hidden form is awaited.
        WaitFor(Function() form.IsDisposed OrElse Not form.Visible, 5)
        Assert.True(form.IsDisposed OrElse Not form.Visible)
    End Sub

    <Fact>
    Public Sub AClientUserHasNoSearchOrTestButton()
        SetRegistry("ePAPR\InstallInfo", "InstallPosition", install, "InstallMedia", "K")
        WriteRdp("ePapTSC.rdp", 1, "127.0.0.9")
        Open()
        Assert.False(Find(Of Button)(form, "btnKensaku").Visible)
        Assert.False(Find(Of Button)(form, "btnConnectionTest").Visible)
        ' The suffix begins with a full-width space.
        Assert.EndsWith("　（顧問先用）", form.Text)
    End Sub

    <Fact>
    Public Sub TheOptionButtonTogglesTheServerPanel()
        WriteRdp("ePapTSC.rdp", 1, "127.0.0.9")
        Open()
        Dim panel = Find(Of GroupBox)(form, "grpServerChange")
        ' The form opens at 280 with the server panel hidden, and each btnOption press switches
        ' between 280 and 425.
        Assert.Equal(280, form.Height)
        Assert.False(panel.Visible)
        Click("btnOption")
        Assert.Equal(425, form.Height)
        Assert.True(panel.Visible)
        Click("btnOption")
        Assert.Equal(280, form.Height)
        Assert.False(panel.Visible)
    End Sub

    <Fact>
    Public Sub OkWithYesRewritesBothFiles()
        WriteRdp("ePAPRS.rdp", 1, "127.0.0.8")
        WriteRdp("ePapTSC.rdp", 1, "127.0.0.9")
        Open()
        Find(Of TrackBar)(form, "trkKaisenSokudo").Value = 2
        Address.Text = "127.0.0.7"
        Dim texts = Click("btnOK", DialogResult.Yes, DialogResult.OK)
        Assert.Equal(2, texts.Count)
        Assert.Contains("接続先サーバは127.0.0.7です。", texts(0))
        Assert.StartsWith("処理が完了しました。", texts(1))
        WaitFor(Function() form.IsDisposed OrElse Not form.Visible, 5)
        Assert.True(form.IsDisposed OrElse Not form.Visible)
        For Each name In {"ePAPRS.rdp", "ePapTSC.rdp"}
            Dim lines = File.ReadAllLines(install & name, Text.Encoding.Unicode)
            Assert.Contains("full address:s:127.0.0.7", lines)
            Assert.Contains("allow font smoothing:i:1", lines)
        Next
        ' The rewritten file must keep the UTF-16 byte order mark FF FE.
        Assert.Equal(Text.Encoding.Unicode.GetPreamble(), File.ReadAllBytes(install & "ePAPRS.rdp").Take(2).ToArray())
        ' With ePapTSC.rdp gone the reopen reads ePAPRS.rdp alone, proving that file got speed 2
        ' and the new address too.
        File.Delete(install & "ePapTSC.rdp")
        Open()
        Assert.Equal(2, Speed)
        Assert.Equal("127.0.0.7", Address.Text)
    End Sub

    <Fact>
    Public Sub OkAnsweredNoChangesNothing()
        WriteRdp("ePapTSC.rdp", 1, "127.0.0.9")
        Dim before = File.ReadAllBytes(install & "ePapTSC.rdp")
        Open()
        Address.Text = "127.0.0.7"
        ' Answering No ends after the one box, and the file stays identical byte for byte.
        Assert.Single(Click("btnOK", DialogResult.No))
        Assert.Equal(before, File.ReadAllBytes(install & "ePapTSC.rdp"))
    End Sub

    <Theory>
    <InlineData("127.0.0.1", "サーバに接続できました。")>
    <InlineData("127.0.0.2", "e-PAPリモートステーション用のサーバではありません。")>
    <InlineData("127.0.0.3", "サーバに接続できませんでした。")>
    <InlineData("", "接続先サーバのIPアドレスに記載がありません。")>
    <InlineData("127.0.0", "接続先サーバのIPアドレスの記載が正しくありません。")>
    Public Sub TheConnectionTestReportsWhatTheAddressHolds(text As String, message As String)
        WriteRdp("ePapTSC.rdp", 1, "127.0.0.9")
        Open()
        ' The connection test button sits on the server panel, which btnOption shows first.
        Click("btnOption")
        Address.Text = text
        Assert.Equal({message}, Click("btnConnectionTest"))
    End Sub

    <Fact>
    Public Sub TheSearchListsTheRemoteStationServersAndOkHandsTheAddressBack()
        WriteRdp("ePapTSC.rdp", 1, "127.0.0.9")
        Dim network = NewFolder("network") & "network.txt"
        File.WriteAllLines(network, {"# test network", "WORKGROUP: localhost 127.0.0.3 127.0.0.2", "OTHER:"})
        ' The variable is set to the file itself, not to its folder.
        Environment.SetEnvironmentVariable("EPAP_WINNT_DIRECTORY", network)
        Open()
        Click("btnOption")
        Dim listed As New List(Of String)
        Dim texts = Answering(
            Sub(shown)
                Dim grid = TryCast(shown.Controls.Find("grdServerList", True).FirstOrDefault(), DataGridView)
                ' The callback can run more than once per form, so the rows are read only once,
                ' from an enabled form that has the grid.
                If grid Is Nothing OrElse Not shown.Enabled OrElse listed.Count > 0 Then Return
                For Each row As DataGridViewRow In grid.Rows
                    listed.Add(row.Cells(0).Value & " " & row.Cells(1).Value)
                Next
                ' Pressing OK in the selection form hands its address back to the settings form,
                ' which stays open.
                Find(Of Button)(shown, "btnOK").PerformClick()
            End Sub,
            Sub() Find(Of Button)(form, "btnKensaku").PerformClick())
        Assert.Empty(texts)
        Assert.Equal({"localhost 127.0.0.1"}, listed)
        Assert.Equal("127.0.0.1", Address.Text)
        Assert.True(form.Visible)
    End Sub

    <Fact>
    Public Sub TheProgressCancelEndsTheSearchAndLeavesTheAddress()
        WriteRdp("ePapTSC.rdp", 1, "127.0.0.9")
        Dim network = NewFolder("network") & "network.txt"
        File.WriteAllLines(network, {"WORKGROUP: 127.0.0.4 localhost"})
        Environment.SetEnvironmentVariable("EPAP_WINNT_DIRECTORY", network)
        Open()
        Click("btnOption")
        Dim started = DateTime.Now
        Answering(
            Sub(shown)
                ' Cancelling the progress form must end the whole search, with no selection form
                ' left to answer.
                If shown.Name = "frmProgress" Then Find(Of Button)(shown, "btnCancel").PerformClick()
                ' Should the dialog outlive the search, close it, so that the test fails and does not hang.
                If shown.Name = "frmServerSelect" AndAlso shown.Enabled Then Find(Of Button)(shown, "btnCancel").PerformClick()
            End Sub,
            Sub() Find(Of Button)(form, "btnKensaku").PerformClick())
        ' 127.0.0.4 has no server: the search would take the whole connect timeout.
        Assert.True(DateTime.Now - started < TimeSpan.FromSeconds(10))
        ' A cancelled search leaves the address as the file gave it.
        Assert.Equal("127.0.0.9", Address.Text)
    End Sub

    <Fact>
    Public Sub OkWithAPassingServerSavesWithoutAsking()
        WriteRdp("ePAPRS.rdp", 1, "127.0.0.8")
        WriteRdp("ePapTSC.rdp", 1, "127.0.0.9")
        Open()
        Address.Text = "127.0.0.1"
        ' A server that passes the test gets only the completion box, answered OK, and no question
        ' first.
        Assert.StartsWith("処理が完了しました。", Assert.Single(Click("btnOK", DialogResult.OK)))
        For Each name In {"ePAPRS.rdp", "ePapTSC.rdp"}
            Assert.Contains("full address:s:127.0.0.1", File.ReadAllLines(install & name, Text.Encoding.Unicode))
        Next
    End Sub

    <Theory>
    <InlineData("", "接続先サーバのIPアドレスが空欄です。")>
    <InlineData("127.0.0", "接続先サーバのIPアドレスの記載が正しくありません。")>
    Public Sub OkWithABadAddressGivesItsMessageAndChangesNothing(text As String, message As String)
        WriteRdp("ePapTSC.rdp", 1, "127.0.0.9")
        Dim before = File.ReadAllBytes(install & "ePapTSC.rdp")
        Open()
        Address.Text = text
        ' With no answers given, the click shows only the address message; for an empty address it
        ' differs from the connection test's message for the same input.
        Assert.Equal({message}, Click("btnOK"))
        Assert.Equal(before, File.ReadAllBytes(install & "ePapTSC.rdp"))
    End Sub
End Class
