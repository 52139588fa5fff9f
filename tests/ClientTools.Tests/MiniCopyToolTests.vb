Imports MiniCopyControlTool

''' <summary>The MiniCopy tool's jobs, through frmMiniCopyControlTool as the program opens it.</summary>
Public Class MiniCopyToolTests
    Implements IDisposable

    Private ReadOnly install As String = NewFolder("install")
    Private ReadOnly desktop As String = NewFolder("desktop")
    Private ReadOnly launcher As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MiniCopyExecute.exe")
    Private ReadOnly shortcut As String = desktop & "MiniCopy.lnk"
    Private form As frmMiniCopyControlTool

    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", desktop)
        ' The centre key InstallInfo points at this test's install folder, and the remote-station
        ' key ePAPR\InstallInfo is cleared so that only the centre path applies;
        ' WithoutTheCentreKeyMiniCopyIsFoundUnderTheRemoteStationInstall swaps the two.
        SetRegistry("InstallInfo", "InstallPosition", install)
        SetRegistry("ePAPR\InstallInfo", Nothing)
        Directory.CreateDirectory(install & "ePAP/Tools/MiniCopy")
        ' An empty MINICOPY.EXE is enough for the shortcut tests; only TheButtonStartsMiniCopyOnce
        ' copies a runnable program over it.
        File.WriteAllText(install & "ePAP/Tools/MiniCopy/MINICOPY.EXE", "")
        ' The launcher sits beside the test binaries rather than in a per-test folder, so Dispose
        ' deletes it and WithoutTheLauncherOrMiniCopyNoShortcutIsMade can remove it to get its
        ' message.
        File.WriteAllText(launcher, "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Tests such as TheBoxShowsWhetherTheShortcutIsOnTheDesktop dispose the form themselves
        ' before reopening, so it is only disposed here if still alive.
        If form IsNot Nothing AndAlso Not form.IsDisposed Then form.Dispose()
        File.Delete(launcher)
    End Sub

    Private Sub Open()
        form = New frmMiniCopyControlTool()
        Assert.Empty(Answering(Sub() form.Show()))
    End Sub

    Private ReadOnly Property Box As CheckBox
        Get
            ' Looked up on the current form at each use, so after a reopen Box refers to the new
            ' form's check box.
            Return Find(Of CheckBox)(form, "chkAddShortCutFile")
        End Get
    End Property

    ''' <summary>Presses 終了 and returns the messages shown while the form closed.</summary>
    Private Function Close() As List(Of String)
        Return Answering(Sub() Find(Of Button)(form, "btnExit").PerformClick())
    End Function

    <Fact>
    Public Sub TheBoxShowsWhetherTheShortcutIsOnTheDesktop()
        Open()
        ' The box starts from whether MiniCopy.lnk already exists on the desktop; the second Open
        ' sees the file written in between.
        Assert.False(Box.Checked)
        form.Dispose()
        File.WriteAllText(shortcut, "")
        Open()
        Assert.True(Box.Checked)
    End Sub

    <Fact>
    Public Sub ClosingWithTheBoxOnCreatesTheShortcut()
        Open()
        Box.Checked = True
        Assert.Empty(Close())
        Dim lines = File.ReadAllLines(shortcut)
        ' The shortcut is read back as text lines of key=value pairs; TargetPath is the launcher
        ' beside the test binaries.
        Assert.Contains("TargetPath=" & launcher, lines)
        ' The icon path appends the part under install with backslashes and icon index 0, whatever
        ' separators install itself uses.
        Assert.Contains("IconLocation=" & install & "ePAP\Tools\MiniCopy\MINICOPY.EXE,0", lines)
    End Sub

    <Fact>
    Public Sub ClosingWithTheBoxOffDeletesTheShortcut()
        File.WriteAllText(shortcut, "")
        Open()
        Box.Checked = False
        Assert.Empty(Close())
        Assert.False(File.Exists(shortcut))
    End Sub

    <Fact>
    Public Sub WithoutTheLauncherOrMiniCopyNoShortcutIsMade()
        ' The launcher is checked while MINICOPY.EXE is still present, so only the launcher
        ' message can come back here.
        File.Delete(launcher)
        Open()
        Box.Checked = True
        Assert.Equal({"MiniCopy呼び出し用プログラムが見つかりませんでした。"}, Close())
        Assert.False(File.Exists(shortcut))

        ' The launcher is restored so that the second case lacks only MINICOPY.EXE.
        File.WriteAllText(launcher, "")
        File.Delete(install & "ePAP/Tools/MiniCopy/MINICOPY.EXE")
        Open()
        Box.Checked = True
        Assert.Equal({"MiniCopyプログラムが見つかりませんでした。"}, Close())
        Assert.False(File.Exists(shortcut))
    End Sub

    ''' <summary>Presses "MiniCopy をすぐに起動" and returns the messages it showed.</summary>
    Private Function PressStart() As List(Of String)
        Return Answering(Sub() Find(Of Button)(form, "btnExecMiniCopy").PerformClick())
    End Function

    ''' <summary>The processes that run this test's MINICOPY.EXE.</summary>
    Private Function Running() As List(Of Integer)
        Dim found As New List(Of Integer)
        ' Scans the Linux process table: each numeric folder under /proc is a process whose
        ' cmdline holds its NUL-separated arguments.
        For Each folder In Directory.GetDirectories("/proc")
            Try
                ' Matching on install, which is unique to this test, ignores MiniCopy processes of
                ' other tests; folders without a readable cmdline, or processes that end mid-scan,
                ' raise IOException, and a matching non-numeric folder raises FormatException,
                ' both skipped.
                If File.ReadAllText(folder & "/cmdline").Contains(install) Then found.Add(Integer.Parse(Path.GetFileName(folder)))
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is FormatException
            End Try
        Next
        Return found
    End Function

    <Fact>
    Public Sub TheButtonStartsMiniCopyOnce()
        ' Overwrite is needed because the constructor already wrote an empty MINICOPY.EXE there.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MiniCopyStandIn.exe"), install & "ePAP/Tools/MiniCopy/MINICOPY.EXE", True)
        Open()
        Try
            Assert.Equal({"MiniCopy が起動しました。"}, PressStart())
            ' The start message can come before the process appears, so the count is polled for a
            ' bounded time.
            WaitFor(Function() Running().Count > 0, 10)
            Dim first = Assert.Single(Running())
            ' The second press must see the running process and neither start another nor change
            ' its id.
            Assert.Equal({"MiniCopy はすでに起動しています。"}, PressStart())
            Assert.Equal({first}, Running())
        Finally
            ' Killed in Finally so the process never outlives a failed assertion.
            For Each id In Running()
                Process.GetProcessById(id).Kill()
            Next
        End Try
    End Sub

    <Fact>
    Public Sub WithoutMiniCopyTheButtonSaysItCannotStart()
        File.Delete(install & "ePAP/Tools/MiniCopy/MINICOPY.EXE")
        Open()
        Assert.Equal({"MiniCopy の起動ができませんでした。"}, PressStart())
    End Sub

    <Fact>
    Public Sub WithoutTheCentreKeyMiniCopyIsFoundUnderTheRemoteStationInstall()
        SetRegistry("InstallInfo", Nothing)
        SetRegistry("ePAPR\InstallInfo", "InstallPosition", install)
        ' Under the remote-station install MiniCopy lies in Tools/MiniCopy, with no ePAP segment.
        Directory.CreateDirectory(install & "Tools/MiniCopy")
        File.WriteAllText(install & "Tools/MiniCopy/MINICOPY.EXE", "")
        Open()
        Box.Checked = True
        Close()
        Assert.Contains("IconLocation=" & install & "Tools\MiniCopy\MINICOPY.EXE,0", File.ReadAllLines(shortcut))
    End Sub
End Class
