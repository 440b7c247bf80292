<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMT0103
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblCircle = New System.Windows.Forms.Label()
        Me.btnQuit = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lbl正常件数 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblResultMsg = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lbl対象件数 = New System.Windows.Forms.Label()
        Me.lbl書込失敗件数 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lbl内容不正件数 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblDataKeta = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblTenpo = New System.Windows.Forms.Label()
        Me.lblAccess1 = New System.Windows.Forms.Label()
        Me.lblReg = New System.Windows.Forms.Label()
        Me.lblAccess2 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lblUriResult = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lblDenp = New System.Windows.Forms.Label()
        Me.lblUriFile = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.lblRegNo = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'lblCircle
        '
        Me.lblCircle.AutoSize = True
        Me.lblCircle.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblCircle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblCircle.Location = New System.Drawing.Point(0, 6)
        Me.lblCircle.Name = "lblCircle"
        Me.lblCircle.Size = New System.Drawing.Size(20, 13)
        Me.lblCircle.TabIndex = 11
        Me.lblCircle.Text = "●"
        '
        'btnQuit
        '
        Me.btnQuit.Location = New System.Drawing.Point(204, 0)
        Me.btnQuit.Name = "btnQuit"
        Me.btnQuit.Size = New System.Drawing.Size(40, 24)
        Me.btnQuit.TabIndex = 12
        Me.btnQuit.Text = "終了"
        Me.btnQuit.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.lbl正常件数)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.lblResultMsg)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.lbl対象件数)
        Me.Panel1.Controls.Add(Me.lbl書込失敗件数)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.lbl内容不正件数)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Location = New System.Drawing.Point(12, 72)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(324, 196)
        Me.Panel1.TabIndex = 14
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(116, 108)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(102, 15)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "正常更新 件数"
        Me.Label3.Visible = False
        '
        'lbl正常件数
        '
        Me.lbl正常件数.BackColor = System.Drawing.Color.White
        Me.lbl正常件数.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl正常件数.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl正常件数.Location = New System.Drawing.Point(232, 100)
        Me.lbl正常件数.Name = "lbl正常件数"
        Me.lbl正常件数.Size = New System.Drawing.Size(76, 24)
        Me.lbl正常件数.TabIndex = 20
        Me.lbl正常件数.Text = "1234"
        Me.lbl正常件数.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lbl正常件数.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label7.Location = New System.Drawing.Point(4, 116)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(62, 15)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "メッセージ"
        '
        'lblResultMsg
        '
        Me.lblResultMsg.BackColor = System.Drawing.Color.White
        Me.lblResultMsg.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblResultMsg.ForeColor = System.Drawing.Color.Blue
        Me.lblResultMsg.Location = New System.Drawing.Point(8, 136)
        Me.lblResultMsg.Name = "lblResultMsg"
        Me.lblResultMsg.Size = New System.Drawing.Size(300, 48)
        Me.lblResultMsg.TabIndex = 18
        Me.lblResultMsg.Text = "受信データをデータベースへ取込み中 ・・・"
        Me.lblResultMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(156, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 15)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "対象件数"
        '
        'lbl対象件数
        '
        Me.lbl対象件数.BackColor = System.Drawing.Color.White
        Me.lbl対象件数.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl対象件数.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl対象件数.Location = New System.Drawing.Point(232, 16)
        Me.lbl対象件数.Name = "lbl対象件数"
        Me.lbl対象件数.Size = New System.Drawing.Size(76, 24)
        Me.lbl対象件数.TabIndex = 16
        Me.lbl対象件数.Text = "1234"
        Me.lbl対象件数.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbl書込失敗件数
        '
        Me.lbl書込失敗件数.BackColor = System.Drawing.Color.White
        Me.lbl書込失敗件数.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl書込失敗件数.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl書込失敗件数.Location = New System.Drawing.Point(232, 72)
        Me.lbl書込失敗件数.Name = "lbl書込失敗件数"
        Me.lbl書込失敗件数.Size = New System.Drawing.Size(76, 24)
        Me.lbl書込失敗件数.TabIndex = 15
        Me.lbl書込失敗件数.Text = "1234"
        Me.lbl書込失敗件数.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.Location = New System.Drawing.Point(116, 80)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(102, 15)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "書込失敗 件数"
        '
        'lbl内容不正件数
        '
        Me.lbl内容不正件数.BackColor = System.Drawing.Color.White
        Me.lbl内容不正件数.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl内容不正件数.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl内容不正件数.Location = New System.Drawing.Point(232, 44)
        Me.lbl内容不正件数.Name = "lbl内容不正件数"
        Me.lbl内容不正件数.Size = New System.Drawing.Size(76, 24)
        Me.lbl内容不正件数.TabIndex = 13
        Me.lbl内容不正件数.Text = "1234"
        Me.lbl内容不正件数.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(116, 52)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(102, 15)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "内容不正 件数"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label6.Location = New System.Drawing.Point(16, 52)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(243, 15)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "ハンディー収集データ(HT.dat) 実行結果"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Enabled = False
        Me.ProgressBar1.Location = New System.Drawing.Point(16, 276)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(316, 16)
        Me.ProgressBar1.TabIndex = 1000
        Me.ProgressBar1.Visible = False
        '
        'lblDataKeta
        '
        Me.lblDataKeta.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblDataKeta.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.lblDataKeta.Location = New System.Drawing.Point(460, 6)
        Me.lblDataKeta.Name = "lblDataKeta"
        Me.lblDataKeta.Size = New System.Drawing.Size(86, 18)
        Me.lblDataKeta.TabIndex = 1002
        Me.lblDataKeta.Text = "59桁モード"
        Me.lblDataKeta.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(264, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(196, 13)
        Me.Label1.TabIndex = 1001
        Me.Label1.Text = "HT.dat データフォーマット："
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTenpo
        '
        Me.lblTenpo.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblTenpo.ForeColor = System.Drawing.Color.Blue
        Me.lblTenpo.Location = New System.Drawing.Point(64, 4)
        Me.lblTenpo.Name = "lblTenpo"
        Me.lblTenpo.Size = New System.Drawing.Size(44, 16)
        Me.lblTenpo.TabIndex = 1004
        Me.lblTenpo.Text = "1"
        Me.lblTenpo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblAccess1
        '
        Me.lblAccess1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAccess1.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblAccess1.ForeColor = System.Drawing.Color.Black
        Me.lblAccess1.Location = New System.Drawing.Point(22, 2)
        Me.lblAccess1.Name = "lblAccess1"
        Me.lblAccess1.Size = New System.Drawing.Size(90, 20)
        Me.lblAccess1.TabIndex = 1005
        Me.lblAccess1.Text = "店舗"
        Me.lblAccess1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblReg
        '
        Me.lblReg.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblReg.ForeColor = System.Drawing.Color.Blue
        Me.lblReg.Location = New System.Drawing.Point(156, 4)
        Me.lblReg.Name = "lblReg"
        Me.lblReg.Size = New System.Drawing.Size(40, 16)
        Me.lblReg.TabIndex = 1006
        Me.lblReg.Text = "1"
        Me.lblReg.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblAccess2
        '
        Me.lblAccess2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAccess2.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblAccess2.ForeColor = System.Drawing.Color.Black
        Me.lblAccess2.Location = New System.Drawing.Point(120, 2)
        Me.lblAccess2.Name = "lblAccess2"
        Me.lblAccess2.Size = New System.Drawing.Size(80, 20)
        Me.lblAccess2.TabIndex = 1007
        Me.lblAccess2.Text = "レジ"
        Me.lblAccess2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label8.Location = New System.Drawing.Point(352, 52)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(250, 15)
        Me.Label8.TabIndex = 1009
        Me.Label8.Text = "ハンディー売上データ(Uri*.dat) 実行結果"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.Label11)
        Me.Panel2.Controls.Add(Me.lblUriResult)
        Me.Panel2.Controls.Add(Me.Label13)
        Me.Panel2.Controls.Add(Me.lblDenp)
        Me.Panel2.Controls.Add(Me.lblUriFile)
        Me.Panel2.Controls.Add(Me.Label16)
        Me.Panel2.Controls.Add(Me.lblRegNo)
        Me.Panel2.Controls.Add(Me.Label18)
        Me.Panel2.Location = New System.Drawing.Point(348, 72)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(324, 220)
        Me.Panel2.TabIndex = 1008
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label11.Location = New System.Drawing.Point(4, 116)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(62, 15)
        Me.Label11.TabIndex = 19
        Me.Label11.Text = "メッセージ"
        '
        'lblUriResult
        '
        Me.lblUriResult.BackColor = System.Drawing.Color.White
        Me.lblUriResult.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblUriResult.ForeColor = System.Drawing.Color.Blue
        Me.lblUriResult.Location = New System.Drawing.Point(8, 136)
        Me.lblUriResult.Name = "lblUriResult"
        Me.lblUriResult.Size = New System.Drawing.Size(300, 72)
        Me.lblUriResult.TabIndex = 18
        Me.lblUriResult.Text = "受信データをデータベースへ取込み中 ・・・"
        Me.lblUriResult.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label13.Location = New System.Drawing.Point(64, 24)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(67, 15)
        Me.Label13.TabIndex = 17
        Me.Label13.Text = "伝票番号"
        '
        'lblDenp
        '
        Me.lblDenp.BackColor = System.Drawing.Color.White
        Me.lblDenp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDenp.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblDenp.Location = New System.Drawing.Point(140, 16)
        Me.lblDenp.Name = "lblDenp"
        Me.lblDenp.Size = New System.Drawing.Size(76, 24)
        Me.lblDenp.TabIndex = 16
        Me.lblDenp.Text = "1234"
        Me.lblDenp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblUriFile
        '
        Me.lblUriFile.BackColor = System.Drawing.Color.White
        Me.lblUriFile.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblUriFile.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblUriFile.Location = New System.Drawing.Point(140, 72)
        Me.lblUriFile.Name = "lblUriFile"
        Me.lblUriFile.Size = New System.Drawing.Size(168, 24)
        Me.lblUriFile.TabIndex = 15
        Me.lblUriFile.Text = "1234"
        Me.lblUriFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label16.Location = New System.Drawing.Point(24, 80)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(64, 15)
        Me.Label16.TabIndex = 14
        Me.Label16.Text = "ファイル名"
        '
        'lblRegNo
        '
        Me.lblRegNo.BackColor = System.Drawing.Color.White
        Me.lblRegNo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRegNo.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblRegNo.Location = New System.Drawing.Point(140, 44)
        Me.lblRegNo.Name = "lblRegNo"
        Me.lblRegNo.Size = New System.Drawing.Size(76, 24)
        Me.lblRegNo.TabIndex = 13
        Me.lblRegNo.Text = "1234"
        Me.lblRegNo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label18.Location = New System.Drawing.Point(24, 52)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(112, 15)
        Me.Label18.TabIndex = 12
        Me.Label18.Text = "レジ（ﾊﾝﾃﾞｨｰ）No"
        '
        'frmMT0103
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(711, 303)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.btnQuit)
        Me.Controls.Add(Me.lblReg)
        Me.Controls.Add(Me.lblAccess2)
        Me.Controls.Add(Me.lblTenpo)
        Me.Controls.Add(Me.lblAccess1)
        Me.Controls.Add(Me.lblDataKeta)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblCircle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.Name = "frmMT0103"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Form1"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblCircle As System.Windows.Forms.Label
    Friend WithEvents btnQuit As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblResultMsg As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbl対象件数 As System.Windows.Forms.Label
    Friend WithEvents lbl書込失敗件数 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lbl内容不正件数 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbl正常件数 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblDataKeta As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblTenpo As System.Windows.Forms.Label
    Friend WithEvents lblAccess1 As System.Windows.Forms.Label
    Friend WithEvents lblReg As System.Windows.Forms.Label
    Friend WithEvents lblAccess2 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblUriResult As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lblDenp As System.Windows.Forms.Label
    Friend WithEvents lblUriFile As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblRegNo As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label

End Class
