' 商品マスタの読込と発注 (区分 20): 送信画面の fncToDBfromHT が受信済ファイルを 1 行ずつ fncSet_WriteData へ渡す道。
' あわせて税率の切替日 (fncGet税込額/税抜額)、セット商品の構成展開 (SETMF)、棚番号 (区分 92)、区分 93 の CSV (F4)
Imports System.IO
Imports System.Reflection
Imports H0601MH

''' <summary>
''' Each test starts from StartSend or StartProgram and seeds its own rows in the shared database.
''' Private members of the send screen are reached by reflection through CallPrivate, GetPrivate and
''' SetPrivate. Results are read back from HACFL, SYOHN, the pending file and the error file
''' HtErr.dat.
''' </summary>
Public Class OrderTests

    ''' <summary>
    ''' Each test appends its own value tuples to this prefix, in this column order. DELDATE 0 is a
    ''' live product, and the deleted-product case uses a non-zero date. The set test seeds SETKUB 1
    ''' for the parent and 2 for its components.
    ''' </summary>
    Private Const C_SYOHN As String = "insert into SYOHN (KAISYA, TENPO, CD, NM, BUMON, MAKER, SIIRE, URITAX, SIRTAX, ITAK, SETKUB, UKIN, UKINS, DKIN, DKINS, DELDATE) values "

    ''' <summary>The program's start, the store index the send names rows with, and the record widths of Handy_B.xml (as the main screen loads them).</summary>
    Private Function StartSend() As frmToDB
        StartProgram()
        subMF_Index_Get_Tenpo(Nothing)
        ' The record width comes from the main screen's own private fncReadHandyIni, so Row has to
        ' produce rows of that width.
        gintDataKeta = CInt(CallPrivate(H0601MH.My.MyProject.Forms.frmH0601MT, "fncReadHandyIni"))
        ' The processing day is fixed so that HDATE, the HACFL delete below and the "260105" date
        ' written by Row all agree.
        gintPC処理日 = 20260105
        ' The ShelfNumber test expects exactly one failed write after its send, so the counter is
        ' zeroed for every test.
        gint書込失敗件数 = 0
        ' 部門 96 は税区分 9 (2026/10/01 に 8% → 10%)、グループ 7
        Exec("delete from BUMON where KAISYA = 1 and CD = 96")
        ' Deleting before inserting lets the seed run again on a database that still holds rows
        ' from an earlier run.
        Exec("insert into BUMON (KAISYA, CD, NM, URITAX, SIRTAX, IKUBN, TAXNO, GRUP) values (1, 96, '発注試験', 1, 1, 0, 9, 7)")
        Exec("delete from TAXMF where KAISYA = 1 and CD = 9")
        ' Every order date used here is before 20261001, so RITU1 (8%) applies. For example, a
        ' tax-included price of 330 carries tax 330 × 8 / 108 = 24.44, which becomes 24.
        Exec("insert into TAXMF (KAISYA, CD, ZDATE, RITU1, RITU2) values (1, 9, 20261001, 8, 10)")
        ' Old order rows for store 12 on this day are removed so that HacflRow reads only this
        ' test's rows, and the SEQ values 1, 2 and 3 in the assertions belong to them.
        Exec("delete from HACFL where KAISYA = 1 and TENPO = 12 and SDATE = 20260105")
        Dim strErr As String = Path.Combine(gstrAPL_PATH, "Handy", "HtErr.dat")
        ' SendFile reads HtErr.dat after the send, so a file left over from another test would add
        ' extra lines to result(1).
        If File.Exists(strErr) Then File.Delete(strErr)
        ' The form is only constructed; its private methods are called directly on it.
        Return New frmToDB
    End Function

    ''' <summary>One handheld row of the 99-column layout (without the leading flag).</summary>
    Private Function Row(ByVal strKBN As String, ByVal intTenpo As Integer, ByVal lngJan As Long, ByVal intKosu As Integer,
                         Optional ByVal intHanyo As Integer = 0, Optional ByVal intBaika As Integer = 0) As String
        ' The field widths are 2 + 4 + 3 + 8 + 13 + 6 + 6 + 6 + 5 + 6 + 6 + 10 + 10 + 14 = 99. The
        ' "001" comes back as HTNO 1 and "00007" as TANTO 7. The 8-digit general field carries the
        ' delivery date (260110 becomes NDATE 20260110) or, for kubun 92, the shelf number.
        Return strKBN & intTenpo.ToString("0000") & "001" & intHanyo.ToString("00000000") & lngJan.ToString("0000000000000") &
               intKosu.ToString("000000") & "260105" & "093000" & "00007" & "000000" & "000000" & "0000000000" & intBaika.ToString("0000000000") & Space(14)
    End Function

    ''' <summary>A pending file as the receive leaves it ("A" rows), sent by frmToDB's own loop; returns the file's rows and the error file afterwards.</summary>
    Private Function SendFile(ByVal frm As frmToDB, ParamArray strRows() As String) As String()()
        ' The file name carries the same date and time that Row writes into each row.
        Dim strFile As String = Path.Combine(gstrAPL_PATH, "Handy", "260105093000Ht.dat")
        ' "A" is the flag of a row that has not been sent yet; after the send, written rows start
        ' with "C".
        File.WriteAllText(strFile, String.Concat(strRows.Select(Function(s) "A" & s & vbCrLf)))
        ' An empty return is success; any message text fails the test here.
        Assert.Equal("", CallPrivate(frm, "fncToDBfromHT", strFile))
        Dim strErr As String = Path.Combine(gstrAPL_PATH, "Handy", "HtErr.dat")
        ' The pending file is read back before it is deleted so the test can check the flags the
        ' send rewrote, and so no file is left behind for the next test.
        Dim lines() As String = File.ReadAllLines(strFile)
        File.Delete(strFile)
        ' Index 0 holds the pending file's rows after the send, and index 1 holds the error-file
        ' lines, or an empty array when no error file was written.
        Return {lines, If(File.Exists(strErr), File.ReadAllLines(strErr), New String() {})}
    End Function

    ''' <summary>The order row of a JAN in store 12 on the processing day, its columns joined by "|".</summary>
    Private Function HacflRow(ByVal lngJan As Long) As String
        Using cmd As New Oracle.DataAccess.Client.OracleCommand("select SEQ, NDATE, HDATE, JANNM, BUNRI, BUMON, SIIRE, SIIRENM, TANTO, ERFLAG, UKIN, UKINS, DKIN, DKINS, KOSU, HTNO, PGMID" &
                                                                " from HACFL where KAISYA = 1 and TENPO = 12 and SDATE = 20260105 and JAN = " & lngJan, gobjCommDB.mcnnMate)
            Using odr = cmd.ExecuteReader()
                ' Nothing is returned when there is no order row, so comparing it with an expected
                ' string fails visibly.
                If Not odr.Read() Then Return Nothing
                ' Decimal columns are formatted with "0.###", so whole amounts print as, for
                ' example, "306", and fractions keep up to three places.
                Return String.Join("|", Enumerable.Range(0, odr.FieldCount).Select(
                    Function(i) If(TypeOf odr(i) Is Decimal, CDec(odr(i)).ToString("0.###"), odr(i).ToString)))
            End Using
        End Using
    End Function

    ''' <summary>A row cut into its fields by the program's own subToArrayHtFormat.</summary>
    Private Function Fields(ByVal strRow As String) As String()
        ' The array holds 14 elements (0 to 13), one for each field Row writes. The "A" flag is
        ' added because the rows in the file carry it.
        Dim strRowData(13) As String
        subToArrayHtFormat("A" & strRow, strRowData)
        Return strRowData
    End Function

    <Fact>
    Public Sub SendOrders_WritesKnownRowAndReportsMissingAndDeletedProducts()
        Dim frm As frmToDB = StartSend()
        Exec(C_SYOHN & "(1, 12, 4912006000011, '発注試験品', 96, 1, 100, 1, 1, 0, 0, 200, 216, 100, 108, 0), " &
                       "(1, 12, 4912006000028, '廃番試験品', 96, 1, 100, 1, 1, 0, 0, 200, 216, 100, 108, 20250101)")

        ' The first row's general field 260110 is its delivery date and 330 is its tax-included
        ' price; the other two rows carry no price.
        Dim result = SendFile(frm, Row("20", 12, 4912006000011L, 12, 260110, 330), Row("20", 12, 4912006000097L, 3, 260110), Row("20", 12, 4912006000028L, 4, 260110))

        ' 既知の商品: 売価は受信の税込 330 から 8% の税 24.44 を切捨てて税抜 306、原価はマスタ、納品日は汎用欄、分類は部門のグループ
        Assert.Equal("1|20260110|20260105|発注試験品|7|96|100|東西商事|7|0|306|330|100|108|12|1|" & gstrPGMID, HacflRow(4912006000011L))
        ' 未登録と削除済は「商品未登録」でエラーデータへ。発注の行はエラー印 1 で書かれる
        Assert.Equal({"20,0012,001,00260110,4912006000097,000003,260105,093000,00007,000000,　／商品未登録,港店, ",
                      "20,0012,001,00260110,4912006000028,000004,260105,093000,00007,000000,　／商品未登録,港店, "}, result(1))
        ' (未登録は JAN だけが残った空の商品データで、削除済は読めた商品データで)
        Assert.Equal("2|20260110|20260105||0|0|0||7|1|0|0|0|0|3|1|" & gstrPGMID, HacflRow(4912006000097L))
        ' The deleted product is still written, with its master prices and ERFLAG 1.
        Assert.Equal("3|20260110|20260105|廃番試験品|7|96|100|東西商事|7|1|200|216|100|108|4|1|" & gstrPGMID, HacflRow(4912006000028L))
        ' The two rejected rows, unregistered and deleted, are counted in the form's private
        ' invalid-content counter.
        Assert.Equal(2, CInt(GetPrivate(frm, "mint内容不正件数")))
        ' 書けた発注行は作成済 C になり、次の送信で読まれない
        Assert.All(result(0), Sub(s) Assert.StartsWith("C20", s))
    End Sub

    <Fact>
    Public Sub SendOrder_UnderStoreLock_ReadsStoreZeroProductAndItsOrderStop()
        Dim frm As frmToDB = StartSend()
        ' Both the global flag and the SYOHN object's own copy are set here and cleared in
        ' Finally, so the lock does not stay on for later tests in the same process.
        gintSyohnTenpoLock = 1
        gobjSYOHN.mintSyohnTenpoLock = 1
        Try
            Exec(C_SYOHN & "(1, 0, 4912006000035, '共通試験品', 96, 1, 100, 1, 1, 0, 0, 200, 216, 100, 108, 0)")
            Exec("insert into SYOHN_H (KAISYA, TENPO, CD, HATDATE) values (1, 0, 4912006000035, 20260105)")

            Dim result = SendFile(frm, Row("20", 12, 4912006000035L, 2, 260110))

            ' 店 12 の発注が店 0 の商品で書かれ、店 0 の発注停止 (処理日当日から) でエラー印が付く
            Assert.Equal("1|20260110|20260105|共通試験品|7|96|100|東西商事|7|1|200|216|100|108|2|1|" & gstrPGMID, HacflRow(4912006000035L))
            ' The error line carries the product name here because the store-0 product was read,
            ' whereas an unregistered product leaves a single space there.
            Assert.Equal({"20,0012,001,00260110,4912006000035,000002,260105,093000,00007,000000,　／発注停止,港店,共通試験品"}, result(1))
        Finally
            gintSyohnTenpoLock = 0
            gobjSYOHN.mintSyohnTenpoLock = 0
        End Try
    End Sub

    <Fact>
    Public Sub SendOrders_RangeCheck_MaximumZeroMeansNoMaximum()
        Dim frm As frmToDB = StartSend()
        ' 最小 6・最大 0 (最大なし) と 最小 0・最大 10
        Exec("insert into SYOHN (KAISYA, TENPO, CD, NM, BUMON, MAKER, SIIRE, HMINSUU, HMAXSUU, DELDATE) values " &
             "(1, 12, 4912006000110, '最小のみ', 96, 1, 100, 6, 0, 0), (1, 12, 4912006000127, '最大のみ', 96, 1, 100, 0, 10, 0)")
        ' The range check runs only while this flag is set; it is reset in Finally.
        gblnCheck発注範囲 = True
        Try
            ' Both rows order 12. The first product has minimum 6 and maximum 0, and 12 ≥ 6, so it
            ' is in range. The second has maximum 10, and 12 > 10, so it is out of range.
            Dim result = SendFile(frm, Row("20", 12, 4912006000110L, 12, 260110), Row("20", 12, 4912006000127L, 12, 260110))
            ' 最大 0 の商品は最小以上なら範囲内 (エラー印 0)、最大 10 の商品は 12 で範囲外 (エラー印 1)
            Assert.Equal({"0", "1"}, {HacflRow(4912006000110L).Split("|"c)(9), HacflRow(4912006000127L).Split("|"c)(9)})
            ' Exactly one error line carries the out-of-range message, for the second product.
            Assert.Equal(1, result(1).Count(Function(s) s.Contains("発注数が範囲外")))
        Finally
            gblnCheck発注範囲 = False
        End Try
    End Sub

    <Fact>
    Public Sub EosCode_IsFoundByStoreAndJan()
        StartProgram()
        Exec("insert into EOSCD (KAISYA, TENPO, SIIRE, JAN, EOSCD) values (1, 12, 100, 4912006000134, 55)")
        ' 仕入先 100 の行が店 12・JAN で見つかる。他の店には無いので 0
        Assert.Equal({55, 0}, {GetEosCode(12, 4912006000134L), GetEosCode(13, 4912006000134L)})
    End Sub

    <Fact>
    Public Sub Stocktake_SetItem_ExpandsItsComponentsFromSetmf()
        Dim frm As frmToDB = StartSend()
        Exec(C_SYOHN & "(1, 12, 4912006000042, '詰合せ試験', 96, 1, 100, 1, 1, 0, 1, 500, 540, 300, 324, 0), " &
                       "(1, 12, 4912006000059, '構成品Ａ', 96, 1, 200, 1, 1, 0, 2, 50, 54, 30, 32, 0), " &
                       "(1, 12, 4912006000066, '構成品Ｂ', 96, 1, 200, 1, 1, 0, 2, 80, 86, 60, 64, 0)")
        Exec("insert into SETMF (KAISYA, TENPO, CD, GYO, JAN, KOSU, DKIN, DKINS, UKIN, UKINS) values " &
             "(1, 12, 4912006000042, 1, 4912006000059, 2, 31, 33, 51, 55), (1, 12, 4912006000042, 2, 4912006000066, 1, 61, 65, 81, 87)")
        ' The stocktake module lists are cleared before and after the test, so rows from other
        ' tests never reach mlstBara or mlstM.
        subClear棚卸()

        ' 棚卸 3 セット: 構成品は SETMF の行順に、個数はセット当りの個数 × 3、単価は SETMF のもの
        Assert.Equal(2, CInt(CallPrivate(frm, "fncSet_WriteData", New Object() {Fields(Row("10", 12, 4912006000042L, 3, 7))})))
        Assert.Equal({"1 4912006000059 6 31 55 構成品Ａ", "2 4912006000066 3 61 87 構成品Ｂ"},
                     TanaList("mlstBara").Select(Function(b) String.Join(" ", b.intBGYO, b.lngJAN, b.decKOSU.ToString("0.###"), b.decDKIN.ToString("0.###"), b.decUKINS.ToString("0.###"), b.strNAME)).ToArray)
        ' 親の行はセットのまま (構成品を読んでも、渡された親の商品データは変わらない)
        Dim udtM As clsTNAT.ClsTNAT.Data_M = TanaList("mlstM").Single
        Assert.Equal("1 4912006000042 3 詰合せ試験", String.Join(" ", udtM.intMKUBN, udtM.lngJAN, udtM.decKOSU.ToString("0.###"), udtM.strNAME))
        subClear棚卸()
    End Sub

    Private Function TanaList(ByVal strName As String) As List(Of clsTNAT.ClsTNAT.Data_M)
        ' These are private shared fields read by reflection. GetField returns Nothing for an
        ' unknown name, so renaming a list breaks this call with a null reference.
        Return DirectCast(GetType(mod棚卸).GetField(strName, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of clsTNAT.ClsTNAT.Data_M))
    End Function

    <Fact>
    Public Sub ShelfNumber_UpdatesTheProductAndReportsAMissingOne()
        Dim frm As frmToDB = StartSend()
        Exec(C_SYOHN & "(1, 12, 4912006000073, '棚番試験品', 96, 1, 100, 1, 1, 0, 0, 200, 216, 100, 108, 0)")

        ' For kubun 92 the general field carries the shelf number (305 and 306); the second JAN
        ' has no product.
        Dim result = SendFile(frm, Row("92", 12, 4912006000073L, 0, 305), Row("92", 12, 4912006000097L, 0, 306))

        Assert.Equal(305, CInt(Scalar("select TANABAN from SYOHN where KAISYA = 1 and TENPO = 12 and CD = 4912006000073")))
        ' 商品が無い行は「商品登録なし」でエラーデータへ、書込失敗 1 件。どちらの行も C
        Assert.Equal({"92,0012,001,00000306,4912006000097,000000,260105,093000,00007,000000,　／商品登録なし,港店, "}, result(1))
        ' The counter was zeroed in StartSend, so 1 means only the row with the missing product
        ' failed.
        Assert.Equal(1, gint書込失敗件数)
        Assert.All(result(0), Sub(s) Assert.StartsWith("C92", s))
    End Sub

    <Fact>
    Public Sub Kubn93Csv_NamesPricesAndTheNextTwoSalesFromSyohnAndTokbi()
        StartSend()
        ' d(n) turns today plus n days into yyyyMMdd, so every sale date is relative to the start
        ' date.
        Dim intToday As Integer = gintSTART_Date
        Dim d As Func(Of Integer, Integer) = Function(n) CInt(Date.ParseExact(intToday.ToString, "yyyyMMdd", Nothing).AddDays(n).ToString("yyyyMMdd"))
        ' 売上税区分 1 は税込売価、0 は税抜売価。特売は終了日が発行日より後のものを終了日順に 2 件まで
        Exec(C_SYOHN & "(1, 1, 4912006000080, '特売試験品', 96, 1, 100, 1, 1, 0, 0, 200, 216, 100, 108, 0), " &
                       "(1, 1, 4912006000103, '税抜売価品', 96, 1, 100, 0, 1, 0, 0, 300, 324, 100, 108, 0)")
        ' The first sale ends today and is dropped. Sorted by end date, the remaining three are
        ' d(1)–d(10) at 170, d(20)–d(30) at 180 and d(31)–d(40) at 160, and only the first two
        ' reach the CSV.
        Exec(String.Format("insert into TOKBI (KAISYA, TENPO, JAN, STRDATE, ENDDATE, UKIN) values (1, 1, 4912006000080, {0}, {1}, 150), " &
                           "(1, 1, 4912006000080, {2}, {3}, 180), (1, 1, 4912006000080, {4}, {5}, 170), (1, 1, 4912006000080, {6}, {7}, 160)",
                           d(-10), intToday, d(20), d(30), d(1), d(10), d(31), d(40)))
        ' 受信 (AppendFile) が受信済ファイルと同じ行を Handy\HtALL.dat にも足し、F4 (btn04_2) はそこから作る
        Dim strAll As String = Path.Combine(gstrAPL_PATH, "Handy", "HtALL.dat")
        Dim strHt As String = Path.Combine(gstrAPL_PATH, "Handy", "Ht.dat")
        Dim strPending As String = Path.Combine(gstrAPL_PATH, "Handy", "260105093000Ht.dat")
        Dim strCsv As String = Path.Combine(gstrAPL_PATH, "Handy", "区分93.csv")
        ' These rows have no "A" flag. The kubun 10 row produces no CSV line, and the unknown JAN
        ' produces an empty name with zeros.
        File.WriteAllLines(strHt, {Row("93", 1, 4912006000080L, 1), Row("10", 1, 4912006000103L, 1),
                                   Row("93", 1, 4912006000103L, 1), Row("93", 1, 4912006000097L, 1)})
        ' The outputs are deleted first because AppendFile adds to HtALL.dat, and leftover rows
        ' would add CSV lines.
        For Each f As String In {strAll, strPending, strCsv}
            If File.Exists(f) Then File.Delete(f)
        Next
        Using frm As New frmH0601MT
            ' The counter array is given indexes 0 to 10 before AppendFile runs.
            SetPrivate(frm, "mintCnt", New Integer(10) {})
            frm.AppendFile(strHt, strPending)
        End Using

        Dim objCsv As New clsKubn93CsvFile(strAll)
        Assert.True(objCsv.MakeFile(strCsv))

        ' Numeric fields are reformatted with "0.###" so the comparison does not depend on
        ' trailing zeros; text fields and empty fields are kept as they are.
        Dim lines = File.ReadAllLines(strCsv).Select(Function(s) String.Join(",", s.Split(","c).Select(
            Function(f) If(f <> "" AndAlso IsNumeric(f), CDec(f).ToString("0.###"), f)))).ToArray
        ' The product with sales tax type 1 shows its tax-included 216; the one with type 0 shows
        ' its tax-excluded 300.
        Assert.Equal({"商品ｺｰﾄﾞ,商品名,売価,特売1開始,特売1終了,特売1売価,特売2開始,特売2終了,特売2売価",
                      String.Format("4912006000080,特売試験品,216,{0},{1},170,{2},{3},180", d(1), d(10), d(20), d(30)),
                      "4912006000103,税抜売価品,300,0,0,0,0,0,0",
                      "4912006000097,,0,0,0,0,0,0,0"}, lines)
        ' 商品の読込が失敗すれば空の行を書かずに失敗を返す
        gobjCommDB.mcnnMate.Close()
        ' With the connection closed the product read fails, so MakeFile returns False and sets
        ' ErrMessage.
        Assert.False(objCsv.MakeFile(strCsv))
        Assert.StartsWith("ＣＳＶファイルの作成に失敗しました。", objCsv.ErrMessage)
        For Each f As String In {strAll, strHt, strPending, strCsv}
            File.Delete(f)
        Next
    End Sub

End Class
