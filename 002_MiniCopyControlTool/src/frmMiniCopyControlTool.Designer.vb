<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMiniCopyControlTool
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chkAddShortCutFile = New System.Windows.Forms.CheckBox
        Me.btnExecMiniCopy = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'chkAddShortCutFile
        '
        Me.chkAddShortCutFile.AutoSize = True
        Me.chkAddShortCutFile.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkAddShortCutFile.Location = New System.Drawing.Point(27, 29)
        Me.chkAddShortCutFile.Name = "chkAddShortCutFile"
        Me.chkAddShortCutFile.Size = New System.Drawing.Size(285, 17)
        Me.chkAddShortCutFile.TabIndex = 0
        Me.chkAddShortCutFile.Text = "デスクトップへ MiniCopy のショートカットを配置する"
        Me.chkAddShortCutFile.UseVisualStyleBackColor = True
        '
        'btnExecMiniCopy
        '
        Me.btnExecMiniCopy.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnExecMiniCopy.Location = New System.Drawing.Point(124, 71)
        Me.btnExecMiniCopy.Name = "btnExecMiniCopy"
        Me.btnExecMiniCopy.Size = New System.Drawing.Size(175, 40)
        Me.btnExecMiniCopy.TabIndex = 1
        Me.btnExecMiniCopy.Text = "MiniCopy をすぐに起動"
        Me.btnExecMiniCopy.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnExit.Location = New System.Drawing.Point(318, 71)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(83, 40)
        Me.btnExit.TabIndex = 2
        Me.btnExit.Text = "終了"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'frmMiniCopyControlTool
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(423, 137)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnExecMiniCopy)
        Me.Controls.Add(Me.chkAddShortCutFile)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximumSize = New System.Drawing.Size(439, 174)
        Me.MinimumSize = New System.Drawing.Size(439, 174)
        Me.Name = "frmMiniCopyControlTool"
        Me.Text = "画面ハードコピーツール"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkAddShortCutFile As System.Windows.Forms.CheckBox
    Friend WithEvents btnExecMiniCopy As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button

End Class
