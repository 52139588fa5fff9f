<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmePAPRSConnectionSetting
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmePAPRSConnectionSetting))
        Me.grpKaisenSokudo = New System.Windows.Forms.GroupBox
        Me.lblLow = New System.Windows.Forms.Label
        Me.lblStandard = New System.Windows.Forms.Label
        Me.lblHi = New System.Windows.Forms.Label
        Me.trkKaisenSokudo = New System.Windows.Forms.TrackBar
        Me.grpServerChange = New System.Windows.Forms.GroupBox
        Me.btnConnectionTest = New System.Windows.Forms.Button
        Me.btnKensaku = New System.Windows.Forms.Button
        Me.txtServerIPAddress = New System.Windows.Forms.TextBox
        Me.lblServerIPAddress = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnOption = New System.Windows.Forms.Button
        Me.picLogo = New System.Windows.Forms.PictureBox
        Me.grpKaisenSokudo.SuspendLayout()
        CType(Me.trkKaisenSokudo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpServerChange.SuspendLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grpKaisenSokudo
        '
        Me.grpKaisenSokudo.Controls.Add(Me.lblLow)
        Me.grpKaisenSokudo.Controls.Add(Me.lblStandard)
        Me.grpKaisenSokudo.Controls.Add(Me.lblHi)
        Me.grpKaisenSokudo.Controls.Add(Me.trkKaisenSokudo)
        Me.grpKaisenSokudo.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.grpKaisenSokudo.Location = New System.Drawing.Point(24, 105)
        Me.grpKaisenSokudo.Name = "grpKaisenSokudo"
        Me.grpKaisenSokudo.Size = New System.Drawing.Size(393, 91)
        Me.grpKaisenSokudo.TabIndex = 1
        Me.grpKaisenSokudo.TabStop = False
        Me.grpKaisenSokudo.Text = "回線速度"
        '
        'lblLow
        '
        Me.lblLow.AutoSize = True
        Me.lblLow.Location = New System.Drawing.Point(20, 54)
        Me.lblLow.Name = "lblLow"
        Me.lblLow.Size = New System.Drawing.Size(21, 14)
        Me.lblLow.TabIndex = 3
        Me.lblLow.Text = "低"
        '
        'lblStandard
        '
        Me.lblStandard.AutoSize = True
        Me.lblStandard.Location = New System.Drawing.Point(186, 54)
        Me.lblStandard.Name = "lblStandard"
        Me.lblStandard.Size = New System.Drawing.Size(21, 14)
        Me.lblStandard.TabIndex = 2
        Me.lblStandard.Text = "中"
        '
        'lblHi
        '
        Me.lblHi.AutoSize = True
        Me.lblHi.Location = New System.Drawing.Point(348, 54)
        Me.lblHi.Name = "lblHi"
        Me.lblHi.Size = New System.Drawing.Size(21, 14)
        Me.lblHi.TabIndex = 1
        Me.lblHi.Text = "高"
        '
        'trkKaisenSokudo
        '
        Me.trkKaisenSokudo.Location = New System.Drawing.Point(14, 21)
        Me.trkKaisenSokudo.Maximum = 2
        Me.trkKaisenSokudo.Name = "trkKaisenSokudo"
        Me.trkKaisenSokudo.Size = New System.Drawing.Size(364, 45)
        Me.trkKaisenSokudo.TabIndex = 1
        '
        'grpServerChange
        '
        Me.grpServerChange.Controls.Add(Me.btnConnectionTest)
        Me.grpServerChange.Controls.Add(Me.btnKensaku)
        Me.grpServerChange.Controls.Add(Me.txtServerIPAddress)
        Me.grpServerChange.Controls.Add(Me.lblServerIPAddress)
        Me.grpServerChange.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.grpServerChange.Location = New System.Drawing.Point(24, 212)
        Me.grpServerChange.Name = "grpServerChange"
        Me.grpServerChange.Size = New System.Drawing.Size(393, 119)
        Me.grpServerChange.TabIndex = 2
        Me.grpServerChange.TabStop = False
        Me.grpServerChange.Text = "接続先サーバ変更"
        '
        'btnConnectionTest
        '
        Me.btnConnectionTest.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.btnConnectionTest.Location = New System.Drawing.Point(208, 79)
        Me.btnConnectionTest.Name = "btnConnectionTest"
        Me.btnConnectionTest.Size = New System.Drawing.Size(172, 23)
        Me.btnConnectionTest.TabIndex = 3
        Me.btnConnectionTest.Text = "接続のテストをおこなう"
        Me.btnConnectionTest.UseVisualStyleBackColor = True
        '
        'btnKensaku
        '
        Me.btnKensaku.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.btnKensaku.Location = New System.Drawing.Point(305, 50)
        Me.btnKensaku.Name = "btnKensaku"
        Me.btnKensaku.Size = New System.Drawing.Size(75, 23)
        Me.btnKensaku.TabIndex = 2
        Me.btnKensaku.Text = "検索"
        Me.btnKensaku.UseVisualStyleBackColor = True
        '
        'txtServerIPAddress
        '
        Me.txtServerIPAddress.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.txtServerIPAddress.Location = New System.Drawing.Point(30, 50)
        Me.txtServerIPAddress.Name = "txtServerIPAddress"
        Me.txtServerIPAddress.Size = New System.Drawing.Size(269, 21)
        Me.txtServerIPAddress.TabIndex = 1
        '
        'lblServerIPAddress
        '
        Me.lblServerIPAddress.AutoSize = True
        Me.lblServerIPAddress.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.lblServerIPAddress.Location = New System.Drawing.Point(13, 32)
        Me.lblServerIPAddress.Name = "lblServerIPAddress"
        Me.lblServerIPAddress.Size = New System.Drawing.Size(149, 14)
        Me.lblServerIPAddress.TabIndex = 6
        Me.lblServerIPAddress.Text = "接続先サーバのIPアドレス"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.btnCancel.Location = New System.Drawing.Point(312, 348)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(105, 31)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.btnOK.Location = New System.Drawing.Point(201, 348)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(105, 31)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnOption
        '
        Me.btnOption.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOption.BackColor = System.Drawing.Color.Transparent
        Me.btnOption.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.btnOption.FlatAppearance.BorderSize = 0
        Me.btnOption.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOption.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnOption.Image = Global.ePAPRSConnectionSettingTool.My.Resources.Resources.WS000052
        Me.btnOption.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOption.Location = New System.Drawing.Point(24, 348)
        Me.btnOption.Name = "btnOption"
        Me.btnOption.Size = New System.Drawing.Size(91, 31)
        Me.btnOption.TabIndex = 3
        Me.btnOption.Text = "      オプション"
        Me.btnOption.UseVisualStyleBackColor = False
        '
        'picLogo
        '
        Me.picLogo.Image = CType(resources.GetObject("picLogo.Image"), System.Drawing.Image)
        Me.picLogo.Location = New System.Drawing.Point(-1, 0)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.Size = New System.Drawing.Size(445, 85)
        Me.picLogo.TabIndex = 16
        Me.picLogo.TabStop = False
        '
        'frmePAPRSConnectionSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(444, 391)
        Me.Controls.Add(Me.btnOption)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grpServerChange)
        Me.Controls.Add(Me.grpKaisenSokudo)
        Me.Controls.Add(Me.picLogo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmePAPRSConnectionSetting"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "e-PAPリモートステーション　クライアント接続設定"
        Me.grpKaisenSokudo.ResumeLayout(False)
        Me.grpKaisenSokudo.PerformLayout()
        CType(Me.trkKaisenSokudo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpServerChange.ResumeLayout(False)
        Me.grpServerChange.PerformLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents grpKaisenSokudo As System.Windows.Forms.GroupBox
    Friend WithEvents lblLow As System.Windows.Forms.Label
    Friend WithEvents lblStandard As System.Windows.Forms.Label
    Friend WithEvents lblHi As System.Windows.Forms.Label
    Friend WithEvents trkKaisenSokudo As System.Windows.Forms.TrackBar
    Friend WithEvents grpServerChange As System.Windows.Forms.GroupBox
    Friend WithEvents btnConnectionTest As System.Windows.Forms.Button
    Friend WithEvents btnKensaku As System.Windows.Forms.Button
    Friend WithEvents txtServerIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblServerIPAddress As System.Windows.Forms.Label
    Friend WithEvents btnOption As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
