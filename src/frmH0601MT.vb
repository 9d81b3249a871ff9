' Runs the handheld-terminal receive screen. It loads masters and the Handy_B.xml record layout,
' then takes terminal data either over a serial port (YRecv) or from Reader/FTP files left in the
' handy folder. Every receive, serial or file, goes through ApendSyori, then AppendFile, which
' tallies per-kind counts into mintCnt and the store into mstr店番, then DisplayFileInfo, which adds
' a history row and appends it to HtRecv.txt. The history list drives the other buttons: column
' 9's receive time names the backup, error and key files, and column 7 decides Ht versus Uri.
' Holding Shift swaps in a settings layer.
Option Strict Off
Option Explicit On

Imports System.IO
Imports clsCommDB.clsCommon
Imports GrapeCity.ActiveReports
Imports System.Xml.Serialization
Imports clsCommDB

''' <summary>
''' Most working state lives in globals from the shared modules (gudtRcvInfo, gdtbHTdat,
''' gobjSerialPort, gblnFlgCancel and others). The form's own fields only carry the tally of the
''' receive in progress, the layout ini and the class-93 export state.
''' </summary>
Public Class frmH0601MT
    ''' <summary>
    ''' Filled by fncReadHandyIni during Shown. Every later read of field widths, port, modem and
    ''' mode flags depends on that read having succeeded, which is why Shown closes the form when it
    ''' returns a negative value.
    ''' </summary>
    Public gudtMyIni As HandyIni
    ''' <summary>
    ''' Per-receive tally, re-created with ReDim before each receive or imported file. AppendFile
    ''' adds to slots 1 to 8 by record kind and DisplayFileInfo shows exactly those eight, so slots
    ''' 0, 9 and 10 stay zero.
    ''' </summary>
    Private mintCnt() As Integer
    ''' <summary>
    ''' Store number of the current receive. AppendFile overwrites it from characters 2 to 5 of
    ''' every row of at least six characters, so the last such row wins. Empty receives set it to "
    ''' ????" (serial) or to the first four characters of the file name (file import).
    ''' </summary>
    Private mstr店番 As String = ""
    ''' <summary>
    ''' Reads HtALL.dat. blnContainK93 caches its Contains result and is refreshed after each
    ''' receive and after the send dialog, because btn04_2 is shown only while that flag is True and
    ''' btn04 is hidden.
    ''' </summary>
    Private objK93Csv As clsKubn93CsvFile
    Private blnContainK93 As Boolean
    ''' <summary>
    ''' Error rows for the btn05 report. subToViewFromFile adds the columns on first use and clears
    ''' the rows on each use.
    ''' </summary>
    Private mdtbErrdat As New DataTable
    ''' <summary>
    ''' Sorted DefaultView of mdtbErrdat, set by subToViewFromFile. Because it is the same view
    ''' object btn05 binds to the report, its KUBUN, TENBAN sort is the order the report receives.
    ''' </summary>
    Public mdtvHTdat As DataView

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    ''' <summary>
    ''' A failing fncStartMain ends the whole process with End rather than closing the form, so no
    ''' later initialisation runs. Only the panels are set up here; DB, masters and the ini load
    ''' later in Shown, once the form is visible and can show status text.
    ''' </summary>
    Private Sub frmH0601MT_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'ハンディー端末 接続CABLEは、一旦接続すると通信ポート番号が設定されます。
        '接続したCABLEを異なったポートへ繋ぎ直すと、従前の設定と異なる障害を生じます。

        If fncStartMain() = False Then
            End
        End If

        Init_HeadPanel()
        Init_FuncPanel()
        CntHP.mcntHP_Disp()

    End Sub

    ''' <summary>
    ''' Performs startup in a fixed order, closing the form when a step fails: database, optional
    ''' colour/size/season names, masters, history, then Handy_B.xml. The order matters because the
    ''' ini decides FTP/Reader versus serial mode, the list headings, and gintDataKeta, which
    ''' fncSetPrintData later compares against 86 and 99.
    ''' </summary>
    Private Sub frmH0601MT_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim strMsg As String

        Cursor = Cursors.WaitCursor
        lblStatus.Text = " 初期情報を取得中・・・  しばらくお待ち下さい"
        ' Refresh paints the wait cursor and status text before the blocking DB work starts on the
        ' UI thread.
        Me.Refresh()

        'DB接続
        strMsg = fncInitDB()
        If Not strMsg = "" Then
            MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.Close()
            Exit Sub
        End If

        '色名称、サイズ名称情報を取得
        If gintIniMATE = 2 Then
            ' Colour, size and season name tables are used by the MATE2 print path (GetMATE2Info),
            ' so they load only when gintIniMATE is 2.
            subMF_Index_Get_その他名(gdtbCOLOR, 8, Nothing)
            subMF_Index_Get_その他名(gdtbSIZE, 6, Nothing)
            subMF_Index_Get_その他名(gdtb季節, 3, Nothing)
        End If

        'マスター情報取得
        subMF_Index_Get_Tenpo(Nothing)
        subMF_Index_Get_Maker(Nothing)
        subMF_Index_Get_Siire(Nothing)
        subMF_Index_Get_Bumon(Nothing)

        ' Only the store and department tables are checked. An empty maker or supplier table does
        ' not stop startup.
        If gdtbTENPO.Rows.Count = 0 Or gdtbBUMON.Rows.Count = 0 Then
            strMsg = "マスター情報の取得に失敗しました。 終了します。"
            MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.Close()
            Exit Sub
        End If

        ' The CRC table and the history must be ready before any receive. subLoad受信履歴 refills the
        ' list from HtRecv.txt so earlier receives reappear after a restart.
        Set_Crctab16()                  'ファイル転送チェック用
        subReMake履歴("", "", "")
        subLoad受信履歴()

        ' A negative result is an error code from fncReadHandyIni (-1 missing, -2 unreadable, -3
        ' non-numeric width). Zero or more is the total record length shown in the digit-mode
        ' label.
        gintDataKeta = fncReadHandyIni()
        If gintDataKeta < 0 Then
            strMsg = "設定ファイル Handy_B.xmlが無いか、又は 設定内容が不正です。"
            MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.Close()
            Exit Sub
        End If

        gblnFTP = False
        ' A printer setting of "ASP" switches to FTP import. This shares the file-import path with
        ' a non-empty gstrUserDir (Reader mode).
        If Trim(gudtMyIni.XmlMyPrinter) = "ASP" Then        '施設内のFTPファイルをHT.datへ書込む
            gblnFTP = True
        End If

        '20161003 RevNO4839 入出荷タイプ時の項目名称変更
        gbln入出荷 = False
        ' Entry/exit mode only renames the two count columns. The counts come from AppendFile,
        ' where kind 81 adds to slot 6 and kind 82 to slot 7, matching these two headings.
        If Trim(gudtMyIni.Xml入出荷) = "1" Then
            gbln入出荷 = True
            lsv履歴.Columns(6).Text = "入荷"
            lsv履歴.Columns(7).Text = "出荷"
        End If

        ' In file-import mode, waiting files are imported at once and the serial settings panel is
        ' hidden. In serial mode the port, baud and modem labels are filled, and sub受信処理 later
        ' reads the port and baud back from these labels.
        If gstrUserDir <> "" Or gblnFTP Then    'Reader or FTP取込み
            ToHtFileFromFtpFile()
            btn11.Text = "受信 再表示"
            btn07.Text = "受信済データの更新 実行"
            Panel1.Visible = False
        Else            'SerialPort
            lblPortNum.Text = "COM" & gudtMyIni.XmlPort
            lblBaudRate.Text = gudtMyIni.XmlBaudRate
            If gudtMyIni.XmlModem = "1" Then
                lblModem.Text = "モデムを使用"
            Else
                lblModem.Text = "モデム未使用"
            End If
        End If

        lblDataKeta.Text = gintDataKeta.ToString & "桁モード"

        ' Any value other than "0" turns on gblnErrOK. The flag is only raised here and never
        ' cleared by this form.
        If gudtMyIni.XmlErrOK <> "0" Then
            gblnErrOK = True
            lblErrOK.Text = "●"
        End If
        '20161014 RevNo4931
        If CInt(gudtMyIni.Xml桁数_担当) > 5 Then
            ' A staff field wider than five digits gives the count of extra digits, e.g. a width
            ' of 7 gives 2. Widths of 5 or less leave gintOfsetTanto as it was.
            gintOfsetTanto = CInt(gudtMyIni.Xml桁数_担当) - 5
        End If

        ' sublsv履歴Sort flips a per-column flag that starts False, so this first call sorts the
        ' receive-time column descending, newest first.
        sublsv履歴Sort(9)

        btn02.Visible = True
        btn03.Visible = True
        btn04.Visible = False
        btn05.Visible = True
        btn07.Visible = True
        btn09.Visible = True
        btn11.Visible = True

        ' HtALL.dat is the cumulative copy of prefixed Ht.dat rows that AppendFile writes. btn04_2
        ' appears only when btn04 is hidden and this file holds class-93 data.
        objK93Csv = New clsKubn93CsvFile(Application.StartupPath & C_DIR_HANDY & "\HtALL.dat")
        blnContainK93 = objK93Csv.Contains()
        btn04_2.Visible = If(btn04.Visible = False AndAlso blnContainK93, True, False)

        ' Builds the print columns once. fncGetUseCYOUAI returns -1 or -2 instead of a setting
        ' when the purchase-entry ini is missing or unreadable.
        SetPrintColumns(gdtbHTdat)
        gintUseCYOUAI = fncGetUseCYOUAI()

        lblStatus.Text = ""
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Writes the current staff number (five digits, e.g. 42 becomes "00042"), staff level and last
    ''' CSV path into the shared settings before psb共通終了, then closes the connection. gobjCommDB is
    ''' cleared last because every earlier line uses it.
    ''' </summary>
    Private Sub frmH0601MT_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '20121003
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        'GRev1077
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast
        'RevNo4697 
        gobjCommDB.psb共通終了()
        gobjCommDB.mcnnMate.Close()
        gobjCommDB = Nothing
    End Sub

    ''' <summary>
    ''' Reads Handy_B.xml (Shift_JIS) from the INI folder under the user directory into gudtMyIni.
    ''' Returns the total of the fourteen field widths, i.e. the length of one terminal record; e.g.
    ''' widths 2,4,2,8,13,5,6,6,5,6,6,8,8,1 sum to 80. Error codes: -1 file missing, -2 deserialize
    ''' failure, -3 any width not numeric.
    ''' </summary>
    Private Function fncReadHandyIni() As Integer
        'Handy_B.xml 読込み

        Dim strFileName As String

        Dim objEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim objXml As New XmlSerializer(GetType(HandyIni))
        Dim intAns As Integer = 0

        strFileName = My.Application.Info.DirectoryPath & gstrUserDir & "\INI\Handy_B.xml"
        If My.Computer.FileSystem.FileExists(strFileName) = False Then
            Return -1
        End If

        ' The reader is closed on both the success and the failure branch, so a malformed file is
        ' not left open.
        Dim objSR As New System.IO.StreamReader(strFileName, objEnc)
        Try
            gudtMyIni = CType(objXml.Deserialize(objSR), HandyIni)
            objSR.Close()
        Catch ex As Exception
            objSR.Close()
            Return -2
        End Try

        ' All widths are validated before any is summed, so a partly bad file yields -3 rather
        ' than a partial length.
        If Not (IsNumeric(gudtMyIni.Xml桁数_区分)) Then Return -3
        If Not (IsNumeric(gudtMyIni.Xml桁数_店番)) Then Return -3
        If Not (IsNumeric(gudtMyIni.Xml桁数_号機)) Then Return -3
        If Not (IsNumeric(gudtMyIni.Xml桁数_汎用)) Then Return -3
        If Not (IsNumeric(gudtMyIni.Xml桁数_JAN)) Then Return -3
        If Not (IsNumeric(gudtMyIni.Xml桁数_数量)) Then Return -3
        If Not (IsNumeric(gudtMyIni.Xml桁数_日付)) Then Return -3
        If Not (IsNumeric(gudtMyIni.Xml桁数_時刻)) Then Return -3
        If Not (IsNumeric(gudtMyIni.Xml桁数_担当)) Then Return -3
        If Not (IsNumeric(gudtMyIni.Xml桁数_仕入先)) Then Return -3
        If Not (IsNumeric(gudtMyIni.Xml桁数_帳合先)) Then Return -3
        If Not (IsNumeric(gudtMyIni.Xml桁数_原価)) Then Return -3
        If Not (IsNumeric(gudtMyIni.Xml桁数_売価)) Then Return -3
        If Not (IsNumeric(gudtMyIni.Xml桁数_部門FLG)) Then Return -3

        intAns += CInt(gudtMyIni.Xml桁数_区分)
        intAns += CInt(gudtMyIni.Xml桁数_店番)
        intAns += CInt(gudtMyIni.Xml桁数_号機)
        intAns += CInt(gudtMyIni.Xml桁数_汎用)
        intAns += CInt(gudtMyIni.Xml桁数_JAN)
        intAns += CInt(gudtMyIni.Xml桁数_数量)
        intAns += CInt(gudtMyIni.Xml桁数_日付)
        intAns += CInt(gudtMyIni.Xml桁数_時刻)
        intAns += CInt(gudtMyIni.Xml桁数_担当)
        intAns += CInt(gudtMyIni.Xml桁数_仕入先)
        intAns += CInt(gudtMyIni.Xml桁数_帳合先)
        intAns += CInt(gudtMyIni.Xml桁数_原価)
        intAns += CInt(gudtMyIni.Xml桁数_売価)
        intAns += CInt(gudtMyIni.Xml桁数_部門FLG)

        Return intAns
    End Function

    ''' <summary>
    ''' Rebuilds the history list from HtRecv.txt, one row per CSV line; the first field becomes the
    ''' item text and the rest become subitems. A "0" field is shown blank, so reloaded zero counts
    ''' look like rows just added by DisplayFileInfo, whose "#" format also prints nothing for zero.
    ''' A missing file leaves the list empty.
    ''' </summary>
    Public Sub subLoad受信履歴()
        'HtRecv.txtを読込み、本部受信履歴に表示する

        Dim strFileName As String
        Dim strIN As String() = Nothing
        Dim i As Integer
        Dim objList As ListViewItem
        Dim cvsDelimit As String = ","

        strFileName = Application.StartupPath & C_DIR_HANDY & "\HtRecv.txt"     'Ver910

        lsv履歴.Items.Clear()
        ' The sorter is detached first so each Add does not re-sort the list.
        lsv履歴.ListViewItemSorter = Nothing

        If My.Computer.FileSystem.FileExists(strFileName) = False Then Exit Sub

        Using objReader As New FileIO.TextFieldParser(strFileName, System.Text.Encoding.Default)
            objReader.SetDelimiters(cvsDelimit)
            Do While Not objReader.EndOfData
                strIN = objReader.ReadFields
                objList = lsv履歴.Items.Add(strIN(0))
                For i = 1 To strIN.Length - 1
                    If strIN(i) = "0" Then
                        objList.SubItems.Add(" ")
                    Else
                        objList.SubItems.Add(strIN(i))
                    End If
                Next
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' Opens the port named by the label, with baud 0 when the label is not numeric. It locks the
    ''' other buttons while subRecievEndress runs and restores them afterwards. fncPortOpen returns
    ''' Nothing on success; otherwise its message is shown and nothing else happens. btn01 and btn03
    ''' stay enabled so the user can still set gblnFlgCancel.
    ''' </summary>
    Private Sub sub受信処理()
        Dim strPort As String
        Dim intSpeed As Integer
        Dim blnModemUse As Boolean
        Dim strMsg As String

        strPort = Trim(lblPortNum.Text)
        intSpeed = 0
        ' With Option Strict Off the ini string converts to Boolean, so "1" gives True.
        blnModemUse = gudtMyIni.XmlModem      'True='1'
        If IsNumeric(Trim(lblBaudRate.Text)) Then intSpeed = Trim(lblBaudRate.Text)

        strMsg = fncPortOpen(strPort, intSpeed)

        If strMsg Is Nothing Then
            btn02.Enabled = False
            btn05.Enabled = False
            btn07.Enabled = False
            btn09.Enabled = False
            btn11.Enabled = False
            btn04_2.Enabled = False
            ProgressBar1.Visible = True

            subRecievEndress(blnModemUse)
            fncPortClose()

            btn02.Enabled = True
            btn05.Enabled = True
            btn07.Enabled = True
            btn09.Enabled = True
            btn11.Enabled = True
            btn04_2.Enabled = True
            ProgressBar1.Visible = False
        Else
            MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub

    ''' <summary>
    ''' Receive loop. Each pass clears the work files and receive info, waits in YRecv, appends what
    ''' arrived, records a history row and asks whether another terminal follows. It ends when the
    ''' user answers No, when modem use is configured, or once gblnFlgCancel is set by btn01 or
    ''' btn03. A failed receive is logged, adds no history row, and the loop waits again.
    ''' </summary>
    Private Sub subRecievEndress(ByVal blnModemUse As Boolean)
        Dim intAns As Integer
        Dim strMsg As String
        Dim lngRcvHTlen As Long
        Dim lngRcvURIlen As Long
        Dim strOrgFile As String
        Dim strErrMsg As String

        strOrgFile = ""
        strErrMsg = ""
        lngRcvHTlen = 0
        lngRcvURIlen = 0
        gblnFlgCancel = False

        Do
            Cursor = Cursors.WaitCursor
            ProgressBar1.Value = 0

            'モデム未使用の場合のみ
            If blnModemUse = True Then
                MessageBox.Show("モデム機能は未対応", "確認", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Do
            End If

            ' intAns starts at 0 and only the non-modem case gets here, so this block runs on
            ' every pass.
            If blnModemUse = False Or intAns = 1 Then

                lblStatus.Text = "受信待機中・・・"
                lblStatus.Refresh()

                '受信一時ファイル作成
                strOrgFile = Application.StartupPath & C_DIR_HANDY & "\Ht.dat"
                If My.Computer.FileSystem.FileExists(strOrgFile) Then
                    My.Computer.FileSystem.DeleteFile(strOrgFile)
                End If

                strOrgFile = Application.StartupPath & C_DIR_HANDY & "\Uri.dat"
                If My.Computer.FileSystem.FileExists(strOrgFile) Then
                    My.Computer.FileSystem.DeleteFile(strOrgFile)
                End If

                gudtRcvInfo.strFileName = ""
                gudtRcvInfo.intSize = 0
                gudtRcvInfo.dtmStart = Nothing
                gudtRcvInfo.dtmEnd = Nothing
                ' Counts and store are reset for each terminal, so each history row shows only
                ' that receive.
                ReDim mintCnt(10)
                mstr店番 = ""

                subPutLog("受信開始　待機中・・・")

                intAns = YRecv()
                ' Only codes from OK to EPROTOCOL have a message in gstrErrMsg; other return
                ' values leave the status text unchanged.
                If OK <= intAns And intAns <= EPROTOCOL Then lblStatus.Text = gstrErrMsg(intAns)

                System.Threading.Thread.Sleep(1000)

                If intAns = OK Then
                    lblStatus.Text = "受信データの整理中・・・"
                    lblStatus.Refresh()
                    subPutLog("受信 正常終了")
                Else
                    subPutLog("受信 異常終了 Ret=" & intAns.ToString)
                End If

                ' Uri.dat is handled before Ht.dat. Each call returns the received size, used
                ' below to detect an empty receive. ApendSyori runs even after a failure so the
                ' files still move to Data_Bak, but it appends rows only when intAns is OK.
                lngRcvURIlen = ApendSyori(intAns, "Uri.dat")
                lngRcvHTlen = ApendSyori(intAns, "Ht.dat")

                If intAns = OK Then
                    ' Both sizes zero means the terminal sent nothing. The row gets store " ????"
                    ' and status ﾃﾞｰﾀ無, and answering No afterwards skips the send reminder.
                    If lngRcvURIlen = 0 And lngRcvHTlen = 0 Then        'データ件数 = 0件
                        mstr店番 = " ????"
                        gudtRcvInfo.strStatus = "ﾃﾞｰﾀ無"
                        strErrMsg = "受信ファイルのデータ数がゼロです。" & vbCrLf & _
                            "ハンディーのデータ件数を確認して下さい。"
                        MessageBox.Show(strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    DisplayFileInfo()
                    Cursor = Cursors.Default
                    lblStatus.Text = ""
                    ' Descending on column 9 puts the newest receive time first.
                    lsv履歴.ListViewItemSorter = New ListViewItemComparer.Descending(9)

                    strMsg = "続けて別のハンディーターミナルの受信を行いますか？"
                    ' The default button is No, so Enter ends the loop. Yes starts another pass
                    ' for the next terminal.
                    If System.Windows.Forms.DialogResult.No = MessageBox.Show(strMsg, "確認", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) Then
                        If gudtRcvInfo.strStatus = "ﾃﾞｰﾀ無" Then Exit Do

                        strMsg = "F7 受信済データの本部送信 を行い、" & _
                            vbCrLf & "データを本部データベースへ送信して下さい。"
                        MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Do
                    End If
                End If
            End If
        Loop Until gblnFlgCancel = True

        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Moves one received file out of the handy folder. The receive start time becomes a
    ''' 12-character yyMMddHHmmss stamp. With a good status and a non-empty file, rows are appended
    ''' to &lt;stamp&gt;Ht.dat, &lt;stamp&gt;Uri.dat or &lt;stamp&gt;Z.dat. The original is moved to
    ''' Data_Bak as H/U/Z&lt;stamp&gt;.dat, replacing any file of that name. Returns the original
    ''' size in bytes, or 0 when the file is absent.
    ''' </summary>
    Private Function ApendSyori(ByVal intRcvStatus As Integer, ByVal strFileName As String) As Long
        '受信が正常の場合には HT.dat 、URI.dat、Z.dat へ受信したファイルをAppendする

        Dim fil As System.IO.FileInfo
        Dim strRcvFile As String
        Dim strBakFile As String
        Dim strSaveFile As String
        Dim strPath As String
        Dim strDate As String

        ApendSyori = 0
        strSaveFile = gstrAPL_PATH & C_DIR_HANDY & "\" & strFileName
        strPath = gstrAPL_PATH & C_DIR_HANDY & "\"

        ' Twelve stamp characters plus "Ht.dat" give an 18-character name, and plus "Uri.dat" give
        ' 19. btn07 checks exactly these lengths to find files waiting to be sent.
        strDate = Format(gudtRcvInfo.dtmStart, "yyMMddHHmmss")

        If My.Computer.FileSystem.FileExists(strSaveFile) Then
            fil = My.Computer.FileSystem.GetFileInfo(strSaveFile)

            ' The kind is taken from the file name, ignoring case, so FTP names ending in HT.dat
            ' or URI.dat take the same branches as the serial work files.
            If strFileName.ToUpper.IndexOf("HT.DAT") <> -1 Then
                strRcvFile = strPath & strDate & "Ht.dat"
                strBakFile = strPath & "\Data_Bak\H" & strDate & ".dat"
            ElseIf strFileName.ToUpper.IndexOf("URI.DAT") <> -1 Then
                strRcvFile = strPath & strDate & "Uri.dat"
                strBakFile = strPath & "\Data_Bak\U" & strDate & ".dat"
            Else
                strRcvFile = strPath & strDate & "Z.dat"
                strBakFile = strPath & "\Data_Bak\Z" & strDate & ".dat"
            End If

            If intRcvStatus = OK And fil.Length <> 0 Then    '正常 And ファイルサイズ不為0
                AppendFile(strSaveFile, strRcvFile)
            End If

            ' The size is read before the move, so the caller still gets the received length.
            ApendSyori = fil.Length

            If fil.Length <> 0 Or 1 Then
                ' The Data_Bak copy is what btn08 and btn09 open later by the history row's time,
                ' so its name must carry the same stamp as the append file.
                My.Computer.FileSystem.MoveFile(strSaveFile, strBakFile, True)
            End If
        End If
    End Function

    ''' <summary>
    ''' Copies each line of FileName_S onto the end of FileName_D and tallies it. For Ht.dat sources
    ''' each line gets a leading "A" and is also appended to HtALL.dat; other sources are copied
    ''' unchanged. Lines of six or more characters set mstr店番 and one count slot from their first
    ''' two characters. Shorter lines are copied but not counted.
    ''' </summary>
    Public Sub AppendFile(ByVal FileName_S As String, ByVal FileName_D As String)
        Dim intcount As Integer = 0
        Dim blnHT As Boolean

        blnHT = False

        If FileName_S.ToUpper.IndexOf("HT.DAT") <> -1 Then
            blnHT = True
        End If

        Dim freenum1 As Integer = FreeFile()
        FileOpen(freenum1, FileName_S, OpenMode.Input)

        'Ｄファイルもテキストモードでオープンします。
        Dim freenum2 As Integer = FreeFile()
        ' Append mode adds to an existing destination rather than replacing it.
        FileOpen(freenum2, FileName_D, OpenMode.Append)

        ' Ht.dat rows are also kept in HtALL.dat, which the class-93 CSV (btn04_2) is made from.
        Dim freenum3 As Integer = FreeFile()
        If blnHT Then FileOpen(freenum3, gstrAPL_PATH & C_DIR_HANDY & "\" & C_FILE_HTALL, OpenMode.Append)

        Dim strRow As String
        Dim kubun As String

        While Not EOF(freenum1)
            strRow = LineInput(freenum1)
            If blnHT Then
                PrintLine(freenum2, "A" & strRow)       'HT.datは行頭に"A"を付して書き出す
                PrintLine(freenum3, "A" & strRow)
            Else
                PrintLine(freenum2, strRow)
            End If
            ' Example: a row starting "200123" sets the store to "0123" and adds one order to slot
            ' 2.
            If strRow.Length >= 6 Then mstr店番 = strRow.Substring(2, 4)

            If strRow.Length >= 6 Then
                kubun = strRow.Substring(0, 2)
                If kubun = "10" Or kubun = "11" Then        '棚卸
                    mintCnt(1) += 1
                ElseIf kubun = "20" Then                    '発注
                    mintCnt(2) += 1
                ElseIf kubun = "50" Then                    '返品
                    mintCnt(3) += 1
                ElseIf kubun = "21" Or _
                       kubun = "22" Or _
                       kubun = "28" Or _
                       kubun = "29" Or kubun = "23" Then                    '仕入
                    mintCnt(4) += 1
                ElseIf kubun = "40" Then                    '移動出
                    mintCnt(5) += 1
                ElseIf kubun = "41" Then                    '移動入
                    mintCnt(6) += 1
                ElseIf kubun = "60" Then                    '売変
                    mintCnt(7) += 1
                ElseIf kubun = "71" Or kubun = "72" Or kubun = "73" Then                    '売上会計行
                    mintCnt(7) += 1
                ElseIf kubun = "61" Or kubun = "69" Or kubun = "68" Then                    '売上返品会計行
                    '売上返品は件数から除く
                ElseIf kubun = "81" Then
                    '20161003 RevNO4839 入出荷対応 : 入荷について
                    mintCnt(6) += 1
                ElseIf kubun = "82" Then
                    '20161005 RevNo4848 入出荷対応 : 出荷について
                    mintCnt(7) += 1
                Else
                    mintCnt(8) += 1
                End If
            End If
        End While

        'ファイルを閉じます。
        FileClose(freenum1)
        FileClose(freenum2)
        If blnHT Then FileClose(freenum3)
    End Sub

    ''' <summary>
    ''' Adds one history row for the receive just handled and appends the same values as a CSV line
    ''' to HtRecv.txt. The line has eleven fields: store, eight counts, time and status. On screen
    ''' the "#" format shows zero counts blank, while the file keeps "0". The time in column 9 is
    ''' the key the other buttons use to find this receive's backup, error and key files.
    ''' </summary>
    Private Sub DisplayFileInfo()
        Dim i As Integer
        Dim objList As ListViewItem
        Dim strTime As String
        Dim strMsg As String = ""
        Dim strFileName As String = ""

        ' The sorter is detached so the new row stays where Add puts it. The receive paths set a
        ' descending sort again afterwards.
        lsv履歴.ListViewItemSorter = Nothing

        objList = lsv履歴.Items.Add(mstr店番)
        strMsg = strMsg & mstr店番 & ","           'CSV
        For i = 1 To 8
            objList.SubItems.Add(Format(mintCnt(i), "#"))
            strMsg = strMsg & mintCnt(i).ToString & ","  'CSV
        Next

        If IsNothing(gudtRcvInfo.dtmStart) = True Then
            strTime = Format(Now, "yy/MM/dd HH:mm") & "不明"
        Else
            strTime = Format(gudtRcvInfo.dtmStart, "yy/MM/dd HH:mm:ss")
        End If

        objList.SubItems.Add(strTime)
        strMsg = strMsg & strTime & ","

        objList.SubItems.Add(gudtRcvInfo.strStatus)
        strMsg = strMsg & gudtRcvInfo.strStatus & vbCrLf    'CSV

        'Ver910
        strFileName = gstrAPL_PATH & C_DIR_HANDY & "\HtRecv.txt"
        ' WriteAllText with append True adds the line after earlier receives. fncCheck履歴 treats a
        ' row that has only these eleven fields as not yet sent.
        My.Computer.FileSystem.WriteAllText(strFileName, strMsg, True, System.Text.Encoding.Default)
    End Sub

    ''' <summary>
    ''' Function keys act only on buttons that are visible and enabled, so a key does nothing while
    ''' its button is hidden or locked during a receive. F4 tries btn04 first and otherwise btn04_2,
    ''' which Init_FuncPanel places at btn04's position.
    ''' </summary>
    Private Sub frmH0601MT_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F1
                If btn01.Visible = True And btn01.Enabled = True Then
                    btn01_Click(sender, e)
                End If

            Case Keys.F2
                If btn02.Visible = True And btn02.Enabled = True Then
                    btn02_Click(sender, e)
                End If

            Case Keys.F3
                If btn03.Visible = True And btn03.Enabled = True Then
                    btn03_Click(sender, e)
                End If

            Case Keys.F4
                If btn04.Visible = True And btn04.Enabled = True Then
                    btn04_Click(sender, e)
                ElseIf btn04_2.Visible = True AndAlso btn04_2.Enabled = True Then
                    btn04_2_Click(sender, e)
                End If

            Case Keys.F5
                If btn05.Visible = True And btn05.Enabled = True Then
                    btn05_Click(sender, e)
                End If

            Case Keys.F7
                If btn07.Visible = True And btn07.Enabled = True Then
                    btn07_Click(sender, e)
                End If

            Case Keys.F8
                If btn08.Visible = True And btn08.Enabled = True Then
                    btn08_Click(sender, e)
                End If

            Case Keys.F9
                If btn09.Visible = True And btn09.Enabled = True Then
                    btn09_Click(sender, e)
                End If

            Case Keys.F11
                If btn11.Visible = True And btn11.Enabled = True Then
                    btn11_Click(sender, e)
                End If

            ' Holding Shift switches to the settings layer. btn04 (settings) and btn08 (CSV)
            ' appear only in serial mode, i.e. when gstrUserDir is empty. btn04_2 is recomputed
            ' because btn04 may now occupy its place.
            Case Keys.ShiftKey
                btn02.Visible = False
                btn03.Visible = False
                btn05.Visible = False
                btn07.Visible = False
                btn09.Visible = False
                btn11.Visible = False
                If gstrUserDir = "" Then
                    btn04.Visible = True
                    btn08.Visible = True
                    lbl08.Visible = True
                End If
                btn04_2.Visible = If(btn04.Visible = False AndAlso blnContainK93, True, False)
        End Select
    End Sub

    ''' <summary>
    ''' A hidden btn03 marks the settings layer as still shown, and releasing Shift then restores
    ''' the normal buttons. Once btn03 is visible again, for example after a wrong password in
    ''' btn04, releasing Shift changes nothing.
    ''' </summary>
    Private Sub frmH0601MT_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.ShiftKey And btn03.Visible = False Then
            btn02.Visible = True
            btn03.Visible = True
            btn05.Visible = True
            btn07.Visible = True
            btn09.Visible = True
            btn11.Visible = True
            btn04.Visible = False
            btn08.Visible = False
            lbl08.Visible = False
            btn04_2.Visible = If(btn04.Visible = False AndAlso blnContainK93, True, False)

        End If
    End Sub

    ''' <summary>
    ''' Ends the screen. It raises gblnFlgCancel so a running receive stops, removes old Data_Bak
    ''' files, moves the log aside when it is large, then closes.
    ''' </summary>
    Private Sub btn01_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn01.Click
        'To 終了

        Dim strFileName As String
        Dim fil As System.IO.FileInfo
        Dim strBackFile As String
        Dim lngFileSize As Long

        '本処理市に通信中なら止める
        gblnFlgCancel = True
        If gobjSerialPort IsNot Nothing Then
            If gobjSerialPort.IsOpen Then
                lblStatus.Text = "受信中断の処理中・・・"
            End If
        End If

        '2カ月以前の履歴を削除
        For Each strFileName In My.Computer.FileSystem.GetFiles(gstrAPL_PATH & C_DIR_HANDY & "\Data_Bak\")
            fil = My.Computer.FileSystem.GetFileInfo(strFileName)
            ' A file is deleted once two calendar months have passed since its creation; for
            ' example, one created on the 15th is kept until the 15th two months later.
            If fil.CreationTime.AddMonths(2) < Now Then
                My.Computer.FileSystem.DeleteFile(strFileName)
            End If
        Next

        '検証エラーログが1MBを超えていたら、バックアップへ移動
        strFileName = gstrAPL_PATH & C_DIR_HANDY & "\Handy.Log"
        If My.Computer.FileSystem.FileExists(strFileName) Then
            lngFileSize = My.Computer.FileSystem.GetFileInfo(strFileName).Length
            ' Above 1,000,000 bytes the log is copied to Data_Bak, overwriting the previous copy,
            ' then deleted so a new log starts.
            If lngFileSize > 1000000 Then
                strBackFile = gstrAPL_PATH & C_DIR_HANDY & "\Data_Bak\Handy.Log"
                My.Computer.FileSystem.CopyFile(strFileName, strBackFile, True)
                My.Computer.FileSystem.DeleteFile(strFileName)
            End If
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Deletes HtRecv.txt and clears the list only when fncCheck履歴 finds every row sent and the
    ''' user confirms. With no history file nothing happens.
    ''' </summary>
    Private Sub btn02_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn02.Click
        'To 履歴消去
        Dim strFileName As String
        Dim strMsg As String
        strFileName = gstrAPL_PATH & C_DIR_HANDY & "\HtRecv.txt"
        strMsg = ""

        If My.Computer.FileSystem.FileExists(strFileName) Then
            If fncCheck履歴() Then
                strMsg = "本部へ未送信のデータがあります。 履歴消去できません。" & vbCrLf
                MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Else
                strMsg = "表示されている受信履歴をクリアします。" & vbCrLf & _
                         "         よろしいですか？"
                If System.Windows.Forms.DialogResult.Yes = MessageBox.Show(strMsg, "確認", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) Then
                    My.Computer.FileSystem.DeleteFile(strFileName)
                    lsv履歴.Items.Clear()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Has two roles. With btn04 visible (settings layer) it restores the normal buttons and
    ''' returns. Otherwise it requests a stop by setting gblnFlgCancel, which subRecievEndress
    ''' checks at the end of each pass. btn08 and btn04_2 call it on exit for the same layer switch.
    ''' </summary>
    Private Sub btn03_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn03.Click
        'To 中止

        '設定画面での「中止」操作の場合は btn03クリックイベント
        If btn04.Visible = True Then
            btn02.Visible = True
            btn03.Visible = True
            btn05.Visible = True
            btn07.Visible = True
            btn09.Visible = True
            btn11.Visible = True
            btn04.Visible = False
            btn08.Visible = False
            lbl08.Visible = False
            btn04_2.Visible = If(btn04.Visible = False AndAlso blnContainK93, True, False)

            Exit Sub
        End If

        '本処理市に通信中なら止める
        gblnFlgCancel = True
        If gobjSerialPort IsNot Nothing Then
            If gobjSerialPort.IsOpen Then
                lblStatus.Text = "受信中断の処理中・・・"
                subPutLog("受信中断の処理")
            End If
        End If


    End Sub

    ''' <summary>
    ''' Guards the settings dialog with the super password from the ini. A wrong entry shows a
    ''' message and brings back only btn03, leaving the rest of the settings layer until btn03 is
    ''' clicked. After frmSetting closes, the normal buttons return.
    ''' </summary>
    Private Sub btn04_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn04.Click
        'To パスワード入力画面遷移

        Dim objfrmPassWD As New cls共通.mFrmPassWord
        Dim strMsg As String

        'パスワード入力
        objfrmPassWD.ShowDialog()

        If objfrmPassWD.mintPassWord <> gintIniSuperPassWord Then
            strMsg = "パスワードが違います。処理を終了します。"
            MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            btn03.Visible = True

            Exit Sub
        End If

        lblStatus.Text = ""
        frmSetting.ShowDialog()


        btn02.Visible = True
        btn03.Visible = True
        btn05.Visible = True
        btn07.Visible = True
        btn09.Visible = True
        btn11.Visible = True


        btn04.Visible = False
        btn08.Visible = False
        lbl08.Visible = False

        btn04_2.Visible = If(btn04.Visible = False AndAlso blnContainK93, True, False)

    End Sub

    ''' <summary>
    ''' Shows the error list for the selected receive as a landscape report. The file is
    ''' Data_Bak\E&lt;time&gt;Ht.dat or E&lt;time&gt;Uri.dat, where &lt;time&gt; is column 9 passed
    ''' through fncAnyTrim and a blank column-7 count marks a Ht receive. The table is cleared
    ''' first, so a missing file gives the "no error data" message instead of the previous rows.
    ''' </summary>
    Private Sub btn05_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn05.Click
        'エラーデータ表示
        Dim strFileName As String
        'ver920変更
        Dim rpt As rptErrList

        Dim strMsg As String = ""
        Dim strFile As String = ""
        lblStatus.Text = ""

        strFileName = Application.StartupPath & C_DIR_HANDY & "\Data_Bak"

        'エラーを表示する行の販売日時にて処理(Capチェック済を抽出)
        If 0 = lsv履歴.SelectedIndices.Count Then
            MessageBox.Show("表示する 送信結果の行を指定して下さい", "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If Trim(lsv履歴.SelectedItems(0).SubItems(7).Text) = "" Then      'Ht.datの場合
            strFile = "\E" & fncAnyTrim(lsv履歴.SelectedItems(0).SubItems(9).Text, Nothing) & "Ht.dat"
        Else        'URI.datの場合
            strFile = "\E" & fncAnyTrim(lsv履歴.SelectedItems(0).SubItems(9).Text, Nothing) & "Uri.dat"
        End If

        mdtbErrdat.Clear()

        If IO.File.Exists(strFileName & strFile) Then
            ShowWaitMessage(True)
            subToViewFromFile(strFileName & strFile)    '20150224 
        End If

        If mdtbErrdat.Rows.Count = 0 Then
            MessageBox.Show("該当行のエラーデータは在りません。", "確認", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            rpt = New rptErrList()      'Ver920
            rpt.DataSource = mdtbErrdat.DefaultView
            rpt.Document.Printer.Landscape = True
            rpt.Run()
            frmViewH0601MT.Viewer1.Document = rpt.Document
            frmViewH0601MT.ShowDialog()
        End If

        'RevNo5225 20170419
        lsv履歴.SelectedIndices.Clear()
        ' The wait message is hidden even when it was never shown, and the selection is cleared so
        ' the next action needs a fresh choice.
        ShowWaitMessage(False)

    End Sub

    ''' <summary>
    ''' Opens the send dialog only when timestamped append files exist: an 18-character name ending
    ''' in Ht.dat or a 19-character name ending in Uri.dat, as ApendSyori produces. The Uri group of
    ''' frmToDB shows only when a Uri file was found. Every button is locked while the dialog is
    ''' open. Afterwards the class-93 state is read again so btn04_2 matches HtALL.dat.
    ''' </summary>
    Private Sub btn07_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn07.Click
        'To  受信済データの本部送信
        Dim strDirOrg As String
        Dim strMsg As String = ""
        Dim strFile As String = ""
        Dim blnFileExists As Boolean

        blnFileExists = False

        lblStatus.Text = ""

        strDirOrg = Application.StartupPath & C_DIR_HANDY

        '受信済みファイルが存在するか？
        For Each strFile In My.Computer.FileSystem.GetFiles(strDirOrg, FileIO.SearchOption.SearchTopLevelOnly, "*Ht.dat")
            ' The length test excludes the work file Ht.dat itself (6 characters) and other names
            ' that merely end the same way.
            If My.Computer.FileSystem.GetFileInfo(strFile).Name.Length = 18 Then
                blnFileExists = True
            End If
        Next

        frmToDB.grpURIdat.Visible = False

        For Each strFile In My.Computer.FileSystem.GetFiles(strDirOrg, FileIO.SearchOption.SearchTopLevelOnly, "*Uri.dat")
            If My.Computer.FileSystem.GetFileInfo(strFile).Name.Length = 19 Then
                blnFileExists = True
                frmToDB.grpURIdat.Visible = True
            End If
        Next

        If blnFileExists Then
            btn01.Enabled = False
            btn02.Enabled = False
            btn03.Enabled = False
            btn05.Enabled = False
            btn07.Enabled = False
            btn09.Enabled = False
            btn11.Enabled = False
            btn04_2.Enabled = False

            frmToDB.ShowDialog()

            btn01.Enabled = True
            btn02.Enabled = True
            btn03.Enabled = True
            btn05.Enabled = True
            btn07.Enabled = True
            btn09.Enabled = True
            btn11.Enabled = True
            btn04_2.Enabled = True

            'RevNO4399
            blnContainK93 = objK93Csv.Contains()
            btn04_2.Visible = If(btn04.Visible = False AndAlso blnContainK93, True, False)

            ProgressBar1.Value = 0
            ProgressBar1.Visible = False

        Else
            strMsg = "受信データはありません"
            MessageBox.Show(strMsg, "確認", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If

    End Sub

    ''' <summary>
    ''' Writes the selected receive's Data_Bak\H&lt;time&gt;.dat backup, the raw moved file without
    ''' the "A" prefix, to a user-chosen CSV through MakeCsvFile. An existing target is deleted
    ''' first because MakeCsvFile appends. Uri receives have no H file, hence the note in the
    ''' message. btn03_Click runs at the end in every outcome to leave the settings layer.
    ''' </summary>
    Private Sub btn08_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn08.Click
        '受信データをＣＳＶファイルに作成
        Dim strMsg As String
        Dim strPathRcvBak As String
        Dim strRcvFile As String
        Dim strCsvFile As String

        strPathRcvBak = Application.StartupPath & C_DIR_HANDY & "\Data_Bak"
        strRcvFile = ""
        strCsvFile = ""
        lblStatus.Text = ""
        '選択されたデータを列に編集
        If 0 = lsv履歴.SelectedIndices.Count Then
            MessageBox.Show("ＣＳＶファイルを作成する 受信データの行を指定して下さい", "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            btn03_Click(sender, e)
            Exit Sub
        End If

        strRcvFile = "\H" & fncAnyTrim(lsv履歴.SelectedItems(0).SubItems(9).Text, Nothing) & ".dat"
        If IO.File.Exists(strPathRcvBak & strRcvFile) Then
            With SaveFileDialog1
                .Title = "ハンディーデータのＣＳＶファイル作成"
                .InitialDirectory = gstrIniCSV_WRITE_PATH
                .FilterIndex = 1
                .RestoreDirectory = True
                .OverwritePrompt = True
                .FileName = "ﾊﾝﾃﾞｨｰﾃﾞｰﾀ_" & fncAnyTrim(lsv履歴.SelectedItems(0).SubItems(9).Text, Nothing)
                .Filter = "CSVファイル(*.csv)|*.CSV"
            End With

            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                strCsvFile = SaveFileDialog1.FileName
                If IO.File.Exists(strCsvFile) Then
                    IO.File.Delete(strCsvFile)
                End If
                MakeCsvFile(strPathRcvBak & strRcvFile, strCsvFile)

            End If
        Else
            strMsg = "該当の受信データファイルが在りません。(売上ﾌｧｲﾙは除きます)"
            MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        btn03_Click(sender, e)

        'RevNo5225 20170419
        lsv履歴.SelectedIndices.Clear()
    End Sub
    ''' <summary>
    ''' Prints or previews the selected receive. frmPrintSelect returns a monitor type and the
    ''' chosen button name, and a Nothing type means the dialog was cancelled. For Ht receives, an
    ''' empty type prints the raw backup through fncSetPrintData, and a non-empty type builds a
    ''' monitor report from the saved key XML via MonitorDB. Uri receives print the U backup with
    ''' rptURIdat.
    ''' </summary>
    Private Sub btn09_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn09.Click
        '受信データ表示
        Dim frm As frmPrintSelect
        Dim strPathRcvBak As String

        Dim strRcvFile As String
        Dim intsel As Integer
        Dim rpt As SectionReport
        Dim strMonitor As String
        Dim strRptName As String

        Dim strMsg As String = ""

        strPathRcvBak = Application.StartupPath & C_DIR_HANDY & "\Data_Bak"
        strRcvFile = ""
        intsel = 0
        rpt = Nothing

        lblStatus.Text = ""
        '選択されたデータを列に編集
        If 0 = lsv履歴.SelectedIndices.Count Then
            MessageBox.Show("表示する 受信データの行を指定して下さい", "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        frm = New frmPrintSelect()
        frm.ShowDialog()
        strMonitor = frm.gstrMonitorType
        strRptName = frm.gstrBtnName
        Me.Refresh()
        frm = Nothing

        ' Leaving here, before ShowWaitMessage, keeps the cursor and status text unchanged.
        If strMonitor Is Nothing Then Exit Sub
        ShowWaitMessage(True)

        If Trim(lsv履歴.SelectedItems(0).SubItems(7).Text) = "" Then      'Ht.datの場合
            If strMonitor <> "" Then
                strMsg = MonitorDB(lsv履歴.SelectedItems(0).SubItems(9).Text, strMonitor, rpt)
                If strMsg <> "" Then
                    MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    GoTo SkipSub
                Else
                    rpt.DataSource = gdtbMonitor              'レコード セットを設定します
                End If
            Else
                strRcvFile = "\H" & fncAnyTrim(lsv履歴.SelectedItems(0).SubItems(9).Text, Nothing) & ".dat"
                gdtbHTdat.Clear()
                If IO.File.Exists(strPathRcvBak & strRcvFile) Then
                    fncSetPrintData(strPathRcvBak & strRcvFile)
                End If
                If gdtbHTdat.Rows.Count = 0 Then
                    MessageBox.Show("該当の受信データファイルが在りません。", "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    GoTo SkipSub
                End If

                ' The MATE2 layout uses the product-number, colour and size columns filled by
                ' GetMATE2Info.
                If gintIniMATE = 2 Then
                    rpt = New rptHT2dat()
                Else
                    rpt = New rptHTdat()
                End If
                rpt.DataSource = gdtbHTdat.DefaultView
            End If
        Else
            strRcvFile = "\U" & fncAnyTrim(lsv履歴.SelectedItems(0).SubItems(9).Text, Nothing) & ".dat"
            If IO.File.Exists(strPathRcvBak & strRcvFile) Then
                '2017/5/23 違う売上ファイル印刷する
                rpt = New rptURIdat(strPathRcvBak & strRcvFile)
            Else
                MessageBox.Show("該当の受信データファイルが在りません。", "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                GoTo SkipSub
            End If
        End If

        rpt.Document.Printer.Landscape = True       'Ver920
        rpt.Run()

        '20161006 RevNo4858
        Select Case strRptName
            ' "btn05" and "btn06" both preview, "btn07" exports a PDF, and "btn08" produces no
            ' output.
            Case "btn05"
                frmViewH0601MT.Viewer1.Document = rpt.Document
                frmViewH0601MT.ShowDialog()

            Case "btn06"
                frmViewH0601MT.Viewer1.Document = rpt.Document
                frmViewH0601MT.ShowDialog()

            Case "btn07"
                'PDF出力
                strRcvFile = GetSaveFileName(lsv履歴.SelectedItems(0).SubItems(9).Text, strMonitor)
                ' An empty name from GetSaveFileName means the dialog was cancelled, so no file is
                ' written.
                If strRcvFile <> "" Then
                    PdfExport1.Export(rpt.Document, strRcvFile)
                End If

            Case "btn08"
        End Select

' Every error path jumps here, so the selection and the wait message are always reset.
SkipSub:
        'RevNo5225 20170419
        lsv履歴.SelectedIndices.Clear()
        ShowWaitMessage(False)
    End Sub

    ''' <summary>
    ''' The bar is fixed at 30 of 100 as a busy sign, not as real progress. Refresh paints it before
    ''' the blocking report work starts.
    ''' </summary>
    Private Sub ShowWaitMessage(ByVal blnShow As Boolean)
        '印刷データ作成中の待ちメッセージ
        If blnShow Then
            lblStatus.Text = "印刷データを編集中・・・ しばらくお待ちください"
            ProgressBar1.Maximum = 100
            ProgressBar1.Value = 30
            ProgressBar1.Visible = True
            Cursor = Cursors.WaitCursor
            Me.Refresh()
        Else
            lblStatus.Text = ""
            lblStatus.Refresh()
            ProgressBar1.Visible = False
            Cursor = Cursors.Default
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' In Reader/FTP mode it imports waiting files and sorts newest first; in serial mode it runs
    ''' the receive loop. Either way new Ht rows can have been added to HtALL.dat by AppendFile, so
    ''' the class-93 check is redone.
    ''' </summary>
    Private Sub btn11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn11.Click
        'To 受信開始
        '   SerialPort を監視し HT.datへ書込む
        If gstrUserDir <> "" Or gblnFTP Then    'Reader or FTP取込み
            ToHtFileFromFtpFile()
            lsv履歴.ListViewItemSorter = New ListViewItemComparer.Descending(9)
        Else    'Windows Xp SerialPorts
            sub受信処理()
        End If
        '受信処理の後 CSV出力ボタン表示を見直す
        blnContainK93 = objK93Csv.Contains()
        btn04_2.Visible = If(btn04.Visible = False AndAlso blnContainK93, True, False)
    End Sub

    ''' <summary>
    ''' Exports the class-93 data in HtALL.dat to a CSV named with the current time through
    ''' objK93Csv.MakeFile, showing its ErrMessage on failure. An existing target file is deleted
    ''' first.
    ''' </summary>
    Private Sub btn04_2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn04_2.Click
        Dim strFileName As String = My.Application.Info.DirectoryPath & C_DIR_HANDY & "\HtALL.dat"
        lblStatus.Text = String.Empty
        If System.IO.File.Exists(strFileName) Then
            Dim sCsvFile As String
            With SaveFileDialog1
                .Title = "区分93データのＣＳＶファイル作成"
                .InitialDirectory = gstrIniCSV_WRITE_PATH
                .FilterIndex = 1
                .RestoreDirectory = True
                .OverwritePrompt = True
                .FileName = "区分93データ_" & Format(Now, "yyyyMMddHHmmss")
                .Filter = "CSVファイル(*.csv)|*.CSV"
            End With

            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                sCsvFile = SaveFileDialog1.FileName
                If System.IO.File.Exists(sCsvFile) Then
                    System.IO.File.Delete(sCsvFile)
                End If

                If objK93Csv.MakeFile(sCsvFile) Then
                    lblStatus.Text = "区分93データのＣＳＶファイル作成 終了"
                Else
                    MessageBox.Show(objK93Csv.ErrMessage, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        Else
            MessageBox.Show("受信データファイルが在りません。", "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        btn03_Click(sender, e)

    End Sub

    Private Sub lsv履歴_ColumnClick(ByVal sender As System.Object, _
    ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lsv履歴.ColumnClick

        sublsv履歴Sort(e.Column)

    End Sub

    ''' <summary>
    ''' The Static array keeps one direction flag per column across calls and is sized once, from
    ''' the column count at the first call. Each call sorts descending when the flag is False and
    ''' ascending when True, then flips it, so clicks on one column alternate, starting descending.
    ''' </summary>
    Private Sub sublsv履歴Sort(ByVal intIndex As Integer)

        Static blnSortFlg(lsv履歴.Columns.Count) As Boolean

        If blnSortFlg(intIndex) = True Then
            lsv履歴.ListViewItemSorter = New ListViewItemComparer.Ascending(intIndex)
        Else
            lsv履歴.ListViewItemSorter = New ListViewItemComparer.Descending(intIndex)
        End If

        blnSortFlg(intIndex) = Not blnSortFlg(intIndex)

    End Sub

    ''' <summary>
    ''' DisplayFileInfo writes eleven fields per row, so a row counts as sent only once its
    ''' HtRecv.txt line has at least a twelfth field. One short row is enough to block clearing, and
    ''' an empty list returns False.
    ''' </summary>
    Public Function fncCheck履歴() As Boolean
        '未送信のデータがある場合 True  全てを送信済みか、１件も受信の無い場合 False

        Dim it As ListViewItem

        '売上取消ファイル等の履歴消去は、履歴データをスキャンし消去の可否を判断する
        For Each it In lsv履歴.Items
            If it.SubItems.Count < 12 Then      '送信結果までの項目が揃っていない
                Return True
            End If
        Next


        Return False        ' 全履歴とも送信済み or 履歴消去可能

    End Function

    ''' <summary>
    ''' Imports every *_*HT.dat and then every *_*URI.dat file in the handy folder, each as its own
    ''' receive. For each file, counts reset, the file's creation time becomes the receive start and
    ''' so the stamp of its append and backup names, ApendSyori appends and moves it, and
    ''' DisplayFileInfo adds a row. An exception stops the remaining files and is shown and logged.
    ''' </summary>
    Private Sub ToHtFileFromFtpFile()
        'RevNo5497 20170727　transnetpro-2017README
        'Reader or FTP 取込み HT.datへの追記書込み
        Dim strFileName As String
        Dim strPath As String
        Dim fil As System.IO.FileInfo
        Dim lngRcvHTSize As Long
        Dim strFileSpec As String

        strPath = Application.StartupPath & C_DIR_HANDY
        strFileSpec = "*_*HT.dat"

        fil = Nothing
        If Not System.IO.Directory.Exists(strPath) Then Exit Sub

        gudtRcvInfo.strStatus = "正常"

        Try
            For Each strFileName In My.Computer.FileSystem.GetFiles(strPath, FileIO.SearchOption.SearchTopLevelOnly, strFileSpec)

                fil = My.Computer.FileSystem.GetFileInfo(strFileName)

                ReDim mintCnt(10)
                mstr店番 = ""

                'ファイル名が　yyMMddHHmiss[-00]Ht.dat　を想定している        'V460
                '※１クリップでなくtransnetproでは500本～2000本単位での取込なので複数件取込想定
                gudtRcvInfo.dtmStart = fil.CreationTime
                ' ApendSyori moves each file to Data_Bak, so a later import does not pick it up
                ' again.
                lngRcvHTSize = ApendSyori(OK, fil.Name)
                If lngRcvHTSize = 0 Then
                    gudtRcvInfo.strStatus = "ﾃﾞｰﾀ無し"
                    ' A zero-size file has no rows to take a store from, so the first four
                    ' characters of its name are shown instead.
                    mstr店番 = fil.Name.Substring(0, 4)
                Else
                    gudtRcvInfo.strStatus = "正常"
                End If
                DisplayFileInfo()
            Next

            '20161102 追加
            '売上データ取込み追記
            strFileSpec = "*_*URI.dat"      '施設内の複数行FTPファイル取込み
            For Each strFileName In My.Computer.FileSystem.GetFiles(strPath, FileIO.SearchOption.SearchTopLevelOnly, strFileSpec)
                fil = My.Computer.FileSystem.GetFileInfo(strFileName)
                ReDim mintCnt(10)
                mstr店番 = ""
                gudtRcvInfo.dtmStart = fil.CreationTime
                lngRcvHTSize = ApendSyori(OK, fil.Name)
                If lngRcvHTSize = 0 Then
                    gudtRcvInfo.strStatus = "ﾃﾞｰﾀ無し"
                    mstr店番 = fil.Name.Substring(0, 4)
                Else
                    gudtRcvInfo.strStatus = "正常"
                End If
                DisplayFileInfo()           'Ver910
            Next

        Catch ex As Exception
            MsgBox("FTP受信ﾌｧｲﾙのAppendエラー" & ex.Message)
            subPutLog("FTP受信ﾌｧｲﾙのAppendエラー" & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a monitor report from the key list saved as Data_Bak\&lt;time&gt;&lt;type&gt;.xml,
    ''' read as UTF-8 without BOM. The type picks the key class, SQL builder and report, with MATE2
    ''' variants for purchase and stocktake. A report is created only when the query returns rows
    ''' into gdtbMonitor. Returns an empty string on success, otherwise a message.
    ''' </summary>
    Private Function MonitorDB(ByVal strRcvDateTime As String, ByVal strType As String, ByRef rpt As SectionReport) As String
        '♫モニタ表示 帳票を作成する
        Dim objEnc As System.Text.Encoding
        Dim objXml As XmlSerializer
        Dim objSR As StreamReader

        Dim SITZdtKEY As List(Of clsSITZ.ClsSITZ.Data_Key)
        Dim IDOTdtKEY As List(Of clsIDOT.ClsIDOT.Data_Key)
        Dim FuridtKEY As List(Of clsIDOT.ClsIDOT.Data_Key)
        Dim TanadtKEY As List(Of clsTNAT.ClsTNAT.Data_Key)

        Dim strMsg As String = ""
        Dim strXmlFile As String = ""
        Dim strSQL As String = ""

        objEnc = System.Text.Encoding.GetEncoding("Shift_JIS")

        strXmlFile = Application.StartupPath & C_DIR_HANDY & "\Data_Bak\" _
                        & fncAnyTrim(strRcvDateTime, Nothing) & strType & ".xml"

        If System.IO.File.Exists(strXmlFile) = False Then            ' 該当行のデータが無い場合
            strMsg = "該当の書込みデータは在りません。（書込み時のキーファイルが在りません）"
            Return strMsg
        End If

        objSR = New StreamReader(strXmlFile, New System.Text.UTF8Encoding(False))

        Select Case strType
            Case "_SITZ"
                objXml = New XmlSerializer(GetType(List(Of clsSITZ.ClsSITZ.Data_Key)))
                SITZdtKEY = New List(Of clsSITZ.ClsSITZ.Data_Key)
                SITZdtKEY = CType(objXml.Deserialize(objSR), List(Of clsSITZ.ClsSITZ.Data_Key))
                objSR.Close()

                strSQL = mod仕入.MakeMonitorSiireSQL(SITZdtKEY)

                If gobjSITZ.FncSQL_DataTable_EXEC(strSQL, gdtbMonitor) > 0 Then
                    If gintIniMATE = 2 Then
                        ' The report receives the receive time with "20" in front, turning a
                        ' yy/MM/dd HH:mm:ss value into one with a four-digit year.
                        rpt = New rptMonitor_Siire2(Format("20" & strRcvDateTime))
                    Else
                        rpt = New rptMonitor_Siire1(Format("20" & strRcvDateTime))
                    End If
                End If

            Case "_IDOT"
                objXml = New XmlSerializer(GetType(List(Of clsIDOT.ClsIDOT.Data_Key)))
                IDOTdtKEY = New List(Of clsIDOT.ClsIDOT.Data_Key)
                IDOTdtKEY = CType(objXml.Deserialize(objSR), List(Of clsIDOT.ClsIDOT.Data_Key))
                objSR.Close()

                strSQL = mod移動.MakeMonitorIdoSQL(IDOTdtKEY)

                If gobjSITZ.FncSQL_DataTable_EXEC(strSQL, gdtbMonitor) > 0 Then
                    rpt = New rptMonitor_Ido(Format("20" & strRcvDateTime))
                End If

            Case "_FURI"
                objXml = New XmlSerializer(GetType(List(Of clsIDOT.ClsIDOT.Data_Key)))
                FuridtKEY = New List(Of clsIDOT.ClsIDOT.Data_Key)
                FuridtKEY = CType(objXml.Deserialize(objSR), List(Of clsIDOT.ClsIDOT.Data_Key))
                objSR.Close()

                strSQL = mod在庫振替.MakeMonitorFuriSQL(FuridtKEY)

                If gobjSITZ.FncSQL_DataTable_EXEC(strSQL, gdtbMonitor) > 0 Then
                    rpt = New rptMonitor_Furi(Format("20" & strRcvDateTime))
                End If

            Case "_TANA"
                objXml = New XmlSerializer(GetType(List(Of clsTNAT.ClsTNAT.Data_Key)))
                TanadtKEY = New List(Of clsTNAT.ClsTNAT.Data_Key)
                TanadtKEY = CType(objXml.Deserialize(objSR), List(Of clsTNAT.ClsTNAT.Data_Key))
                objSR.Close()

                strSQL = mod棚卸.MakeMonitorTanaSQL(TanadtKEY)

                If gobjSITZ.FncSQL_DataTable_EXEC(strSQL, gdtbMonitor) > 0 Then
                    If gintIniMATE = 2 Then
                        rpt = New rptMonitor_Tana2(Format("20" & strRcvDateTime))
                    Else
                        rpt = New rptMonitor_Tana1(Format("20" & strRcvDateTime))
                    End If
                End If
        End Select

        ' rpt stays Nothing both when the query returns no rows and when the type matches none of
        ' the four cases. btn09 sets it to Nothing before calling so this test is meaningful.
        If rpt Is Nothing Then
            strMsg = "該当の書込みデータは在りませんでした。"
        End If

        Return strMsg
    End Function

    ''' <summary>
    ''' Proposes &lt;receive time&gt;&lt;type&gt;.pdf in the PDF folder, trimmed by fncAnyTrim. It
    ''' returns the chosen path after deleting any existing file there, or an empty string when
    ''' cancelled. The name comes from the selected row, not from strRcvFile.
    ''' </summary>
    Private Function GetSaveFileName(ByVal strRcvFile As String, ByVal strType As String) As String
        'PDFの出力ファイル名を取得する
        Dim strMsg As String = ""
        Dim strPdf As String = ""
        lblStatus.Text = ""

        With SaveFileDialog1
            .Title = "ＰＤＦファイル作成"
            .InitialDirectory = gstrIniPDF_PATH
            .FilterIndex = 1
            .RestoreDirectory = True
            .OverwritePrompt = True
            .FileName = fncAnyTrim(lsv履歴.SelectedItems(0).SubItems(9).Text & strType & ".pdf", Nothing)
            .Filter = "ＰＤＦファイル(*.pdf)|*.PDF"
        End With

        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            strPdf = SaveFileDialog1.FileName
            If IO.File.Exists(strPdf) Then
                IO.File.Delete(strPdf)
            End If
        End If

        Return strPdf
    End Function

    ''' <summary>
    ''' Writes the header, then one converted line per input line, appending to strDesFile. Any
    ''' exception, including a record too short for Make1LineCsv's first six fields, stops the loop,
    ''' leaves the lines already written, and shows a message.
    ''' </summary>
    Private Sub MakeCsvFile(ByVal strSocFile As String, ByVal strDesFile As String)
        'strSocFile : 入力ファイル(受信データ)
        'strDesFile : 出力ＣＳＶファイル(追記)
        Const cFieldName As String = _
                "区分,店舗,ﾊﾝﾃﾞｨｰ番号,汎用番号,商品ｺｰﾄﾞ,数量,年月日,時分秒,担当者,仕入先,帳合先,入力原価,入力売価, 部門ﾌﾗｸﾞ,"
        Dim strIn As String = ""
        Dim strOut As String = ""
        Dim strMsg As String = ""

        Try
            Using objReader As New StreamReader(strSocFile, System.Text.Encoding.Default)
                Using objWriter As StreamWriter = New StreamWriter(strDesFile, True, System.Text.Encoding.Default)
                    objWriter.WriteLine(cFieldName)
                    Do While objReader.EndOfStream = False
                        strOut = Make1LineCsv(objReader.ReadLine())
                        objWriter.WriteLine(strOut)
                    Loop
                End Using
            End Using
        Catch ex As Exception
            strMsg = "ＣＳＶファイルの作成に失敗しました。 " & ex.Message
            MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Cuts a fixed-width record into comma-separated fields using the Handy_B.xml widths in order,
    ''' replacing the first field with its kind name. The first six fields are always cut. From the
    ''' date onwards, output stops at the first field that would start at or past the record's end.
    ''' Example: widths 2 and 4 and a record starting "100123" give "棚卸,0123," as the first two
    ''' fields.
    ''' </summary>
    Private Function Make1LineCsv(ByVal str1Line As String) As String
        Dim intLen As Integer
        Dim intRowLen As Integer
        Dim intFrom As Integer
        Dim strOut As String = ""

        intRowLen = str1Line.Length
        intFrom = 0
        intLen = 0

        'RevNo4690 20161103 区分名追記
        intFrom += intLen
        ' Widths are strings in HandyIni and convert to Integer here under Option Strict Off.
        intLen = gudtMyIni.Xml桁数_区分
        strOut = strOut & GetKubunName(str1Line.Substring(intFrom, intLen)) & ","

        '店舗
        intFrom += intLen
        intLen = gudtMyIni.Xml桁数_店番
        strOut = strOut & str1Line.Substring(intFrom, intLen) & ","

        'ﾊﾝﾃﾞｨｰ番号
        intFrom += intLen
        intLen = gudtMyIni.Xml桁数_号機
        strOut = strOut & str1Line.Substring(intFrom, intLen) & ","

        '汎用番号
        intFrom += intLen
        intLen = gudtMyIni.Xml桁数_汎用
        strOut = strOut & str1Line.Substring(intFrom, intLen) & ","

        '商品ｺｰﾄﾞ
        intFrom += intLen
        intLen = gudtMyIni.Xml桁数_JAN
        strOut = strOut & str1Line.Substring(intFrom, intLen) & ","

        '数量
        intFrom += intLen
        intLen = gudtMyIni.Xml桁数_数量
        strOut = strOut & str1Line.Substring(intFrom, intLen) & ","

        '年月日
        intFrom += intLen
        intLen = gudtMyIni.Xml桁数_日付
        ' A record that ends before this field returns what has been built so far, so shorter
        ' records give fewer columns. Each field, including the last, is still followed by a
        ' comma.
        If intFrom >= intRowLen Then Return strOut
        strOut = strOut & str1Line.Substring(intFrom, intLen) & ","

        '時分秒
        intFrom += intLen
        intLen = gudtMyIni.Xml桁数_時刻
        If intFrom >= intRowLen Then Return strOut
        strOut = strOut & str1Line.Substring(intFrom, intLen) & ","

        '担当者
        intFrom += intLen
        intLen = gudtMyIni.Xml桁数_担当
        If intFrom >= intRowLen Then Return strOut
        strOut = strOut & str1Line.Substring(intFrom, intLen) & ","

        '仕入先
        intFrom += intLen
        intLen = gudtMyIni.Xml桁数_仕入先
        If intFrom >= intRowLen Then Return strOut
        strOut = strOut & str1Line.Substring(intFrom, intLen) & ","

        '帳合先
        intFrom += intLen
        intLen = gudtMyIni.Xml桁数_帳合先
        If intFrom >= intRowLen Then Return strOut
        strOut = strOut & str1Line.Substring(intFrom, intLen) & ","

        intFrom += intLen
        intLen = gudtMyIni.Xml桁数_原価
        If intFrom >= intRowLen Then Return strOut
        strOut = strOut & str1Line.Substring(intFrom, intLen) & ","

        intFrom += intLen
        intLen = gudtMyIni.Xml桁数_売価
        If intFrom >= intRowLen Then Return strOut
        strOut = strOut & str1Line.Substring(intFrom, intLen) & ","

        intFrom += intLen
        intLen = gudtMyIni.Xml桁数_部門FLG
        If intFrom >= intRowLen Then Return strOut
        strOut = strOut & str1Line.Substring(intFrom, intLen) & ","

        Return strOut
    End Function

    'RevNo4690 20161103 区分名追記
    Private Function GetKubunName(ByVal strKubun As String) As String
        ' Unknown codes keep その他. Unlike AppendFile's tally, 23 is named separately as 現金仕入 and 60
        ' as 売上明細.
        Dim strName As String = "その他"

        Select Case strKubun
            Case "10", "11"
                strName = "棚卸"
            Case "20"
                strName = "発注"
            Case "50"
                strName = "返品"
            Case "21", "22", "28", "29"
                strName = "仕入"
            Case "23"
                strName = "現金仕入"
            Case "40"
                strName = "移動出"
            Case "41"
                strName = "移動入"
            Case "60"
                strName = "売上明細"
            Case "71", "72", "73"
                strName = "会計行"
            Case "61", "69", "68"
                strName = "売上取消"
            Case "81"
                strName = "入荷"
            Case "82"
                strName = "出荷"
        End Select

        Return strName

    End Function

    ''' <summary>
    ''' Header fields alternate caption and value: store, terminal and staff values come from the
    ''' loaded initial settings.
    ''' </summary>
    Private Sub Init_HeadPanel()
        'ヘッドパネル設定
        CntHP.mcntHP_Init()
        CntHP.mcntHP_NAME(0) = "ハンディー 受信処理"
        CntHP.mcntHP_NAME(1) = gstrPGMID '識別用ＩＤ
        CntHP.mcntHP_NAME(2) = "Ver " & Me.ProductVersion
        CntHP.mcntHP_NAME(3) = "店舗番号:"
        CntHP.mcntHP_NAME(4) = gintIni店舗.ToString
        CntHP.mcntHP_NAME(5) = "端末番号:"
        CntHP.mcntHP_NAME(6) = gintIni端末.ToString
        CntHP.mcntHP_NAME(7) = "担当者:"
        CntHP.mcntHP_NAME(8) = glngIni担当者.ToString

        With Me
            .FormBorderStyle = Windows.Forms.FormBorderStyle.Fixed3D
            .lblPrnTitle.BorderStyle = BorderStyle.None
            .lblPrinter.BorderStyle = BorderStyle.None
            .lblPrnTitle.Visible = False
            .lblPrinter.Visible = False
            .Text = " "
        End With

    End Sub

    ''' <summary>
    ''' All working buttons start hidden and are made visible at the end of Shown, so nothing can be
    ''' clicked while startup runs. btn04_2 takes btn04's position, and it starts hidden because
    ''' blnContainK93 is still False at this point.
    ''' </summary>
    Private Sub Init_FuncPanel()


        'ファンクションキーパネル設定
        btn01.BackColor = Color.LightCoral
        btn01.ForeColor = Color.Black
        btn02.BackColor = Color.LightGray
        btn02.ForeColor = Color.Black
        btn03.BackColor = Color.LightPink
        btn03.ForeColor = Color.Red
        btn04.BackColor = gcolBフリー
        btn04.ForeColor = gcolFフリー
        btn05.BackColor = gcolBフリー
        btn05.ForeColor = gcolFフリー
        btn07.BackColor = gcolB変更
        btn07.ForeColor = gcolF変更
        btn09.BackColor = gcolB印字
        btn09.ForeColor = gcolF印字
        btn11.BackColor = Color.LightGray
        btn11.ForeColor = Color.Black

        btn02.Visible = False
        btn03.Visible = False
        btn04.Visible = False
        btn05.Visible = False
        btn07.Visible = False
        btn09.Visible = False
        btn11.Visible = False

        btn08.Visible = False
        lbl08.Visible = False
        btn04_2.Visible = If(btn04.Visible = False AndAlso blnContainK93, True, False)
        btn04_2.Location = btn04.Location
    End Sub

    ''' <summary>
    ''' Runs only while the table is still Nothing, so a later call keeps the existing rows and
    ''' columns. JAN is Int64 and KOSU is Decimal, so fncSetPrintData's string values are converted
    ''' on assignment. The default sort groups printed rows by kind, store, general number,
    ''' supplier, date and time.
    ''' </summary>
    Private Sub SetPrintColumns(ByRef dtbRcvData As DataTable)
        '印刷用の列要素を設定
        If Not dtbRcvData Is Nothing Then Exit Sub

        dtbRcvData = New DataTable()

        With gdtbHTdat.Columns
            .Add("KUBN", Type.GetType("System.String"))
            .Add("TENPO", Type.GetType("System.String"))
            .Add("HT_NUM", Type.GetType("System.String"))
            .Add("HANYOU", Type.GetType("System.String"))
            .Add("JAN", Type.GetType("System.Int64"))
            .Add("KOSU", Type.GetType("System.Decimal"))
            .Add("YYMMDD", Type.GetType("System.String"))
            .Add("HHMMSS", Type.GetType("System.String"))
            .Add("TANTO", Type.GetType("System.String"))
            .Add("SIIRE", Type.GetType("System.String"))
            '20161014 RevNo 4931 項目列 帳合先追加
            .Add("CYOUAI", Type.GetType("System.String"))
            .Add("GENKA", Type.GetType("System.String"))
            .Add("BAIKA", Type.GetType("System.String"))
            .Add("BUMON_FLG", Type.GetType("System.String"))
            .Add("JAN_NM", Type.GetType("System.String"))
            .Add("TENPO_NM", Type.GetType("System.String"))
            .Add("SIIRE_NM", Type.GetType("System.String"))
            .Add("HINBAN", Type.GetType("System.String"))
            .Add("COLOR", Type.GetType("System.String"))
            .Add("SSIZE", Type.GetType("System.String"))
        End With

        gdtbHTdat.DefaultView.Sort = "KUBN, TENPO, HANYOU, SIIRE, YYMMDD, HHMMSS"

    End Sub

    ''' <summary>
    ''' Loads a raw backup file into gdtbHTdat for printing, one row per line, adding names from the
    ''' masters. Each line gets a leading "A" before subToArrayHtFormat, matching the prefixed form
    ''' AppendFile writes. Returns the row count, or -1 after logging and showing an error; rows
    ''' added before the error stay in the table.
    ''' </summary>
    Private Function fncSetPrintData(ByVal strFileName As String) As Integer
        'Ht.dat をSetする  
        Dim intCount As Integer
        Dim objRow As DataRow
        Dim strMsg As String = ""
        Dim strSCode As String
        Dim strSTEN As String
        Dim strArray() As String
        Dim strSIIRE As String
        Dim strTenpo As String
        Dim strKubun As String = ""

        intCount = 0
        strSTEN = ""
        strSCode = ""
        strTenpo = ""
        strSIIRE = ""
        strArray = New String(13) {}
        gdtbHTdat.Clear()
        gblnUsePriceIn = False

        Try
            Using sr As New StreamReader(strFileName, System.Text.Encoding.Default)
                While (sr.Peek() <> -1)
                    subToArrayHtFormat("A" & sr.ReadLine, strArray)
                    objRow = gdtbHTdat.NewRow
                    strKubun = strArray(HtFldNum.区分)
                    objRow("KUBN") = strKubun
                    objRow("TENPO") = strArray(HtFldNum.店番)
                    objRow("HT_NUM") = strArray(HtFldNum.号機)

                    ' Kind 20 shows characters 2 to 7 of the general number as xx/xx/xx, e.g.
                    ' "12345678" becomes "34/56/78". Kinds 40 and 41 show two four-character
                    ' parts, e.g. "00010002" becomes "0001→0002". All other kinds are converted to
                    ' an integer, so a non-numeric value sends the whole load to the error path.
                    If strKubun = "20" Then
                        objRow("HANYOU") = strArray(HtFldNum.汎用).Substring(2, 2) _
                                            & "/" & strArray(HtFldNum.汎用).Substring(4, 2) _
                                            & "/" & strArray(HtFldNum.汎用).Substring(6, 2)
                    ElseIf strKubun = "40" Or strKubun = "41" Then
                        objRow("HANYOU") = strArray(HtFldNum.汎用).Substring(0, 4) _
                                            & "→" & strArray(HtFldNum.汎用).Substring(4, 4)
                    Else
                        objRow("HANYOU") = CInt(strArray(HtFldNum.汎用))
                    End If

                    objRow("JAN") = strArray(HtFldNum.商品)
                    objRow("KOSU") = strArray(HtFldNum.数量)
                    objRow("YYMMDD") = strArray(HtFldNum.日付)
                    objRow("HHMMSS") = strArray(HtFldNum.時刻)
                    objRow("TANTO") = strArray(HtFldNum.担当)
                    objRow("SIIRE") = strArray(HtFldNum.仕入)
                    objRow("CYOUAI") = strArray(HtFldNum.帳合)
                    '20170609 ＨＴ入出荷データーは帳合、原価、売価エラーデータ項目なし
                    If gintDataKeta >= 99 AndAlso strKubun = "20" Then
                        objRow("CYOUAI") = strArray(HtFldNum.部門FLG).Substring(1, 13)
                    End If
                    objRow("GENKA") = strArray(HtFldNum.原価)
                    objRow("BAIKA") = strArray(HtFldNum.売価)
                    '20121205 部門FLG追加
                    If String.IsNullOrEmpty(strArray(HtFldNum.部門FLG)) Then
                        objRow("BUMON_FLG") = ""
                    Else
                        objRow("BUMON_FLG") = strArray(HtFldNum.部門FLG).Substring(0, 1)   '部門FLG  Ver660
                    End If

                    If gintIniMATE = 2 Then
                        'MATE2 
                        Dim strHINBAN As String = ""
                        Dim strCOLOR As String = ""
                        Dim strSSIZE As String = ""
                        objRow("JAN_NM") = GetMATE2Info(strArray, strHINBAN, strCOLOR, strSSIZE)
                        objRow("HINBAN") = strHINBAN
                        objRow("COLOR") = strCOLOR
                        objRow("SSIZE") = strSSIZE
                    Else
                        '商品名称 
                        objRow("JAN_NM") = GetSyohnBumonName(strArray)
                    End If
                    '店舗マスター読込み
                    If strSTEN <> strArray(HtFldNum.店番) Then
                        With gobjTENPO
                            .mintKAISYA = gintIni会社
                            .mintCD = CInt(strArray(HtFldNum.店番))
                            If .fncTENPO_Check Then
                                strTenpo = gobjTENPO.mstrTENPO_Name
                            Else
                                strTenpo = "店舗 未登録"
                            End If
                        End With
                    End If
                    '20170523 ＣＮＶＳ追加 売上のデータにする時は変更の必要あり
                    objRow("TENPO_NM") = strTenpo

                    If strKubun = "21" Or strKubun = "22" Or _
                        strKubun = "50" Or strKubun = "23" Then
                        '仕入先マスター読込み
                        If String.IsNullOrWhiteSpace(strArray(HtFldNum.仕入)) Then strSIIRE = ""
                        ' The supplier lookup is likewise skipped for a repeated code. strSCode is
                        ' cleared whenever no supplier name was set, which forces a fresh lookup
                        ' on the next supplier line.
                        If (Not String.IsNullOrWhiteSpace(strArray(HtFldNum.仕入))) And strSCode <> strArray(HtFldNum.仕入) Then
                            With gobjSIIRE
                                .mintKAISYA = gintIni会社
                                .mintCD = CInt(strArray(HtFldNum.仕入))
                                If .fncSIIRE_Check() Then strSIIRE = gobjSIIRE.mstrSIIRE_Name Else strSIIRE = "仕入先 未登録"
                            End With
                        End If
                    Else
                        strSIIRE = ""
                    End If

                    objRow("SIIRE_NM") = strSIIRE
                    strSTEN = strArray(HtFldNum.店番)
                    strSCode = If(strSIIRE = "", "", strArray(HtFldNum.仕入))

                    '20170109 RevNO 5353 不正な仕入価格のデータが混在する場合の改良
                    If Not gblnUsePriceIn And gintDataKeta >= 86 AndAlso (0 < CDec(strArray(HtFldNum.原価)) Or 0 < CInt(strArray(HtFldNum.売価))) Then
                        gblnUsePriceIn = True
                    End If

                    gdtbHTdat.Rows.Add(objRow)      '20121129
                    intCount = intCount + 1
                End While
            End Using
        Catch ex As Exception

            intCount = -1
            strMsg = "データ取込みでエラーが発生しました。" & vbCrLf & _
                        "      処理を中止します"
            gobjCommDB.psbログ出力ERR(gstrPGMID, strMsg, Nothing)
            MessageBox.Show(strMsg, "確認", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return intCount

    End Function

    ''' <summary>
    ''' A last field starting with "1" marks the product code as a department code, which is looked
    ''' up in the department master. Otherwise the product master is read by company, store and
    ''' code. The 未登録 text is returned when the lookup fails.
    ''' </summary>
    Private Function GetSyohnBumonName(ByVal strRowData() As String) As String
        '商品マスターを読込み 名称を取得する

        Dim strMei As String = ""
        If Not String.IsNullOrEmpty(strRowData(HtFldNum.部門FLG)) AndAlso strRowData(HtFldNum.部門FLG).Substring(0, 1) = "1" Then      '部門FLG=1なら部門取得   Ver660
            strMei = "部門 未登録"
            gobjBUMON.mintKaisya = gintIni会社
            gobjBUMON.mintCd = CInt(strRowData(HtFldNum.商品))
            If gobjBUMON.fncBumon_Check() Then
                strMei = gobjBUMON.mstrBumon_Name
            End If
        Else
            strMei = "商品 未登録"
            With gobjSYOHN
                .mintKaisya = gintIni会社
                .mintTenpo = CInt(strRowData(HtFldNum.店番))
                .mlngCd = CLng(strRowData(HtFldNum.商品))                                               '商品名称取得
            End With
            If gobjSYOHN.fncSyohn_Check_NoDelete() Then
                strMei = gobjSYOHN.mstrSyohn_Name
            End If
        End If

        Return strMei

    End Function

    ''' <summary>
    ''' Reads the product by company, store and code and returns its name, passing product number,
    ''' colour and size back through the ByRef arguments. Only a record with DELDATE 0 fills
    ''' anything; otherwise the name is empty and the ByRef values keep what the caller passed. When
    ''' the name-type flags are False, colour and size come from the gdtbCOLOR and gdtbSIZE tables
    ''' loaded in Shown.
    ''' </summary>
    Private Function GetMATE2Info(ByVal strRowData() As String, _
                                    ByRef strHINBAN As String, _
                                    ByRef strCOLOR As String, _
                                    ByRef strSIZE As String) As String
        Dim strMei As String = ""
        Dim blnRcode As Boolean

        gobjSYOHN.sub商品_Clear_All()

        With gobjSYOHN.mudtSYOHN(0)
            .mintKAISYA = gintIni会社
            .mintTENPO = CInt(strRowData(HtFldNum.店番))
            .mlngCD = CLng(strRowData(HtFldNum.商品))
        End With
        blnRcode = gobjSYOHN.fnc商品_get()
        If blnRcode Then
            If gobjSYOHN.mudtSYOHN(0).mintDELDATE = 0 Then
                strMei = gobjSYOHN.mudtSYOHN(0).mstrNM
                strHINBAN = gobjSYOHN.mudtSYOHN(0).mstrHINBAN

                If gblnColorNameType Then
                    strCOLOR = gobjSYOHN.mudtSYOHN(0).mstrCOLOR
                Else
                    strCOLOR = fncGetNM_MyTable(gdtbCOLOR, gobjSYOHN.mudtSYOHN(0).mintCOLONO)
                End If

                If gblnSizeNameType Then
                    strSIZE = gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                Else
                    strSIZE = fncGetNM_MyTable(gdtbSIZE, gobjSYOHN.mudtSYOHN(0).mintSIZENO)
                End If
            End If
        End If

        Return strMei
    End Function

    ''' <summary>
    ''' Returns the second comma-separated item of Xml帳合先, e.g. "1,2" gives 2. Returns -1 when the
    ''' file is missing, and -2 for any other failure, including a value with no comma or a
    ''' non-numeric second item.
    ''' </summary>
    Private Function fncGetUseCYOUAI() As Integer
        'RevNo4697
        'H0302MT_仕入入力.xmlから帳合先の設定を読込む
        Const C_PROG_ID As String = "H0302MT_仕入入力.xml"

        Dim strFileName As String
        Dim objEnc As System.Text.Encoding
        Dim objXml As XmlSerializer
        Dim udtXml As XmlData
        Dim intUseCYOUAI As Integer

        strFileName = System.Windows.Forms.Application.StartupPath & "\INI\" & C_PROG_ID
        objEnc = System.Text.Encoding.GetEncoding("Shift_JIS")
        objXml = New XmlSerializer(GetType(XmlData))
        intUseCYOUAI = 0

        '読込み
        Try
            Dim s() As String

            Using objSR As New StreamReader(strFileName, objEnc)
                udtXml = CType(objXml.Deserialize(objSR), XmlData)
            End Using

            s = Split(udtXml.Xml帳合先, ",")

            intUseCYOUAI = s(1)

        Catch ex As System.IO.FileNotFoundException

            Return -1

        Catch ex As Exception

            Return -2

        End Try

        Return intUseCYOUAI


    End Function

    ''' <summary>
    ''' Fills mdtbErrdat from a comma-separated error file. Kinds 11 and 21 are folded into 10 and
    ''' 22 before naming, so their rows group together under the KUBUN sort. Fields are read by
    ''' index up to 12, so each line must have at least 13 fields.
    ''' </summary>
    Private Sub subToViewFromFile(ByVal strFileName As String)
        'RevNo5225 20170419
        'エラーデータ表示用 Datatable mdtbErrdatにセットする
        Dim strRow As String
        Dim strKubun As String


        If mdtbErrdat.Columns.Count = 0 Then
            With mdtbErrdat
                .Columns.Add("KUBUN")
                .Columns.Add("KUBUN_NM")
                .Columns.Add("TENBAN")
                .Columns.Add("HANYOU")
                .Columns.Add("JAN")
                .Columns.Add("KOSUU")
                .Columns.Add("YYMMDD")
                .Columns.Add("NM")
                .Columns.Add("BIKOU")
                .Columns.Add("TENPO_NAME")
                .Columns.Add("ETC")
            End With
        End If
        mdtbErrdat.Rows.Clear()

        Using objFileReader As New StreamReader(strFileName, System.Text.Encoding.Default)
            While objFileReader.EndOfStream = False
                strRow = objFileReader.ReadLine()
                Dim s() As String
                Dim objNewRow As DataRow
                s = Split(strRow, ",")
                objNewRow = mdtbErrdat.NewRow
                strKubun = s(0)
                If strKubun = "11" Then strKubun = "10"
                If strKubun = "21" Then strKubun = "22"
                objNewRow.Item("KUBUN") = strKubun

                Select Case strKubun
                    Case "10"
                        objNewRow.Item("KUBUN_NM") = "棚卸"
                    Case "20"
                        objNewRow.Item("KUBUN_NM") = "発注"
                    Case "21", "22", "28", "29"
                        objNewRow.Item("KUBUN_NM") = "検品"
                    Case "23"
                        objNewRow.Item("KUBUN_NM") = "現金検品"
                    Case "30", "31"
                        objNewRow.Item("KUBUN_NM") = "売変"
                    Case "40"
                        objNewRow.Item("KUBUN_NM") = "移動 出"
                    Case "41"
                        objNewRow.Item("KUBUN_NM") = "移動 入"
                    Case "50"
                        objNewRow.Item("KUBUN_NM") = "返品"
                    Case "53"
                        objNewRow.Item("KUBUN_NM") = "現金返品"
                    Case "60"
                        objNewRow.Item("KUBUN_NM") = "売上明細"
                    Case "81"
                        '20161004 RevNo ・入出対応 : 入荷時の表示名称
                        objNewRow.Item("KUBUN_NM") = "入荷"
                    Case "82"
                        '20161005 RevNo4848 入出対応 : 出荷時の表示名称
                        objNewRow.Item("KUBUN_NM") = "出荷"
                    Case "90"
                        objNewRow.Item("KUBUN_NM") = "ラベル印字"
                    Case "91"
                        objNewRow.Item("KUBUN_NM") = "廃棄"
                    Case "92"
                        objNewRow.Item("KUBUN_NM") = "棚番更新"
                    Case "99"
                        objNewRow.Item("KUBUN_NM") = "業者発注"
                    Case Else
                        objNewRow.Item("KUBUN_NM") = "その他"
                End Select
                objNewRow.Item("TENBAN") = s(1)
                objNewRow.Item("HANYOU") = s(3)
                objNewRow.Item("JAN") = s(4)
                objNewRow.Item("KOSUU") = s(5)
                objNewRow.Item("YYMMDD") = s(6)
                objNewRow.Item("BIKOU") = s(10)
                objNewRow.Item("TENPO_NAME") = s(11)
                objNewRow.Item("NM") = s(12)
                objNewRow.Item("ETC") = s(9)

                mdtbErrdat.Rows.Add(objNewRow)

            End While
        End Using

        ' Setting the sort on DefaultView also orders btn05's report, which binds the same view.
        mdtvHTdat = mdtbErrdat.DefaultView
        mdtvHTdat.Sort = "KUBUN, TENBAN "

    End Sub


#Region " 受信データ用ヘッダーXML 構造体 :ReaderのDoc読込用 "
    ''' <summary>
    ''' Shape of Handy_B.xml as read by XmlSerializer in fncReadHandyIni. Every value is a string,
    ''' so the width fields are checked with IsNumeric before being summed. The widths are used in
    ''' record order, because Make1LineCsv cuts fields in this sequence.
    ''' </summary>
    Public Structure HandyIni
        Dim XmlMyPrinter As String
        Dim Xml入出荷 As String
        '20121002 通信設定 追加
        Dim XmlPort As String
        Dim XmlBaudRate As String
        Dim XmlModem As String
        Dim XmlErrOK As String
        '20121003 レイアウト追加
        Dim Xml桁数_区分 As String
        Dim Xml桁数_店番 As String
        Dim Xml桁数_号機 As String
        Dim Xml桁数_汎用 As String
        Dim Xml桁数_JAN As String
        Dim Xml桁数_数量 As String
        Dim Xml桁数_日付 As String
        Dim Xml桁数_時刻 As String
        Dim Xml桁数_担当 As String
        Dim Xml桁数_仕入先 As String
        Dim Xml桁数_帳合先 As String
        Dim Xml桁数_原価 As String
        Dim Xml桁数_売価 As String
        Dim Xml桁数_部門FLG As String
        '20121205 部門フラグ追加、データフォーマットの最終項目に"1":部門  Ver660
    End Structure

    ''' <summary>
    ''' Shape of the purchase-entry ini read by fncGetUseCYOUAI; only Xml帳合先 is used here.
    ''' </summary>
    Public Structure XmlData
        Dim Xml名称 As String
        Dim XmlTitle As String
        Dim XmlMyPrinter As String
        Dim Xml区分 As String
        Dim Xml委託仕入 As String
        Dim Xml特売仕入 As String
        Dim Xml伝票印刷 As String
        Dim Xml店舗 As String
        Dim Xml仕入先 As String
        Dim Xml担当者 As String
        Dim Xml備考 As String
        Dim Xml帳合先 As String
        Dim Xml処理日付 As String
        Dim Xml伝票日付 As String
        Dim Xml伝票番号 As String
    End Structure
#End Region
End Class
