<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetting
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.grp通信 = New System.Windows.Forms.GroupBox
        Me.lblPort = New System.Windows.Forms.Label
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.lblBaudRate = New System.Windows.Forms.Label
        Me.txtBaudRate = New System.Windows.Forms.TextBox
        Me.chkModem = New System.Windows.Forms.CheckBox
        Me.chkErrOK = New System.Windows.Forms.CheckBox
        Me.grp動作 = New System.Windows.Forms.GroupBox
        Me.lblMyPrinter = New System.Windows.Forms.Label
        Me.txtMyPrinter = New System.Windows.Forms.TextBox
        Me.chk入出荷 = New System.Windows.Forms.CheckBox
        Me.grpレイアウト = New System.Windows.Forms.GroupBox
        Me.lbl桁数_区分 = New System.Windows.Forms.Label
        Me.txt桁数_区分 = New System.Windows.Forms.TextBox
        Me.lbl桁数_店番 = New System.Windows.Forms.Label
        Me.txt桁数_店番 = New System.Windows.Forms.TextBox
        Me.lbl桁数_号機 = New System.Windows.Forms.Label
        Me.txt桁数_号機 = New System.Windows.Forms.TextBox
        Me.lbl桁数_汎用 = New System.Windows.Forms.Label
        Me.txt桁数_汎用 = New System.Windows.Forms.TextBox
        Me.lbl桁数_JAN = New System.Windows.Forms.Label
        Me.txt桁数_JAN = New System.Windows.Forms.TextBox
        Me.lbl桁数_数量 = New System.Windows.Forms.Label
        Me.txt桁数_数量 = New System.Windows.Forms.TextBox
        Me.lbl桁数_日付 = New System.Windows.Forms.Label
        Me.txt桁数_日付 = New System.Windows.Forms.TextBox
        Me.lbl桁数_時刻 = New System.Windows.Forms.Label
        Me.txt桁数_時刻 = New System.Windows.Forms.TextBox
        Me.lbl桁数_担当 = New System.Windows.Forms.Label
        Me.txt桁数_担当 = New System.Windows.Forms.TextBox
        Me.lbl桁数_仕入先 = New System.Windows.Forms.Label
        Me.txt桁数_仕入先 = New System.Windows.Forms.TextBox
        Me.lbl桁数_帳合先 = New System.Windows.Forms.Label
        Me.txt桁数_帳合先 = New System.Windows.Forms.TextBox
        Me.lbl桁数_原価 = New System.Windows.Forms.Label
        Me.txt桁数_原価 = New System.Windows.Forms.TextBox
        Me.lbl桁数_売価 = New System.Windows.Forms.Label
        Me.txt桁数_売価 = New System.Windows.Forms.TextBox
        Me.lbl桁数_部門FLG = New System.Windows.Forms.Label
        Me.txt桁数_部門FLG = New System.Windows.Forms.TextBox
        Me.btn05 = New System.Windows.Forms.Button
        Me.btn01 = New System.Windows.Forms.Button
        Me.lbl05 = New System.Windows.Forms.Label
        Me.lbl01 = New System.Windows.Forms.Label
        Me.grp通信.SuspendLayout()
        Me.grp動作.SuspendLayout()
        Me.grpレイアウト.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Blue
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(560, 40)
        Me.Label1.TabIndex = 100
        Me.Label1.Text = "ハンディー 設定"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPort
        '
        Me.lblPort.AutoSize = True
        Me.lblPort.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblPort.Location = New System.Drawing.Point(16, 28)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(96, 16)
        Me.lblPort.TabIndex = 103
        Me.lblPort.Text = "COMポート"
        '
        'txtPort
        '
        Me.txtPort.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtPort.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtPort.Location = New System.Drawing.Point(120, 24)
        Me.txtPort.MaxLength = 2
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(48, 23)
        Me.txtPort.TabIndex = 0
        '
        'lblBaudRate
        '
        Me.lblBaudRate.AutoSize = True
        Me.lblBaudRate.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblBaudRate.Location = New System.Drawing.Point(16, 60)
        Me.lblBaudRate.Name = "lblBaudRate"
        Me.lblBaudRate.Size = New System.Drawing.Size(96, 16)
        Me.lblBaudRate.TabIndex = 105
        Me.lblBaudRate.Text = "通信速度"
        '
        'txtBaudRate
        '
        Me.txtBaudRate.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtBaudRate.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtBaudRate.Location = New System.Drawing.Point(120, 56)
        Me.txtBaudRate.MaxLength = 6
        Me.txtBaudRate.Name = "txtBaudRate"
        Me.txtBaudRate.Size = New System.Drawing.Size(80, 23)
        Me.txtBaudRate.TabIndex = 1
        '
        'chkModem
        '
        Me.chkModem.AutoSize = True
        Me.chkModem.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkModem.Location = New System.Drawing.Point(16, 90)
        Me.chkModem.Name = "chkModem"
        Me.chkModem.Size = New System.Drawing.Size(110, 20)
        Me.chkModem.TabIndex = 2
        Me.chkModem.Text = "モデムを使用"
        Me.chkModem.UseVisualStyleBackColor = True
        '
        'chkErrOK
        '
        Me.chkErrOK.AutoSize = True
        Me.chkErrOK.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkErrOK.Location = New System.Drawing.Point(16, 118)
        Me.chkErrOK.Name = "chkErrOK"
        Me.chkErrOK.Size = New System.Drawing.Size(160, 20)
        Me.chkErrOK.TabIndex = 3
        Me.chkErrOK.Text = "エラーデータも書込む"
        Me.chkErrOK.UseVisualStyleBackColor = True
        '
        'lblMyPrinter
        '
        Me.lblMyPrinter.AutoSize = True
        Me.lblMyPrinter.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblMyPrinter.Location = New System.Drawing.Point(16, 28)
        Me.lblMyPrinter.Name = "lblMyPrinter"
        Me.lblMyPrinter.Size = New System.Drawing.Size(96, 16)
        Me.lblMyPrinter.TabIndex = 110
        Me.lblMyPrinter.Text = "プリンタ"
        '
        'txtMyPrinter
        '
        Me.txtMyPrinter.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtMyPrinter.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtMyPrinter.Location = New System.Drawing.Point(16, 52)
        Me.txtMyPrinter.MaxLength = 100
        Me.txtMyPrinter.Name = "txtMyPrinter"
        Me.txtMyPrinter.Size = New System.Drawing.Size(220, 23)
        Me.txtMyPrinter.TabIndex = 4
        '
        'chk入出荷
        '
        Me.chk入出荷.AutoSize = True
        Me.chk入出荷.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chk入出荷.Location = New System.Drawing.Point(16, 90)
        Me.chk入出荷.Name = "chk入出荷"
        Me.chk入出荷.Size = New System.Drawing.Size(110, 20)
        Me.chk入出荷.TabIndex = 5
        Me.chk入出荷.Text = "入出荷モード"
        Me.chk入出荷.UseVisualStyleBackColor = True
        '
        'lbl桁数_区分
        '
        Me.lbl桁数_区分.AutoSize = True
        Me.lbl桁数_区分.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl桁数_区分.Location = New System.Drawing.Point(16, 32)
        Me.lbl桁数_区分.Name = "lbl桁数_区分"
        Me.lbl桁数_区分.Size = New System.Drawing.Size(96, 16)
        Me.lbl桁数_区分.TabIndex = 114
        Me.lbl桁数_区分.Text = "区分"
        '
        'txt桁数_区分
        '
        Me.txt桁数_区分.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt桁数_区分.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt桁数_区分.Location = New System.Drawing.Point(112, 28)
        Me.txt桁数_区分.MaxLength = 3
        Me.txt桁数_区分.Name = "txt桁数_区分"
        Me.txt桁数_区分.Size = New System.Drawing.Size(48, 23)
        Me.txt桁数_区分.TabIndex = 6
        '
        'lbl桁数_店番
        '
        Me.lbl桁数_店番.AutoSize = True
        Me.lbl桁数_店番.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl桁数_店番.Location = New System.Drawing.Point(16, 64)
        Me.lbl桁数_店番.Name = "lbl桁数_店番"
        Me.lbl桁数_店番.Size = New System.Drawing.Size(96, 16)
        Me.lbl桁数_店番.TabIndex = 116
        Me.lbl桁数_店番.Text = "店番"
        '
        'txt桁数_店番
        '
        Me.txt桁数_店番.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt桁数_店番.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt桁数_店番.Location = New System.Drawing.Point(112, 60)
        Me.txt桁数_店番.MaxLength = 3
        Me.txt桁数_店番.Name = "txt桁数_店番"
        Me.txt桁数_店番.Size = New System.Drawing.Size(48, 23)
        Me.txt桁数_店番.TabIndex = 7
        '
        'lbl桁数_号機
        '
        Me.lbl桁数_号機.AutoSize = True
        Me.lbl桁数_号機.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl桁数_号機.Location = New System.Drawing.Point(16, 96)
        Me.lbl桁数_号機.Name = "lbl桁数_号機"
        Me.lbl桁数_号機.Size = New System.Drawing.Size(96, 16)
        Me.lbl桁数_号機.TabIndex = 118
        Me.lbl桁数_号機.Text = "号機"
        '
        'txt桁数_号機
        '
        Me.txt桁数_号機.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt桁数_号機.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt桁数_号機.Location = New System.Drawing.Point(112, 92)
        Me.txt桁数_号機.MaxLength = 3
        Me.txt桁数_号機.Name = "txt桁数_号機"
        Me.txt桁数_号機.Size = New System.Drawing.Size(48, 23)
        Me.txt桁数_号機.TabIndex = 8
        '
        'lbl桁数_汎用
        '
        Me.lbl桁数_汎用.AutoSize = True
        Me.lbl桁数_汎用.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl桁数_汎用.Location = New System.Drawing.Point(16, 128)
        Me.lbl桁数_汎用.Name = "lbl桁数_汎用"
        Me.lbl桁数_汎用.Size = New System.Drawing.Size(96, 16)
        Me.lbl桁数_汎用.TabIndex = 120
        Me.lbl桁数_汎用.Text = "汎用"
        '
        'txt桁数_汎用
        '
        Me.txt桁数_汎用.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt桁数_汎用.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt桁数_汎用.Location = New System.Drawing.Point(112, 124)
        Me.txt桁数_汎用.MaxLength = 3
        Me.txt桁数_汎用.Name = "txt桁数_汎用"
        Me.txt桁数_汎用.Size = New System.Drawing.Size(48, 23)
        Me.txt桁数_汎用.TabIndex = 9
        '
        'lbl桁数_JAN
        '
        Me.lbl桁数_JAN.AutoSize = True
        Me.lbl桁数_JAN.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl桁数_JAN.Location = New System.Drawing.Point(16, 160)
        Me.lbl桁数_JAN.Name = "lbl桁数_JAN"
        Me.lbl桁数_JAN.Size = New System.Drawing.Size(96, 16)
        Me.lbl桁数_JAN.TabIndex = 122
        Me.lbl桁数_JAN.Text = "JAN"
        '
        'txt桁数_JAN
        '
        Me.txt桁数_JAN.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt桁数_JAN.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt桁数_JAN.Location = New System.Drawing.Point(112, 156)
        Me.txt桁数_JAN.MaxLength = 3
        Me.txt桁数_JAN.Name = "txt桁数_JAN"
        Me.txt桁数_JAN.Size = New System.Drawing.Size(48, 23)
        Me.txt桁数_JAN.TabIndex = 10
        '
        'lbl桁数_数量
        '
        Me.lbl桁数_数量.AutoSize = True
        Me.lbl桁数_数量.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl桁数_数量.Location = New System.Drawing.Point(16, 192)
        Me.lbl桁数_数量.Name = "lbl桁数_数量"
        Me.lbl桁数_数量.Size = New System.Drawing.Size(96, 16)
        Me.lbl桁数_数量.TabIndex = 124
        Me.lbl桁数_数量.Text = "数量"
        '
        'txt桁数_数量
        '
        Me.txt桁数_数量.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt桁数_数量.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt桁数_数量.Location = New System.Drawing.Point(112, 188)
        Me.txt桁数_数量.MaxLength = 3
        Me.txt桁数_数量.Name = "txt桁数_数量"
        Me.txt桁数_数量.Size = New System.Drawing.Size(48, 23)
        Me.txt桁数_数量.TabIndex = 11
        '
        'lbl桁数_日付
        '
        Me.lbl桁数_日付.AutoSize = True
        Me.lbl桁数_日付.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl桁数_日付.Location = New System.Drawing.Point(16, 224)
        Me.lbl桁数_日付.Name = "lbl桁数_日付"
        Me.lbl桁数_日付.Size = New System.Drawing.Size(96, 16)
        Me.lbl桁数_日付.TabIndex = 126
        Me.lbl桁数_日付.Text = "日付"
        '
        'txt桁数_日付
        '
        Me.txt桁数_日付.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt桁数_日付.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt桁数_日付.Location = New System.Drawing.Point(112, 220)
        Me.txt桁数_日付.MaxLength = 3
        Me.txt桁数_日付.Name = "txt桁数_日付"
        Me.txt桁数_日付.Size = New System.Drawing.Size(48, 23)
        Me.txt桁数_日付.TabIndex = 12
        '
        'lbl桁数_時刻
        '
        Me.lbl桁数_時刻.AutoSize = True
        Me.lbl桁数_時刻.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl桁数_時刻.Location = New System.Drawing.Point(276, 32)
        Me.lbl桁数_時刻.Name = "lbl桁数_時刻"
        Me.lbl桁数_時刻.Size = New System.Drawing.Size(96, 16)
        Me.lbl桁数_時刻.TabIndex = 128
        Me.lbl桁数_時刻.Text = "時刻"
        '
        'txt桁数_時刻
        '
        Me.txt桁数_時刻.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt桁数_時刻.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt桁数_時刻.Location = New System.Drawing.Point(372, 28)
        Me.txt桁数_時刻.MaxLength = 3
        Me.txt桁数_時刻.Name = "txt桁数_時刻"
        Me.txt桁数_時刻.Size = New System.Drawing.Size(48, 23)
        Me.txt桁数_時刻.TabIndex = 13
        '
        'lbl桁数_担当
        '
        Me.lbl桁数_担当.AutoSize = True
        Me.lbl桁数_担当.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl桁数_担当.Location = New System.Drawing.Point(276, 64)
        Me.lbl桁数_担当.Name = "lbl桁数_担当"
        Me.lbl桁数_担当.Size = New System.Drawing.Size(96, 16)
        Me.lbl桁数_担当.TabIndex = 130
        Me.lbl桁数_担当.Text = "担当"
        '
        'txt桁数_担当
        '
        Me.txt桁数_担当.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt桁数_担当.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt桁数_担当.Location = New System.Drawing.Point(372, 60)
        Me.txt桁数_担当.MaxLength = 3
        Me.txt桁数_担当.Name = "txt桁数_担当"
        Me.txt桁数_担当.Size = New System.Drawing.Size(48, 23)
        Me.txt桁数_担当.TabIndex = 14
        '
        'lbl桁数_仕入先
        '
        Me.lbl桁数_仕入先.AutoSize = True
        Me.lbl桁数_仕入先.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl桁数_仕入先.Location = New System.Drawing.Point(276, 96)
        Me.lbl桁数_仕入先.Name = "lbl桁数_仕入先"
        Me.lbl桁数_仕入先.Size = New System.Drawing.Size(96, 16)
        Me.lbl桁数_仕入先.TabIndex = 132
        Me.lbl桁数_仕入先.Text = "仕入先"
        '
        'txt桁数_仕入先
        '
        Me.txt桁数_仕入先.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt桁数_仕入先.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt桁数_仕入先.Location = New System.Drawing.Point(372, 92)
        Me.txt桁数_仕入先.MaxLength = 3
        Me.txt桁数_仕入先.Name = "txt桁数_仕入先"
        Me.txt桁数_仕入先.Size = New System.Drawing.Size(48, 23)
        Me.txt桁数_仕入先.TabIndex = 15
        '
        'lbl桁数_帳合先
        '
        Me.lbl桁数_帳合先.AutoSize = True
        Me.lbl桁数_帳合先.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl桁数_帳合先.Location = New System.Drawing.Point(276, 128)
        Me.lbl桁数_帳合先.Name = "lbl桁数_帳合先"
        Me.lbl桁数_帳合先.Size = New System.Drawing.Size(96, 16)
        Me.lbl桁数_帳合先.TabIndex = 134
        Me.lbl桁数_帳合先.Text = "帳合先"
        '
        'txt桁数_帳合先
        '
        Me.txt桁数_帳合先.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt桁数_帳合先.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt桁数_帳合先.Location = New System.Drawing.Point(372, 124)
        Me.txt桁数_帳合先.MaxLength = 3
        Me.txt桁数_帳合先.Name = "txt桁数_帳合先"
        Me.txt桁数_帳合先.Size = New System.Drawing.Size(48, 23)
        Me.txt桁数_帳合先.TabIndex = 16
        '
        'lbl桁数_原価
        '
        Me.lbl桁数_原価.AutoSize = True
        Me.lbl桁数_原価.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl桁数_原価.Location = New System.Drawing.Point(276, 160)
        Me.lbl桁数_原価.Name = "lbl桁数_原価"
        Me.lbl桁数_原価.Size = New System.Drawing.Size(96, 16)
        Me.lbl桁数_原価.TabIndex = 136
        Me.lbl桁数_原価.Text = "原価"
        '
        'txt桁数_原価
        '
        Me.txt桁数_原価.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt桁数_原価.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt桁数_原価.Location = New System.Drawing.Point(372, 156)
        Me.txt桁数_原価.MaxLength = 3
        Me.txt桁数_原価.Name = "txt桁数_原価"
        Me.txt桁数_原価.Size = New System.Drawing.Size(48, 23)
        Me.txt桁数_原価.TabIndex = 17
        '
        'lbl桁数_売価
        '
        Me.lbl桁数_売価.AutoSize = True
        Me.lbl桁数_売価.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl桁数_売価.Location = New System.Drawing.Point(276, 192)
        Me.lbl桁数_売価.Name = "lbl桁数_売価"
        Me.lbl桁数_売価.Size = New System.Drawing.Size(96, 16)
        Me.lbl桁数_売価.TabIndex = 138
        Me.lbl桁数_売価.Text = "売価"
        '
        'txt桁数_売価
        '
        Me.txt桁数_売価.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt桁数_売価.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt桁数_売価.Location = New System.Drawing.Point(372, 188)
        Me.txt桁数_売価.MaxLength = 3
        Me.txt桁数_売価.Name = "txt桁数_売価"
        Me.txt桁数_売価.Size = New System.Drawing.Size(48, 23)
        Me.txt桁数_売価.TabIndex = 18
        '
        'lbl桁数_部門FLG
        '
        Me.lbl桁数_部門FLG.AutoSize = True
        Me.lbl桁数_部門FLG.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl桁数_部門FLG.Location = New System.Drawing.Point(276, 224)
        Me.lbl桁数_部門FLG.Name = "lbl桁数_部門FLG"
        Me.lbl桁数_部門FLG.Size = New System.Drawing.Size(96, 16)
        Me.lbl桁数_部門FLG.TabIndex = 140
        Me.lbl桁数_部門FLG.Text = "部門FLG"
        '
        'txt桁数_部門FLG
        '
        Me.txt桁数_部門FLG.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt桁数_部門FLG.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt桁数_部門FLG.Location = New System.Drawing.Point(372, 220)
        Me.txt桁数_部門FLG.MaxLength = 3
        Me.txt桁数_部門FLG.Name = "txt桁数_部門FLG"
        Me.txt桁数_部門FLG.Size = New System.Drawing.Size(48, 23)
        Me.txt桁数_部門FLG.TabIndex = 19
        '
        'btn05
        '
        Me.btn05.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn05.Location = New System.Drawing.Point(372, 480)
        Me.btn05.Name = "btn05"
        Me.btn05.Size = New System.Drawing.Size(72, 32)
        Me.btn05.TabIndex = 20
        Me.btn05.Text = "登録"
        Me.btn05.UseVisualStyleBackColor = True
        '
        'btn01
        '
        Me.btn01.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn01.Location = New System.Drawing.Point(460, 480)
        Me.btn01.Name = "btn01"
        Me.btn01.Size = New System.Drawing.Size(72, 32)
        Me.btn01.TabIndex = 21
        Me.btn01.Text = "終了"
        Me.btn01.UseVisualStyleBackColor = True
        '
        'lbl05
        '
        Me.lbl05.AccessibleRole = System.Windows.Forms.AccessibleRole.TitleBar
        Me.lbl05.BackColor = System.Drawing.Color.Silver
        Me.lbl05.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl05.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl05.Location = New System.Drawing.Point(372, 460)
        Me.lbl05.Name = "lbl05"
        Me.lbl05.Size = New System.Drawing.Size(72, 20)
        Me.lbl05.TabIndex = 1044
        Me.lbl05.Text = "F5"
        '
        'lbl01
        '
        Me.lbl01.AccessibleRole = System.Windows.Forms.AccessibleRole.TitleBar
        Me.lbl01.BackColor = System.Drawing.Color.Silver
        Me.lbl01.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl01.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl01.Location = New System.Drawing.Point(460, 460)
        Me.lbl01.Name = "lbl01"
        Me.lbl01.Size = New System.Drawing.Size(72, 20)
        Me.lbl01.TabIndex = 1045
        Me.lbl01.Text = "F1"
        '
        'grp通信
        '
        Me.grp通信.Controls.Add(Me.lblPort)
        Me.grp通信.Controls.Add(Me.txtPort)
        Me.grp通信.Controls.Add(Me.lblBaudRate)
        Me.grp通信.Controls.Add(Me.txtBaudRate)
        Me.grp通信.Controls.Add(Me.chkModem)
        Me.grp通信.Controls.Add(Me.chkErrOK)
        Me.grp通信.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.grp通信.Location = New System.Drawing.Point(16, 52)
        Me.grp通信.Name = "grp通信"
        Me.grp通信.Size = New System.Drawing.Size(260, 152)
        Me.grp通信.TabIndex = 91
        Me.grp通信.TabStop = False
        Me.grp通信.Text = "通信設定"
        '
        'grp動作
        '
        Me.grp動作.Controls.Add(Me.lblMyPrinter)
        Me.grp動作.Controls.Add(Me.txtMyPrinter)
        Me.grp動作.Controls.Add(Me.chk入出荷)
        Me.grp動作.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.grp動作.Location = New System.Drawing.Point(284, 52)
        Me.grp動作.Name = "grp動作"
        Me.grp動作.Size = New System.Drawing.Size(260, 152)
        Me.grp動作.TabIndex = 92
        Me.grp動作.TabStop = False
        Me.grp動作.Text = "動作設定"
        '
        'grpレイアウト
        '
        Me.grpレイアウト.Controls.Add(Me.lbl桁数_区分)
        Me.grpレイアウト.Controls.Add(Me.txt桁数_区分)
        Me.grpレイアウト.Controls.Add(Me.lbl桁数_店番)
        Me.grpレイアウト.Controls.Add(Me.txt桁数_店番)
        Me.grpレイアウト.Controls.Add(Me.lbl桁数_号機)
        Me.grpレイアウト.Controls.Add(Me.txt桁数_号機)
        Me.grpレイアウト.Controls.Add(Me.lbl桁数_汎用)
        Me.grpレイアウト.Controls.Add(Me.txt桁数_汎用)
        Me.grpレイアウト.Controls.Add(Me.lbl桁数_JAN)
        Me.grpレイアウト.Controls.Add(Me.txt桁数_JAN)
        Me.grpレイアウト.Controls.Add(Me.lbl桁数_数量)
        Me.grpレイアウト.Controls.Add(Me.txt桁数_数量)
        Me.grpレイアウト.Controls.Add(Me.lbl桁数_日付)
        Me.grpレイアウト.Controls.Add(Me.txt桁数_日付)
        Me.grpレイアウト.Controls.Add(Me.lbl桁数_時刻)
        Me.grpレイアウト.Controls.Add(Me.txt桁数_時刻)
        Me.grpレイアウト.Controls.Add(Me.lbl桁数_担当)
        Me.grpレイアウト.Controls.Add(Me.txt桁数_担当)
        Me.grpレイアウト.Controls.Add(Me.lbl桁数_仕入先)
        Me.grpレイアウト.Controls.Add(Me.txt桁数_仕入先)
        Me.grpレイアウト.Controls.Add(Me.lbl桁数_帳合先)
        Me.grpレイアウト.Controls.Add(Me.txt桁数_帳合先)
        Me.grpレイアウト.Controls.Add(Me.lbl桁数_原価)
        Me.grpレイアウト.Controls.Add(Me.txt桁数_原価)
        Me.grpレイアウト.Controls.Add(Me.lbl桁数_売価)
        Me.grpレイアウト.Controls.Add(Me.txt桁数_売価)
        Me.grpレイアウト.Controls.Add(Me.lbl桁数_部門FLG)
        Me.grpレイアウト.Controls.Add(Me.txt桁数_部門FLG)
        Me.grpレイアウト.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.grpレイアウト.Location = New System.Drawing.Point(16, 212)
        Me.grpレイアウト.Name = "grpレイアウト"
        Me.grpレイアウト.Size = New System.Drawing.Size(528, 244)
        Me.grpレイアウト.TabIndex = 93
        Me.grpレイアウト.TabStop = False
        Me.grpレイアウト.Text = "レイアウト（桁数）"
        '
        'frmSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightCyan
        Me.ClientSize = New System.Drawing.Size(560, 524)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbl01)
        Me.Controls.Add(Me.lbl05)
        Me.Controls.Add(Me.btn01)
        Me.Controls.Add(Me.btn05)
        Me.Controls.Add(Me.grpレイアウト)
        Me.Controls.Add(Me.grp動作)
        Me.Controls.Add(Me.grp通信)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.Name = "frmSetting"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "設定"
        Me.grp通信.ResumeLayout(False)
        Me.grp通信.PerformLayout()
        Me.grp動作.ResumeLayout(False)
        Me.grp動作.PerformLayout()
        Me.grpレイアウト.ResumeLayout(False)
        Me.grpレイアウト.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents grp通信 As System.Windows.Forms.GroupBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents lblBaudRate As System.Windows.Forms.Label
    Friend WithEvents txtBaudRate As System.Windows.Forms.TextBox
    Friend WithEvents chkModem As System.Windows.Forms.CheckBox
    Friend WithEvents chkErrOK As System.Windows.Forms.CheckBox
    Friend WithEvents grp動作 As System.Windows.Forms.GroupBox
    Friend WithEvents lblMyPrinter As System.Windows.Forms.Label
    Friend WithEvents txtMyPrinter As System.Windows.Forms.TextBox
    Friend WithEvents chk入出荷 As System.Windows.Forms.CheckBox
    Friend WithEvents grpレイアウト As System.Windows.Forms.GroupBox
    Friend WithEvents lbl桁数_区分 As System.Windows.Forms.Label
    Friend WithEvents txt桁数_区分 As System.Windows.Forms.TextBox
    Friend WithEvents lbl桁数_店番 As System.Windows.Forms.Label
    Friend WithEvents txt桁数_店番 As System.Windows.Forms.TextBox
    Friend WithEvents lbl桁数_号機 As System.Windows.Forms.Label
    Friend WithEvents txt桁数_号機 As System.Windows.Forms.TextBox
    Friend WithEvents lbl桁数_汎用 As System.Windows.Forms.Label
    Friend WithEvents txt桁数_汎用 As System.Windows.Forms.TextBox
    Friend WithEvents lbl桁数_JAN As System.Windows.Forms.Label
    Friend WithEvents txt桁数_JAN As System.Windows.Forms.TextBox
    Friend WithEvents lbl桁数_数量 As System.Windows.Forms.Label
    Friend WithEvents txt桁数_数量 As System.Windows.Forms.TextBox
    Friend WithEvents lbl桁数_日付 As System.Windows.Forms.Label
    Friend WithEvents txt桁数_日付 As System.Windows.Forms.TextBox
    Friend WithEvents lbl桁数_時刻 As System.Windows.Forms.Label
    Friend WithEvents txt桁数_時刻 As System.Windows.Forms.TextBox
    Friend WithEvents lbl桁数_担当 As System.Windows.Forms.Label
    Friend WithEvents txt桁数_担当 As System.Windows.Forms.TextBox
    Friend WithEvents lbl桁数_仕入先 As System.Windows.Forms.Label
    Friend WithEvents txt桁数_仕入先 As System.Windows.Forms.TextBox
    Friend WithEvents lbl桁数_帳合先 As System.Windows.Forms.Label
    Friend WithEvents txt桁数_帳合先 As System.Windows.Forms.TextBox
    Friend WithEvents lbl桁数_原価 As System.Windows.Forms.Label
    Friend WithEvents txt桁数_原価 As System.Windows.Forms.TextBox
    Friend WithEvents lbl桁数_売価 As System.Windows.Forms.Label
    Friend WithEvents txt桁数_売価 As System.Windows.Forms.TextBox
    Friend WithEvents lbl桁数_部門FLG As System.Windows.Forms.Label
    Friend WithEvents txt桁数_部門FLG As System.Windows.Forms.TextBox
    Friend WithEvents btn05 As System.Windows.Forms.Button
    Friend WithEvents btn01 As System.Windows.Forms.Button
    Friend WithEvents lbl05 As System.Windows.Forms.Label
    Friend WithEvents lbl01 As System.Windows.Forms.Label
End Class
