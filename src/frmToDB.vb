' Imports the handheld files (*Ht.dat) in the handy folder into the database, then processes the
' sales files (*Uri.dat), and finally shows the run totals. For each Ht file, ExecuteToDB first
' rewrites the file into the flagged line format. It can then sort and merge rows by slip key and
' fill supplier 0 on return rows. fncToDBfromHT then reads the file as fixed-length records,
' groups rows into slips through subCheckDbInsert and fncSet_WriteData, and rewrites each record's
' leading flag in place. Counters are reset per run by subInitBefore and per file by
' subInitBefore_2. gobjSYOHN, gobjBUMON and gobjHACY are shared scratch records filled before each
' detail call.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Text

Public Class frmToDB

#Region "メンバー変数"

    Private mint対象件数 As Integer = 0        '収集ファイル数
    Private mint正常件数 As Integer = 0        '読込が利取れ、行が新しいフォーマットに更新されたデータ数
    Private mint内容不正件数 As Integer = 0    'フォーマットが不正であるなどの理由によりデータベースへの書込ができないデータ数
    ''' <summary>
    ''' Detail rows buffered for the purchase slip being built; set back to 0 whenever that slip is
    ''' inserted.
    ''' </summary>
    Private mint仕入Count As Integer = 0
    ''' <summary>
    ''' Detail rows buffered for the return slip being built, reset the same way.
    ''' </summary>
    Private mint返品Count As Integer = 0
    ''' <summary>
    ''' Stocktake lines buffered so far; fncAdd棚卸明細 receives it before it is incremented, and the
    ''' slip is inserted once it reaches gintMax棚卸行番号.
    ''' </summary>
    Private mint棚卸行番号 As Integer = 0
    ''' <summary>
    ''' Movement lines; incremented before fncAdd移動明細 is called, so the first line of a slip is
    ''' passed as 1.
    ''' </summary>
    Private mint移動出行番号 As Integer = 0
    ''' <summary>
    ''' Disposal lines, counted like movement lines and checked against the same gintMax移動行番号 limit;
    ''' it returns to 0 only when its slip is inserted.
    ''' </summary>
    Private mint廃棄行番号 As Integer = 0

    ''' <summary>
    ''' Slip number (the 汎用 field) of the last purchase row; a different number on the next purchase
    ''' row closes the buffered slip.
    ''' </summary>
    Private mint前回仕入伝票 As Integer = 0
    ''' <summary>
    ''' Slip number of the last return row (kinds 50 and 53), used the same way.
    ''' </summary>
    Private mint前回返品伝票 As Integer = 0
    ''' <summary>
    ''' Supplier of the last return row; compared only when gintDataKeta is below 60.
    ''' </summary>
    Private mint前回返品先 As Integer = 0
    ''' <summary>
    ''' Supplier of the last purchase row; compared only when gintDataKeta is below 60.
    ''' </summary>
    Private mint前回仕入先 As Integer = 0

    Private mlngRecCount As Long = 0    'ﾌｧｲﾙの読込ﾚｺｰﾄﾞ数

    ''' <summary>
    ''' Slip number of the last 入荷/出荷 row (kinds 81 and 82).
    ''' </summary>
    Private mint前回入出荷伝票 As Integer = 0
    ''' <summary>
    ''' Rows buffered in the current 入荷/出荷 slip; the slip is inserted on a new slip number or at 100
    ''' rows.
    ''' </summary>
    Private mint入出荷Count As Integer = 0

#End Region

#Region "フォームイベント処理"

    '------------------------------------------------------------------------------*
    ' Procedure Name : frmToDB_Load
    ' Parameters     : なし
    ' Returns        : なし
    ' Summary        : ロード処理
    '------------------------------------------------------------------------------*
    Private Sub frmToDB_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The date box starts at today, so the IsDate check in btn実行_Click passes unless the user
        ' edits it.
        With Me
            .NnsTxt処理日付.Text = Format(Date.Today, "yyyy/MM/dd")
            .lbl対象件数.Text = ""
            .lbl正常件数.Text = ""
            .lbl内容不正件数.Text = ""
            .lbl書込失敗件数.Text = ""
            .lbl対象件数_売上.Text = ""
            .lbl内容不正件数_売上.Text = ""
            .lbl書込失敗件数_売上.Text = ""
            .lblResultMsg.Text = ""
            .btn実行.Visible = True

            ' When each row supplies its own date (fncSet_WriteData reads it from the row), the
            ' date box is hidden, but its text is still parsed when a run starts.
            If gblnUseHT処理日 Then
                .Label1.Text = "処理日付はハンディーのデータ作成日を使用"
                .NnsTxt処理日付.Visible = False
            End If

            ' A non-empty user directory only changes the title text.
            If gstrUserDir <> "" Then
                lblTitle.Text = "受信データを データベースへ書込みます"
            End If
        End With
    End Sub

    Private Sub frmToDB_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        NnsTxt処理日付.Focus()
    End Sub
    
    '------------------------------------------------------------------------------*
    ' Procedure Name : btnClose_Click
    ' Parameters     : なし
    ' Returns        : なし
    ' Summary        : 閉じるボタンの処理
    '------------------------------------------------------------------------------*
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    '------------------------------------------------------------------------------*
    ' Procedure Name : frmToDB_KeyDown
    ' Parameters     : なし
    ' Returns        : なし
    ' Summary        : F3.閉じる・F5.実行ボタン
    '------------------------------------------------------------------------------*
    Private Sub frmToDB_KeyDown(ByVal sender As System.Object, _
                ByVal e As System.Windows.Forms.KeyEventArgs) _
                Handles MyBase.KeyDown
        ' F3 does nothing while btnClose is disabled, which is the case for the whole run. F5
        ' calls the click handler directly behind the same enabled-and-visible gate as the button.
        Select Case e.KeyCode
            Case Keys.F3
                If btnClose.Enabled = True Then
                    Me.Close()
                End If
            Case Keys.F5
                ' btn実行 is hidden when a run starts, and in this form only Load makes it visible
                ' again, so F5 starts one run per opening of the form.
                If btn実行.Enabled = True And btn実行.Visible = True Then
                    btn実行_Click(sender, e)
                End If
        End Select
    End Sub

    '------------------------------------------------------------------------------*
    ' Procedure Name : btn実行_Click
    ' Parameters     : なし
    ' Returns        : なし
    ' Summary        : F5.実行ボタンの処理
    '------------------------------------------------------------------------------*
    Private Sub btn実行_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn実行.Click

        Dim strErrMsg As String = ""
        Dim strExeCommand As String = ""

        'フォーカスセット
        btn実行.Focus()

        '入力された日付のチェック

        If Not IsDate(NnsTxt処理日付.Text) Then
            strErrMsg = "処理日付の値が不正です。 処理を中止します。"
            MessageBox.Show(strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' The slashes are stripped and the remaining digits parsed, so a yyyy/MM/dd entry becomes
        ' the eight-digit integer yyyyMMdd.
        gintPC処理日 = CInt(Replace(NnsTxt処理日付.Text, "/", ""))

        ' Resets the run totals, takes the 売変 and 在庫振替 sequences and deletes the previous run's
        ' error and 売変 files before any file is read.
        Call subInitBefore()

        ' Stops before touching any file when the store master table is empty, because every row
        ' is checked against it in fncSet_WriteData.
        If gdtbTENPO.Rows.Count = 0 Then
            strErrMsg = "店舗マスターの取得に失敗しました。 処理を中止します。"
            MessageBox.Show(strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' DoEvents calls during processing let UI events through, so the run button is hidden and
        ' closing is disabled until the results are shown.
        btn実行.Visible = False
        btnClose.Enabled = False        '閉じるボタン使用不可

        Dim strWrkPath As String = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY
        Dim strHtFileName As String
        Dim strUriFileName As String
        ' Each *Ht.dat file in the top level of the folder is processed in turn. ExecuteToDB
        ' resets the per-file error counts, so they are added to the run sums right after each
        ' call. Its return value is not checked, so a file that stopped early still adds its
        ' counts.
        For Each strHtFileName In _
                My.Computer.FileSystem.GetFiles(strWrkPath, FileIO.SearchOption.SearchTopLevelOnly, "*Ht.dat")
            Call ExecuteToDB(strHtFileName)
            gintSum内容不正件数 += mint内容不正件数
            gintSum書込失敗件数 += gint書込失敗件数
        Next

        ' ﾊﾝﾃﾞｨｰの売上処理
        For Each strUriFileName In _
                My.Computer.FileSystem.GetFiles(strWrkPath, FileIO.SearchOption.SearchTopLevelOnly, "*Uri.dat")
            Call Syori_UriageHT(strUriFileName)
            gintSum内容不正件数_売上 += gint内容不正件数_売上
            gintSum書込失敗件数_売上 += gint書込失敗件数_売上
            frmH0601MT.ProgressBar1.Value = 0
        Next


        Call subDispResult()
        btnClose.Enabled = True     '閉じるボタン使用可
        Me.Cursor = Cursors.Default
        Me.Refresh()

    End Sub

#End Region

#Region "共通関数"

    ''' <summary>
    ''' Processes one received file end to end and returns 0, -1 for an unrecognised line length, or
    ''' -2 when sorting fails. The order matters because each step rewrites the file. Format
    ''' conversion gives every line the leading flag that the sort and DB steps read. Sorting merges
    ''' rows before return suppliers are filled. Processed lines are dropped only after a DB pass
    ''' that returned no message.
    ''' </summary>
    Private Function ExecuteToDB(ByVal strFileName As String) As Integer

        Dim strErrMsg As String = ""
        Dim strWrkFileName As String = ""
        Dim intRet As Integer
        Dim blnSortExe As Boolean

        ' Clears per-file counters, slip buffers and key lists so nothing from the previous file
        ' is inserted with this one.
        Call subInitBefore_2()

        intRet = fncCheckFileFormat(strFileName)   'HT送信ﾌｧｲﾙのフォーマット　0:新フォーマット 1:従来のフォーマット -1:ｴﾗｰ

        ' Old-format lines are one character shorter and lack the flag; mode True prefixes A to
        ' them.
        If intRet = 1 Then      '従来のフォーマットは変換をかける
            Call subReMakeToNewFormat(True, strFileName)

        ElseIf intRet = -1 Then     'データの行長がどれとも異なる場合はフォーマットエラーとして扱う
            strErrMsg = "受信データのフォーマットが不正です。処理を中止します。" & vbCrLf & _
                        "        サポートセンターへご連絡下さい"
            MessageBox.Show(strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -1
        End If

        blnSortExe = False
        '  true でソートを実行する
        blnSortExe = gblnPack発注 Or gblnPack仕入 Or gblnPack棚卸 Or gblnPack売変 _
                        Or gblnPack返品 Or gblnPack移動 Or gblnPack廃棄 Or gbln入出荷
        If blnSortExe Then
            ' A sort failure skips the DB pass for this file; ReMakeSortedHtALL has already shown
            ' and logged its message.
            If Not ReMakeSortedHtALL(strFileName) Then
                btnClose.Enabled = True     '閉じるボタン使用可
                Return -2
            End If
        End If

        ' Runs on the sorted file, so return rows with supplier 0 get the product master's
        ' supplier before any row reaches the DB.
        Call SetSiire_In返品(strFileName)

        Call subPutLog("送信処理 開始　処理日=" & NnsTxt処理日付.Text)
        ' Reset for each file because fncSet_WriteData overwrites gintPC処理日 with the row date when
        ' gblnUseHT処理日 is set.
        gintPC処理日 = CInt(Replace(NnsTxt処理日付.Text, "/", ""))

        ' Returns "" after a full pass, or a message when a flag rewrite failed or a line had an
        ' unexpected flag.
        strErrMsg = fncToDBfromHT(strFileName)
        If strErrMsg <> "" Then
            MessageBox.Show(strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' Only after a full pass is the file rewritten keeping just A and B lines, which
            ' removes the lines flagged C or E during the pass. When a message is returned, the
            ' file keeps whatever flags were written before the stop.
            Call subReMakeToNewFormat(False, strFileName)
        End If

        Dim strWk_Kekka As String   '処理日時
        Dim strWkName As String

        Dim strKan As String = "正常"
        ' Mod 10000 keeps the last four digits of yyyyMMdd (month and day), and the 00/00 pattern
        ' puts a slash between the two pairs; the current time follows as HH:mm.
        strWk_Kekka = Format(gintPC処理日 Mod 10000, "00/00") & " " & Format(Now, "HH:mm")
        ' The history entry is marked △ when this file had any content error or write failure, and
        ' 正常 otherwise.
        If (0 < mint内容不正件数) Or (0 < gint書込失敗件数) Then
            strKan = "△"
        End If

        ' The received file's name is reused for the history entry and for the E and B backup
        ' names.
        strWkName = My.Computer.FileSystem.GetFileInfo(strFileName).Name
        Call subReMake履歴(strWk_Kekka, strKan, strWkName)

        'エラーデータファイルのバックアップ
        strFileName = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY & "\HtErr.dat"
        ' The backup goes to Data_Bak under gstrAPL_PATH, named E plus the received file name, so
        ' each received file keeps its own copy.
        If My.Computer.FileSystem.FileExists(strFileName) = True Then
            ' A backup with the same name already in Data_Bak is overwritten. HtErr.dat is cleared
            ' for every file but HtBaihen.dat only once per run, so each B copy also holds 売変 rows
            ' from earlier files of the run.
            strWrkFileName = gstrAPL_PATH & C_DIR_HANDY & "\Data_Bak\E" & strWkName
            My.Computer.FileSystem.CopyFile(strFileName, strWrkFileName, True)
        End If

        '売価変更ファイルのバックアップ
        strFileName = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY & "\HtBaihen.dat"
        If My.Computer.FileSystem.FileExists(strFileName) = True Then
            strWrkFileName = gstrAPL_PATH & C_DIR_HANDY & "\Data_Bak\B" & strWkName
            My.Computer.FileSystem.CopyFile(strFileName, strWrkFileName, True)
        End If

        '受信ログ作成
        Write_DbXml(strWkName)

        Return 0

    End Function

#End Region

#Region "サブルーチン"

    '------------------------------------------------------------------------------*
    ' Procedure Name : subInitBefore
    ' Parameters     : なし
    ' Returns        : なし
    ' Summary        : 初期化処理
    '------------------------------------------------------------------------------*
    Private Sub subInitBefore()
        ' Run-level initialisation, called once per click before any file is opened.
        Dim strFileName As String

        ' The Refresh calls make the sending message and wait cursor appear at once, because the
        ' following work runs on the UI thread.
        With Me
            .lbl対象件数.Text = ""
            .lbl正常件数.Text = ""
            .lbl内容不正件数.Text = ""
            .lbl書込失敗件数.Text = ""
            .lbl対象件数_売上.Text = ""
            .lbl内容不正件数_売上.Text = ""
            .lbl書込失敗件数_売上.Text = ""
            .lblResultMsg.Text = "データを本部データベースへ送信中 ・・・"
            .lblResultMsg.ForeColor = Color.Blue
            .lblResultMsg.Refresh()
            .Cursor = Cursors.WaitCursor
            .Refresh()
        End With

        gint売変TagGyo = 0   '売変が全行廃棄に付加情報を設定するための売変内部行番号
        gint売変IdoGyo = 0   '売変付加情報行に設定する内部行番号
        ' Both sequences are taken once here, not per file, so their numbering covers every file
        ' of the run.
        gobjCommDB.pfcGetIdotzSEQ_999()  '売変付加情報のシーケンスを取得
        gint売変Seq = gobjCommDB.mintIdotzSEQ_999

        gint在庫振替IdoGyo = 0   '在庫振替行に設定する内部行番号
        gobjCommDB.pfcGetJYTUSEQ_999() '在庫振替のシーケンスを取得
        gint在庫振替Seq = gobjCommDB.mintJYTUSEQ_999

        gintSum内容不正件数 = 0             'フォームを閉じるまで加算
        gintSum書込失敗件数 = 0             'フォームを閉じるまで加算
        gintSum内容不正件数_売上 = 0        'フォームを閉じるまで加算
        gintSum書込失敗件数_売上 = 0        'フォームを閉じるまで加算

        ' mint対象件数 is reset only here, not in subInitBefore_2, so the 対象件数 label totals every file
        ' of the run; mlngRecCount is overwritten per file by fncToDBfromHT.
        mlngRecCount = 0
        mint対象件数 = 0
        mint正常件数 = 0
        mint内容不正件数 = 0
        gint書込失敗件数 = 0
        gint書込失敗件数_売上 = 0
        gint対象件数_売上 = 0
        gint正常件数_売上 = 0
        gint内容不正件数_売上 = 0
        frmH0601MT.ProgressBar1.Value = 0

        'エラーデータファイルの初期化
        strFileName = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY & "\HtErr.dat"
        ' Deleted so the error rows of this run start from an empty file.
        If My.Computer.FileSystem.FileExists(strFileName) = True Then
            My.Computer.FileSystem.DeleteFile(strFileName)
        End If

        '売価変更ファイルの初期化
        strFileName = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY & "\HtBaihen.dat"
        If My.Computer.FileSystem.FileExists(strFileName) = True Then
            My.Computer.FileSystem.DeleteFile(strFileName)
        End If

    End Sub

    ''' <summary>
    ''' Per-file reset, called at the start of ExecuteToDB before the file's format is checked.
    ''' </summary>
    Private Sub subInitBefore_2()

        'ファイル単位初期化
        mint内容不正件数 = 0
        gint書込失敗件数 = 0
        mint仕入Count = 0
        mint返品Count = 0
        mint棚卸行番号 = 0
        mint移動出行番号 = 0
        mint入出荷Count = 0
        frmH0601MT.ProgressBar1.Value = 0

        ' The subClear calls empty the detail buffers that the matching _1伝票_Insert routines read.
        subClearT()
        subClear仕入()
        subClear仕入Mate2()
        subClear返品()
        subClear棚卸()
        subClear移動()
        subClear廃棄()
        subClear入出荷()

        Dim strFileName As String = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY & "\HtErr.dat"
        If My.Computer.FileSystem.FileExists(strFileName) = True Then
            My.Computer.FileSystem.DeleteFile(strFileName)
        End If

        glstKey_SITZ.Clear()
        glstKey_IDOT.Clear()
        glstKey_FURI.Clear()
        glstKey_TANA.Clear()
    End Sub

    '------------------------------------------------------------------------------*
    ' Procedure Name : subDispResult
    ' Parameters     : なし
    ' Returns        : なし
    ' Summary        : 処理結果を表示する
    '------------------------------------------------------------------------------*
    Private Sub subDispResult()
        ' Builds the result text from the run sums after all Ht and sales files have been
        ' processed.
        Dim strMsg1 As String = ""

        'ﾊﾝﾃﾞｨｰからの更新件数
        frmH0601MT.subLoad受信履歴()
        ' Reloads the main form's history list, which now includes the entries added by
        ' subReMake履歴, and sorts it descending on column 9.
        frmH0601MT.lsv履歴.ListViewItemSorter = New ListViewItemComparer.Descending(9)     '処理時間で降順
        frmH0601MT.lblStatus.Text = "データの本部への送信処理 終了"
        frmH0601MT.lblStatus.Refresh()

        With Me
            .lbl対象件数_売上.Text = gint対象件数_売上.ToString
            .lbl内容不正件数_売上.Text = gintSum内容不正件数_売上.ToString
            .lbl書込失敗件数_売上.Text = gintSum書込失敗件数_売上.ToString
        End With

        With Me
            ' 対象件数 shows mint対象件数, which counts A/B rows and rejected lines over every file of the
            ' run; the error labels show the run sums.
            .lbl対象件数.Text = mint対象件数.ToString
            .lbl内容不正件数.Text = gintSum内容不正件数.ToString
            .lbl書込失敗件数.Text = gintSum書込失敗件数.ToString
            .btnClose.Enabled = True     '閉じるボタン使用可
            .Cursor = Cursors.Default
        End With

        ' The message builds up: the content-error text first, then the write-failure text
        ' appended. When every count is zero, the success text replaces both and the colour turns
        ' green.
        If 0 < gintSum内容不正件数 Or 0 < gintSum内容不正件数_売上 Then
            strMsg1 = "不正なデータがありました。「F3.閉じる」でこの画面を閉じてから" & vbCrLf & _
                      "「F5.エラーデータ表示」で内容を確認して下さい。" & vbCrLf
            lblResultMsg.ForeColor = Color.Red
        End If

        If 0 < gintSum書込失敗件数 Or 0 < gintSum書込失敗件数_売上 Then
            strMsg1 &= vbCrLf & "データの送信に失敗したものがあります。 通信状態を確認して" & vbCrLf
            strMsg1 &= "再度 「F7.受信済データの本部送信」を行って下さい。"
            lblResultMsg.ForeColor = Color.Red
        End If

        If 0 = gintSum内容不正件数 And 0 = gintSum書込失敗件数 And 0 = gintSum内容不正件数_売上 And 0 = gintSum書込失敗件数_売上 Then
            strMsg1 = "本部データベースへの送信を正常に終了しました。"
            lblResultMsg.ForeColor = Color.Green
        End If

        ' The log line is written only when at least one non-sales row was counted in this run.
        If 0 < mint対象件数 Then    ' 売上以外送信時
            Call subPutLog("売上以外送信処理 終了    対象件数=" & _
                           mint対象件数.ToString & _
                           "    不正件数=" & _
                           gintSum内容不正件数.ToString & _
                           "    書込失敗件数=" & _
                           gintSum書込失敗件数.ToString)
        End If

        ' 売上取込時
        If 0 < gint対象件数_売上 Then
            Call subPutLog("売上送信処理 終了    対象件数=" & _
                           gint対象件数_売上.ToString & _
                           "    不正件数=" & _
                           gintSum内容不正件数_売上.ToString & _
                           "    書込失敗件数=" & _
                           gintSum書込失敗件数_売上.ToString)
        End If

        lblResultMsg.Text = strMsg1
        lblResultMsg.Refresh()
    End Sub

    'データ部取得
    'DBに書込み
    '書込み後は行の先頭フラグをB・CまたはEに書換える
    Private Function fncToDBfromHT(ByVal strFileName As String) As String
        ' Reads the file in place as fixed-length records so that each record's flag can be
        ' rewritten right after its row is handled.
        Dim intRecSize As Integer
        Dim intRet As Integer
        Dim lngRecNum As Long
        Dim str1Line As String
        Dim strRowData(13) As String
        Dim strRtn As String

        '新フォーマットレコード長
        intRecSize = gintDataKeta + 3
        strRtn = ""

        ' Kept in a shared field because fncReWriteFlg_B_E writes through this same handle while
        ' the file is open.
        gintFileNum = FreeFile()
        FileOpen(gintFileNum, strFileName, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.Default, intRecSize)

        Try
        ' Integer division drops a trailing partial record.
        mlngRecCount = LOF(gintFileNum) \ intRecSize

        ' Maximum is one above the record count, so the values set at every tenth record stay
        ' within range.
        frmH0601MT.ProgressBar1.Maximum = CInt(mlngRecCount + 1)
        frmH0601MT.ProgressBar1.Visible = True

        For lngRecNum = 1 To mlngRecCount
            str1Line = Space(intRecSize)
            FileGet(gintFileNum, str1Line, lngRecNum, True)
            glngNowRecNum = lngRecNum
            ' Dispatches on the flag. A and B rows are processed, C and E rows are skipped, and
            ' any other first character stops the whole file.
            Select Case str1Line.Substring(0, 1)
                Case "A", "B"
                    mint対象件数 += 1

                    ' subCheckDbInsert runs before fncSet_WriteData, so a completed slip is
                    ' inserted before the current row is added to the next one.
                    Call subToArrayHtFormat(str1Line, strRowData)

                    Call subCheckDbInsert(strRowData)

                    intRet = fncSet_WriteData(strRowData)   '書込み
                    ' The flag is rewritten whether or not the write succeeded. A rewrite failure
                    ' stops the loop and returns a message, so ExecuteToDB skips the final
                    ' clean-up of the file.
                    Select Case fncReWriteFlg_B_E(lngRecNum, fncMake1Line(strRowData), intRet)
                        Case 0

                        Case Else
                            strRtn = "ﾌﾗｸﾞ桁の更新失敗、処理を中止します。"
                            Call subPutLog(strRtn & " Ret=" & intRet.ToString)
                            Exit For
                    End Select

                Case "C"

                Case "E"    'ｴﾗｰﾃﾞｰﾀ再度送信分に本部でｴﾗｰが発生し、再度ｴﾗｰになったﾃﾞｰﾀ

                ' The bad line is counted in 対象件数 before the stop, so the displayed count includes
                ' it.
                Case Else
                    mint対象件数 += 1
                    'フォーマットエラー戻し
                    strRtn = "不正な受信データです、処理を中止します。"
                    Call subPutLog(strRtn & " Line=" & str1Line)
                    Exit For
            End Select
            ' Every tenth record updates the progress bar and lets the UI repaint.
            If lngRecNum Mod 10 = 0 Then
                frmH0601MT.ProgressBar1.Value = CInt(lngRecNum)
                frmH0601MT.ProgressBar1.Refresh()      '高速で更新されグレーになる場合あり（再描画）
                System.Windows.Forms.Application.DoEvents()
            End If
        Next

        ' Runs after the loop ends, whether normally or by Exit For, so any slip still buffered is
        ' inserted; Finally closes the file even if an insert throws.
        Call subCheckInsert()
        Finally
        FileClose(gintFileNum)
        End Try
        Return strRtn

    End Function

    ''' <summary>
    ''' Returns True when a row's header differs from the previous row's, which tells
    ''' subCheckDbInsert to insert every buffered slip first. Static locals keep the previous values
    ''' for the life of this form, so the first row of a file is compared with the last row of the
    ''' previous file. On the first call they are Nothing, so any non-empty field counts as a
    ''' change. Kinds 10 and 11 count as the same kind.
    ''' </summary>
    Private Function fncCheckChange(ByVal strRowData() As String) As Boolean
        Static gstrSyoriKBN As String
        Static gstrTenNO As String
        Static gstrHTNum As String
        Static gstrHanyou As String
        Static gstrNOW_Date As String
        Static gstrTantou As String
        Static gstrCyouai As String
        Static gstrSiire As String
        Dim ret As Boolean = False

        If strRowData(HtFldNum.区分) <> gstrSyoriKBN Then
            '棚卸の10と11の切替は同一として扱う
            If strRowData(HtFldNum.区分) = "10" AndAlso gstrSyoriKBN = "11" Then

            ElseIf strRowData(HtFldNum.区分) = "11" AndAlso gstrSyoriKBN = "10" Then

            Else
                ret = True
            End If
        End If

        If strRowData(HtFldNum.店番) <> gstrTenNO Then
            ret = True
        End If

        If strRowData(HtFldNum.号機) <> gstrHTNum Then
            ret = True
        End If

        If strRowData(HtFldNum.汎用) <> gstrHanyou Then
            ret = True
        End If

        If strRowData(HtFldNum.日付) <> gstrNOW_Date Then
            ret = True
        End If

        If strRowData(HtFldNum.担当) <> gstrTantou Then
            ret = True
        End If

        ' Supplier and 帳合 only split slips for kinds 20-23 and 50-53. A kind that is not numeric
        ' counts as 0 here and is rejected later by fncCheckNumeric.
        Select Case If(IsNumeric(strRowData(HtFldNum.区分)), CInt(strRowData(HtFldNum.区分)), 0)
            ' Example: two kind-21 rows with the same header but suppliers 0012 and 0034 return
            ' True on the second row, so the first slip is inserted before the second row is
            ' added.
            Case 20 To 23, 50 To 53     '仕入返品の伝票内で親小が異なったら
                If strRowData(HtFldNum.帳合) <> gstrCyouai Then
                    ret = True
                End If
                If strRowData(HtFldNum.仕入) <> gstrSiire Then
                    ret = True
                End If

        End Select

        ' The current values are stored whether or not a change was found, so the next call always
        ' compares against the row just checked.
        gstrSyoriKBN = strRowData(HtFldNum.区分)

        gstrTenNO = strRowData(HtFldNum.店番)

        gstrHTNum = strRowData(HtFldNum.号機)

        gstrHanyou = strRowData(HtFldNum.汎用)

        gstrNOW_Date = strRowData(HtFldNum.日付)

        gstrTantou = strRowData(HtFldNum.担当)

        gstrCyouai = strRowData(HtFldNum.帳合)
        gstrSiire = strRowData(HtFldNum.仕入)

        Return ret
    End Function

    ''' <summary>
    ''' Inserts every slip that still has buffered lines, choosing the variant by gintIniMATE (1 or
    ''' any other value), and resets each counter it uses.
    ''' </summary>
    Private Sub subCheckInsert()
        Dim blnRet As Boolean
        Dim strWkFlg As String = ""
        If 0 < mint仕入Count Then
            If gintIniMATE = 1 Then
                blnRet = fnc仕入_1伝票_Insert()
            Else
                blnRet = fnc仕入Mate2_1伝票_Insert()
            End If
            mint仕入Count = 0
        End If
        If 0 < mint返品Count Then
            If gintIniMATE = 1 Then
                blnRet = fnc返品_1伝票_Insert()
            Else
                blnRet = fnc返品Mate2_1伝票_Insert()
            End If
            mint返品Count = 0
        End If
        ' For stocktake, movement and disposal the test is the line counter, so a slip is inserted
        ' only when at least one line was counted.
        If 0 < mint棚卸行番号 Then
            blnRet = fnc棚卸_1伝票_Insert()
            mint棚卸行番号 = 0
        End If
        If 0 < mint移動出行番号 Then
            blnRet = fnc移動_1伝票_Insert()
            mint移動出行番号 = 0
        End If
        If 0 < mint廃棄行番号 Then
            blnRet = fnc廃棄_1伝票_Insert()
            mint廃棄行番号 = 0
        End If
        If 0 < mint入出荷Count Then
            blnRet = fnc入出荷_1伝票_Insert()
            mint入出荷Count = 0
        End If

    End Sub

    Private Sub subCheckDbInsert(ByVal strRowData() As String)
        Dim blnRet As Boolean
        Dim strKBN As String = strRowData(HtFldNum.区分)

        '直前に完了した伝票のインサートを行う
        If fncCheckChange(strRowData) = True Then
            Call subCheckInsert()
        End If

        '仕入伝票が替わったか、行数が上限に達した場合
        If 0 < mint仕入Count AndAlso (strKBN = "21" Or strKBN = "22" Or strKBN = "23") _
                AndAlso (Not (CInt(strRowData(HtFldNum.汎用)) = mint前回仕入伝票) Or gintMax仕入行番号 <= mint仕入Count) Then
            If gintIniMATE = 1 Then
                blnRet = fnc仕入_1伝票_Insert()
            Else
                blnRet = fnc仕入Mate2_1伝票_Insert()
            End If
            mint仕入Count = 0
        End If

        '返品伝票が替わったか、行数が上限に達した場合
        If 0 < mint返品Count AndAlso (strKBN = "50" Or strKBN = "53") _
                AndAlso (Not (CInt(strRowData(HtFldNum.汎用)) = mint前回返品伝票) Or gintMax仕入行番号 <= mint返品Count) Then
            If gintIniMATE = 1 Then
                blnRet = fnc返品_1伝票_Insert()
            Else
                blnRet = fnc返品Mate2_1伝票_Insert()
            End If
            mint返品Count = 0
        End If

        ' Stocktake and movement check only the limit, because a change of kind was already
        ' handled by fncCheckChange above.
        If gintMax棚卸行番号 <= mint棚卸行番号 Then
            blnRet = fnc棚卸_1伝票_Insert()
            mint棚卸行番号 = 0
        End If


        If gintMax移動行番号 <= mint移動出行番号 Then
            blnRet = fnc移動_1伝票_Insert()
            mint移動出行番号 = 0
        End If

        '廃棄処理は移動と 伝票、行数共通のため
        If gintMax移動行番号 <= mint廃棄行番号 Then
            blnRet = fnc廃棄_1伝票_Insert()
            mint廃棄行番号 = 0
        End If

        '入出荷伝票が替わったか、行数が100に達した場合
        If 0 < mint入出荷Count AndAlso (strKBN = "81" Or strKBN = "82") _
                AndAlso (Not (CInt(strRowData(HtFldNum.汎用)) = mint前回入出荷伝票) Or 100 <= mint入出荷Count) Then
            blnRet = fnc入出荷_1伝票_Insert()
            mint入出荷Count = 0
        End If

    End Sub

    ''' <summary>
    ''' Validates one row, loads its product or department record into gobjSYOHN.mudtSYOHN(0) (or
    ''' order data into gobjHACY), then passes the row to the routine for its kind. Returns -2 for a
    ''' rejected row, otherwise that routine's code; the caller flags the line E when the result is
    ''' negative. A non-zero intHaveFlg means an error line was already written, so later checks
    ''' carry on without writing another.
    ''' </summary>
    Private Function fncSet_WriteData(ByVal strRowData() As String) As Integer
        Dim dec仕入高 As Decimal
        Dim blnRet As Boolean
        Dim blnUriageDataKOtaba As Boolean  'HT単品（売上データの商品付加情報あり）
        Dim intWk部門 As Integer      'HT単品用に変換した部門 -1:変換なし
        Dim intHaveFlg As Integer     'エラー記録済み等の制御用 0:エラーなし
        Dim intSyohnFlg As Integer    '2:本部(定番店0)にはあるが店にはない商品
        Dim intReturn As Integer = 0  'この関数の戻り値
        Dim intWk出庫店番 As Integer
        Dim intWk仕入先 As Integer
        Dim lngBaraCD As Long
        Dim strMsg As String = ""
        Dim strMsg2 As String = ""
        Dim strKBN As String = ""

        intSyohnFlg = 0
        intHaveFlg = 0
        intWk仕入先 = 0
        strMsg = ""

        ' The numeric check runs first; a failing row counts once as a content error and is never
        ' looked up.
        strMsg = fncCheckNumeric(strRowData)
        If strMsg <> "" Then
            Call subAppendErrFile(strRowData, strMsg, " ", " ")
            mint内容不正件数 += 1
            Return -2
        End If

        If gblnUseHT処理日 Then
            ' Prefixing "20" turns the row's two-digit-year date into the same eight-digit form as
            ' the entered date.
            gintPC処理日 = CInt("20" & strRowData(HtFldNum.日付))   '処理日をデータから入手
        End If

        strKBN = strRowData(HtFldNum.区分)
        intSyohnFlg = 0
        intHaveFlg = 0

        ' For movement kinds 40 and 41 the source store is the first four digits of 汎用. Example:
        ' 汎用 00120034 gives source 0012, and the destination 0034 is checked later.
        If strKBN = "40" Or strKBN = "41" Then
            intWk出庫店番 = CInt(strRowData(HtFldNum.汎用).Substring(0, 4))
        Else
            intWk出庫店番 = CInt(strRowData(HtFldNum.店番))
        End If

        Dim strWk店舗名称 As String = fncGetNM_MyTable(gdtbTENPO, intWk出庫店番)

        If strWk店舗名称 = "未登録" Then       '店マスター未登録エラーはその後の処理を中止しない
            If strKBN = "40" Or strKBN = "41" Then
                strMsg = strMsg & "　／出庫店舗 未登録 " & strRowData(HtFldNum.汎用).Substring(0, 4)
            Else
                strMsg = strMsg & "　／店舗未登録" & strRowData(HtFldNum.店番)
            End If

            Call subAppendErrFile(strRowData, strMsg, " ", " ")
            mint内容不正件数 += 1       '何の処理区分でも先頭にエラーファイルへ記録
            '「20：発注」「10：部門内棚卸」「11：部門間棚卸」「エラーOK」以外は処理をしない
            If strKBN = "20" Or strKBN = "10" Or strKBN = "11" Or gblnErrOK = True Then
                ' 2 lets processing continue while keeping later steps from writing a second error
                ' line for this row.
                intHaveFlg = 2
            Else
                Return -2
            End If
        End If

        ' 入荷/出荷 rows skip every product lookup. They always return 0, so the line is flagged as
        ' processed, and their slip number is stored for the next row's check in subCheckDbInsert.
        If strKBN = "81" Or strKBN = "82" Then  '入荷･出荷
            mint前回入出荷伝票 = CInt(strRowData(HtFldNum.汎用))
            intReturn = fncAdd入出荷(strRowData)
            mint入出荷Count += 1
            Return 0
        End If

        If strKBN = "92" Then
            ' 1 means updated, 0 no product and anything else failure; both failures count as
            ' write failures, not content errors. The code is returned as is, so only a negative
            ' one flags the line E, and a 0 leaves it flagged C.
            intReturn = fnc棚番号更新(strRowData)
            If intReturn = 1 Then
            ElseIf intReturn = 0 Then
                strMsg &= "　／商品登録なし"
                Call subAppendErrFile(strRowData, strMsg, strWk店舗名称, " ")
                gint書込失敗件数 += 1
            Else
                strMsg &= "　／棚番号の更新失敗"
                Call subAppendErrFile(strRowData, strMsg, strWk店舗名称, " ")
                gint書込失敗件数 += 1
            End If

            Return intReturn
        End If

        'HT単品は常に提供された商品付加情報を使用
        'strRowData(13)は売上データの商品付加情報
        blnUriageDataKOtaba = gintDataKeta >= 99 AndAlso strRowData(HtFldNum.部門FLG).Substring(1, 13) <> Space(13)

        lngBaraCD = 0
        intWk部門 = -1
        ' Only when the product code starts with the digits of gint部門変換V1 is the code converted by
        ' ConvertJan and the department taken from 部門FLG positions 3 to 6. intWk部門 -1 and
        ' lngBaraCD 0 mean no conversion.
        If blnUriageDataKOtaba AndAlso strRowData(HtFldNum.商品).Substring(0, 2) = gint部門変換V1.ToString() Then
            lngBaraCD = ConvertJan(strRowData(HtFldNum.商品))
            intWk部門 = ConvertBumon(strRowData(HtFldNum.部門FLG).Substring(3, 4))
        End If

        Dim lngJanCD As Long

        'Mate2で仕入データ、かつ商品マスター未使用の場合は、本部の発注データから帳合仕入を取得する
        If (gintIniMATE = 2 AndAlso (strKBN = "21" Or strKBN = "22" Or strKBN = "23")) And Not gblnMate2UseSyohn Then
            'Key項目設定
            gobjHACY.mintKaisya = gintIni会社
            With gobjHACY
                .mudtKey.intTENPO = intWk出庫店番
                .mudtKey.intKUBN = 1
                .mudtKey.intSIIRE = CInt(strRowData(HtFldNum.仕入))
            End With
            lngJanCD = CLng(strRowData(HtFldNum.商品))
            If lngBaraCD > 0 Then
                lngJanCD = lngBaraCD
            End If
            blnRet = gobjHACY.FncFindJAN(lngJanCD)
            ' mudtM is replaced by a new two-element array before the error is written; the row
            ' continues with intHaveFlg 1 only when gblnErrOK is set.
            If blnRet = False Or gobjHACY.mintM_Raed_Max = 0 Then
                gobjHACY.mudtM = New clsHACY.ClsHACY.Data_M(1) {}

                strMsg &= "　／発注未登録 又は 仕入完了"
                Call subAppendErrFile(strRowData, strMsg, strWk店舗名称, " ")
                mint内容不正件数 += 1
                If gblnErrOK Then
                    intHaveFlg = 1
                Else
                    Return -2
                End If
            End If
        Else
            '商品マスターデータセット
            ReDim gobjSYOHN.mudtSYOHN(0)

            ' The department path is taken when 部門FLG starts with 1, or when extra information is
            ' present and 2段Type is 1 or 2. The Or does not short-circuit, but the first operand
            ' guards its own Substring with AndAlso.
            If (String.IsNullOrEmpty(strRowData(HtFldNum.部門FLG)) = False AndAlso strRowData(HtFldNum.部門FLG).Substring(0, 1) = "1") Or _
               (blnUriageDataKOtaba And gint2段Type > 0 And gint2段Type < 3) Then
                '　発注が1段式、返品、仕入（1段式で発注した物）
                ReDim gobjBUMON.mudtBUMON(0)
                gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
                If blnUriageDataKOtaba Then
                    ' With extra information the department comes from 部門FLG positions 3 to 6;
                    ' otherwise the product field itself holds the department code.
                    gobjBUMON.mudtBUMON(0).mintCD = CInt(strRowData(HtFldNum.部門FLG).Substring(3, 4))  'HT単品用
                Else
                    gobjBUMON.mudtBUMON(0).mintCD = CInt(strRowData(HtFldNum.商品))
                End If

                blnRet = gobjBUMON.fnc部門_get()
                With gobjSYOHN.mudtSYOHN(0)
                    .mlngCD = 0
                    .mintBUMON = gobjBUMON.mudtBUMON(0).mintCD
                    .mintITAK = gobjBUMON.mudtBUMON(0).mintIKUBN
                    .mintSIRTAX = gobjBUMON.mudtBUMON(0).mintSIRTAX
                    .mintURITAX = gobjBUMON.mudtBUMON(0).mintURITAX
                    If blnUriageDataKOtaba Then
                        ' The product field has two layouts, zero-based. Type 1 has the cost at 2
                        ' to 7 and the supplier at 8 to 11; type 2 has the supplier at 2 to 5 and
                        ' the cost at 6 to 11. Example for type 2: characters 2 to 11 of
                        ' 0012000150 give supplier 12 and cost 150.
                        If gint2段Type = 1 Then
                            .mintSIIRE = CInt(strRowData(HtFldNum.商品).Substring(8, 4))
                            dec仕入高 = CDec(strRowData(HtFldNum.商品).Substring(2, 6))
                        ElseIf gint2段Type = 2 Then
                            .mintSIIRE = CInt(strRowData(HtFldNum.商品).Substring(2, 4))
                            dec仕入高 = CDec(strRowData(HtFldNum.商品).Substring(6, 6))

                        End If
                        If .mintSIRTAX = 2 Then         '売上データを取得する時点で、必要な場合分割されているはずであり端数処理はしない
                            .mdecDKIN = dec仕入高
                            .mdecDKINS = dec仕入高
                        ' SIRTAX 1 treats the amount as tax-included and derives the tax-excluded
                        ' value; any other value except 2 treats it as tax-excluded and derives
                        ' the tax-included one.
                        ElseIf .mintSIRTAX = 1 Then
                            .mdecDKINS = dec仕入高
                            .mdecDKIN = fncGet税抜額(.mdecDKINS, gint端数処理, .mintBUMON, gintPC処理日)
                        Else
                            .mdecDKIN = dec仕入高
                            .mdecDKINS = fncGet税込額(.mdecDKIN, gint端数処理, .mintBUMON, gintPC処理日)
                        End If
                        ' CInt on a Decimal rounds halves to even, so 150.5 gives 150 and 151.5
                        ' gives 152.
                        .mintGENKA = CInt(.mdecDKIN)
                    End If
                End With
                ' The SYOHN fields set just above are kept even when the department lookup failed.
                If blnRet = False Then       '部門未登録
                    If intHaveFlg = 0 Then
                        strMsg &= "　／部門未登録"
                        Call subAppendErrFile(strRowData, "　／部門未登録", strWk店舗名称, " ")
                        mint内容不正件数 += 1
                    End If
                    If gblnErrOK = True Then
                        intHaveFlg = 1
                    Else
                        Return -2
                    End If
                End If
            Else
                With gobjSYOHN.mudtSYOHN(0)
                    .mintKAISYA = gintIni会社
                    .mintTENPO = intWk出庫店番
                    .mlngCD = CLng(strRowData(HtFldNum.商品))
                    If lngBaraCD > 0 Then
                        .mlngCD = lngBaraCD
                    End If
                End With


                blnRet = gobjSYOHN.fnc商品_get()
                ' A product with a DELDATE above 0 is handled as unregistered.
                If blnRet = False OrElse gobjSYOHN.mudtSYOHN(0).mintDELDATE > 0 Then       '商品未登録

                    '  商品が未登録の場合でも、棚卸は定番店0のデータが存在すれば
                    '  店No,販売区分が未確定ながら更新を行う
                    If strKBN = "10" Or strKBN = "11" Then
                        ' The retry overwrites mintTENPO with 0, so the record passed to
                        ' fncAdd棚卸明細 is the store-0 one.
                        gobjSYOHN.mudtSYOHN(0).mintTENPO = 0
                        blnRet = gobjSYOHN.fnc商品_get()
                        If blnRet AndAlso gobjSYOHN.mudtSYOHN(0).mintDELDATE = 0 Then   ' 定番店0のデータ存在
                            intSyohnFlg = 2
                        Else
                            ' 店No=0でのデータ検索が失敗なら未登録として処理
                            If intHaveFlg = 0 Then
                                strMsg &= "　／商品未登録"
                                Call subAppendErrFile(strRowData, "　／商品未登録", strWk店舗名称, " ")
                                mint内容不正件数 += 1
                            End If
                            ' Stocktake rows carry on with intHaveFlg 1 even when gblnErrOK is
                            ' off.
                            intHaveFlg = 1
                        End If
                    Else
                        ' 発注、返品、売変、売数変更で商品検索が失敗して商品未登録の場合
                        If intHaveFlg = 0 Then
                            strMsg &= "　／商品未登録"
                            Call subAppendErrFile(strRowData, "　／商品未登録", strWk店舗名称, " ")
                            mint内容不正件数 += 1
                        End If
                        ' And binds tighter than Or: an order row (20) always continues, and any
                        ' other kind except 31 continues only when gblnErrOK is set.
                        If strKBN = "20" Or gblnErrOK = True And strKBN <> "31" Then
                            intHaveFlg = 1
                        Else
                            Return -2
                        End If
                    End If
                End If
            End If
        End If

        ' The converted department is applied after the lookups, so it wins over the master's
        ' value.
        If intWk部門 >= 0 Then
            gobjSYOHN.mudtSYOHN(0).mintBUMON = intWk部門
        End If

        '**** Mate2で発注データ時は、商品マスターの仕入税区分を使用しない *****
        If (gintIniMATE = 2 AndAlso (strKBN = "21" Or strKBN = "22" Or strKBN = "23")) And Not gblnMate2UseSyohn Then
        Else
            ' SIRTAX 9 is replaced by the department's value; if the department lookup fails the 9
            ' stays.
            If gobjSYOHN.mudtSYOHN(0).mintSIRTAX = 9 Then

                ReDim gobjBUMON.mudtBUMON(0)
                gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
                gobjBUMON.mudtBUMON(0).mintCD = gobjSYOHN.mudtSYOHN(0).mintBUMON

                blnRet = gobjBUMON.fnc部門_get()
                If blnRet Then
                    gobjSYOHN.mudtSYOHN(0).mintSIRTAX = gobjBUMON.mudtBUMON(0).mintSIRTAX
                End If
            End If
        End If
        Select Case strKBN

            Case "10", "11" '棚卸
                ' A stocktake row receives the line count from before the increment, unlike
                ' movement and disposal, which increment first. With gblnErrOK an error row still
                ' takes a line.
                intReturn = fncAdd棚卸明細(strRowData, gobjSYOHN.mudtSYOHN(0), mint棚卸行番号, intSyohnFlg, intHaveFlg)
                If intReturn >= 0 Or gblnErrOK = True Then
                    mint棚卸行番号 += 1
                End If
                If intReturn = -1 Then
                    If intHaveFlg = 0 Then
                        subAppendErrFile(strRowData, "　／バラ商品未登録", strWk店舗名称, " ")
                        mint内容不正件数 += 1
                    End If

                End If

            Case "20"       '発注
                ' strMsg may already hold the store error text. Any non-empty text is written
                ' once, unless an error line was already written for this row.
                intReturn = fnc発注処理(strRowData, gobjSYOHN.mudtSYOHN(0), strMsg)
                If strMsg <> "" And intHaveFlg = 0 Then
                    subAppendErrFile(strRowData, strMsg, strWk店舗名称, gobjSYOHN.mudtSYOHN(0).mstrNM)
                    mint内容不正件数 += 1
                End If

            Case "21", "22", "23"   '仕入
                ' For formats narrower than 60, the supplier comes from the product master or the
                ' order data, and a change of supplier inserts the buffered slip. Wider rows rely
                ' on fncCheckChange comparing the row's own supplier field.
                If gintDataKeta < 60 Then
                    If gintIniMATE = 1 Then
                        intWk仕入先 = gobjSYOHN.mudtSYOHN(0).mintSIIRE
                    Else
                        If gblnMate2UseSyohn Then
                            intWk仕入先 = gobjSYOHN.mudtSYOHN(0).mintSIIRE
                        Else
                            intWk仕入先 = gobjHACY.mudtKey.intSIIRE      '帳合は発注か商品マスターの取扱い仕入先
                        End If
                    End If

                    If 0 < mint仕入Count Then
                        If mint前回仕入先 = intWk仕入先 Then
                        Else
                            If gintIniMATE = 1 Then
                                blnRet = fnc仕入_1伝票_Insert()
                            Else
                                blnRet = fnc仕入Mate2_1伝票_Insert()
                            End If
                            mint仕入Count = 0
                        End If
                    End If
                    mint前回仕入先 = intWk仕入先

                End If
                ' Stored for the next row's slip-number test in subCheckDbInsert.
                mint前回仕入伝票 = CInt(strRowData(HtFldNum.汎用))

                If gintIniMATE = 1 Then
                    intReturn = fncAdd仕入明細(strRowData, gobjSYOHN.mudtSYOHN(0), intHaveFlg)
                ElseIf gblnMate2UseSyohn Then
                    intReturn = fncAdd仕入明細Mate2商品ﾏｽﾀ(strRowData, gobjSYOHN.mudtSYOHN(0), intHaveFlg)
                Else
                    intReturn = fncAdd仕入明細Mate2(strRowData, gobjHACY, intHaveFlg)
                End If

                ' With gblnErrOK a row whose routine reported an error still takes a slip line.
                If intReturn = 0 Or gblnErrOK = True Then
                    mint仕入Count += 1
                End If

                ' Codes -11, -2/-12, -3/-13 and -4/-14 map to bara product, supplier, department
                ' and 帳合, each written only when intHaveFlg is 0. Other negative codes write no
                ' line here but still flag the row E.
                If intReturn = -11 Then
                    If intHaveFlg = 0 Then
                        subAppendErrFile(strRowData, "　／バラ商品未登録", strWk店舗名称, " ")
                        mint内容不正件数 += 1
                    End If
                ElseIf intReturn = -2 Or intReturn = -12 Then
                    If intHaveFlg = 0 Then
                        subAppendErrFile(strRowData, "　／仕入先未登録", strWk店舗名称, " ")
                        mint内容不正件数 += 1
                    End If
                ElseIf intReturn = -3 Or intReturn = -13 Then
                    If intHaveFlg = 0 Then
                        subAppendErrFile(strRowData, "　／部門未登録", strWk店舗名称, " ")
                        mint内容不正件数 += 1
                    End If
                ElseIf intReturn = -4 Or intReturn = -14 Then
                    If intHaveFlg = 0 Then
                        subAppendErrFile(strRowData, "　／帳合先未登録", strWk店舗名称, " ")
                        mint内容不正件数 += 1
                    End If
                End If

            Case "50", "53" '返品
                ' Returns always compare the product master's supplier, whichever Mate setting is
                ' active.
                If gintDataKeta < 60 Then
                    If 0 < mint返品Count Then
                        If mint前回返品先 = gobjSYOHN.mudtSYOHN(0).mintSIIRE Then
                        Else
                            If gintIniMATE = 1 Then
                                blnRet = fnc返品_1伝票_Insert()
                            Else
                                blnRet = fnc返品Mate2_1伝票_Insert()
                            End If
                            mint返品Count = 0
                        End If
                    End If
                    mint前回返品先 = gobjSYOHN.mudtSYOHN(0).mintSIIRE
                End If
                ' Stored for the next row's slip-number test in subCheckDbInsert.
                mint前回返品伝票 = CInt(strRowData(HtFldNum.汎用))

                If gintIniMATE = 1 Then
                    intReturn = fncAdd返品明細(strRowData, gobjSYOHN.mudtSYOHN(0), intHaveFlg)
                Else
                    intReturn = fncAdd返品明細Mate2(strRowData, gobjSYOHN.mudtSYOHN(0), intHaveFlg)
                End If
                If intReturn = 0 Or gblnErrOK = True Then
                    mint返品Count += 1
                End If

                If intReturn = -11 Then
                    If intHaveFlg = 0 Then
                        subAppendErrFile(strRowData, "　／バラ商品未登録", strWk店舗名称, " ")
                        mint内容不正件数 += 1
                    End If
                ElseIf intReturn = -2 Or intReturn = -12 Then
                    If intHaveFlg = 0 Then
                        subAppendErrFile(strRowData, "　／返品先未登録", strWk店舗名称, " ")
                        mint内容不正件数 += 1
                    End If
                ElseIf intReturn = -3 Or intReturn = -13 Then
                    If intHaveFlg = 0 Then
                        subAppendErrFile(strRowData, "　／部門未登録", strWk店舗名称, " ")
                        mint内容不正件数 += 1
                    End If
                End If

            Case "40", "41"             '出荷、入荷は移動汎用番号 0000-4444 で、分解

                ' The destination store is 汎用 positions 4 to 7; in the example above that is 0034.
                ' intHaveFlg 10 lets the row continue when gblnErrOK is set.
                strWk店舗名称 = fncGetNM_MyTable(gdtbTENPO, CInt(strRowData(HtFldNum.汎用).Substring(4, 4)))
                If strWk店舗名称 = "未登録" Then
                    If intHaveFlg = 0 Then
                        subAppendErrFile(strRowData, "　／入庫店舗 未登録 " & strRowData(HtFldNum.汎用).Substring(4, 4), " ", " ")
                        mint内容不正件数 += 1
                    End If
                    If gblnErrOK = True Then
                        intHaveFlg = 10
                    Else
                        Return -2
                    End If
                End If

                ' Source and destination must differ; 汎用 00120012 is rejected.
                If strRowData(HtFldNum.汎用).Substring(0, 4) = strRowData(HtFldNum.汎用).Substring(4, 4) Then
                    If intHaveFlg = 0 Then
                        subAppendErrFile(strRowData, "　／移動店舗番号 同一", strWk店舗名称, " ")
                        mint内容不正件数 += 1
                    End If
                    If gblnErrOK = True Then
                        intHaveFlg = 11
                    Else
                        Return -2
                    End If
                End If

                ' The line number is taken before the call, so a line that then fails keeps its
                ' number.
                mint移動出行番号 += 1

                intReturn = fncAdd移動明細(strRowData, gobjSYOHN.mudtSYOHN(0), mint移動出行番号, intHaveFlg)

                If intReturn = -1 Then       '明細書込がエラー
                    subAppendErrFile(strRowData, "　／バラ商品未登録", strWk店舗名称, " ")
                    mint内容不正件数 += 1
                End If

            Case "49"           '店移動は在庫振替として
                ' Kind 49 is booked as a stock transfer through fncAdd在庫振替; -1 is treated as a
                ' failed write.
                intReturn = fncAdd在庫振替(strRowData, gobjSYOHN.mudtSYOHN(0), intHaveFlg)

                If intReturn = -1 Then       '明細書込がエラー
                    subAppendErrFile(strRowData, "　／在庫振替 書込失敗", strWk店舗名称, " ")
                    mint内容不正件数 += 1
                End If

            Case "30"       '売変 　付加情報を追加
                ' 売変 rows are only appended to HtBaihen.dat; intReturn stays 0, so the line is
                ' flagged C.
                subAppend売変File(strRowData)

            Case "31"       '売変後定価の更新（販売は計上済みなので）
                ' A result of 1 is not negative, so the line is flagged C like a 0; any other code
                ' is written as a content error and returned.
                intReturn = fncAdd売変31(strRowData, gobjSYOHN.mudtSYOHN(0), intHaveFlg) 'ﾃｰﾌﾞﾙ設定:SY_2L Fld:UTANKA
                If intReturn <> 0 And intReturn <> 1 Then    'データなし(0)か　変更なし(1)以外はエラー
                    subAppendErrFile(strRowData, "　／売価変更 失敗", strWk店舗名称, " ")
                    mint内容不正件数 += 1
                End If

            Case "91"   '廃棄
                ' The disposal line number is taken before the call, like movement.
                mint廃棄行番号 += 1
                intReturn = fncAdd廃棄明細(strRowData, gobjSYOHN.mudtSYOHN(0), mint廃棄行番号, intHaveFlg)

                If intReturn = -1 Then       '明細書込がエラー
                    subAppendErrFile(strRowData, "　／バラ商品未登録", strWk店舗名称, " ")
                    mint内容不正件数 += 1
                End If

            Case Else       '不定の処理は、データ全体をエラーにする
                Call subAppendErrFile(strRowData, "　／不正区分 = " & strKBN, strWk店舗名称, " ")
                mint内容不正件数 += 1

                Return -2
        End Select

        Return intReturn

    End Function

    '更新の成否に関係なく行の先頭フラグを書換える
    '書換えないと、次回読込んでしまう。
    Private Function fncReWriteFlg_B_E(ByVal lngRecNum As Long, ByVal str1Line As String, ByVal intRet As Integer) As Integer
        ' Returns 0, or -1 when the write throws. A negative intRet gives E. A non-negative one
        ' gives C for codes 20, 92, 30, 31 and 49 and B for the rest. The later clean-up keeps
        ' only A and B lines, so C and E lines leave the file while B lines stay in it.
        Try
            'ﾌｧｲﾙ書換え
            Seek(gintFileNum, lngRecNum)

            If 0 > intRet Then
                '失敗したデータ
                FilePut(gintFileNum, "E" & str1Line, lngRecNum, True)
            Else
                ' The code is taken from the first two characters of the line passed in.
                Select Case str1Line.Substring(0, 2)
                    Case "20", "92", "30", "31", "49"
                        FilePut(gintFileNum, "C" & str1Line, lngRecNum, True)
                    Case Else
                        FilePut(gintFileNum, "B" & str1Line, lngRecNum, True)
                End Select

            End If
            Return 0
        Catch ex As Exception
            Call subPutLog("行の読取後のﾌﾗｸﾞ更新ｴﾗｰ : " & ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Appends one comma-separated line to HtErr.dat in the system default encoding: the row
    ''' fields, then the message, the store name and the product name.
    ''' </summary>
    Private Function subAppendErrFile(ByVal strRowData() As String, ByVal strErrMsg As String, ByVal str店舗名称 As String, ByVal str商品名称 As String) As Integer
        Dim strData As String = ""
        Dim strWrkPath As String = gstrAPL_PATH & C_DIR_HANDY & "\HtErr.dat"   'エラーファイル
        Dim i As Integer

        ' Only fields 0 to 9 are written, so fields after index 9 never appear in the error file.
        For i = 0 To 9
            strData &= strRowData(i) & ","
        Next

        strData &= strErrMsg & "," & str店舗名称 & "," & str商品名称 & vbCrLf
        My.Computer.FileSystem.WriteAllText(strWrkPath, strData, True, System.Text.Encoding.Default)

    End Function

    Private Function subAppend売変File(ByVal strRowData() As String) As Integer
        Dim str1Line As String
        Dim strWrkPath As String = gstrAPL_PATH & C_DIR_HANDY & "\HtBaihen.dat"       '売変作業用ファイル

        ' The line is appended as fncMake1Line returns it; no line ending is added here.
        str1Line = fncMake1Line(strRowData)

        'ファイルの書込み
        My.Computer.FileSystem.WriteAllText(strWrkPath, str1Line, True, System.Text.Encoding.Default)

    End Function

    'ハンディーから提供された返品データで仕入先が0の場合、商品マスターの仕入先を設定する
    ' ソート済みのファイルを作成した後の処理
    Public Sub SetSiire_In返品(ByVal strFileName_S As String)
        ' Copies the file line by line into Temp.HTALL. Return rows with supplier 0 get the
        ' product master's supplier. The copy then replaces the original file.
        Dim intFileNumber2 As Integer
        Dim intFileNumber As Integer
        Dim i_JAN As Integer
        Dim i_仕入 As Integer
        Dim i_店番 As Integer
        Dim intSiire As Integer
        Dim intPos_JAN As Integer
        Dim intPos_Siire As Integer
        Dim intReadPoint As Integer
        Dim line As String
        Dim strTempFile As String = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY & "\Temp.HTALL"

        intSiire = 0
        ' Starts at 1 to skip the flag character, so after adding the kind width it points at the
        ' store field.
        intReadPoint = 1        '区分

        i_店番 = CInt(frmH0601MT.gudtMyIni.Xml桁数_店番)
        i_JAN = CInt(frmH0601MT.gudtMyIni.Xml桁数_JAN)
        i_仕入 = CInt(frmH0601MT.gudtMyIni.Xml桁数_仕入先)

        Dim strWkName As String
        With frmH0601MT
            ' Offsets come from the ini widths. Example: kind 2, store 4, 号機 2 and 汎用 8 put the
            ' store at 3 and the JAN at 17, and the supplier follows the JAN, quantity, date, time
            ' and 担当 widths.
            intReadPoint += CInt(.gudtMyIni.Xml桁数_区分)   '店番の位置
            intPos_JAN = intReadPoint
            intPos_JAN += CInt(.gudtMyIni.Xml桁数_店番)
            intPos_JAN += CInt(.gudtMyIni.Xml桁数_号機)
            intPos_JAN += CInt(.gudtMyIni.Xml桁数_汎用)
            intPos_Siire = intPos_JAN
            intPos_Siire += CInt(.gudtMyIni.Xml桁数_JAN)
            intPos_Siire += CInt(.gudtMyIni.Xml桁数_数量)
            intPos_Siire += CInt(.gudtMyIni.Xml桁数_日付)    '発注日
            intPos_Siire += CInt(.gudtMyIni.Xml桁数_時刻)    '発注時刻
            intPos_Siire += CInt(.gudtMyIni.Xml桁数_担当)
        End With

        '作業ファイルの初期化
        If My.Computer.FileSystem.FileExists(strTempFile) = True Then
            My.Computer.FileSystem.DeleteFile(strTempFile)
        End If

        intFileNumber = FreeFile()      '受信ファイル
        FileOpen(intFileNumber, strFileName_S, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
        intFileNumber2 = FreeFile()       '作業ファイル
        FileOpen(intFileNumber2, strTempFile, OpenMode.Append, OpenAccess.Default, OpenShare.Default, -1)

        ' A fresh single-element array, so earlier lookups leave nothing behind.
        gobjSYOHN.mudtSYOHN = New clsSYOHN.mclsSYOHN.Data(0) {}

        Do Until EOF(intFileNumber)

            line = LineInput(intFileNumber)
            ' The length test keeps the Substring calls in range. A second character of 5 selects
            ' kinds starting with 5, such as 50 and 53.
            If line.Length >= intPos_Siire + i_仕入 And line.Substring(1, 1) = "5" Then      '返品
                intSiire = fncCheck_CInt(line.Substring(intPos_Siire, i_仕入))
                If intSiire = 0 Then        '仕入先がNO=0の場合
                    With gobjSYOHN.mudtSYOHN(0)
                        .mintKAISYA = gintIni会社
                        .mintTENPO = CInt(line.Substring(intReadPoint, i_店番))
                        .mlngCD = CLng(line.Substring(intPos_JAN, i_JAN))
                    End With

                    If gobjSYOHN.fnc商品_get() Then
                        intSiire = gobjSYOHN.mudtSYOHN(0).mintSIIRE
                        ' The master supplier replaces the field, zero-padded to its width: 12
                        ' with width 4 becomes 0012. When the lookup fails, the line is copied
                        ' unchanged.
                        line = line.Substring(0, intPos_Siire) & intSiire.ToString.PadLeft(i_仕入, "0"c) & line.Substring(intPos_Siire + i_仕入)
                    End If

                End If
            End If

            ' Every line is copied, changed or not, so the file keeps its order and its count.
            PrintLine(intFileNumber2, line)

        Loop

        FileClose(intFileNumber)
        FileClose(intFileNumber2)

        ' The original goes to the recycle bin; the temp file is renamed to its name only when it
        ' has content.
        FileIO.FileSystem.DeleteFile(strFileName_S, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)

        If My.Computer.FileSystem.GetFileInfo(strTempFile).Length > 0 Then

            ' Only the name is taken, which GetFileInfo gives even though the file was just
            ' deleted.
            strWkName = My.Computer.FileSystem.GetFileInfo(strFileName_S).Name
            My.Computer.FileSystem.RenameFile(strTempFile, strWkName)

        End If


    End Sub

    ''' <summary>
    ''' HTからのデータファイルを伝票単位でグルーピングしてソートする
    ''' </summary>
    ''' <param name="strFileName">処理対象ファイル(Dat)</param>
    ''' <returns>True:エラー無し</returns>
    Public Function ReMakeSortedHtALL(ByVal strFileName As String) As Boolean
        ' Replaces the received file with a sorted and merged copy, saves a Sort-prefixed copy in
        ' Data_Bak, and returns False with a message on any failure.
        Dim strSortFile As String = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY & "\HtALL.Sort"   '中間ファイル
        Dim strErrMsg As String = ""

        '変数定義
        Call SetColumns(gdtbSort)

        'インポート元ファイル読込 gdtbSortに追加
        strErrMsg = MakeSortTable(strFileName, gdtbSort)
        If strErrMsg <> "" Then     '読込エラーは中止
            MessageBox.Show(strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Call gobjCommDB.psbログ出力ERR(gstrPGMID, strErrMsg, Nothing)
            Return False
        End If

        ' Deleted first because MakeGroupingFile opens this file in append mode.
        If My.Computer.FileSystem.FileExists(strSortFile) Then
            My.Computer.FileSystem.DeleteFile(strSortFile)
        End If

        'ソートされた内容をファイルへ
        If gdtbSort.Rows.Count = 0 Then
            strErrMsg = "有効なデータがありません。"
            MessageBox.Show(strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Call gobjCommDB.psbログ出力ERR(gstrPGMID, strErrMsg, Nothing)
            Return False
        End If
        'グルーピングファイル作成
        strErrMsg = MakeGroupingFile(strSortFile, gdtbSort)
        If strErrMsg <> "" Then     'GroupingFile作成エラー
            MessageBox.Show(strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Call gobjCommDB.psbログ出力ERR(gstrPGMID, strErrMsg, Nothing)
            Return False
        End If

        'リネーム プラス バックアップフォルダーへコピー
        Try
            ' The original is deleted before the sorted file is copied to Data_Bak and renamed to
            ' its name.
            My.Computer.FileSystem.DeleteFile(strFileName)

            Dim strWkName, strWkPath As String

            strWkName = My.Computer.FileSystem.GetFileInfo(strFileName).Name
            strWkPath = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY & "\Data_Bak"
            strWkPath = strWkPath & "\Sort" & strWkName

            My.Computer.FileSystem.CopyFile(strSortFile, strWkPath, True)
            My.Computer.FileSystem.RenameFile(strSortFile, strWkName)


        Catch ex As Exception
            strErrMsg = "HtALL.Sortからのリネームでエラーが発生しました。" & vbCrLf & ex.Message
            MessageBox.Show(strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Call gobjCommDB.psbログ出力ERR(gstrPGMID, strErrMsg, Nothing)
            Return False
        End Try

        Return True

    End Function

    Private Sub SetColumns(ByRef dtbSort As DataTable)

        ' The parameter is ByRef, so a table created here becomes gdtbSort; an existing table is
        ' kept and only its rows are cleared later.
        If dtbSort Is Nothing = False Then Exit Sub

        dtbSort = New DataTable
        With dtbSort.Columns
            .Add("FLAG", GetType(String)) ' A/B
            .Add("KUBN", GetType(String))           '処理区分
            .Add("TENPO", GetType(String))
            .Add("HT_NUM", GetType(String))
            .Add("HANYOU", GetType(String))
            .Add("JAN", GetType(String))
            .Add("KOSU", GetType(String))   '要数量加算
            .Add("YYMMDD", GetType(String))
            .Add("HHMMSS", GetType(String))
            .Add("TANTO", GetType(String))
            .Add("SIIRE", GetType(String))
            .Add("CYOUAI", GetType(String))
            .Add("GENKA", GetType(String))
            .Add("BAIKA", GetType(String))
            .Add("BUMON_FLG", GetType(String))
            .Add("idx", GetType(Integer))    'ﾃｰﾌﾞﾙｶﾗﾑ型に注意
        End With

        ' idx sorts first. Rows of packed kinds get idx 0 and are grouped by the remaining keys;
        ' the other rows get their running count and keep file order after them. Example: packed
        ' 21, unpacked 40, packed 21 get 0, 2, 0, so both 21 rows come first side by side, then
        ' the 40.
        dtbSort.DefaultView.Sort = "IDX, HT_NUM, KUBN, YYMMDD, TENPO, HANYOU, SIIRE, CYOUAI, JAN, HHMMSS"
    End Sub

    '------------------------------------------------------------------------------*
    ' Procedure Name : MakeSortTable
    ' Parameters     : ファイル名、出力先テーブル
    ' Returns        : エラーメッセージ
    ' Summary        : 入力ファイルを読込みソートテーブルへ書き込み
    '------------------------------------------------------------------------------*
    Private Function MakeSortTable(ByVal strFileName As String, ByRef dtbSort As DataTable) As String
        Dim strError As String = ""
        Dim strRowData(13) As String
        Dim strRowDataJ As String = ""
        Dim strFlag As String
        Dim drowWork As DataRow

        Dim intCnt As Integer = 0

        ' Rows from the previous file are removed before this file is read.
        dtbSort.Clear()
        Try
            Using reader As New StreamReader(strFileName, System.Text.Encoding.Default)
                While reader.Peek <> -1
                    strRowDataJ = reader.ReadLine()
                    Call subToArrayHtFormat(strRowDataJ, strRowData)
                    strFlag = strRowDataJ.Substring(0, 1)
                    ' Only A and B lines go into the table, so lines with other flags are left out
                    ' of the sorted file.
                    If strFlag = "A" Or strFlag = "B" Then


                        drowWork = dtbSort.NewRow
                        If strRowData(HtFldNum.区分) = "11" Then
                            '部門間棚卸は処理単位で集約できないように12区分まで点数があって１００件を超える場合もある
                            '全て「10」にして１行の突合を行う、区分が異なっていても在庫数は集約できる
                            strRowData(HtFldNum.区分) = "10"
                        End If
                        drowWork("FLAG") = strFlag
                        drowWork("KUBN") = strRowData(HtFldNum.区分)
                        drowWork("TENPO") = strRowData(HtFldNum.店番)
                        drowWork("HT_NUM") = strRowData(HtFldNum.号機)
                        drowWork("HANYOU") = strRowData(HtFldNum.汎用)
                        drowWork("JAN") = strRowData(HtFldNum.商品)
                        drowWork("KOSU") = strRowData(HtFldNum.数量)
                        drowWork("YYMMDD") = strRowData(HtFldNum.日付)
                        drowWork("HHMMSS") = strRowData(HtFldNum.時刻)
                        drowWork("TANTO") = strRowData(HtFldNum.担当)
                        drowWork("SIIRE") = ""
                        drowWork("CYOUAI") = ""
                        drowWork("GENKA") = ""
                        drowWork("BAIKA") = ""
                        drowWork("BUMON_FLG") = ""
                        ' Blank optional fields are stored as "", so rows whose only difference is
                        ' blank against empty still share a merge key.
                        If String.IsNullOrWhiteSpace(strRowData(HtFldNum.仕入)) = False Then
                            drowWork("SIIRE") = strRowData(HtFldNum.仕入)
                        End If
                        If String.IsNullOrWhiteSpace(strRowData(HtFldNum.帳合)) = False Then
                            drowWork("CYOUAI") = strRowData(HtFldNum.帳合)
                        End If
                        If String.IsNullOrWhiteSpace(strRowData(HtFldNum.原価)) = False Then
                            drowWork("GENKA") = strRowData(HtFldNum.原価)
                        End If
                        If String.IsNullOrWhiteSpace(strRowData(HtFldNum.売価)) = False Then
                            drowWork("BAIKA") = strRowData(HtFldNum.売価)
                        End If
                        If String.IsNullOrWhiteSpace(strRowData(HtFldNum.部門FLG)) = False Then
                            drowWork("BUMON_FLG") = strRowData(HtFldNum.部門FLG)
                        End If
                        ' The count rises for every A/B row, packed or not, so unpacked rows keep
                        ' their relative order.
                        intCnt += 1
                        Dim intSortBui As Integer = intCnt

                        Select Case drowWork("KUBN").ToString
                            ' Kinds 23 and 53 are not listed, so they are never packed and keep
                            ' their file order.
                            Case "10", "11" : If gblnPack棚卸 Then intSortBui = 0
                            Case "20" : If gblnPack発注 Then intSortBui = 0
                            Case "21", "22" : If gblnPack仕入 Then intSortBui = 0
                            Case "30" : If gblnPack売変 Then intSortBui = 0
                            Case "40", "41" : If gblnPack移動 Then intSortBui = 0
                            Case "50" : If gblnPack返品 Then intSortBui = 0
                            Case "91" : If gblnPack廃棄 Then intSortBui = 0
                            Case "81", "82" : intSortBui = 0
                        End Select

                        drowWork("idx") = intSortBui

                        dtbSort.Rows.Add(drowWork)
                    End If
                End While
            End Using
        Catch ex As Exception
            ' Any exception, such as a line too short for the Substring, ends the read and returns
            ' the message; ReMakeSortedHtALL then stops.
            strError = "データのソートでエラーが発生しました。" & vbCrLf & ex.Message

        End Try

        Return strError

    End Function

    '------------------------------------------------------------------------------*
    ' Procedure Name : MakeGroupingFile
    ' Parameters     : ファイル名、出力元テーブル
    ' Returns        : エラーメッセージ
    ' Summary        : SORT TABLEをグルーピングし、ファイルへ書込み
    '------------------------------------------------------------------------------*
    Private Function MakeGroupingFile(ByVal strFileName As String, ByRef dtbSort As DataTable) As String
        ' Walks the sorted view and writes one line per group. Rows of a packed kind with the same
        ' key have their quantities added; rows of other kinds are written one by one.
        ' ReMakeSortedHtALL calls this only with at least one row, so the final WriteLine always
        ' has a record to write.
        Dim strError As String
        Dim strWrkRecord As String = ""
        Dim str_WrkKey_Now As String = ""
        Dim str_WrkKey_Old As String = ""

        Dim BooEqual_Kbn As Boolean = False
        Dim dec_Goukei As Decimal = 0
        Dim BooTopRecFlg As Boolean = True
        Dim dec_GoukeiGoukei As Decimal = 0
        Dim drowView As DataRowView

        Try
            ' Append mode; ReMakeSortedHtALL deletes the file first.
            Using writer As New StreamWriter(strFileName, True, System.Text.Encoding.Default)
                For Each drowView In dtbSort.DefaultView

                    '集約可能な区分か
                    BooEqual_Kbn = False
                    Select Case drowView("KUBN").ToString
                        Case "10", "11" : If gblnPack棚卸 Then BooEqual_Kbn = True
                        Case "20" : If gblnPack発注 Then BooEqual_Kbn = True
                        Case "21", "22" : If gblnPack仕入 Then BooEqual_Kbn = True
                        Case "30" : If gblnPack売変 Then BooEqual_Kbn = True
                        Case "40", "41" : If gblnPack移動 Then BooEqual_Kbn = True
                        Case "50" : If gblnPack返品 Then BooEqual_Kbn = True
                        Case "91" : If gblnPack廃棄 Then BooEqual_Kbn = True
                        Case "81", "82" : BooEqual_Kbn = True
                    End Select

                    '集約のキー構成は以下
                    str_WrkKey_Now = ""
                    str_WrkKey_Now &= drowView("KUBN").ToString     '区分
                    str_WrkKey_Now &= drowView("TENPO").ToString    '店番
                    str_WrkKey_Now &= drowView("HT_NUM").ToString    '号機
                    str_WrkKey_Now &= drowView("HANYOU").ToString    '汎用
                    str_WrkKey_Now &= drowView("JAN").ToString      'JAN
                    str_WrkKey_Now &= drowView("YYMMDD").ToString   '作成日付
                    str_WrkKey_Now &= drowView("TANTO").ToString    '担当者

                    str_WrkKey_Now &= drowView("SIIRE").ToString    '仕入先
                    str_WrkKey_Now &= drowView("CYOUAI").ToString   '帳合先
                    str_WrkKey_Now &= drowView("GENKA").ToString    '原価
                    str_WrkKey_Now &= drowView("BAIKA").ToString    '売価
                    str_WrkKey_Now &= drowView("BUMON_FLG").ToString   '部門フラグ

                    ' The first row only starts a record; each later row first writes the pending
                    ' record if it begins a new group.
                    If BooTopRecFlg = True Then '先頭行は出力するレコードがない

                    Else
                        If BooEqual_Kbn = True Then 'SORTキーで集約可能なデータ

                            'キーが異なっている
                            If str_WrkKey_Old <> str_WrkKey_Now Then
                                writer.WriteLine(strWrkRecord)   'テーブル設定終了⇒出力
                                dec_Goukei = 0  'レコードクリア
                            End If

                        Else
                            'スルー
                            writer.WriteLine(strWrkRecord)   'テーブル設定終了⇒出力
                            dec_Goukei = 0  'スルーの場合、繰り上がり処理がないのでトータルクリア

                        End If
                    End If

                    BooTopRecFlg = False
                    str_WrkKey_Old = str_WrkKey_Now
                    dec_GoukeiGoukei = dec_Goukei + CDec(drowView("KOSU")) ' 加算後の数量
                    ' A total beyond ±9999 writes the record so far and starts a new one. Example:
                    ' a running 9000 plus 1500 gives 10500, so 9000 is written and the new record
                    ' starts at 1500.
                    If dec_GoukeiGoukei > 9999 Or dec_GoukeiGoukei < -9999 Then '数量が9999超える場合出力する
                        writer.WriteLine(strWrkRecord)   'テーブル設定終了⇒出力
                        dec_Goukei = 0  'レコードクリア
                    End If

                    dec_Goukei += CDec(drowView("KOSU")) ' 数量加算
                    strWrkRecord = "" 'レコードクリア
                    ' The pending record is rebuilt from the current row on every pass, with the
                    ' running total in place of KOSU.
                    For intCol As Integer = 0 To dtbSort.Columns.Count - 1
                        '数量のstring化と書式設定
                        If intCol = 6 Then  'KOSUは数量
                            If dec_Goukei < 0 Then
                                ' Both formats are seven characters wide: -3 gives -0003.0 and 5
                                ' gives +0005.0.
                                strWrkRecord = strWrkRecord & dec_Goukei.ToString("0000.0")
                            Else
                                strWrkRecord = strWrkRecord & dec_Goukei.ToString("+0000.0")
                            End If
                        Else
                            'ソート用の項目は不要なので飛ばす
                            If dtbSort.Columns(intCol).ColumnName = "idx" Then
                                Continue For
                            End If
                            strWrkRecord = strWrkRecord & drowView(intCol).ToString
                        End If
                    Next


                Next
                ' Writes the last pending record, which the loop only ever writes when the next
                ' row arrives.
                writer.WriteLine(strWrkRecord)   'テーブル設定終了⇒出力
            End Using
        Catch ex As Exception
            strError = "データファイルの変換でエラーが発生しました。" & vbCrLf & ex.Message
            Return strError
        End Try
        Return ""
    End Function

    '------------------------------------------------------------------------------*
    ' Procedure Name : fncCheckFileFormat
    ' Parameters     : ファイル名
    ' Returns        : 0:新フォーマット 1:従来のフォーマット -1:ｴﾗｰ
    ' Summary        : 受信ファイルの行長からフォーマットを判定する
    '------------------------------------------------------------------------------*
    Private Function fncCheckFileFormat(ByVal strFileName_S As String) As Integer
        ' Returns 0 when every line is gintDataKeta+1 characters long (flag plus data), and 1 when
        ' at least one line is gintDataKeta long and none has another length. Any other length
        ' returns -1 at once. Example with gintDataKeta 99: lines of 100 give 0, a line of 99
        ' gives 1, and a line of 98 gives -1. An empty file returns 0.
        Dim intFileNumber As Integer
        Dim intRet As Integer = 0
        Dim line As String

        intFileNumber = FreeFile()
        FileOpen(intFileNumber, strFileName_S, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)

        Do Until EOF(intFileNumber)
            line = LineInput(intFileNumber)
            If line.Length <> gintDataKeta + 1 Then
                If line.Length = gintDataKeta Then
                    intRet = 1
                Else
                    intRet = -1
                    Exit Do
                End If
            End If
        Loop

        FileClose(intFileNumber)
        Return intRet
    End Function

    Private Sub subReMakeToNewFormat(ByVal blnMode As Boolean, ByVal strFileName_S As String)
        ' Rewrites the file through Temp.HTALL in one of two modes. Mode True adds the A flag to
        ' old-format lines. Mode False keeps only A and B lines after the DB pass.
        Dim intFileNumber, intFileNumber2 As Integer
        Dim line, strWkName As String
        Dim strTempFile As String = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY & "\Temp.HTALL"

        '先頭に区分を付記した新データ形式ファイルを作る

        If My.Computer.FileSystem.FileExists(strTempFile) = True Then
            My.Computer.FileSystem.DeleteFile(strTempFile)
        End If

        intFileNumber = FreeFile()      '旧ファイル
        FileOpen(intFileNumber, strFileName_S, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
        intFileNumber2 = FreeFile()       '新ファイル
        FileOpen(intFileNumber2, strTempFile, OpenMode.Append, OpenAccess.Default, OpenShare.Default, -1)

        Do Until EOF(intFileNumber)

            line = LineInput(intFileNumber)

            If blnMode = True Then    '従来のフォーマット時は追加処理
                ' Lines starting with a digit get the A flag; lines already starting with a letter
                ' are copied unchanged, so a file mixing both formats comes out flagged
                ' throughout.
                If IsNumeric(line.Substring(0, 1)) Then
                    PrintLine(intFileNumber2, "A" & line)
                Else
                    PrintLine(intFileNumber2, line)
                End If

            Else        '新規フォーマット作成済み
                ' Drops C and E lines; only the B and A lines are carried into the next run's
                ' file.
                If line.Substring(0, 1) = "A" Or line.Substring(0, 1) = "B" Then
                    PrintLine(intFileNumber2, line)

                End If
            End If


        Loop
        FileClose(intFileNumber)
        FileClose(intFileNumber2)

        '受信ファイルの削除
        FileIO.FileSystem.DeleteFile(strFileName_S, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)

        ' The temp file replaces the original only when it has content; if no line was kept, the
        ' received file is not recreated.
        If My.Computer.FileSystem.GetFileInfo(strTempFile).Length > 0 Then

            strWkName = My.Computer.FileSystem.GetFileInfo(strFileName_S).Name
            My.Computer.FileSystem.RenameFile(strTempFile, strWkName)

        End If

    End Sub

#End Region

End Class
