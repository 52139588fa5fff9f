Imports Microsoft.Win32

''' <summary>
''' Drives the tools' forms as a person would: makes the registry and install folder they read,
''' and answers the modal message boxes that open while a test's action runs.
''' </summary>
Friend Module FormDriver

    ''' <summary>A fresh folder for this process's file registry and installs.</summary>
    Public ReadOnly WorkDir As String = Path.Combine(Path.GetTempPath(), "clienttools-tests-" & Process.GetCurrentProcess().Id)

    Sub New()
        ' Mono keeps HKLM in files under this folder; it must be set before the registry is used.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(WorkDir, "registry"))
    End Sub

    ''' <summary>Replaces HKLM\SOFTWARE\JalnorexSoftware\{subKey}'s values; Nothing deletes the key.</summary>
    Public Sub SetRegistry(subKey As String, ParamArray nameValues As String())
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\JalnorexSoftware\" & subKey, False)
        If nameValues Is Nothing Then Return
        Using key = Registry.LocalMachine.CreateSubKey("SOFTWARE\JalnorexSoftware\" & subKey)
            For i = 0 To nameValues.Length - 2 Step 2
                key.SetValue(nameValues(i), nameValues(i + 1))
            Next
        End Using
    End Sub

    ''' <summary>A new empty folder under WorkDir, ending in a separator.</summary>
    Public Function NewFolder(name As String) As String
        Dim dir = Path.Combine(WorkDir, name & "-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir & Path.DirectorySeparatorChar
    End Function

    ''' <summary>The control of that name on the form.</summary>
    Public Function Find(Of T As Control)(owner As Form, name As String) As T
        Return DirectCast(owner.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' Runs act on this thread. Each message box that opens meanwhile is recorded and closed with
    ''' the next answer (OK once none is left); every other open form is handed to onForm, if given,
    ''' at each tick. Returns the message texts in order.
    ''' </summary>
    Public Function Answering(onForm As Action(Of Form), act As Action, ParamArray answers As DialogResult()) As List(Of String)
        Dim texts As New List(Of String)
        Dim pending As New Queue(Of DialogResult)(answers)
        Dim textField = GetType(MessageBox).GetNestedType("MessageBoxForm", Reflection.BindingFlags.NonPublic) _
                            .GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' Past this, dialogs still open are cancelled, so that a broken job fails its test and does
        ' not hang the run.
        Dim deadline = DateTime.Now.AddSeconds(60)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                        If DateTime.Now > deadline AndAlso f.Modal Then
                            f.Enabled = True
                            f.DialogResult = DialogResult.Cancel
                        ElseIf f.GetType() Is textField.DeclaringType Then
                            texts.Add(CStr(textField.GetValue(f)))
                            f.DialogResult = If(pending.Count > 0, pending.Dequeue(), DialogResult.OK)
                        ElseIf onForm IsNot Nothing AndAlso f.Visible Then
                            onForm(f)
                        End If
                    Next
                End Sub
            timer.Start()
            act()
        End Using
        Application.DoEvents()
        Return texts
    End Function

    Public Function Answering(act As Action, ParamArray answers As DialogResult()) As List(Of String)
        Return Answering(Nothing, act, answers)
    End Function

    ''' <summary>Pumps messages until done is true or the seconds pass.</summary>
    Public Sub WaitFor(done As Func(Of Boolean), Optional seconds As Integer = 30)
        Dim until = DateTime.Now.AddSeconds(seconds)
        While Not done() AndAlso DateTime.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub
End Module
