' 帳票: F5 エラーデータ表示 (送信のエラーファイル)、F9 受信データ表示 (H・U バックアップ、書込み後の伝票)、PDF 出力。
' メイン画面の F5/F9 の処理を動かし、選択画面・ビューア・保存ダイアログには利用者の代わりに答える
Imports System.IO
Imports H0601MH
Imports GrapeCity.ActiveReports.Document

Public Class ReportTests

    Private Const C_STAMP As String = "261216101500"
    Private ReadOnly mstrHandy As String = Path.Combine(Application.StartupPath, "Handy")

    ''' <summary>The main screen as it opens (database, masters, history from HtRecv.txt, record widths), with the given history lines.</summary>
    Private Function OpenMain(ParamArray strHistory() As String) As frmH0601MT
        StartProgram()
        Directory.CreateDirectory(Path.Combine(mstrHandy, "Data_Bak"))
        For Each f As String In Directory.GetFiles(Path.Combine(mstrHandy, "Data_Bak"), "*" & C_STAMP & "*")
            File.Delete(f)
        Next
        File.WriteAllLines(Path.Combine(mstrHandy, "HtRecv.txt"), strHistory, Text.Encoding.Default)
        ' the program's main screen is the default instance (the send cuts records by its widths)
        Dim frm As frmH0601MT = H0601MH.My.MyProject.Forms.frmH0601MT
        Using msg As New MessageCatcher
            CallPrivate(frm, "frmH0601MT_Shown", frm, EventArgs.Empty)
            Assert.Empty(msg.Texts)
        End Using
        Return frm
    End Function

    ''' <summary>Selects the history row and uses the screen's button (F5 btn05, F9 btn09); returns the messages shown.</summary>
    Private Function Press(ByVal frm As frmH0601MT, ByVal strButton As String, ByVal drv As ScreenDriver) As List(Of String)
        Using msg As New MessageCatcher, d As ScreenDriver = drv
            ' (the list keeps a selection once its window exists, as on the shown screen)
            If Not frm.lsv履歴.IsHandleCreated Then frm.lsv履歴.Handle.ToString()
            frm.lsv履歴.Items(0).Selected = True
            CallPrivate(frm, strButton & "_Click", frm, EventArgs.Empty)
            Return msg.Texts
        End Using
    End Function

    ''' <summary>The text lines of the report's pages below the column headings (blank items left out).</summary>
    Private Function Lines(ByVal doc As SectionDocument) As String()
        Return doc.Pages.SelectMany(Function(p) p.Items.GroupBy(Function(i) i.Top).Skip(3).Select(
            Function(g) String.Join(" ", g.OrderBy(Function(i) i.Left).Select(Function(i) i.Text.Trim).Where(Function(s) s <> "")))).ToArray
    End Function

    ''' <summary>One handheld row of the 99-column layout, handheld 012.</summary>
    Private Function Row(ByVal strKBN As String, ByVal strTenpo As String, ByVal strHanyo As String, ByVal strJan As String, ByVal strSiire As String) As String
        Return strKBN & strTenpo & "012" & strHanyo & strJan & "000003" & "261216" & "101500" & "00007" &
               strSiire & "000000" & "0000000000" & "0000000000" & Space(14)
    End Function

    ''' <summary>The send (F7) of one received file, as frmToDB runs it for each pending file.</summary>
    Private Sub Send(ParamArray strRows() As String)
        Dim strFile As String = Path.Combine(mstrHandy, C_STAMP & "Ht.dat")
        File.WriteAllText(strFile, String.Concat(strRows.Select(Function(s) "A" & s & vbCrLf)))
        Using frm As New frmToDB, msg As New MessageCatcher
            frm.NnsTxt処理日付.Text = "2026/12/16"
            Assert.Equal(0, CallPrivate(frm, "ExecuteToDB", strFile))
            Assert.Empty(msg.Texts)
        End Using
        File.Delete(strFile)
    End Sub

    <Fact>
    Public Sub F5_ShowsTheSendsErrorRowsByClassAndStore()
        Dim frm As frmH0601MT = OpenMain("0012,1,0,0,0,3,0,0,1,26/12/16 10:15:00,")
        Send(Row("77", "0001", "00000000", "4901234567894", "000000"),
             Row("40", "0012", "00120099", "4901234567894", "000000"),
             Row("40", "0001", "00010002", "4901234567894", "000000"),
             Row("40", "0001", "00010099", "4909876543212", "000000"),
             Row("10", "0001", "00000041", "4900000000000", "000000"))

        Dim drv As New ScreenDriver
        Assert.Empty(Press(frm, "btn05", drv))
        ' 区分, 店番 の順 (送信の順ではない)。汎用・数量・日付・仕入先・店舗名・エラー内容は送信の書いたまま
        Assert.Equal({"10 棚卸 0001 00000041 4900000000000 000003 261216 000000 本店 ／商品未登録",
                      "40 移動 出 0001 00010099 4909876543212 000003 261216 000000 ／入庫店舗 未登録 0099",
                      "40 移動 出 0012 00120099 4901234567894 000003 261216 000000 港店 ／商品未登録",
                      "77 その他 0001 00000000 4901234567894 000003 261216 000000 本店 ／不正区分 = 77"}, Lines(drv.Document))
    End Sub

    <Fact>
    Public Sub F9_ShowsTheHBackupRowsWithTheirNames()
        Dim frm As frmH0601MT = OpenMain("0001,1,1,0,1,0,0,0,0,26/12/16 10:15:00,")
        ' Data_Bak の H バックアップは受信した Ht.dat そのまま (行頭の A なし)
        File.WriteAllLines(Path.Combine(mstrHandy, "Data_Bak", "H" & C_STAMP & ".dat"),
                           {Row("22", "0012", "00000005", "4909876543212", "000200"),
                            Row("20", "0001", "00261220", "4901234567894", "000200"),
                            Row("22", "0012", "00000006", "4909876543212", "000200"),
                            Row("10", "0002", "00000041", "4900000000000", "000000")})

        Dim drv As New ScreenDriver("rdoFileData", "btn05")
        Assert.Empty(Press(frm, "btn09", drv))
        ' 区分順。発注の汎用は納品日 26/12/20 (帳合先の欄は空)、他は数値。店舗・商品・仕入先の名称 (同じ仕入先の 2 行目にも、間に発注行があっても)
        Assert.Equal({"10 0002 駅前店 012 41 4900000000000 商品 未登録 3 261216 101500 00007 000000 000000 0000000000 0000000000",
                      "20 0001 本店 012 26/12/20 4901234567894 チョコレート 3 261216 101500 00007 000200 0000000000 0000000000",
                      "22 0012 港店 012 5 4909876543212 商品 未登録 3 261216 101500 00007 000200 南北物流 000000 0000000000 0000000000",
                      "22 0012 港店 012 6 4909876543212 商品 未登録 3 261216 101500 00007 000200 南北物流 000000 0000000000 0000000000"},
                     Lines(drv.Document))
    End Sub

    <Fact>
    Public Sub F9_Pdf_WritesTheFileNamedInTheSaveDialogWithTheReportsPages()
        Dim frm As frmH0601MT = OpenMain("0001,0,0,0,0,0,0,41,0,26/12/16 10:15:00,")
        ' 売上 (列 7 に件数) は U バックアップを読む。60 明細 40 行と 61 合計 1 行で 2 ページ
        Dim lstUri As New List(Of String)
        For i As Integer = 1 To 40
            lstUri.Add("6000010010001" & i.ToString("0000") & "4901234567894" & Space(13) & "000" & "0010" & "00001" &
                       "000000150" & "08" & "261216" & "00007" & "0" & "000000000" & "101500" & "000" & Space(17))
        Next
        lstUri.Add("61000100100010041" & "000006000" & "0000000" & "000006000" & "000006000" & "000000000" & "261216" & "101500" &
                   "00007" & "0" & "000000000" & Space(13) & "000" & "1" & Space(9))
        File.WriteAllLines(Path.Combine(mstrHandy, "Data_Bak", "U" & C_STAMP & ".dat"), lstUri)
        Dim strDir As String = Path.Combine(Path.GetTempPath, "h0601mh_pdf")
        Directory.CreateDirectory(strDir)
        Dim strPdf As String = Path.Combine(strDir, C_STAMP & ".pdf")
        If File.Exists(strPdf) Then File.Delete(strPdf)
        gstrIniPDF_PATH = strDir

        ' 選択画面の ＰＤＦ ボタン (btn07) の処理。保存ダイアログは示された名前のまま保存する
        Assert.Empty(Press(frm, "btn09", New ScreenDriver("rdoFileData", "btn07")))
        Using pdf As PdfSharp.Pdf.PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(strPdf, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
            Assert.Equal(2, pdf.PageCount)
        End Using
    End Sub

    <Fact>
    Public Sub F9_ShowsTheMonitorOfTheSlipsTheSendWrote_OrSaysThereAreNone()
        Dim frm As frmH0601MT = OpenMain("0001,0,0,0,0,1,0,0,0,26/12/16 10:15:00,")
        Send(Row("40", "0001", "00010002", "4909876543212", "000000"))

        Dim drv As New ScreenDriver("rdoDataBaseData", "rdoIdo", "btn05")
        Assert.Empty(Press(frm, "btn09", drv))
        Assert.Contains("受信日時 2026/12/16 10:15:00", drv.Document.Pages(0).Items.Select(Function(i) i.Text))
        ' 書込んだ移動伝票の行 (店、相手店、部門、伝票日付、伝票、行、商品、数量、単価、金額、処理日)
        Assert.Equal({"1 2 20 20 20261216 0 1 4909876543212 ボールペン 3 120 200 360 600 20261216"}, Lines(drv.Document))

        ' 書込みの無い種別 (キーファイルなし)、エラーの無い送信の F5
        Assert.Equal({"該当の書込みデータは在りません。（書込み時のキーファイルが在りません）"},
                     Press(frm, "btn09", New ScreenDriver("rdoDataBaseData", "rdoTana", "btn05")))
        Assert.Equal({"該当行のエラーデータは在りません。"}, Press(frm, "btn05", New ScreenDriver))
    End Sub

    ''' <summary>
    ''' Answers the screens F5/F9 open, as a user would: on frmPrintSelect it checks the given
    ''' options and uses the given button; it keeps the viewer's document and closes the viewer
    ''' with F1; it saves the save dialog under the name it offers.
    ''' </summary>
    Friend Class ScreenDriver
        Implements IDisposable

        Public Document As SectionDocument
        Private ReadOnly mstrNames() As String
        Private WithEvents mtmr As New Timer With {.Interval = 50}

        Public Sub New(ParamArray strNames() As String)
            mstrNames = strNames
            mtmr.Start()
        End Sub

        Private Sub mtmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mtmr.Tick
            For Each frm As Form In Application.OpenForms.Cast(Of Form).ToArray
                If Not frm.Visible Then Continue For
                Select Case frm.GetType.Name
                    Case "frmPrintSelect"
                        For Each strName As String In mstrNames.Take(mstrNames.Length - 1)
                            DirectCast(frm.Controls.Find(strName, True)(0), RadioButton).Checked = True
                        Next
                        CallPrivate(frm, "btn5678_Click", frm.Controls.Find(mstrNames.Last, True)(0), EventArgs.Empty)
                    Case "frmViewH0601MT"
                        Document = DirectCast(frm, frmViewH0601MT).Viewer1.Document
                        CallPrivate(frm, "frmVieWH0601MT_KeyDown", frm, New KeyEventArgs(Keys.F1))
                    Case "DialogForm"
                        DirectCast(frm.AcceptButton, Button).PerformClick()
                End Select
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mtmr.Stop()
            mtmr.Dispose()
        End Sub
    End Class
End Class
