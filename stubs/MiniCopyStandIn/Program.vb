' Stand-in for the screen copy program MINICOPY.EXE and its launcher MiniCopyExecute.exe, which
' are outside programs: it shows an empty window, titled with its own file name, until closed.
Module Program
    Sub Main()
        Dim title As String = System.IO.Path.GetFileName(System.Reflection.Assembly.GetEntryAssembly().Location)
        System.Windows.Forms.Application.Run(New System.Windows.Forms.Form() With {.Text = title})
    End Sub
End Module
