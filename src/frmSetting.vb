Imports System.Xml.Serialization

''' <summary>
''' ハンディー通信の設定画面。INI\Handy_B.xml (frmH0601MT.HandyIni, Shift_JIS) を読んで表示し、
''' 登録で書き戻す。設定は次回起動時から有効。
''' </summary>
Public Class frmSetting

    ''' <summary>
    ''' Holds the whole HandyIni read when the form is shown; registering writes the screen values
    ''' back into this same object, so any fields the screen does not show are saved with the values
    ''' that were read.
    ''' </summary>
    Private mudtIni As frmH0601MT.HandyIni

    'Handy_B.xml のパス (fncReadHandyIni と同じ場所)
    Private Function fncFileName() As String
        ' Reading and saving both call this, so they always use the same file under the startup
        ' folder.
        Return Application.StartupPath & gstrUserDir & "\INI\Handy_B.xml"
    End Function

    ' 既定のインスタンスで何度も開かれるので、表示される度にファイルを読み直す
    Private Sub frmSetting_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' VisibleChanged also fires when the form is hidden or closed; the file is read only when
        ' it becomes visible.
        If Me.Visible = False Then
            Exit Sub
        End If
        subReadHandyIni()
    End Sub

    'Handy_B.xml を読んで画面に表示する
    Private Sub subReadHandyIni()
        Dim strFileName As String = fncFileName()
        Dim objXml As New XmlSerializer(GetType(frmH0601MT.HandyIni))

        ' A default object is kept when the file is missing or cannot be deserialized, so the
        ' screen then shows the type's default values and a later save writes them all.
        mudtIni = New frmH0601MT.HandyIni
        If System.IO.File.Exists(strFileName) Then
            ' Shift_JIS is used for reading and writing alike; the Using block closes the reader
            ' even after a failed deserialize.
            Using objSR As New System.IO.StreamReader(strFileName, System.Text.Encoding.GetEncoding("Shift_JIS"))
                Try
                    mudtIni = CType(objXml.Deserialize(objSR), frmH0601MT.HandyIni)
                Catch ex As Exception
                    MessageBox.Show("設定ファイル Handy_B.xml が読めません。" & vbCrLf & ex.Message, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            End Using
        End If

        With mudtIni
            txtPort.Text = .XmlPort
            txtBaudRate.Text = .XmlBaudRate
            ' Flags are kept as strings: Modem and 入出荷 are on only for "1", while ErrOK is on for
            ' anything except "0" or blank, so a value such as "2" also checks it.
            chkModem.Checked = (Trim(.XmlModem) = "1")
            chkErrOK.Checked = (Trim(.XmlErrOK) <> "0" And Trim(.XmlErrOK) <> "")
            txtMyPrinter.Text = .XmlMyPrinter
            chk入出荷.Checked = (Trim(.Xml入出荷) = "1")
            txt桁数_区分.Text = .Xml桁数_区分
            txt桁数_店番.Text = .Xml桁数_店番
            txt桁数_号機.Text = .Xml桁数_号機
            txt桁数_汎用.Text = .Xml桁数_汎用
            txt桁数_JAN.Text = .Xml桁数_JAN
            txt桁数_数量.Text = .Xml桁数_数量
            txt桁数_日付.Text = .Xml桁数_日付
            txt桁数_時刻.Text = .Xml桁数_時刻
            txt桁数_担当.Text = .Xml桁数_担当
            txt桁数_仕入先.Text = .Xml桁数_仕入先
            txt桁数_帳合先.Text = .Xml桁数_帳合先
            txt桁数_原価.Text = .Xml桁数_原価
            txt桁数_売価.Text = .Xml桁数_売価
            txt桁数_部門FLG.Text = .Xml桁数_部門FLG
        End With
    End Sub

    Private Sub frmSetting_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.F1           '終了
                btn01_Click(sender, e)
            Case Keys.F5           '登録
                btn05_Click(sender, e)
        End Select
    End Sub

    Private Sub btn01_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn01.Click
        Me.Close()
    End Sub

    '登録
    Private Sub btn05_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn05.Click
        Dim strFileName As String = fncFileName()
        Dim objXml As New XmlSerializer(GetType(frmH0601MT.HandyIni))
        Dim objTxt As TextBox

        ' 桁数は fncReadHandyIni が数値でなければ受け付けないので、ここで確かめる
        For Each objTxt In New TextBox() {txtPort, txtBaudRate, txt桁数_区分, txt桁数_店番, txt桁数_号機, txt桁数_汎用, txt桁数_JAN, txt桁数_数量, txt桁数_日付,
                                          txt桁数_時刻, txt桁数_担当, txt桁数_仕入先, txt桁数_帳合先, txt桁数_原価, txt桁数_売価, txt桁数_部門FLG}
            ' IsNumeric also accepts signs and decimals such as "-1.5". The first box that fails
            ' gets focus and nothing is saved; the printer name is not checked.
            If Not IsNumeric(Trim(objTxt.Text)) Then
                MessageBox.Show("数値を入力して下さい。", "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                objTxt.Focus()
                Exit Sub
            End If
        Next

        With mudtIni
            .XmlPort = Trim(txtPort.Text)
            .XmlBaudRate = Trim(txtBaudRate.Text)
            ' Check boxes are written back as "1" or "0", which the reading code above turns into
            ' the same checked state.
            .XmlModem = If(chkModem.Checked, "1", "0")
            .XmlErrOK = If(chkErrOK.Checked, "1", "0")
            .XmlMyPrinter = Trim(txtMyPrinter.Text)
            .Xml入出荷 = If(chk入出荷.Checked, "1", "0")
            .Xml桁数_区分 = Trim(txt桁数_区分.Text)
            .Xml桁数_店番 = Trim(txt桁数_店番.Text)
            .Xml桁数_号機 = Trim(txt桁数_号機.Text)
            .Xml桁数_汎用 = Trim(txt桁数_汎用.Text)
            .Xml桁数_JAN = Trim(txt桁数_JAN.Text)
            .Xml桁数_数量 = Trim(txt桁数_数量.Text)
            .Xml桁数_日付 = Trim(txt桁数_日付.Text)
            .Xml桁数_時刻 = Trim(txt桁数_時刻.Text)
            .Xml桁数_担当 = Trim(txt桁数_担当.Text)
            .Xml桁数_仕入先 = Trim(txt桁数_仕入先.Text)
            .Xml桁数_帳合先 = Trim(txt桁数_帳合先.Text)
            .Xml桁数_原価 = Trim(txt桁数_原価.Text)
            .Xml桁数_売価 = Trim(txt桁数_売価.Text)
            .Xml桁数_部門FLG = Trim(txt桁数_部門FLG.Text)
        End With

        Try
            ' CreateDirectory creates the INI folder when it is missing and does nothing when it
            ' already exists.
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(strFileName))
            ' False overwrites the file rather than appending to it.
            Using objSW As New System.IO.StreamWriter(strFileName, False, System.Text.Encoding.GetEncoding("Shift_JIS"))
                objXml.Serialize(objSW, mudtIni)
            End Using
        Catch ex As Exception
            ' On a write error the form stays open with the entered values so the user can retry.
            MessageBox.Show("設定ファイル Handy_B.xml に書込めません。" & vbCrLf & ex.Message, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        MessageBox.Show("登録しました。次回の起動時から有効になります。", "確認", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.Close()
    End Sub

End Class
