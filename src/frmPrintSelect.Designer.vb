<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintSelect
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
        Me.rdoFileData = New System.Windows.Forms.RadioButton
        Me.rdoDataBaseData = New System.Windows.Forms.RadioButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rdoTana = New System.Windows.Forms.RadioButton
        Me.rdoFurikae = New System.Windows.Forms.RadioButton
        Me.rdoIdo = New System.Windows.Forms.RadioButton
        Me.rdoSiire = New System.Windows.Forms.RadioButton
        Me.btn01 = New System.Windows.Forms.Button
        Me.btn05 = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.btn08 = New System.Windows.Forms.Button
        Me.btn06 = New System.Windows.Forms.Button
        Me.btn07 = New System.Windows.Forms.Button
        Me.lbl08 = New System.Windows.Forms.Label
        Me.lbl07 = New System.Windows.Forms.Label
        Me.lbl05 = New System.Windows.Forms.Label
        Me.lbl04 = New System.Windows.Forms.Label
        Me.lbl01 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'rdoFileData
        '
        Me.rdoFileData.AutoSize = True
        Me.rdoFileData.Checked = True
        Me.rdoFileData.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdoFileData.Location = New System.Drawing.Point(56, 80)
        Me.rdoFileData.Name = "rdoFileData"
        Me.rdoFileData.Size = New System.Drawing.Size(182, 23)
        Me.rdoFileData.TabIndex = 0
        Me.rdoFileData.TabStop = True
        Me.rdoFileData.Text = "受信ファイルの内容"
        Me.rdoFileData.UseVisualStyleBackColor = True
        '
        'rdoDataBaseData
        '
        Me.rdoDataBaseData.AutoSize = True
        Me.rdoDataBaseData.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdoDataBaseData.Location = New System.Drawing.Point(56, 140)
        Me.rdoDataBaseData.Name = "rdoDataBaseData"
        Me.rdoDataBaseData.Size = New System.Drawing.Size(288, 23)
        Me.rdoDataBaseData.TabIndex = 1
        Me.rdoDataBaseData.TabStop = True
        Me.rdoDataBaseData.Text = "本部へ書込み後の内容 （伝票）"
        Me.rdoDataBaseData.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdoTana)
        Me.GroupBox1.Controls.Add(Me.rdoFurikae)
        Me.GroupBox1.Controls.Add(Me.rdoIdo)
        Me.GroupBox1.Controls.Add(Me.rdoSiire)
        Me.GroupBox1.Enabled = False
        Me.GroupBox1.Location = New System.Drawing.Point(96, 172)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(172, 192)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "データの種別"
        '
        'rdoTana
        '
        Me.rdoTana.AutoSize = True
        Me.rdoTana.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdoTana.Location = New System.Drawing.Point(48, 144)
        Me.rdoTana.Name = "rdoTana"
        Me.rdoTana.Size = New System.Drawing.Size(58, 20)
        Me.rdoTana.TabIndex = 3
        Me.rdoTana.TabStop = True
        Me.rdoTana.Text = "棚卸"
        Me.rdoTana.UseVisualStyleBackColor = True
        '
        'rdoFurikae
        '
        Me.rdoFurikae.AutoSize = True
        Me.rdoFurikae.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdoFurikae.Location = New System.Drawing.Point(48, 108)
        Me.rdoFurikae.Name = "rdoFurikae"
        Me.rdoFurikae.Size = New System.Drawing.Size(58, 20)
        Me.rdoFurikae.TabIndex = 2
        Me.rdoFurikae.TabStop = True
        Me.rdoFurikae.Text = "振替"
        Me.rdoFurikae.UseVisualStyleBackColor = True
        '
        'rdoIdo
        '
        Me.rdoIdo.AutoSize = True
        Me.rdoIdo.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdoIdo.Location = New System.Drawing.Point(48, 72)
        Me.rdoIdo.Name = "rdoIdo"
        Me.rdoIdo.Size = New System.Drawing.Size(58, 20)
        Me.rdoIdo.TabIndex = 1
        Me.rdoIdo.TabStop = True
        Me.rdoIdo.Text = "移動"
        Me.rdoIdo.UseVisualStyleBackColor = True
        '
        'rdoSiire
        '
        Me.rdoSiire.AutoSize = True
        Me.rdoSiire.Checked = True
        Me.rdoSiire.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdoSiire.Location = New System.Drawing.Point(48, 36)
        Me.rdoSiire.Name = "rdoSiire"
        Me.rdoSiire.Size = New System.Drawing.Size(58, 20)
        Me.rdoSiire.TabIndex = 0
        Me.rdoSiire.TabStop = True
        Me.rdoSiire.Text = "仕入"
        Me.rdoSiire.UseVisualStyleBackColor = True
        '
        'btn01
        '
        Me.btn01.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn01.Location = New System.Drawing.Point(28, 432)
        Me.btn01.Name = "btn01"
        Me.btn01.Size = New System.Drawing.Size(72, 32)
        Me.btn01.TabIndex = 4
        Me.btn01.Text = "閉じる"
        Me.btn01.UseVisualStyleBackColor = True
        '
        'btn05
        '
        Me.btn05.BackColor = System.Drawing.SystemColors.Control
        Me.btn05.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn05.ForeColor = System.Drawing.Color.Black
        Me.btn05.Location = New System.Drawing.Point(244, 432)
        Me.btn05.Name = "btn05"
        Me.btn05.Size = New System.Drawing.Size(72, 32)
        Me.btn05.TabIndex = 3
        Me.btn05.Text = "表示"
        Me.btn05.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Blue
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(387, 40)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "対象データの選択"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn08
        '
        Me.btn08.BackColor = System.Drawing.Color.PaleTurquoise
        Me.btn08.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn08.ForeColor = System.Drawing.Color.Blue
        Me.btn08.Location = New System.Drawing.Point(8, 252)
        Me.btn08.Name = "btn08"
        Me.btn08.Size = New System.Drawing.Size(72, 32)
        Me.btn08.TabIndex = 6
        Me.btn08.Text = "ＣＳＶ"
        Me.btn08.UseVisualStyleBackColor = False
        Me.btn08.Visible = False
        '
        'btn06
        '
        Me.btn06.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.btn06.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn06.ForeColor = System.Drawing.Color.Orange
        Me.btn06.Location = New System.Drawing.Point(8, 368)
        Me.btn06.Name = "btn06"
        Me.btn06.Size = New System.Drawing.Size(72, 32)
        Me.btn06.TabIndex = 7
        Me.btn06.Text = "即印字"
        Me.btn06.UseVisualStyleBackColor = False
        Me.btn06.Visible = False
        '
        'btn07
        '
        Me.btn07.BackColor = System.Drawing.Color.Pink
        Me.btn07.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn07.ForeColor = System.Drawing.Color.PaleVioletRed
        Me.btn07.Location = New System.Drawing.Point(8, 312)
        Me.btn07.Name = "btn07"
        Me.btn07.Size = New System.Drawing.Size(72, 32)
        Me.btn07.TabIndex = 8
        Me.btn07.Text = "ＰＤＦ"
        Me.btn07.UseVisualStyleBackColor = False
        Me.btn07.Visible = False
        '
        'lbl08
        '
        Me.lbl08.AccessibleRole = System.Windows.Forms.AccessibleRole.TitleBar
        Me.lbl08.BackColor = System.Drawing.Color.Silver
        Me.lbl08.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl08.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbl08.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl08.Location = New System.Drawing.Point(8, 232)
        Me.lbl08.Name = "lbl08"
        Me.lbl08.Size = New System.Drawing.Size(72, 20)
        Me.lbl08.TabIndex = 1008
        Me.lbl08.Text = "F8"
        Me.lbl08.Visible = False
        '
        'lbl07
        '
        Me.lbl07.AccessibleRole = System.Windows.Forms.AccessibleRole.TitleBar
        Me.lbl07.BackColor = System.Drawing.Color.Silver
        Me.lbl07.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl07.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbl07.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl07.Location = New System.Drawing.Point(8, 292)
        Me.lbl07.Name = "lbl07"
        Me.lbl07.Size = New System.Drawing.Size(72, 20)
        Me.lbl07.TabIndex = 1007
        Me.lbl07.Text = "F7"
        Me.lbl07.Visible = False
        '
        'lbl05
        '
        Me.lbl05.AccessibleRole = System.Windows.Forms.AccessibleRole.TitleBar
        Me.lbl05.BackColor = System.Drawing.Color.Silver
        Me.lbl05.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl05.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbl05.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl05.Location = New System.Drawing.Point(244, 412)
        Me.lbl05.Name = "lbl05"
        Me.lbl05.Size = New System.Drawing.Size(72, 20)
        Me.lbl05.TabIndex = 1006
        Me.lbl05.Text = "F5"
        '
        'lbl04
        '
        Me.lbl04.AccessibleRole = System.Windows.Forms.AccessibleRole.TitleBar
        Me.lbl04.BackColor = System.Drawing.Color.Silver
        Me.lbl04.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl04.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbl04.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl04.Location = New System.Drawing.Point(8, 348)
        Me.lbl04.Name = "lbl04"
        Me.lbl04.Size = New System.Drawing.Size(72, 20)
        Me.lbl04.TabIndex = 1005
        Me.lbl04.Text = "F6"
        Me.lbl04.Visible = False
        '
        'lbl01
        '
        Me.lbl01.AccessibleRole = System.Windows.Forms.AccessibleRole.TitleBar
        Me.lbl01.BackColor = System.Drawing.Color.Silver
        Me.lbl01.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl01.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl01.Location = New System.Drawing.Point(28, 412)
        Me.lbl01.Name = "lbl01"
        Me.lbl01.Size = New System.Drawing.Size(72, 20)
        Me.lbl01.TabIndex = 1004
        Me.lbl01.Text = "F1"
        '
        'frmPrintSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightCyan
        Me.ClientSize = New System.Drawing.Size(387, 479)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbl08)
        Me.Controls.Add(Me.lbl07)
        Me.Controls.Add(Me.lbl05)
        Me.Controls.Add(Me.lbl04)
        Me.Controls.Add(Me.lbl01)
        Me.Controls.Add(Me.btn07)
        Me.Controls.Add(Me.btn06)
        Me.Controls.Add(Me.btn08)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btn01)
        Me.Controls.Add(Me.btn05)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.rdoDataBaseData)
        Me.Controls.Add(Me.rdoFileData)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.Name = "frmPrintSelect"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "対象の選択"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rdoFileData As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDataBaseData As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoIdo As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSiire As System.Windows.Forms.RadioButton
    Friend WithEvents btn01 As System.Windows.Forms.Button
    Friend WithEvents btn05 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rdoFurikae As System.Windows.Forms.RadioButton
    Friend WithEvents rdoTana As System.Windows.Forms.RadioButton
    Friend WithEvents btn08 As System.Windows.Forms.Button
    Friend WithEvents btn06 As System.Windows.Forms.Button
    Friend WithEvents btn07 As System.Windows.Forms.Button
    Friend WithEvents lbl08 As System.Windows.Forms.Label
    Friend WithEvents lbl07 As System.Windows.Forms.Label
    Friend WithEvents lbl05 As System.Windows.Forms.Label
    Friend WithEvents lbl04 As System.Windows.Forms.Label
    Friend WithEvents lbl01 As System.Windows.Forms.Label
End Class
