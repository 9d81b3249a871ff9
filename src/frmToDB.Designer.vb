<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmToDB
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
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btn実行 = New System.Windows.Forms.Button()
        Me.NnsTxt処理日付 = New NnsTextBox.NnsTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbl正常件数 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.grpURIdat = New System.Windows.Forms.GroupBox()
        Me.lbl書込失敗件数_売上 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lbl内容不正件数_売上 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lbl対象件数_売上 = New System.Windows.Forms.Label()
        Me.grpHTdat = New System.Windows.Forms.GroupBox()
        Me.lbl書込失敗件数 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lbl内容不正件数 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lbl対象件数 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblResultMsg = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.grpURIdat.SuspendLayout()
        Me.grpHTdat.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Location = New System.Drawing.Point(116, 12)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(446, 24)
        Me.lblTitle.TabIndex = 4
        Me.lblTitle.Text = "受信データを 本部のデータベースへ送信します"
        '
        'btnClose
        '
        Me.btnClose.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnClose.Location = New System.Drawing.Point(128, 468)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(104, 32)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "F3. 閉じる"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btn実行
        '
        Me.btn実行.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn実行.Location = New System.Drawing.Point(432, 468)
        Me.btn実行.Name = "btn実行"
        Me.btn実行.Size = New System.Drawing.Size(104, 32)
        Me.btn実行.TabIndex = 1
        Me.btn実行.Text = "F5. 実行"
        Me.btn実行.UseVisualStyleBackColor = True
        '
        'NnsTxt処理日付
        '
        Me.NnsTxt処理日付.Font = New System.Drawing.Font("ＭＳ ゴシック", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.NnsTxt処理日付.Location = New System.Drawing.Point(268, 56)
        Me.NnsTxt処理日付.Name = "NnsTxt処理日付"
        Me.NnsTxt処理日付.NnsCharMode = NnsTextBox.NnsTextBox.CHAR_MODE.FULL_HANKAKU
        Me.NnsTxt処理日付.NnsDecimal = 0
        Me.NnsTxt処理日付.NnsDefault = ""
        Me.NnsTxt処理日付.NnsErrValue = False
        Me.NnsTxt処理日付.NnsExitCheck = True
        Me.NnsTxt処理日付.NnsFormat = ""
        Me.NnsTxt処理日付.NnsMaxByte = 32767
        Me.NnsTxt処理日付.NnsMaxValue = New Decimal(New Integer() {99999999, 0, 0, 0})
        Me.NnsTxt処理日付.NnsMinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.NnsTxt処理日付.NnsMode = NnsTextBox.NnsTextBox.USE_MODE.DATE_MODE
        Me.NnsTxt処理日付.NnsMsg = "入力の日付が正しくありません"
        Me.NnsTxt処理日付.NnsNextFocus = True
        Me.NnsTxt処理日付.NnsOnlyChar = ""
        Me.NnsTxt処理日付.NnsSelAll = True
        Me.NnsTxt処理日付.Nnsﾏｲﾅｽ = False
        Me.NnsTxt処理日付.Size = New System.Drawing.Size(136, 26)
        Me.NnsTxt処理日付.TabIndex = 0
        Me.NnsTxt処理日付.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(164, 60)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 19)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "処理日付"
        '
        'lbl正常件数
        '
        Me.lbl正常件数.BackColor = System.Drawing.Color.White
        Me.lbl正常件数.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl正常件数.Font = New System.Drawing.Font("ＭＳ ゴシック", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl正常件数.Location = New System.Drawing.Point(544, 68)
        Me.lbl正常件数.Name = "lbl正常件数"
        Me.lbl正常件数.Size = New System.Drawing.Size(96, 32)
        Me.lbl正常件数.TabIndex = 6
        Me.lbl正常件数.Text = "1234"
        Me.lbl正常件数.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lbl正常件数.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(520, 44)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(129, 19)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "正常更新 件数"
        Me.Label3.Visible = False
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.grpURIdat)
        Me.Panel1.Controls.Add(Me.grpHTdat)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.lblResultMsg)
        Me.Panel1.Location = New System.Drawing.Point(24, 124)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(632, 332)
        Me.Panel1.TabIndex = 13
        '
        'grpURIdat
        '
        Me.grpURIdat.BackColor = System.Drawing.SystemColors.Control
        Me.grpURIdat.Controls.Add(Me.lbl書込失敗件数_売上)
        Me.grpURIdat.Controls.Add(Me.Label9)
        Me.grpURIdat.Controls.Add(Me.lbl内容不正件数_売上)
        Me.grpURIdat.Controls.Add(Me.Label11)
        Me.grpURIdat.Controls.Add(Me.Label12)
        Me.grpURIdat.Controls.Add(Me.lbl対象件数_売上)
        Me.grpURIdat.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.grpURIdat.Location = New System.Drawing.Point(328, 8)
        Me.grpURIdat.Name = "grpURIdat"
        Me.grpURIdat.Size = New System.Drawing.Size(280, 156)
        Me.grpURIdat.TabIndex = 21
        Me.grpURIdat.TabStop = False
        Me.grpURIdat.Text = "売上データ"
        '
        'lbl書込失敗件数_売上
        '
        Me.lbl書込失敗件数_売上.BackColor = System.Drawing.Color.White
        Me.lbl書込失敗件数_売上.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl書込失敗件数_売上.Font = New System.Drawing.Font("ＭＳ ゴシック", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl書込失敗件数_売上.Location = New System.Drawing.Point(160, 112)
        Me.lbl書込失敗件数_売上.Name = "lbl書込失敗件数_売上"
        Me.lbl書込失敗件数_売上.Size = New System.Drawing.Size(96, 32)
        Me.lbl書込失敗件数_売上.TabIndex = 15
        Me.lbl書込失敗件数_売上.Text = "1234"
        Me.lbl書込失敗件数_売上.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label9.Location = New System.Drawing.Point(24, 80)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(129, 19)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "内容不正 件数"
        '
        'lbl内容不正件数_売上
        '
        Me.lbl内容不正件数_売上.BackColor = System.Drawing.Color.White
        Me.lbl内容不正件数_売上.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl内容不正件数_売上.Font = New System.Drawing.Font("ＭＳ ゴシック", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl内容不正件数_売上.Location = New System.Drawing.Point(160, 72)
        Me.lbl内容不正件数_売上.Name = "lbl内容不正件数_売上"
        Me.lbl内容不正件数_売上.Size = New System.Drawing.Size(96, 32)
        Me.lbl内容不正件数_売上.TabIndex = 13
        Me.lbl内容不正件数_売上.Text = "1234"
        Me.lbl内容不正件数_売上.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label11.Location = New System.Drawing.Point(64, 40)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(85, 19)
        Me.Label11.TabIndex = 17
        Me.Label11.Text = "対象件数"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label12.Location = New System.Drawing.Point(24, 116)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(129, 19)
        Me.Label12.TabIndex = 14
        Me.Label12.Text = "書込失敗 件数"
        '
        'lbl対象件数_売上
        '
        Me.lbl対象件数_売上.BackColor = System.Drawing.Color.White
        Me.lbl対象件数_売上.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl対象件数_売上.Font = New System.Drawing.Font("ＭＳ ゴシック", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl対象件数_売上.Location = New System.Drawing.Point(160, 32)
        Me.lbl対象件数_売上.Name = "lbl対象件数_売上"
        Me.lbl対象件数_売上.Size = New System.Drawing.Size(96, 32)
        Me.lbl対象件数_売上.TabIndex = 16
        Me.lbl対象件数_売上.Text = "1234"
        Me.lbl対象件数_売上.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'grpHTdat
        '
        Me.grpHTdat.BackColor = System.Drawing.SystemColors.Control
        Me.grpHTdat.Controls.Add(Me.lbl書込失敗件数)
        Me.grpHTdat.Controls.Add(Me.Label4)
        Me.grpHTdat.Controls.Add(Me.lbl内容不正件数)
        Me.grpHTdat.Controls.Add(Me.Label2)
        Me.grpHTdat.Controls.Add(Me.Label5)
        Me.grpHTdat.Controls.Add(Me.lbl対象件数)
        Me.grpHTdat.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.grpHTdat.Location = New System.Drawing.Point(16, 8)
        Me.grpHTdat.Name = "grpHTdat"
        Me.grpHTdat.Size = New System.Drawing.Size(280, 156)
        Me.grpHTdat.TabIndex = 20
        Me.grpHTdat.TabStop = False
        Me.grpHTdat.Text = "収集データ "
        '
        'lbl書込失敗件数
        '
        Me.lbl書込失敗件数.BackColor = System.Drawing.Color.White
        Me.lbl書込失敗件数.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl書込失敗件数.Font = New System.Drawing.Font("ＭＳ ゴシック", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl書込失敗件数.Location = New System.Drawing.Point(160, 112)
        Me.lbl書込失敗件数.Name = "lbl書込失敗件数"
        Me.lbl書込失敗件数.Size = New System.Drawing.Size(96, 32)
        Me.lbl書込失敗件数.TabIndex = 15
        Me.lbl書込失敗件数.Text = "1234"
        Me.lbl書込失敗件数.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(24, 80)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(129, 19)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "内容不正 件数"
        '
        'lbl内容不正件数
        '
        Me.lbl内容不正件数.BackColor = System.Drawing.Color.White
        Me.lbl内容不正件数.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl内容不正件数.Font = New System.Drawing.Font("ＭＳ ゴシック", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl内容不正件数.Location = New System.Drawing.Point(160, 72)
        Me.lbl内容不正件数.Name = "lbl内容不正件数"
        Me.lbl内容不正件数.Size = New System.Drawing.Size(96, 32)
        Me.lbl内容不正件数.TabIndex = 13
        Me.lbl内容不正件数.Text = "1234"
        Me.lbl内容不正件数.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(64, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 19)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "対象件数"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.Location = New System.Drawing.Point(24, 116)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(129, 19)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "書込失敗 件数"
        '
        'lbl対象件数
        '
        Me.lbl対象件数.BackColor = System.Drawing.Color.White
        Me.lbl対象件数.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl対象件数.Font = New System.Drawing.Font("ＭＳ ゴシック", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl対象件数.Location = New System.Drawing.Point(160, 32)
        Me.lbl対象件数.Name = "lbl対象件数"
        Me.lbl対象件数.Size = New System.Drawing.Size(96, 32)
        Me.lbl対象件数.TabIndex = 16
        Me.lbl対象件数.Text = "1234"
        Me.lbl対象件数.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label7.Location = New System.Drawing.Point(24, 172)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(62, 15)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "メッセージ"
        '
        'lblResultMsg
        '
        Me.lblResultMsg.BackColor = System.Drawing.Color.White
        Me.lblResultMsg.Font = New System.Drawing.Font("MS UI Gothic", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblResultMsg.ForeColor = System.Drawing.Color.Blue
        Me.lblResultMsg.Location = New System.Drawing.Point(16, 192)
        Me.lblResultMsg.Name = "lblResultMsg"
        Me.lblResultMsg.Size = New System.Drawing.Size(596, 132)
        Me.lblResultMsg.TabIndex = 18
        Me.lblResultMsg.Text = "受信データをデータベースへ取込み中 ・・・"
        Me.lblResultMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label6.Location = New System.Drawing.Point(44, 104)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(76, 16)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "実行結果"
        '
        'frmToDB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(678, 510)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lbl正常件数)
        Me.Controls.Add(Me.NnsTxt処理日付)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btn実行)
        Me.Controls.Add(Me.lblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmToDB"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ハンディー受信データの本部送信"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.grpURIdat.ResumeLayout(False)
        Me.grpURIdat.PerformLayout()
        Me.grpHTdat.ResumeLayout(False)
        Me.grpHTdat.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btn実行 As System.Windows.Forms.Button
    Friend WithEvents NnsTxt処理日付 As NnsTextBox.NnsTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbl正常件数 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblResultMsg As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbl対象件数 As System.Windows.Forms.Label
    Friend WithEvents lbl書込失敗件数 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lbl内容不正件数 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents grpHTdat As System.Windows.Forms.GroupBox
    Friend WithEvents grpURIdat As System.Windows.Forms.GroupBox
    Friend WithEvents lbl書込失敗件数_売上 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lbl内容不正件数_売上 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lbl対象件数_売上 As System.Windows.Forms.Label
End Class
