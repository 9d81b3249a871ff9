' Writes stock transfer movements one input row at a time and builds the query that reads them
' back. For each row, fncAdd在庫振替 looks up the product master and writes a pair of movement records
' in one Oracle transaction. After a commit it adds a key to glstKey_FURI the first time a
' transfer sequence number is seen. Sequence numbers and the line counter live in globals, and a
' new number is fetched once the counter passes 99. MakeMonitorFuriSQL turns a list of such keys
' into a SELECT over IDOTZ with an outer join to SYOHN.
Imports Oracle.DataAccess.Client

Module mod在庫振替

    Public glstKey_FURI As New List(Of clsIDOT.ClsIDOT.Data_Key)
    Private mintKey済Seq As Integer = 0     'キーを集めた在庫振替№

    '// IN: strRowData    : CSVから作成したデータ
    '//       udtSyohn    : 商品マスタ
    '//       intErrField : エラーフラグ(0=正常, 1=異常)

    Public Function fncAdd在庫振替(ByVal strRowData() As String, ByVal udtSyohn As clsSYOHN.mclsSYOHN.Data, ByVal intErrField As Integer) As Integer

        Dim blnDB As Boolean
        Dim r As Integer = 1
        Dim str追加SQL As String = ""

        fncAdd在庫振替 = 0
        Dim mudtSyohn As clsSYOHN.mclsSYOHN.Data = udtSyohn

        Dim decSU As Decimal = 0
        ' A blank or non-numeric quantity counts as zero. Zero returns at once, with no database
        ' write and no counter advance.
        If IsNumeric(strRowData(HtFldNum.数量)) = True Then             'SUって数字入ってなくても被害がなくなったので（CDec便利）
            decSU = CDec(strRowData(HtFldNum.数量))
        End If
        If decSU = 0 Then Return 0                          '個数ゼロなら、何もしない(追加も)

        Dim key As New clsIDOT.ClsIDOT.Data_Key

        '// 商品マスタから、変更前（元）の値（原・売価）を取得。（DaKIN,uKIN）
        With gobjSYOHN.mudtSYOHN(0)                         '//  補足：商品マスタ読込
            .mintKAISYA = gintIni会社
            .mintTENPO = CInt(strRowData(HtFldNum.店番))
            ' The product code is the 13 characters starting at the second character of the 部門FLG
            ' field.
            .mlngCD = CLng(strRowData(HtFldNum.部門FLG).Substring(1, 13))
            blnDB = gobjSYOHN.fnc商品_get()
            ' When the product is not found, the shared master record is marked with deletion date
            ' 99999999.
            If Not blnDB Then                               '商品マスタ売変KEYなくっても、Uketoりファイルは来ることある
                gobjSYOHN.mudtSYOHN(0).mintDELDATE = 99999999
            End If
        End With

        mudtSyohn.mdecDKIN = gobjSYOHN.mudtSYOHN(0).mdecDKIN
        mudtSyohn.mdecDKINS = gobjSYOHN.mudtSYOHN(0).mdecDKINS
        mudtSyohn.mdecUKIN = gobjSYOHN.mudtSYOHN(0).mdecUKIN
        mudtSyohn.mdecUKINS = gobjSYOHN.mudtSYOHN(0).mdecUKINS
        ' The deletion date is 0 for an error-free row and 99999999 otherwise; MakeMonitorFuriSQL
        ' selects exactly these two values.
        mudtSyohn.mintDELDATE = CInt(IIf(intErrField = 0, 0, 99999999))

        '在庫振替修正---------------------------------------------------
        If gint在庫振替IdoGyo > 99 Then                         '//IDO.行
            gobjCommDB.pfcGetJYTUSEQ_999()                      ' 23. 在庫移動№取得
            gint在庫振替Seq = gobjCommDB.mintJYTUSEQ_999
            gint在庫振替IdoGyo = 0
        End If

        Dim trnMate As OracleTransaction = gobjCommDB.mcnnMate.BeginTransaction ' DBTransaction開始

        ' Kind 11 is written from the row's copy and kind 12 from the master record. The second
        ' write runs only if the first returned 1, and the two commit or roll back together.
        str追加SQL = MakeSQL_IDO(mudtSyohn, decSU, 11, gint在庫振替CD, 1)
        r = dbWrite(str追加SQL, trnMate)                                                'SQL実行

        If r = 1 Then
            str追加SQL = MakeSQL_IDO(gobjSYOHN.mudtSYOHN(0), decSU, 12, gint在庫振替CD, 1)
            r = dbWrite(str追加SQL, trnMate)                                            'SQL実行
        End If

        If r = 1 Then
            trnMate.Commit()
            ' The key comes from the first committed row of each sequence. ATEN repeats that row's
            ' store, and the slip number equals the sequence.
            If mintKey済Seq <> gint在庫振替Seq Then
                mintKey済Seq = gint在庫振替Seq
                key.intKAISYA = gintIni会社
                key.intS_DATE = gintPC処理日
                key.intTENPO = CInt(strRowData(HtFldNum.店番))
                key.intATEN = key.intTENPO
                key.intKUBN = 0
                key.intDDATE = gintPC処理日
                key.intSEQ = gint在庫振替Seq
                key.intDENP = gint在庫振替Seq
                glstKey_FURI.Add(key)
            End If
        Else
            trnMate.Rollback()                                                          'データ削除
        End If

        ' The counter advances whether the transaction committed or rolled back.
        gint在庫振替IdoGyo += 1

        Return r

    End Function

    '送信情報の移動データテーブルSQL組立
    Public Function MakeMonitorFuriSQL(ByVal lstKey As List(Of clsIDOT.ClsIDOT.Data_Key)) As String
        Dim strsql As String = ""
        ' Parallel arrays hold the keys' date, store and sequence, so index j of each array
        ' describes the same key.
        Dim s_datearray(lstKey.Count - 1) As Integer
        Dim tempoarray(lstKey.Count - 1) As Integer
        Dim seqarray(lstKey.Count - 1) As Integer
        For i As Integer = 0 To lstKey.Count - 1
            s_datearray(i) = lstKey(i).intS_DATE
            tempoarray(i) = lstKey(i).intTENPO
            seqarray(i) = lstKey(i).intSEQ
        Next
        strsql += " SELECT "
        strsql += "   coalesce(A.TENPO   ,0 ) as TENPO  "                      '//店舗
        strsql += "  ,coalesce(A.BUMON   ,0 ) as BUMON  "                      '//部門
        strsql += "  ,coalesce(A.MAKER   ,0 ) as MAKER "                       '//メーカーコード
        strsql += "  ,coalesce(A.DDATE   ,0 ) as DDATE  "                      '//伝票日付
        strsql += "  ,coalesce(A.DENP    ,0 ) as DENP   "                       '//伝票№
        strsql += "  ,coalesce(A.SEQ     ,0 ) as SEQ    "                       '//SEQ№
        strsql += "  ,coalesce(A.KUBN    ,0 ) as KUBN   "                       '//区分
        strsql += "  ,coalesce(A.FRKUBN  ,0 ) as FRKUBN "                       '//振替区分
        strsql += "  ,coalesce(A.GYO     ,0 ) as GYO    "                       '//行№
        strsql += "  ,coalesce(A.JAN     ,0 ) as JAN    "                       '//JANCD
        strsql += "  ,coalesce(B.NM     ,' ') as JAN_NM "                       '//JAN名）
        strsql += "  ,coalesce(A.KOSU    ,0 ) as KOSU   "                       '//個数
        strsql += "  ,coalesce(A.DKIN    ,0 ) as DKIN   "                       '//原価金額
        strsql += "  ,coalesce(A.UKIN    ,0 ) as UKIN   "                       '//売価金額
        strsql += "  ,coalesce(A.UKINS   ,0 ) as UKINS  "                       '//売変売価金額
        strsql += "  ,coalesce(A.DKEI    ,0 ) as DKEI   "                       '//累計原価
        strsql += "  ,coalesce(A.UKEI    ,0 ) as UKEI   "                       '//累計売価
        strsql += "  ,coalesce(A.UKEIS   ,0 ) as UKEIS  "                       '//累計売変売価
        strsql += "  ,coalesce(A.DELDATE ,0 ) as DELDATE "                      '//抹消日付
        strsql += "  ,coalesce(A.MEMO  ,' ' ) as MEMO "                      '//摘要
        strsql += " FROM IDOTZ A, SYOHN B"
        strsql += " WHERE "
        strsql += "      A.KAISYA = " & gintIni会社
        ' Rows are matched on the exact keys, so keys (store 1, SEQ 5) and (store 2, SEQ 6) do not
        ' select store 1, SEQ 6.
        strsql += "  AND ( " & String.Join(" OR ", Enumerable.Range(0, lstKey.Count).Select(Function(j) _
            "(A.S_DATE = " & s_datearray(j) & " AND A.TENPO = " & tempoarray(j) & " AND A.SEQ = " & seqarray(j) & ")")) & " )"
        ' Only deletion dates 0 and 99999999 are returned, and BGYO must be 0.
        strsql += "  AND (A.DELDATE = 0 OR A.DELDATE = 99999999)"
        strsql += "  AND A.BGYO = 0 "
        ' The (+) marks make SYOHN the optional side, so movements without a product still appear,
        ' with a blank name.
        strsql += "  AND A.KAISYA = B.KAISYA(+)"
        ' When gintSyohnTenpoLock is 1, names come from the store-0 master for every store;
        ' otherwise they come from the movement's own store.
        If gintSyohnTenpoLock = 1 Then
            strsql += "  AND 0 = B.TENPO(+)"
        Else
            strsql += "  AND A.TENPO  = B.TENPO(+)"
        End If
        strsql += "  AND A.JAN    = B.CD(+)"
        strsql += " ORDER BY A.S_DATE, A.TENPO, A.SEQ, A.KUBN, A.GYO "
        Return strsql
    End Function

End Module
