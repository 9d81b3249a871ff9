''' <summary>
''' Collects the rows of one receiving or shipping slip in memory and writes them to the database as
''' one batch. fncAdd入出荷 is called once per input row, and fnc入出荷_1伝票_Insert is then called once for
''' the whole slip. The insert retries, flags the input rows only on success, logs the outcome and
''' ends by emptying both lists, so the next slip starts from nothing.
''' </summary>
Module mod入出荷

    Dim mudtKey As clsHTTZM.Data_Key                '// 構造体(データを含む形）
    Dim mlstM As New List(Of clsHTTZM.Data_M)       '// 構造体のリスト(明細部)
    Dim mlstRecNum As New List(Of Long)             '// トランの行№(C)保存域

    '//========================================================================
    '// 機能     :   入出荷データの追加
    '//
    '//
    '// 戻り値   :   0=正常end
    '//------------------------------------------------------------------------
    '// 機能説明 :   mlst***にメモリー登録していく
    '//
    '//
    '//========================================================================
    Public Function fncAdd入出荷(ByVal strRowData() As String) As Integer

        fncAdd入出荷 = 0

        Dim strBuf As String             'debug用

        strBuf = fncMake1Line(strRowData)

        Dim udtHeader As New clsHTTZM.Data_M
        Dim intJDATE As Integer
        Dim intKUBN As Integer

        intJDATE = 0
        intKUBN = 1
        ' 区分 defaults to 1, and only the code "82" makes it 2; the insert routine logs 2 as
        ' shipping (出荷).
        If strRowData(HtFldNum.区分) = "82" Then intKUBN = 2

        '//KEYセット
        mudtKey.intKAISYA = gintIni会社
        ' The key is rewritten on every row, so the slip is inserted under the store of the last
        ' row added.
        mudtKey.intTENPO = CInt(strRowData(HtFldNum.店番))
        mudtKey.intS_DATE = gintPC処理日

        '//明細セット
        udtHeader.intGYO = 0
        udtHeader.intKUBN = intKUBN                 '//  区分
        udtHeader.intGYO = 0                        '//  行№
        udtHeader.intDENP = CInt(strRowData(HtFldNum.汎用))     '//  伝票№
        udtHeader.lngJAN = CLng(strRowData(HtFldNum.商品))      '//  JAN-CD
        udtHeader.decKOSU = CDec(strRowData(HtFldNum.数量))     '//  個数

        udtHeader.intKOSI = 0                       '//  呼出詳細区分
        udtHeader.intHTNO = CInt(strRowData(HtFldNum.号機))     '//  発注№

        ' Zero-quantity rows add no detail, but their record number is still kept below, so they
        ' are flagged along with the rest when the slip inserts.
        If udtHeader.decKOSU <> 0 Then              '// 個数が入っている時
            mlstM.Add(udtHeader)                    '// １明細、メモリに登録
        End If

        mlstRecNum.Add(glngNowRecNum)               '//  行№(C)用

    End Function
    '//========================================================================
    '// 機能     :   入出荷データの追加１伝票単位
    '//
    '//
    '// 戻り値   :   True =正常end
    '//------------------------------------------------------------------------
    '// 機能説明 :   一伝票単位のInsert
    '//
    '//
    '//========================================================================
    Public Function fnc入出荷_1伝票_Insert() As Boolean

        fnc入出荷_1伝票_Insert = False

        Dim objDB As New clsHTTZM(gobjCommDB)
        Dim intInsCnt As Integer
        Dim strLogKubunMsg As String = "入荷"
        Dim intLogInsertCount As Integer                '件数


        '//Insert用変数セット(クラス変数のセット)
        objDB.glstData = mlstM
        objDB.gudtKey = mudtKey

        '//Insert実行()
        For intInsCnt = 1 To 3

            ' The loop makes up to three attempts and waits five seconds after a failed first or
            ' second try. On exit, intInsCnt holds the attempt that ended the loop: 1 for a
            ' first-try success, 3 after three failures.
            fnc入出荷_1伝票_Insert = objDB.Insert()

            If fnc入出荷_1伝票_Insert Or intInsCnt = 3 Then Exit For

            Threading.Thread.Sleep(5000)        'FOR_ERR_次のinsertまで、５秒休止
        Next intInsCnt


        If fnc入出荷_1伝票_Insert = True Then
            ' On failure the rows stay unflagged and the detail count is added to the global
            ' failure tally.
            fncReWriteFlg_C(mlstRecNum)     '入力済フラグY(C)へのReWrite()
        Else
            '書込失敗件数のカウント
            gint書込失敗件数 += objDB.glstData.Count

        End If

        '//================ＬＯＧ処理 開始============================
        Dim m As clsHTTZM.Data_M

        ' The label follows the first detail's 区分. A value of 2 gives 出荷, any other value keeps
        ' 入荷, and a slip whose quantities were all zero is logged as 入出荷.
        If mlstM.Count > 0 Then
            m = mlstM.Item(0)
            If m.intKUBN = 2 Then strLogKubunMsg = "出荷"
        Else
            strLogKubunMsg = "入出荷"
        End If

        intLogInsertCount = objDB.glstData.Count
        ' Counts and record numbers are all read before the lists are cleared just below, so the
        ' clear must stay last.
        subPutLog(strLogKubunMsg & "Insert Ret=" & fnc入出荷_1伝票_Insert.ToString & "  リトライ回数=" & intInsCnt.ToString & "  明細件数=" & intLogInsertCount.ToString)

        '//================ＬＯＧ処理 終了============================

        subClear入出荷()

    End Function
    '//========================================================================
    '// 機能     :   メモリーリストのクリア
    '//
    '//
    '// 戻り値   :  なし
    '//------------------------------------------------------------------------
    '// 機能説明 :
    '//
    '//
    '//========================================================================
    Public Sub subClear入出荷()

        If mlstM IsNot Nothing Then
            mlstM.Clear()
        End If

        If mlstRecNum IsNot Nothing Then
            mlstRecNum.Clear()
        End If

    End Sub
End Module
