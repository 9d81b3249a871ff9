' 売変後の売価更新 (区分 31): 送信画面の fncSet_WriteData から fncAdd売変31 → Execte売変 の 3 つの道と、
' Syori_UpdateJan が Get_ZKOSU (Frm集計明細) で求める現在庫数
Imports H0601MH

''' <summary>
''' A sale-price change is written through the send's private fncSet_WriteData, and its effects are
''' read back from SYOHN, SSYOHN, IDOTZ and TAGTR. Get_ZKOSU is called directly to check the
''' stock-on-hand sum.
''' </summary>
Public Class PriceChangeTests

    ''' <summary>
    ''' The placeholders are {0} the JAN (used for CD, SCD and the name), {1} the maker, {2} the
    ''' supplier and {3} the selling price. Stock is 10 at cost 400, so ZDKEI is 4000; at price
    ''' 1000, ZUKEI is 10000.
    ''' </summary>
    Private Const C_SEED As String = "insert into SYOHN (KAISYA, TENPO, CD, SCD, NM, BUMON, MAKER, SIIRE, URITAX, SIRTAX, ITAK, SETKUB, MKUBN, COLONO, SIZENO, UKIN, UKINS, DKIN, DKINS, ZKOSU, ZDKEI, ZUKEI, DELDATE) values (1, 1, {0}, {0}, '売変{0}', 10, {1}, {2}, 2, 2, 0, 0, 0, 0, 0, {3}, {3}, 400, 400, 10, 4000, {3} * 10, 0)"

    ''' <summary>The program's start, the master tables the main screen loads and the per-run numbers of the send (frmToDB.subInitBefore).</summary>
    Private Function StartSend(Optional ByVal int下振替CD As Integer = 0, Optional ByVal int上振替CD As Integer = 0) As frmToDB
        StartProgram()
        subMF_Index_Get_Tenpo(Nothing)
        subMF_Index_Get_Maker(Nothing)
        subMF_Index_Get_Bumon(Nothing)
        ' Send writes today's date into each row, so the processing day is also today.
        gintPC処理日 = CInt(Today.ToString("yyyyMMdd"))
        ' The down and up transfer codes default to 0. Only the in-place test passes 5 and 6,
        ' which then appear as FRKUBN in IDOTZ.
        gint売価格下振替CD = int下振替CD
        gint売価格上振替CD = int上振替CD
        ' The line counters restart, so the first written IDOTZ and TAGTR rows have GYO 1.
        gint売変TagGyo = 0
        gint売変IdoGyo = 0
        gobjCommDB.pfcGetIdotzSEQ_999()
        ' The sequence number fetched here is the SEQ that the assertions expect on every row the
        ' send writes.
        gint売変Seq = gobjCommDB.mintIdotzSEQ_999
        ' The key list is cleared so that Single and Empty see only this test's slip keys.
        glstKey_FURI.Clear()
        Return New frmToDB
    End Function

    ''' <summary>One received row, cut as subToArrayHtFormat cuts it, written as the send writes it.</summary>
    Private Function Send(ByVal frm As frmToDB, ByVal strKBN As String, ByVal lngJan As Long, ByVal intHanyo As Integer, ByVal intKosu As Integer) As Integer
        ' The 14 fields are already cut, which skips subToArrayHtFormat. The JAN is written with
        ' ToString, which gives its 13 digits.
        Dim strRow() As String = {strKBN, "0001", "001", intHanyo.ToString("00000000"), lngJan.ToString, intKosu.ToString("000000"),
                                  Today.ToString("yyMMdd"), "093000", "00007", "000000", "000000", "0000000000", "0000000000", Space(14)}
        ' The tests see 1 when written, 0 for a disposal row, -1 when a later insert fails and -2
        ' when no code can be made.
        Return CInt(CallPrivate(frm, "fncSet_WriteData", New Object() {strRow}))
    End Function

    Private Function Row(ByVal strSQL As String) As Object()
        Using cmd As New Oracle.DataAccess.Client.OracleCommand(strSQL, gobjCommDB.mcnnMate)
            Using odr = cmd.ExecuteReader()
                If Not odr.Read() Then Return Nothing
                ' The first row is returned as boxed values, or Nothing when there is none. Boxed
                ' values of different types are not equal, so O(...) uses Decimal, Integer or Long
                ' to match each column.
                Return Enumerable.Range(0, odr.FieldCount).Select(Function(i) odr(i)).ToArray
            End Using
        End Using
    End Function

    Private Function O(ParamArray objValues() As Object) As Object()
        Return objValues
    End Function

    Private Function ZKOSU(ByVal lngJan As Long) As Decimal
        Dim udt As New clsSYOHN.mclsSYOHN.Data With {.mintTENPO = 1, .mlngCD = lngJan}
        ' The record carries only store 1 and the JAN, and that is all Get_ZKOSU is given here.
        Return CDec(CallPrivate(GetType(mod売変31), "Get_ZKOSU", udt))
    End Function

    <Fact>
    Public Sub GetZKOSU_SumsCountThenBoughtMovedSoldWithSigns()
        StartProgram()
        ' 棚卸 10 (店 1, 1/10) と店 2 の棚卸 5 (1/20); 棚卸より前の仕入、削除行、棚卸誤りは数えない
        Exec("insert into TNATZ (KAISYA, TENPO, HTNO, SEQ, GYO, BGYO, SDATE, JAN, KOSU, DELDATE, TNAERR) values " &
             "(1, 1, 1, 9001, 1, 0, 20240105, 4911111000024, 99, 0, 0), (1, 1, 1, 9001, 2, 0, 20240110, 4911111000024, 10, 0, 0), " &
             "(1, 1, 1, 9001, 3, 0, 20240110, 4911111000024, 50, 0, 1), (1, 2, 1, 9001, 1, 0, 20240120, 4911111000024, 5, 0, 0)")
        Exec("insert into SITZM (KAISYA, S_DATE, TENPO, KUBN, SIIRE, SEQ, DENP, GYO, BGYO, JAN, KOSU, DELDATE) values " &
             "(1, 20240109, 1, 1, 100, 9001, 1, 1, 0, 4911111000024, 70, 0), (1, 20240111, 1, 1, 100, 9001, 1, 2, 0, 4911111000024, 6, 0), " &
             "(1, 20240111, 1, 2, 100, 9001, 1, 3, 0, 4911111000024, -2, 0), (1, 20240111, 1, 1, 100, 9001, 1, 4, 0, 4911111000024, 30, 99999999)")
        ' 移動: 店 2→店 1 に 4 (店 1 の入、店 2 の出だが店 2 は 1/20 棚卸の前), 店 1→店 2 に 3 (1/21, 両方数える); 振替出 -1, 振替入 2
        Exec("insert into IDOTZ (KAISYA, S_DATE, TENPO, ATEN, KUBN, SEQ, GYO, BGYO, FRKUBN, JAN, KOSU, DELDATE) values " &
             "(1, 20240112, 1, 2, 1, 9001, 1, 0, 0, 4911111000024, 4, 0), (1, 20240121, 2, 1, 1, 9001, 2, 0, 0, 4911111000024, 3, 0), " &
             "(1, 20240113, 1, 1, 11, 9001, 3, 0, 99, 4911111000024, -1, 0), (1, 20240113, 1, 1, 12, 9001, 3, 0, 99, 4911111000024, 2, 0)")
        Exec("insert into URTZM (KAISYA, S_DATE, TENPO, REGNO, KUBN, DDATE, DENP, GYO, BGYO, JAN, KOSU, DELDATE) values " &
             "(1, 20240114, 1, 1, 0, 20240114, 1, 1, 0, 4911111000024, 7, 0), (1, 20240121, 2, 1, 0, 20240121, 1, 1, 0, 4911111000024, 1, 0)")

        ' 店 1: 10 + 6 - 2 + 4 - 3 - 1 + 2 - 7 = 9, 店 2: 5 + 3 - 1 = 7 (Get_ZKOSU は商品の店で絞る)
        Assert.Equal(9D, ZKOSU(4911111000024))
        ' A JAN with no rows in any table gives 0.
        Assert.Equal(0D, ZKOSU(4911111000031))
        ' 商品店舗ロックでは店 0 の 1 行が全店を表すので、全店の合計
        gintSyohnTenpoLock = 1
        ' Under the store lock the sum is 9 for store 1 plus 7 for store 2, which is 16.
        Assert.Equal(16D, ZKOSU(4911111000024))
        gintSyohnTenpoLock = 0
    End Sub

    <Fact>
    Public Sub Send31_OrdinaryCode_RepricesInPlaceForStockOnHand()
        Dim frm As frmToDB = StartSend(5, 6)
        Exec(String.Format(C_SEED, 4911111000017L, 1, 100, 1000))
        ' 店 2 の在庫 7 は店 1 の商品に数えない
        Exec("insert into TNATZ (KAISYA, TENPO, HTNO, SEQ, GYO, BGYO, SDATE, JAN, KOSU, DELDATE, TNAERR) values (1, 1, 1, 9002, 1, 0, 20240110, 4911111000017, 8, 0, 0), (1, 2, 1, 9002, 2, 0, 20240110, 4911111000017, 7, 0, 0)")

        ' Stock on hand is 8, counted from store 1's stocktake only.
        Assert.Equal(1, Send(frm, "31", 4911111000017L, 800, 3))

        ' 現在庫 8 を新売価で評価し直す; SSYOHN は更新後の SYOHN の写し
        Assert.Equal(O(800D, 800D, 8D, 3200D, 6400D), Row("select UKIN, UKINS, ZKOSU, ZDKEI, ZUKEI from SYOHN where TENPO = 1 and CD = 4911111000017"))
        Assert.Equal(O(800D, 8D, 0), Row("select UKIN, ZKOSU, DELFLAG from SSYOHN where TENPO = 1 and CD = 4911111000017"))
        ' 値札は入力数 3, 売価下振替 (CD 5) は在庫 8 に差額 200: 数量 0, 原価 0, 売価 -1600
        Assert.Equal(O(gint売変Seq, 1, 3D, 800D), Row("select SEQ, GYO, KOSU, UKIN from TAGTR where JAN = 4911111000017"))
        ' The difference is 1000 − 800 = 200, and 200 × 8 = 1600, written as −1600.
        Assert.Equal(O(gint売変Seq, 1, 5, 0D, 0D, 200D, -1600D), Row("select SEQ, GYO, FRKUBN, KOSU, DKEI, UKIN, UKEI from IDOTZ where KUBN = 11 and JAN = 4911111000017"))
        ' 売価上振替 (CD 6) も差額だけ: 800 → 900 で在庫 8 に原価 0, 売価 +800; 伝票キーは 1 つのまま
        Assert.Equal(1, Send(frm, "31", 4911111000017L, 900, 3))
        Assert.Equal(O(gint売変Seq, 2, 6, 0D, 0D, 100D, 800D), Row("select SEQ, GYO, FRKUBN, KOSU, DKEI, UKIN, UKEI from IDOTZ where KUBN = 12 and JAN = 4911111000017"))
        Assert.Equal(gint売変Seq, glstKey_FURI.Single.intSEQ)
    End Sub

    <Fact>
    Public Sub Send31_InStoreCode_MovesStockToNewCodeWithCheckDigit()
        Dim frm As frmToDB = StartSend()
        Exec(String.Format(C_SEED, 4599000000012L, 1, 100, 1000))

        Assert.Equal(1, Send(frm, "31", 4599000000012L, 800, 3))

        Dim lngNew As Long = CLng(Scalar("select CD from SYOHN where NM = '売変4599000000012' and CD <> 4599000000012"))
        Dim strNew As String = lngNew.ToString
        ' This recomputes the check digit with weights 1 and 3, as WithCD in the common tests
        ' does.
        Dim intSum As Integer = Enumerable.Range(0, 12).Sum(Function(i) CInt(strNew.Substring(i, 1)) * If(i Mod 2 = 0, 1, 3))
        Assert.True(strNew.Length = 13 AndAlso strNew.StartsWith("45") AndAlso (10 - intSum Mod 10) Mod 10 = CInt(strNew.Substring(12)), strNew)
        ' 新コードは移した 3 個を新売価で、旧コードは 3 個を旧売価で減らす
        Assert.Equal(O(lngNew, 800D, 3D, 1200D, 2400D), Row("select SCD, UKIN, ZKOSU, ZDKEI, ZUKEI from SYOHN where TENPO = 1 and CD = " & strNew))
        ' The old code keeps 10 − 3 = 7, so 7 × 400 = 2800 and 7 × 1000 = 7000.
        Assert.Equal(O(1000D, 7D, 2800D, 7000D), Row("select UKIN, ZKOSU, ZDKEI, ZUKEI from SYOHN where TENPO = 1 and CD = 4599000000012"))
        Assert.Equal(O(800D, 3D), Row("select UKIN, ZKOSU from SSYOHN where TENPO = 1 and CD = " & strNew))
        ' The outgoing line is −3 at 1000 = −3000 and the incoming line is +3 at 800 = 2400,
        ' paired by SEQ and GYO.
        Assert.Equal(O(4599000000012L, -3D, -3000D, lngNew, 3D, 2400D),
                     Row("select A.JAN, A.KOSU, A.UKEI, B.JAN, B.KOSU, B.UKEI from IDOTZ A, IDOTZ B where A.SEQ = " & gint売変Seq & " and A.KUBN = 11 and A.FRKUBN = 99 and B.SEQ = A.SEQ and B.GYO = A.GYO and B.KUBN = 12"))
        Assert.Equal(O(lngNew, 3D), Row("select JAN, KOSU from TAGTR where SEQ = " & gint売変Seq))
    End Sub

    <Fact>
    Public Sub Send31_InStoreCode_MovesStockToMatchingCode()
        Dim frm As frmToDB = StartSend()
        ' Both products share maker 2, and the second is already priced at 800.
        Exec(String.Format(C_SEED, 4599000000029L, 2, 100, 1000))
        Exec(String.Format(C_SEED, 4599000000036L, 2, 100, 800))

        Assert.Equal(1, Send(frm, "31", 4599000000029L, 800, 2))

        ' 一致した既存コードへ 2 個移す: 移動行、値札、両商品の残数・残高 (各自の単価で)
        Assert.Equal(O(4599000000029L, -2D, -2000D, 4599000000036L, 2D, 1600D),
                     Row("select A.JAN, A.KOSU, A.UKEI, B.JAN, B.KOSU, B.UKEI from IDOTZ A, IDOTZ B where A.SEQ = " & gint売変Seq & " and A.KUBN = 11 and B.SEQ = A.SEQ and B.GYO = A.GYO and B.KUBN = 12"))
        Assert.Equal(O(4599000000036L, 2D, 800D), Row("select JAN, KOSU, UKIN from TAGTR where SEQ = " & gint売変Seq))
        ' The source has 10 − 2 = 8 (3200 and 8000); the target has 10 + 2 = 12 (4800 and 9600).
        Assert.Equal(O(8D, 3200D, 8000D, 12D, 4800D, 9600D), Row("select A.ZKOSU, A.ZDKEI, A.ZUKEI, B.ZKOSU, B.ZDKEI, B.ZUKEI from SYOHN A, SYOHN B where A.CD = 4599000000029 and B.CD = 4599000000036"))
        ' Only the two seeded products exist, so no new code was made.
        Assert.Equal(2, CInt(Scalar("select count(*) from SYOHN where MAKER = 2 and NM like '売変%'")))
        Assert.Equal(0, CInt(Scalar("select count(*) from SSYOHN where CD in (4599000000029, 4599000000036)")))
    End Sub

    <Fact>
    Public Sub Send31_NewCode_LaterInsertFails_RollsEverythingBack()
        Dim frm As frmToDB = StartSend()
        Exec(String.Format(C_SEED, 4599000000043L, 1, 200, 1000))
        ' 移動入 (区分 12) の行と同じキーの行を先に置き、4 番目の書込みを失敗させる
        Exec("insert into IDOTZ (KAISYA, S_DATE, TENPO, ATEN, KUBN, SEQ, GYO, BGYO, FRKUBN, JAN, KOSU) values (1, " & gintPC処理日 & ", 1, 1, 12, " & gint売変Seq & ", 1, 0, 99, 1, 0)")

        ' -1 is returned and every earlier write of this row is undone, as the checks below show.
        Assert.Equal(-1, Send(frm, "31", 4599000000043L, 700, 3))

        Assert.Equal(1, CInt(Scalar("select count(*) from SYOHN where SIIRE = 200 and NM = '売変4599000000043'")))
        Assert.Equal(0, CInt(Scalar("select count(*) from SSYOHN where SIIRE = 200 and NM = '売変4599000000043'")))
        ' Stock stays at the seeded 10 and 4000.
        Assert.Equal(O(10D, 4000D), Row("select ZKOSU, ZDKEI from SYOHN where CD = 4599000000043"))
        ' Only the pre-seeded IDOTZ row remains under this SEQ.
        Assert.Equal(1, CInt(Scalar("select count(*) from IDOTZ where SEQ = " & gint売変Seq)))
        Assert.Equal(0, CInt(Scalar("select count(*) from TAGTR where SEQ = " & gint売変Seq)))
        Assert.Empty(glstKey_FURI)
        ' 同じ伝票の次の行が書ければ、その伝票のキーを残す
        Exec(String.Format(C_SEED, 4599000000074L, 1, 200, 1000))
        ' After the rollback, the next row under the same SEQ is still written, and its key is
        ' kept.
        Assert.Equal(1, Send(frm, "31", 4599000000074L, 700, 3))
        Assert.Equal(gint売変Seq, glstKey_FURI.Single.intSEQ)
    End Sub

    <Fact>
    Public Sub Send31_InStoreCode_UnderStoreLock_MovesStockToMatchingCodeOfStore0()
        Dim frm As frmToDB = StartSend()
        Exec(String.Format(C_SEED, 4599000000050L, 3, 100, 1000))
        Exec(String.Format(C_SEED, 4599000000067L, 3, 100, 800))
        ' Both products are moved to store 0, while the row itself is sent for store 1.
        Exec("update SYOHN set TENPO = 0 where CD in (4599000000050, 4599000000067)")
        gintSyohnTenpoLock = 1
        gobjSYOHN.mintSyohnTenpoLock = 1
        Try
            Assert.Equal(1, Send(frm, "31", 4599000000050L, 800, 2))
        Finally
            gintSyohnTenpoLock = 0
            gobjSYOHN.mintSyohnTenpoLock = 0
        End Try

        ' 店 1 の行でも店 0 の一致コードへ移し、新コードは作らない
        Assert.Equal(O(4599000000067L, 2D), Row("select JAN, KOSU from IDOTZ where KUBN = 12 and SEQ = " & gint売変Seq))
        ' The source drops 10 − 2 = 8 and the target rises 10 + 2 = 12, both in store 0.
        Assert.Equal(O(8D, 12D), Row("select A.ZKOSU, B.ZKOSU from SYOHN A, SYOHN B where A.TENPO = 0 and A.CD = 4599000000050 and B.TENPO = 0 and B.CD = 4599000000067"))
    End Sub

    <Fact>
    Public Sub Send31_InStoreCode_LabelSeqNotRebuilt_MakesNoCode()
        Dim frm As frmToDB = StartSend()
        Exec(String.Format(C_SEED, 4599000000081L, 4, 100, 1000))
        ' 区分 3 で連番が 7 桁を超え、LABELSEQ_999 を作り直せない (同名の表がある)
        Exec("DROP SEQUENCE LABELSEQ_999")
        ' A table with the sequence's name is created so that LABELSEQ_999 cannot be created
        ' again.
        Exec("CREATE TABLE LABELSEQ_999 (X INT)")
        gintJan1Type = 3
        ' Under type 3 the serial has 7 digits, and 10000000 has 8.
        gobjCommDB.mintLabelSEQ_999 = 10000000
        Try
            Assert.Equal(-2, Send(frm, "31", 4599000000081L, 800, 3))
        Finally
            gintJan1Type = 0
            Exec("DROP TABLE LABELSEQ_999")
            ' The sequence is restored with these bounds for the tests that number codes from it.
            Exec("CREATE SEQUENCE LABELSEQ_999 MINVALUE 1 MAXVALUE 99999 CYCLE")
        End Try

        ' No product row with a negative CD is left behind.
        Assert.Equal(0, CInt(Scalar("select count(*) from SYOHN where CD < 0")))
        Assert.Empty(glstKey_FURI)
    End Sub

    <Fact>
    Public Sub Disposal_LowersStockOnHand()
        Dim frm As frmToDB = StartSend()
        Exec(String.Format(C_SEED, 4911111000048L, 1, 100, 1000))
        Exec("insert into TNATZ (KAISYA, TENPO, HTNO, SEQ, GYO, BGYO, SDATE, JAN, KOSU, DELDATE, TNAERR) values (1, 1, 1, 9003, 1, 0, 20240110, 4911111000048, 10, 0, 0)")

        ' A disposal row returns 0 from the send; the slip is written afterwards by
        ' fnc廃棄_1伝票_Insert.
        Assert.Equal(0, Send(frm, "91", 4911111000048L, 0, 4))
        Assert.True(fnc廃棄_1伝票_Insert())

        ' 廃棄は区分 11 (振替出) として数量・金額をマイナスで持つ
        Assert.Equal(O(-4D, -1600D, -4000D), Row("select KOSU, DKEI, UKEI from IDOTZ where KUBN = 11 and JAN = 4911111000048"))
        ' The stock of 10 minus the 4 disposed gives 6.
        Assert.Equal(6D, ZKOSU(4911111000048))
    End Sub
End Class
