''' <summary>
''' Turns handheld-terminal sales files into sales records. Syori_UriageHT reads fixed-width lines
''' and picks a handler by each line's first two characters, building item rows in mlstM, loose-item
''' rows in mlstBara and total rows in mlstT, then passes them to subCheckExistsInsert when a
''' voucher closes, breaks or the file ends. Type 60 lines are items; 61 lines carry a subtotal
''' discount, intermediate totals or the final total; 71 to 73 lines are standalone collection rows.
''' On a final 61 line the discount is spread over the items, tax-excluded amounts are nudged to
''' match the header tax, and loose-item amounts are realigned with their master item, in that
''' order. All parsers write into one shared 33-slot field array, and rejected lines are logged and
''' counted in global counters, some also going to an error file.
''' </summary>
Module mod売上HT
    'ハンディー売上データ処理】ハンディー搬入データから、売上データを作成する（レジデータについては、既存プログラム（伝票変換MH）により処理）
    Private mlstM As New List(Of clsURTZ.ClsURTZ.Data_M)
    ''' <summary>
    ''' Loose-item rows derived from items whose intMKUBN is 1, linked back to their item by
    ''' intLine.
    ''' </summary>
    Private mlstBara As New List(Of clsURTZ.ClsURTZ.Data_M)
    ''' <summary>
    ''' Total and collection rows built from 61 and 71 to 73 lines through subSetGoukeiData.
    ''' </summary>
    Private mlstT As New List(Of clsURTZ.ClsURTZ.Data_T)

    ''' <summary>
    ''' 売上（ハンディー下取り）
    ''' </summary>
    ''' <param name="strFileName">処理対象ファイル名</param>
    Public Sub Syori_UriageHT(ByVal strFileName As String)

        ' True while a voucher is open, from its first 60 or 61 line until a final total or a 71
        ' to 73 line closes it; used to detect a voucher number change without a closing total.
        Dim blnE_YN As Boolean      '返金有無
        Dim decT As Decimal         '釣銭額　（61の内容により設定）
        ' Amount read from the current 61 line, used to decide whether it is the subtotal-discount
        ' line.
        Dim decGoukei66 As Decimal
        ' Subtotal discount class passed to subSetFieldGoukei_0: "1" or "6" by the discount line's
        ' class character, otherwise "0".
        Dim intSelect_YN_73_96 As String
        Dim iRec60 As Integer
        Dim strLine As String
        ' Shared field array with indices 0 to 32; each parser overwrites only the slots it sets,
        ' so other slots keep the previous line's values.
        Dim strRowData(32) As String
        Dim strIN_DATA As String
        Dim strERR_DATA As String
        Dim strID As String
        Dim strFileInfo As String
        Dim strResult As String
        Dim strNOW As String
        Dim intCols As Integer  '行の桁数
        Dim strChk1 As String   '行の区分判別用
        ' Voucher number of the open voucher, compared with each new 60 or 61 line to find a
        ' break.
        Dim strY As String      '異常売上ﾃﾞｰﾀ通知用の伝票番号退避
        ' Subtotal discount of the open voucher, taken from the first 61 line with a positive
        ' amount while this is still 0.
        Dim decT_MK As Decimal = 0
        Dim strErrMsg As String
        '
        'ファイルデータを読み込む
        strLine = ""
        intCols = 0
        decGoukei66 = 0
        iRec60 = 0
        strY = ""
        blnE_YN = False
        intSelect_YN_73_96 = "0"
        decT_MK = 0

        decT = 0
        ' The folder and file name pair is used only to identify the file in log messages.
        Dim fi As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(strFileName)
        strFileInfo = fi.Directory.Name & "\" & fi.Name '処理対象ファイル名セット
        strErrMsg = ""
        strChk1 = ""

        'エラーファイルが存在する場合はその前に全て消しておく。
        strERR_DATA = Application.StartupPath & C_DIR_HANDY & "\HtErr.dat"
        If My.Computer.FileSystem.FileExists(strERR_DATA) = True Then
            My.Computer.FileSystem.DeleteFile(strERR_DATA)
        End If

        Dim iBlock As Integer = 0

        frmToDB.lblResultMsg.Text = "ハンディー売上データ処理開始・・・" & vbCrLf & _
                                    strFileName
        'DB書込みデータクリア
        mlstM.Clear()
        mlstBara.Clear()
        mlstT.Clear()
        'DB書込みデータ作成
        Try
            ' Lines are decoded with the system default encoding, while their length below is
            ' measured in Shift_JIS bytes.
            Using sr As New System.IO.StreamReader(strFileName, System.Text.Encoding.Default)
                Do While sr.Peek() <> -1
                    strLine = sr.ReadLine	'１行読み込み
                    ' Byte count, not character count: a double-byte character counts as 2.
                    intCols = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strLine)
                    ' With gintOfsetTanto at 0 a line must be exactly 113 bytes; any other length
                    ' is logged, counted as invalid and skipped without being parsed.
                    If intCols <> 113 + gintOfsetTanto Then         '１行の桁数チェック
                        strID = "●異常売上ﾃﾞｰﾀ。１行の桁数が不正、  桁数=" & intCols.ToString & "  ﾌｧｲﾙ名=" & strFileInfo
                        Call subPutLog(strID)                           '異常ログ作成
                        frmToDB.lblResultMsg.Text = strID
                        gint内容不正件数_売上 += 1
                    Else
                        ' Lines with a valid length but a code other than 60, 61 or 71 to 73 are
                        ' skipped without being counted.
                        strChk1 = strLine.Substring(0, 2)
                        If strChk1 = "71" Or strChk1 = "72" Or strChk1 = "73" Then
                            '取扱区分（摘要行）をワークにセット
                            gint対象件数_売上 += 1
                            ' A 71 to 73 line forms one collection row on its own and is written
                            ' out at once with True, then the voucher state is cleared.
                            subSetFieldGoukei_準備回収最終(strLine, strRowData)
                            Call subSetGoukeiData(strRowData, mlstT)
                            Call subCheckExistsInsert(strFileInfo, mlstM, mlstBara, mlstT, True)

                            blnE_YN = False     '返金有無クリア
                            decT_MK = 0
                            decGoukei66 = 0
                            intSelect_YN_73_96 = "0"
                        ElseIf strChk1 = "60" Then
                            gint対象件数_売上 += 1

                            ' The return value is not used; only the field array matters here.
                            fncSetFieldMeisai(strLine, strRowData)
                            ' A 60 line with a new voucher number while a voucher is open means
                            ' the previous voucher got no closing total, so its rows are written
                            ' out before this line's item is added.
                            If blnE_YN = True AndAlso strY <> strRowData(Field_M.DENP) Then        '前回の明細行より伝票番号が異なる
                                strID = "●異常売上ﾃﾞｰﾀ。合計行なしで異なる伝票番号の明細行となる、  伝票番号=" & strY & "  ﾌｧｲﾙ名=" & strFileInfo
                                Call subPutLog(strID)                                           '異常ログ作成
                                frmToDB.lblResultMsg.Text = strID
                                Call subCheckExistsInsert(strFileInfo, mlstM, mlstBara, mlstT, False)  'DBへ前データを書き出し
                                gint内容不正件数_売上 += 1
                            End If


                            strY = strRowData(Field_M.DENP)        '伝票番号退避
                            blnE_YN = True

                            ' An empty result means the item was accepted; otherwise the text is
                            ' the reason written to the error file.
                            strErrMsg = fncSetMeisaiData(strRowData, mlstM)

                            If strErrMsg = "" Then
                                ' Looks at the newest mlstM entry; only items with intMKUBN 1 and
                                ' a non-zero quantity get loose-item rows.
                                If mlstM(mlstM.Count - 1).intMKUBN = 1 And mlstM(mlstM.Count - 1).decKOSU <> 0 Then
                                    '該当商品の枝番とJANすべてに該当する情報を作成する

                                    'バラ商品情報をMasterを検索し書き込む
                                    '個数0の場合はJANは書き込まれないので不要
                                    Dim iBara As Integer = fncAdd売上バラ(mlstM(mlstM.Count - 1), mlstBara, CInt(strRowData(Field_M.TENPO)))
                                    'バラ商品マスタが存在しない場合はエラー
                                    If iBara < 0 Then
                                        ' A negative result from fncAdd売上バラ means no loose-item
                                        ' master was found for this item.
                                        strID = "●異常売上ﾃﾞｰﾀ。バラ商品情報 無し。  JAN=" & strRowData(Field_M.JAN) & "  部門番号=" & strRowData(Field_M.BUMON) & "  伝票番号=" & strY & "  ﾌｧｲﾙ名=" & strFileInfo
                                        subPutLog(strID)                '異常ログ作成
                                        frmToDB.lblResultMsg.Text = strID
                                        Call subAppendErrFile_売上(strRowData, "バラ商品無し", " ", " ")
                                        gint内容不正件数_売上 += 1
                                    End If
                                End If
                            Else
                                strID = "●異常売上ﾃﾞｰﾀ。商品ｺｰﾄﾞ 又は 部門ｺｰﾄﾞ 無し。  JAN=" & strRowData(Field_M.JAN) & "  部門番号=" & strRowData(Field_M.BUMON) & "  伝票番号=" & strY & "  ﾌｧｲﾙ名=" & strFileInfo
                                subPutLog(strID)                '異常ログ作成
                                frmToDB.lblResultMsg.Text = strID
                                Call subAppendErrFile_売上(strRowData, strErrMsg, " ", " ")
                                gint内容不正件数_売上 += 1
                            End If

                            ' Any item line resets the discount detection, so a following 61 line
                            ' with a positive amount is again read as the subtotal discount.
                            decGoukei66 = 0     '返金判定用クリア
                            decT_MK = 0 : intSelect_YN_73_96 = "0"

                        ElseIf strChk1 = "61" Then
                            ' The voucher number sits at characters 9 to 12 in 61 lines as in 60
                            ' lines; a mismatch writes out the open voucher before this line is
                            ' handled.
                            If blnE_YN = True AndAlso strY <> strLine.Substring(9, 4) Then
                                strID = "●異常売上ﾃﾞｰﾀ。異なる伝票番号の合計行となる、  伝票番号=" & strY & "  ﾌｧｲﾙ名=" & strFileInfo
                                subPutLog(strID)                '異常ログ作成
                                frmToDB.lblResultMsg.Text = strID
                                ' strRowData still holds the fields of the last parsed line here,
                                ' so the error record is built from that line's fields.
                                Call subAppendErrFile_売上(strRowData, "伝票番号が明細と異なる", " ", " ")
                                gint内容不正件数_売上 += 1
                                Call subCheckExistsInsert(strFileInfo, mlstM, mlstBara, mlstT, False)

                                decGoukei66 = 0
                                decT_MK = 0 : intSelect_YN_73_96 = "0"
                            End If

                            strY = strLine.Substring(9, 4)
                            blnE_YN = True
                            ' The 9-character amount at offset 78 plus the offset setting; a
                            ' non-numeric value throws and ends reading through the Catch below.
                            decGoukei66 = CDec(strLine.Substring(78 + gintOfsetTanto, 9))
                            ' Only the first positive 61 amount of a voucher is kept as the
                            ' subtotal discount; the line adds no row by itself.
                            If decGoukei66 > 0 And decT_MK = 0 Then
                                decT_MK = decGoukei66

                                ' The class character picks the discount class: "9" gives "1", "8"
                                ' gives "6", anything else keeps "0".
                                If strLine.Substring(77 + gintOfsetTanto, 1) = "9" Then
                                    intSelect_YN_73_96 = "1"
                                ElseIf strLine.Substring(77 + gintOfsetTanto, 1) = "8" Then
                                    intSelect_YN_73_96 = "6"
                                End If
                            ElseIf strLine.Substring(103 + gintOfsetTanto, 1) = "1" Then
                                ' decT gets the amount at characters 51 to 59, which also splits
                                ' the total row when the class character is "1".
                                decT = fncSetFieldGoukei_Last(strLine, strRowData)
                                Call subSetGoukeiData(strRowData, mlstT)

                                ' A separate negative row is added only when that amount is
                                ' non-zero and the class is not "1", since class "1" already
                                ' carries it inside the total row.
                                If decT <> 0 And strLine.Substring(77 + gintOfsetTanto, 1) <> "1" Then
                                    subSetFieldGoukei_返金(strLine, strRowData)
                                    Call subSetGoukeiData(strRowData, mlstT)
                                End If

                                ' Must come after the total rows above: it rewrites the items in
                                ' mlstM using the held discount before the voucher is written out.
                                subSetFieldGoukei_0(strLine, strRowData, mlstM, decT_MK, intSelect_YN_73_96)
                                Call subSetGoukeiData(strRowData, mlstT)
                                Call subCheckExistsInsert(strFileInfo, mlstM, mlstBara, mlstT, False)

                                blnE_YN = False     '返金有無クリア
                                decT_MK = 0
                                decGoukei66 = 0
                                intSelect_YN_73_96 = "0"
                            Else
                                ' Any other 61 line becomes an intermediate total row with its
                                ' amount in field 14.
                                Call subSetFieldGoukei_T(strLine, strRowData)
                                Call subSetGoukeiData(strRowData, mlstT)
                            End If
                        End If
                    End If
                Loop
            End Using

        Catch ex As Exception
            ' An exception stops reading the rest of the file; rows already collected are still
            ' written out below.
            strID = "▲売上処理 異常。  ﾌｧｲﾙ名=" & strFileInfo & "  異常内容=" & ex.Message
            subPutLog(strID)
            frmToDB.lblResultMsg.Text = strID
            gint内容不正件数_売上 += 1

        End Try

        'DBへの書込み本処理（商品変換、商品問合せ後）

        Call subMoveToBackDir(strFileName)

        ' Writes out whatever is left, such as a voucher whose final total line never came.
        If 0 < mlstM.Count Or 0 < mlstT.Count Then
            Call subCheckExistsInsert(strFileInfo, mlstM, mlstBara, mlstT, False)
        End If

        'オーナ側に戻すべきデータの作成
        strResult = "正常"
        ' Keeps the last four digits of the processing-day value and inserts a slash between the
        ' two pairs, then appends the current time.
        strNOW = Format(gintPC処理日 Mod 10000, "00/00") & " " & Format(Now, "HH:mm")
        ' These counters are not reset in this method, so counts already held before the call also
        ' turn the result to △.
        If gint内容不正件数_売上 > 0 Or gint書込失敗件数_売上 > 0 Then
            strResult = "△"
        End If
        ' Only the name part of the path is used, so this still works after the file has been
        ' moved to Data_Bak.
        strIN_DATA = My.Computer.FileSystem.GetFileInfo(strFileName).Name
        Call subReMake履歴(strNOW, strResult, strIN_DATA)

        'エラーがあった場合エラーファイルをコピー
        strERR_DATA = Application.StartupPath & C_DIR_HANDY & "\HtErr.dat"
        If My.Computer.FileSystem.FileExists(strERR_DATA) = True Then
            Dim strOutPath As String
            ' 取込み元と同諸元のファイル名
            strOutPath = gstrAPL_PATH & C_DIR_HANDY & "\Data_Bak\E" & strIN_DATA
            ' The copy takes the input file name with an E prefix and overwrites any earlier copy.
            My.Computer.FileSystem.CopyFile(strERR_DATA, strOutPath, True)
        End If

    End Sub

    ''' <summary>
    ''' 明細行の項目設定
    ''' </summary>
    ''' <param name="str1Line">処理対象行</param>
    ''' <param name="strFields">GetFieldsメソッドで取り出された値の配列</param>
    ''' <remarks></remarks>
    Function fncSetFieldMeisai(ByVal str1Line As String, ByVal strFields() As String) As Decimal
        ' Parses a 60 item line into fields 0 to 32 and returns the line amount net of the column
        ' read as decM only when field 15 is "2", otherwise 0.
        Dim decU As Decimal
        Dim decG As Decimal
        Dim decM As Decimal
        Dim decT As Decimal
        Dim decURKENS As Decimal
        Dim intBUMON As Integer
        Dim decTBRUI As Decimal
        ' Line amount, the amount at the offset column and quantity are fixed-width numeric text;
        ' a non-numeric value throws to the caller.
        decU = CDec(str1Line.Substring(55, 9))                  '売上額
        decM = CDec(str1Line.Substring(78 + gintOfsetTanto, 9)) '原価
        decG = CDec(str1Line.Substring(50, 5))                  '個数
        decT = 0
        intBUMON = CInt(str1Line.Substring(46, 4)) '部門CD
        decTBRUI = 0
        decURKENS = 0
        ' Per-unit values are computed only for a non-zero quantity; with quantity 0 both stay 0.
        ' Example: amount 1000, offset amount 100, quantity 3 gives decT 300 and decURKENS 333.33,
        ' later cut to 333 by Int.
        If decG <> 0 Then
            decT = (decU - decM) / decG
            decURKENS = decU / decG
        End If

        strFields(0) = str1Line.Substring(0, 2)
        ' The six-digit date text gets "20" prepended, giving an eight-digit value that CInt turns
        ' into iDate below.
        strFields(1) = "20" & str1Line.Substring(66, 6)         '処理日付
        strFields(2) = str1Line.Substring(2, 4)                 '営業所
        strFields(3) = str1Line.Substring(6, 3)                 '営業所担当者
        strFields(4) = "1"                                      '取扱区分
        strFields(5) = str1Line.Substring(30, 13)               'ﾚｼｰﾄNO
        strFields(6) = "20" & str1Line.Substring(66, 6)         '売上日付
        strFields(7) = str1Line.Substring(9, 4)                 '伝票番号
        strFields(8) = str1Line.Substring(13, 4)                '取引先
        strFields(9) = str1Line.Substring(72, 5 + gintOfsetTanto)               '商品CD
        strFields(10) = intBUMON.ToString                       '部門CD
        strFields(11) = "1"                                     '得意先コード
        strFields(12) = str1Line.Substring(17, 13)              'JANｺｰﾄﾞ
        strFields(13) = str1Line.Substring(93 + gintOfsetTanto, 3)             '枝番(削除)
        strFields(14) = "0" '小計値引対象額
        ' Field 15 is "2" when characters 64 and 65 are "00", otherwise "1"; "1" triggers the
        ' conversions through fncGet税抜額 below.
        strFields(15) = IIf(str1Line.Substring(64, 2) = "00", "2", "1").ToString      '小計値引区分
        strFields(16) = str1Line.Substring(50, 5)               '個数
        strFields(17) = "0"  '小計値引額
        strFields(18) = "0"  '値引適用額
        strFields(19) = Int(decURKENS).ToString                      '売上単価(伝票)
        strFields(20) = Int(decURKENS).ToString                      '売上単価(伝票)
        strFields(21) = Int(decT).ToString                      '売上単価(伝票)
        strFields(22) = Int(decT).ToString                      '売上単価(伝票)
        strFields(23) = (decU - decM).ToString
        strFields(24) = (decU - decM).ToString                  '売上額（内税）
        ' With a zero amount at the offset column the tax class is forced to "0"; otherwise it is
        ' read from the line.
        If decM = 0 Then
            strFields(25) = "0"
        Else
            strFields(25) = str1Line.Substring(77 + gintOfsetTanto, 1)             '課税区分
        End If
        strFields(26) = str1Line.Substring(78 + gintOfsetTanto, 9)             '粗利額
        strFields(27) = str1Line.Substring(78 + gintOfsetTanto, 9)             '粗利額
        strFields(28) = "0"                                     '非課税額
        ' Field 29 copies the amount only for tax class "3"; every other class gets "0".
        If strFields(25) = "3" Then
            strFields(29) = strFields(27)
        Else
            strFields(29) = "0"
        End If
        strFields(30) = "0"
        strFields(31) = str1Line.Substring(43, 3)               '仕入区分
        strFields(32) = str1Line.Substring(87 + gintOfsetTanto, 6)              '担当者CD

        Dim iDate As Integer = CInt(strFields(1))
        ' For class "1" the line amount and both unit prices are replaced by fncGet税抜額 results,
        ' using the rounding setting, department and date; fields 20, 22 and 24 keep the
        ' unconverted values.
        If strFields(15) = "1" Then
            Dim decU1 As Decimal
            decU1 = fncGet税抜額(decU - decM, gint端数処理, intBUMON, iDate) '該当レコードの金額算出
            strFields(23) = decU1.ToString

            strFields(21) = fncGet税抜額(decT, gint端数処理, intBUMON, iDate).ToString                 '単価税抜額

            strFields(19) = fncGet税抜額(decURKENS, gint端数処理, intBUMON, iDate).ToString                 '単価税抜額
        End If

        If strFields(15) = "2" Then
            fncSetFieldMeisai = decU - decM
        End If

    End Function


    ''' <summary>
    ''' Spreads a subtotal discount over all items in mlstM in proportion to decURKES, then
    ''' recomputes unit price, tax-excluded amounts and the discount fields of each item.
    ''' </summary>
    Sub subReSetMeisai(ByVal dec小計値引前_合計額 As Decimal, ByVal dec小計値引額 As Decimal, ByVal intS_Date As Integer)
        '[小計値引額分]を売上額、入金額に分配
        Dim decHURI As Decimal = 0
        Dim decBUN As Decimal = 0
        Dim wM As clsURTZ.ClsURTZ.Data_M
        ' Every item but the last gets Int of its share; the last gets whatever is left, so the
        ' shares add up exactly. Example: total 1000, discount 100, items 600 and 400 give 60 then
        ' 40.
        For intCntM As Integer = 0 To mlstM.Count - 1
            wM = mlstM(intCntM)
            If intCntM < mlstM.Count - 1 Then
                If dec小計値引前_合計額 <> 0 Then
                    ' Int rounds toward negative infinity, so a negative share is rounded down,
                    ' not toward zero.
                    decBUN = Int(dec小計値引額 * wM.decURKES / dec小計値引前_合計額)
                Else
                    decBUN = 0
                End If
                decHURI += decBUN
            Else
                decBUN = dec小計値引額 - decHURI
            End If
            ' The adjusted copy is stored back into the list below, so the change is kept even if
            ' Data_M is a value type.
            wM.decNEBKS = wM.decNEBKS + decBUN
            wM.decURKES = wM.decURKES - decBUN
            ' Marks the item as discounted only if it had no discount class yet.
            If wM.intNKUBN = 0 Then wM.intNKUBN = 6
            ' A zero quantity gives a unit price of 0 instead of dividing by zero.
            If wM.decKOSU <> 0 Then
                wM.decURKINS = Int(wM.decURKES / wM.decKOSU)
            Else
                wM.decURKINS = 0
            End If

            ' Tax class 1 items get tax-excluded amounts through fncGet税抜額; other items copy the
            ' amounts unchanged.
            If wM.intTAXKUBN = 1 Then
                wM.decURKEN = fncGet税抜額(wM.decURKES, gint端数処理, wM.intBUMON, intS_Date)
                wM.decURKIN = fncGet税抜額(wM.decURKINS, gint端数処理, wM.intBUMON, intS_Date)
            Else
                wM.decURKEN = wM.decURKES
                wM.decURKIN = wM.decURKINS
            End If

            wM.decNEBK = wM.decUKEI - wM.decURKEN
            ' Items with no accumulated discount keep decNEBK at 0 even if decUKEI and decURKEN
            ' differ.
            If wM.decNEBKS = 0 Then wM.decNEBK = 0
            wM.decSKEIANBN = decBUN
            mlstM(intCntM) = wM
        Next
    End Sub

    ''' <summary>
    ''' Makes the per-item tax of taxed items add up to the header tax in field 24 by moving
    ''' decURKEN one unit at a time; a second pass, run only when field 20 is non-zero, does the
    ''' same for untaxed items on decURKES.
    ''' </summary>
    Sub subReSetMeisaiURKEI(ByVal strFields() As String)
        Dim decURKEN As Decimal
        Dim decURKES As Decimal

        Dim decURKENT As Decimal
        Dim decURKEST As Decimal

        'ヘッダーのデータをセット
        decURKENT = CDec(strFields(21))
        decURKEST = CDec(strFields(24))

        decURKEN = CDec(strFields(20))
        decURKES = CDec(strFields(23))

        Dim decSUM As Decimal = 0
        Dim unit As Integer
        Dim SortArray() As Decimal
        Dim idx() As Integer
        Dim wM As clsURTZ.ClsURTZ.Data_M

        '税込データとして存在する個数を取得
        Dim decTAX税込数 As Decimal = 0
        ' Items that are not tax class 1 keep -1 in idx and a sort key of 0, so the loops below
        ' skip them.
        ReDim SortArray(mlstM.Count - 1)
        ReDim idx(mlstM.Count - 1)
        For intCntM As Integer = 0 To mlstM.Count - 1
            wM = mlstM(intCntM)
            If wM.intTAXKUBN = 1 Then '消費税額計算上の品区分への物なら
                decTAX税込数 = decTAX税込数 + (wM.decURKES - wM.decURKEN)
                SortArray(intCntM) = wM.decURKEN

                idx(intCntM) = intCntM

            Else
                idx(intCntM) = -1
            End If

            mlstM(intCntM) = wM
        Next

        '並び替え()
        Array.Sort(SortArray, idx)

        ' The gap between the header tax and the per-item sum. Example: header 80 against per-item
        ' gaps adding to 77 gives 3, so three items each lose 1 of decURKEN.
        unit = CInt(decURKEST - decTAX税込数)

        '差が発生している税抜金額
        Dim unidx As Integer = 0

        ' Moves 1 per item per pass, largest decURKEN first, since idx was sorted along with the
        ' amounts. Example: items 500 and 300 with unit = 3 become 498 and 299. With no taxed item
        ' the gap is left as it is.
        While unit <> 0 AndAlso Array.Exists(idx, Function(i) i >= 0)

            For cnt As Integer = idx.Length - 1 To 0 Step -1
                If unit = 0 Then
                    Exit For

                End If
                unidx = idx(cnt)

                If unidx >= 0 Then
                    wM = mlstM(unidx)

                    If wM.intTAXKUBN = 1 Then '消費税額計算上の品区分への物なら

                        If unit > 0 Then
                            wM.decURKEN = wM.decURKEN - 1
                            unit = unit - 1
                        Else
                            wM.decURKEN = wM.decURKEN + 1
                            unit = unit + 1
                        End If

                        wM.decNEBK = wM.decUKEI - wM.decURKEN
                        mlstM(unidx) = wM
                    End If
                End If
            Next

        End While

        ' Field 20 is set to "0" by subSetFieldGoukei_0, so from there this second pass does not
        ' run.
        If decURKEN <> 0 Then

            ReDim SortArray(mlstM.Count - 1)
            ReDim idx(mlstM.Count - 1)
            decSUM = 0
            idx(0) = -1

            For intCntM As Integer = 0 To mlstM.Count - 1
                wM = mlstM(intCntM)
                If wM.intTAXKUBN = 0 Then '消費税額計算上の品区分外への物なら
                    decSUM = decSUM + (wM.decURKES - wM.decURKEN)

                    SortArray(intCntM) = wM.decURKES
                    idx(intCntM) = unidx
                Else
                    idx(intCntM) = -1
                End If
            Next

            '並び替え()
            Array.Sort(SortArray, idx)

            ' The gap between header field 23 and the per-item sum for untaxed items; each step
            ' moves decURKES by 1 and recomputes decNEBKS from decUKEIS.
            unit = CInt(decURKES - decSUM)

            While unit <> 0

                For cnt As Integer = idx.Length - 1 To 0 Step -1
                    If unit = 0 Then
                        Exit For

                    End If
                    unidx = idx(cnt)

                    If unidx >= 0 Then
                        wM = mlstM(unidx)

                        ' Only entries with intTAXKUBN 0 are changed in this pass.
                        If wM.intTAXKUBN = 0 Then '消費税額計算上の品区分ではないなら

                            If unit > 0 Then
                                wM.decURKES = wM.decURKES + 1
                                unit = unit - 1
                            Else
                                wM.decURKES = wM.decURKES - 1
                                unit = unit + 1
                            End If

                            wM.decNEBKS = wM.decUKEIS - wM.decURKES
                            mlstM(unidx) = wM
                        End If
                    End If
                Next

            End While
        End If
    End Sub

    ''' <summary>
    ''' 消費税率端数の問題を解決
    ''' </summary>
    Sub subReSetBara()
        '丸めで消えたバラがある。
        Dim decURKENT As Decimal                    '該当枝番の内税売上額
        ' For each item with intMKUBN 1 and a non-zero quantity, compares the sums of its loose
        ' items with the item's own decURKEN and decURKES, and trims the loose items by the
        ' difference.
        Dim decURKEST As Decimal                    '該当枝番の税別売上額
        Dim decURKENTON As Decimal = 0                    '該当枝番の売上額計
        Dim decURKESTON As Decimal = 0                    '該当枝番の売上額計
        Dim decNEBKWTON As Decimal = 0 'ワーク
        Dim decNEBKSWTON As Decimal = 0 'ワーク
        Dim decURKENTWT As Decimal = 0 '計算用
        Dim wBara As clsURTZ.ClsURTZ.Data_M

        Dim intHenkan_YN As Integer = 0

        ' Only mlstBara is changed inside this loop; mlstM is just read.
        For Each wM As clsURTZ.ClsURTZ.Data_M In mlstM
            If wM.intMKUBN = 1 AndAlso wM.decKOSU <> 0 Then
                decURKENT = 0 : decURKEST = 0
                For Each wB As clsURTZ.ClsURTZ.Data_M In mlstBara
                    If wM.intLine = wB.intLine Then
                        decURKENT += wB.decURKEN
                        decURKEST += wB.decURKES
                    End If
                Next
                ' Positive differences mean the loose items add up to more than their item; an
                ' item whose sums already match is skipped.
                decURKENTON = decURKENT - wM.decURKEN
                decURKESTON = decURKEST - wM.decURKES
                If decURKENTON = 0 And decURKESTON = 0 Then Continue For

                decNEBKWTON = 0
                decNEBKSWTON = 0
                decURKENTWT = 0

                intHenkan_YN = -1
                'バラの金額-丸めで消えた数
                For intCntB As Integer = 0 To mlstBara.Count - 1
                    If wM.intLine = mlstBara(intCntB).intLine Then
                        wBara = mlstBara(intCntB)
                        If decURKENTON <> 0 AndAlso decURKENT <> 0 Then
                            ' Each loose item takes Int of its proportional share of the
                            ' difference. Example: item 1000, loose items 600 and 410, difference
                            ' 10: shares 5 and 4 leave 595 and 406, and the remaining 1 goes to
                            ' the item picked below.
                            wBara.decNEBK = Int(decURKENTON * wBara.decURKEN / decURKENT)
                            wBara.decURKEN = wBara.decURKEN - wBara.decNEBK
                            wBara.intNKUBN = 1
                            decNEBKWTON = decNEBKWTON + wBara.decNEBK
                        End If
                        If decURKESTON <> 0 AndAlso decURKEST <> 0 Then
                            wBara.decNEBKS = Int(decURKESTON * wBara.decURKES / decURKEST)
                            wBara.decURKES = wBara.decURKES - wBara.decNEBKS
                            wBara.intNKUBN = 1
                            decNEBKSWTON = decNEBKSWTON + wBara.decNEBKS
                        End If
                        mlstBara(intCntB) = wBara

                        ' Picks this master's loose item with the largest decURKES by size after
                        ' adjustment (a return is negative); on ties the first one found is kept.
                        If intHenkan_YN < 0 OrElse decURKENTWT < Math.Abs(wBara.decURKES) Then
                            decURKENTWT = Math.Abs(wBara.decURKES)
                            intHenkan_YN = intCntB
                        End If
                    End If
                Next

                ' The rounding remainder for both amounts goes to that same loose item, so the
                ' totals match the master exactly. A master without loose items gives none.
                If intHenkan_YN >= 0 AndAlso decNEBKWTON <> decURKENTON Then
                    wBara = mlstBara(intHenkan_YN)
                    wBara.decNEBK = wBara.decNEBK + (decURKENTON - decNEBKWTON)
                    wBara.decURKEN = wBara.decURKEN - (decURKENTON - decNEBKWTON)

                    mlstBara(intHenkan_YN) = wBara
                End If

                If intHenkan_YN >= 0 AndAlso decNEBKSWTON <> decURKESTON Then
                    wBara = mlstBara(intHenkan_YN)
                    wBara.decNEBKS = wBara.decNEBKS + (decURKESTON - decNEBKSWTON)
                    wBara.decURKES = wBara.decURKES - (decURKESTON - decNEBKSWTON)

                    mlstBara(intHenkan_YN) = wBara
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps an intermediate 61 total line into fields 0 to 26, with the amount at characters 42 to
    ''' 50 in field 14 and the class character in field 13.
    ''' </summary>
    Sub subSetFieldGoukei_T(ByVal str1Line As String, ByVal strFields() As String)
        strFields(0) = str1Line.Substring(0, 2)
        strFields(1) = "20" & str1Line.Substring(60, 6)
        strFields(2) = str1Line.Substring(2, 4)
        strFields(3) = str1Line.Substring(6, 3)
        strFields(4) = "1"
        strFields(5) = "0"
        ' Only slots 0 to 26 are written; slots 27 to 32 keep whatever the previous line left in
        ' the shared array.
        strFields(6) = str1Line.Substring(87 + gintOfsetTanto, 13)
        strFields(7) = "20" & str1Line.Substring(60, 6)
        strFields(8) = str1Line.Substring(9, 4)
        strFields(9) = str1Line.Substring(13, 4)
        strFields(10) = str1Line.Substring(72, 5 + gintOfsetTanto)
        strFields(11) = str1Line.Substring(100 + gintOfsetTanto, 3)             '枝番(削除)
        strFields(12) = str1Line.Substring(66, 6)
        strFields(13) = str1Line.Substring(77 + gintOfsetTanto, 1)             '取扱区分（内訳明細行）
        strFields(14) = str1Line.Substring(42, 9)
        strFields(15) = "0"
        strFields(16) = "0"
        strFields(17) = "0"
        strFields(18) = "0"
        strFields(19) = "0"
        strFields(20) = "0"
        strFields(21) = "0"
        strFields(22) = "0"
        strFields(23) = "0"
        strFields(24) = "0"
        strFields(25) = "0"
        strFields(26) = "0"
    End Sub

    ''' <summary>
    ''' Maps a final 61 total line and returns the amount at characters 51 to 59, which the caller
    ''' keeps as decT.
    ''' </summary>
    Function fncSetFieldGoukei_Last(ByVal str1Line As String, ByVal strFields() As String) As Decimal
        Dim decGoukei As Decimal
        decGoukei = CDec(str1Line.Substring(42, 9))
        fncSetFieldGoukei_Last = CDec(str1Line.Substring(51, 9))

        strFields(0) = str1Line.Substring(0, 2)
        strFields(1) = "20" & str1Line.Substring(60, 6)
        strFields(2) = str1Line.Substring(2, 4)
        strFields(3) = str1Line.Substring(6, 3)
        strFields(4) = "1"
        strFields(5) = "0"
        strFields(6) = str1Line.Substring(87 + gintOfsetTanto, 13)
        strFields(7) = "20" & str1Line.Substring(60, 6)
        strFields(8) = str1Line.Substring(9, 4)
        strFields(9) = str1Line.Substring(13, 4)
        strFields(10) = str1Line.Substring(72, 5 + gintOfsetTanto)
        strFields(11) = str1Line.Substring(100 + gintOfsetTanto, 3)             '枝番(削除)
        strFields(12) = str1Line.Substring(66, 6)
        strFields(13) = str1Line.Substring(77 + gintOfsetTanto, 1)             '取扱区分（内訳明細行）
        ' Class "1" splits the total: field 14 gets the total minus the returned amount and field
        ' 15 the returned amount. Example: total 5000 and amount 200 give 4800 and 200; other
        ' classes put the whole total in field 14.
        If strFields(13) = "1" Then
            strFields(14) = (decGoukei - fncSetFieldGoukei_Last).ToString
            strFields(15) = fncSetFieldGoukei_Last.ToString
        Else
            strFields(14) = decGoukei.ToString
            strFields(15) = "0"
        End If
        strFields(16) = "0"
        strFields(17) = "0"
        strFields(18) = "0"
        strFields(19) = "0"
        strFields(20) = "0"
        strFields(21) = "0"
        strFields(22) = "0"
        strFields(23) = "0"
        strFields(24) = "0"
        strFields(25) = "0"
        strFields(26) = "0"
    End Function

    '返金金額行のセット
    Sub subSetFieldGoukei_返金(ByVal str1Line As String, ByVal strFields() As String)
        ' Builds a row carrying the amount at characters 51 to 59 as a negative value in field 14
        ' with class "1"; for example 200 becomes "-200".
        Dim decGoukei As Decimal
        Dim dec返金 As Decimal
        decGoukei = CDec(str1Line.Substring(42, 9))
        dec返金 = CDec(str1Line.Substring(51, 9))

        strFields(0) = str1Line.Substring(0, 2)
        strFields(1) = "20" & str1Line.Substring(60, 6)
        strFields(2) = str1Line.Substring(2, 4)
        strFields(3) = str1Line.Substring(6, 3)
        strFields(4) = "1"
        strFields(5) = "0"
        strFields(6) = str1Line.Substring(87 + gintOfsetTanto, 13)
        strFields(7) = "20" & str1Line.Substring(60, 6)
        strFields(8) = str1Line.Substring(9, 4)
        strFields(9) = str1Line.Substring(13, 4)
        strFields(10) = str1Line.Substring(72, 5 + gintOfsetTanto)
        strFields(11) = str1Line.Substring(100 + gintOfsetTanto, 3)             '枝番(削除)
        strFields(12) = str1Line.Substring(66, 6)
        strFields(13) = "1"
        strFields(14) = (-1 * dec返金).ToString
        strFields(15) = "0"
        strFields(16) = "0"
        strFields(17) = "0"
        strFields(18) = "0"
        strFields(19) = "0"
        strFields(20) = "0"
        strFields(21) = "0"
        strFields(22) = "0"
        strFields(23) = "0"
        strFields(24) = "0"
        strFields(25) = "0"
        strFields(26) = "0"
    End Sub

    ''' <summary>
    ''' Builds the closing total row and then rewrites the voucher's items: discount spread, tax
    ''' alignment, then loose-item alignment, each reading values the step before it changed.
    ''' </summary>
    Sub subSetFieldGoukei_0(ByVal str1Line As String, ByVal strFields() As String, ByVal lstM As List(Of clsURTZ.ClsURTZ.Data_M), ByVal dec小計値引額 As Decimal, ByVal str小計値引区分 As String)
        Dim decGoukei As Decimal
        Dim decU As Decimal
        Dim decM As Decimal
        Dim dec値引 As Decimal
        Dim dec売上 As Decimal
        ' Reads the total at characters 33 to 41 and a second amount at characters 17 to 25 from
        ' the final line.
        decGoukei = CDec(str1Line.Substring(33, 9))
        decU = CDec(str1Line.Substring(17, 9))
        dec値引 = decGoukei - dec小計値引額
        decM = 0

        If dec小計値引額 <> 0 AndAlso decGoukei <> 0 Then
            ' decM is the part of the discount proportional to decU. Example: total 1000, decU
            ' 800, discount 100 give decM 80, dec売上 720, dec値引 900 and dec値引1 180.
            decM = Int(dec小計値引額 * decU / decGoukei)
        End If
        dec売上 = decU - decM
        Dim dec値引1 As Decimal
        dec値引1 = dec値引 - dec売上

        strFields(0) = str1Line.Substring(0, 2)
        strFields(1) = "20" & str1Line.Substring(60, 6)
        strFields(2) = str1Line.Substring(2, 4)
        strFields(3) = str1Line.Substring(6, 3)
        strFields(4) = "1"
        strFields(5) = "0"
        strFields(6) = str1Line.Substring(87 + gintOfsetTanto, 13)
        strFields(7) = "20" & str1Line.Substring(60, 6)
        strFields(8) = str1Line.Substring(9, 4)
        strFields(9) = str1Line.Substring(13, 4)
        strFields(10) = str1Line.Substring(72, 5 + gintOfsetTanto)
        strFields(11) = str1Line.Substring(100 + gintOfsetTanto, 3)             '枝番(削除)
        strFields(12) = str1Line.Substring(66, 6)
        strFields(13) = "0"
        strFields(14) = "1"
        ' Quantity and discount totals are taken before the discount is spread, which is why
        ' fncGet総明細値引 adds the subtotal discount on top of the item discounts.
        strFields(15) = fncGetTotalKosu(lstM)
        strFields(16) = dec値引.ToString
        strFields(17) = fncGetTotal明細値引(lstM, dec小計値引額)
        strFields(18) = str小計値引区分
        strFields(19) = (-1 * dec小計値引額).ToString
        strFields(20) = "0"
        strFields(21) = dec売上.ToString
        strFields(22) = dec値引1.ToString
        strFields(23) = "0"
        ' The header tax that subReSetMeisaiURKEI aligns the items against, read from characters
        ' 26 to 32.
        strFields(24) = str1Line.Substring(26, 7)
        strFields(25) = "0"
        strFields(26) = "0"

        ' The spread runs only for a non-zero discount; it works on mlstM, which is the same list
        ' the caller passes as lstM.
        If dec小計値引額 <> 0 Then
            '値引分を売上額、入金額に分配
            subReSetMeisai(decGoukei, dec小計値引額, CInt(strFields(1)))
        End If

        subReSetMeisaiURKEI(strFields)

        '消費税単価問題を解決する関数
        Call subReSetBara()

    End Sub

    ''' <summary>
    ''' Maps a 71 to 73 line into a collection row with class "25" in fields 4 and 13.
    ''' </summary>
    Sub subSetFieldGoukei_準備回収最終(ByVal str1Line As String, ByVal strFields() As String)
        strFields(0) = str1Line.Substring(0, 2)
        strFields(1) = "20" & str1Line.Substring(60, 6)
        strFields(2) = str1Line.Substring(2, 4)
        strFields(3) = str1Line.Substring(6, 3)
        strFields(4) = "25"
        strFields(5) = "0"
        strFields(6) = str1Line.Substring(87 + gintOfsetTanto, 13)
        strFields(7) = "20" & str1Line.Substring(60, 6)
        strFields(8) = str1Line.Substring(9, 4)
        strFields(9) = str1Line.Substring(13, 4)
        strFields(10) = str1Line.Substring(72, 5 + gintOfsetTanto)
        strFields(11) = str1Line.Substring(100 + gintOfsetTanto, 3)             '枝番(削除)
        strFields(12) = str1Line.Substring(66, 6)
        strFields(13) = "25"                                                    '取扱区分（内訳明細行）
        ' A 71 line puts the amount from characters 33 to 41 in field 14; 72 and 73 put it in
        ' field 15.
        If strFields(0) = "71" Then
            '売掛入金額
            strFields(14) = str1Line.Substring(33, 9)
            strFields(15) = "0"
        Else
            strFields(14) = "0"
            'レジ入金額
            strFields(15) = str1Line.Substring(33, 9)
        End If
        strFields(16) = "0"
        strFields(17) = "0"
        strFields(18) = "0"
        strFields(19) = "0"
        strFields(20) = "0"
        strFields(21) = "0"
        strFields(22) = "0"
        strFields(23) = "0"
        strFields(24) = "0"
        strFields(25) = "0"
        ' Field 26 gets the amount at characters 42 to 50 for every collection row type.
        strFields(26) = str1Line.Substring(42, 9)
    End Sub

    ''' <summary>
    ''' Sums decKOSU over the list and returns it as text; an empty list gives "0".
    ''' </summary>
    Function fncGetTotalKosu(ByVal lstM As List(Of clsURTZ.ClsURTZ.Data_M)) As String
        Dim wDecKosu As Decimal = 0

        For Each wM As clsURTZ.ClsURTZ.Data_M In lstM
            wDecKosu += wM.decKOSU
        Next
        fncGetTotalKosu = wDecKosu.ToString
    End Function

    ''' <summary>
    ''' Adds decNEBKS for tax class 1 items and decNEBK for others, then the subtotal discount, and
    ''' returns the negated total. Example: 30, 20 and a discount of 100 give "-150".
    ''' </summary>
    Function fncGetTotal明細値引(ByVal lstM As List(Of clsURTZ.ClsURTZ.Data_M), ByVal dec小計値引額 As Decimal) As String
        Dim wDecNebk As Decimal = 0

        For Each wM As clsURTZ.ClsURTZ.Data_M In lstM
            If wM.intTAXKUBN = 1 Then
                wDecNebk += wM.decNEBKS
            Else
                wDecNebk += wM.decNEBK
            End If
        Next
        wDecNebk += dec小計値引額
        fncGetTotal明細値引 = (-1 * wDecNebk).ToString
    End Function

    '処理した1ファイルをデータバックアップディレクトリへムーブする
    Sub subMoveToBackDir(ByVal strFileName As String)
        ' Moves the processed file into a Data_Bak folder beside it, creating the folder first if
        ' needed.
        Dim fi As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(strFileName)
        Dim strBackDir As String = fi.DirectoryName & "\Data_Bak"
        If My.Computer.FileSystem.DirectoryExists(strBackDir) = False Then
            My.Computer.FileSystem.CreateDirectory(strBackDir)
        End If
        'ディレクトリが実在し、移動するファイルが既に存在する場合、上書きする
        My.Computer.FileSystem.MoveFile(strFileName, strBackDir & "\" & fi.Name, True)
    End Sub

    ''' <summary>
    ''' エラーファイルへの追記
    ''' </summary>
    ''' <param name="strRowData"></param>
    ''' <param name="strErrMsg"></param>
    ''' <returns>エラー判定（-1:エラー  0:正常）</returns>
    ''' <remarks></remarks>
    Private Function subAppendErrFile_売上(ByVal strRowData() As String, ByVal strErrMsg As String, ByVal str店舗名称 As String, ByVal str商品名称 As String) As Integer
        Dim strLine As String
        Dim strERR_DATA As String
        Dim intURIAGE_KBN As Integer
        Dim strTemp As String = ""

        ' Appends to the error file under gstrAPL_PATH; the file is deleted at the start of
        ' Syori_UriageHT and copied at its end.
        strERR_DATA = gstrAPL_PATH & C_DIR_HANDY & "\HtErr.dat"

        ' Only 60 and 61 field layouts are known; any other record code returns -1 without
        ' writing.
        Select Case strRowData(0)
            Case "60"
                strTemp = strTemp & strRowData(0) & ","
                strTemp = strTemp & strRowData(2) & ","
                strTemp = strTemp & strRowData(3) & ","        '営業所担当者
                strTemp = strTemp & strRowData(7) & ","        '伝票番号
                strTemp = strTemp & strRowData(12) & ","       'JAN(商品ﾊﾞｰｺｰﾄﾞ)
                strTemp = strTemp & strRowData(16) & ","       '個数
                strTemp = strTemp & strRowData(6) & ","        '日付
                strTemp = strTemp & strRowData(32) & ","       '担当者CD
                strTemp = strTemp & strRowData(9) & ","        '商品コード
                strTemp = strTemp & strRowData(10) & ","       '部門コード
            Case "61"
                strTemp = strTemp & strRowData(0) & ","
                strTemp = strTemp & strRowData(2) & ","
                strTemp = strTemp & strRowData(3) & ","        '営業所担当者
                strTemp = strTemp & strRowData(8) & ","        '伝票番号
                strTemp = strTemp & strRowData(14) & ","       '金額
                strTemp = strTemp & strRowData(13) & ","       '取扱区分（内訳明細行）
                strTemp = strTemp & strRowData(7) & ","        '日付
                strTemp = strTemp & strRowData(12) & ","
                strTemp = strTemp & strRowData(10) & ","       '商品CD
                strTemp = strTemp & strRowData(4) & ","        '取扱区分
            Case Else
                Return -1
        End Select
        strLine = strTemp & strErrMsg _
                         & "," & str店舗名称 _
                         & "," & str商品名称 _
                         & vbCrLf
        ' Appends one comma-separated line in the system default encoding, creating the file if it
        ' is missing.
        My.Computer.FileSystem.WriteAllText(strERR_DATA, strLine, True, System.Text.Encoding.Default)

        ' intURIAGE_KBN is never assigned, so a written record returns 0.
        Return intURIAGE_KBN

    End Function


End Module
