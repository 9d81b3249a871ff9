' 仕入 (区分 21/22/23) と返品 (50/53): 送信画面の fncToDBfromHT が受信済ファイルを 1 行ずつ読み、
' 伝票の切替で mod仕入 / mod返品 (Mate-I)、mod仕入Mate2 / mod返品Mate2 (Mate-II) から clsSITZ で SITZT / SITZM へ書く道
Imports System.IO
Imports System.Reflection
Imports H0601MH

''' <summary>
''' Each test starts the send through StartSend. It then feeds handheld rows either through
''' frmToDB's own file loop (SendFile) or straight into fncSet_WriteData, and reads the SITZT
''' headers and SITZM details back as space-joined strings. Dispose puts the shared globals back
''' after every test.
''' </summary>
Public Class PurchaseTests
    Implements IDisposable

    ''' <summary>
    ''' Receive-time prefix of the pending file. The same prefix names the monitor key file that the
    ''' first test checks.
    ''' </summary>
    Private Const C_STAMP As String = "261215100000"
    Private ReadOnly mstrHandy As String = Path.Combine(Application.StartupPath, "Handy")

    ''' <summary>The program's start in the given edition, the indexes the main screen loads, the record widths, and the send's per-file reset.</summary>
    Private Function StartSend(ByVal intMate As Integer) As frmToDB
        StartProgram()
        ' The edition decides whether lines go through the Mate-I or the Mate-II modules. Dispose
        ' sets it back to 1.
        gintIniMATE = intMate
        subMF_Index_Get_Tenpo(Nothing)
        subMF_Index_Get_その他名(gdtbCOLOR, 8, Nothing)
        subMF_Index_Get_その他名(gdtbSIZE, 6, Nothing)
        ' The record widths are read on the program's default main-screen instance, which the send
        ' also cuts records with, so they must be loaded before any SendFile.
        gintDataKeta = CInt(CallPrivate(H0601MH.My.MyProject.Forms.frmH0601MT, "fncReadHandyIni"))
        ' Fixed processing date. The order test expects it back as the purchase-complete date.
        gintPC処理日 = 20261215
        ' Emptying both tables lets the assertions read every row without filtering by slip.
        Exec("delete from SITZT")
        Exec("delete from SITZM")
        Exec("delete from SYOHN where CD in (4900000000099, 4912010000014)")
        Exec("delete from SETMF where CD = 4912010000014")
        ' Gives the sample product a 品番 and colour/size numbers, which Mate-II lines carry into
        ' SITZM as CH-01, レッド and Ｍ. Dispose clears them again.
        Exec("update SYOHN set HINBAN = 'CH-01', COLONO = 1, SIZENO = 2, KISETU = 1 where CD = 4901234567894")
        ' 部門 99 は部門マスタに無い、課税区分は部門から (9)
        Exec("insert into SYOHN (KAISYA, TENPO, CD, NM, BUMON, MAKER, SIIRE, URITAX, SIRTAX, ITAK, SETKUB, UKIN, UKINS, DKIN, DKINS, DELDATE) values " &
             "(1, 1, 4900000000099, '部門なし', 99, 1, 100, 1, 9, 0, 0, 100, 110, 50, 55, 0)")
        Dim frm As New frmToDB
        ' Runs the form's per-file reset without showing the form.
        CallPrivate(frm, "subInitBefore_2")
        Return frm
    End Function

    ''' <summary>One handheld row of the 99-column layout (without the leading flag): store 1, handheld 001, staff 00001.</summary>
    Private Function Row(ByVal strKBN As String, ByVal intDenp As Integer, ByVal lngJan As Long, ByVal intKosu As Integer,
                         ByVal intSiire As Integer, Optional ByVal intCyouai As Integer = -1, Optional ByVal strGenka As String = "") As String
        ' Builds 99 columns: class 2, store 4, handheld 3, slip 8, JAN 13, quantity 6, date 6,
        ' time 6, staff 5, supplier 6, intCyouai 6, cost 10 and 24 blanks. A quantity of -2
        ' formats as "-00002", so the width stays 6. A negative intCyouai repeats the supplier
        ' code.
        Return strKBN & "0001" & "001" & intDenp.ToString("00000000") & lngJan.ToString & intKosu.ToString("000000;-00000") & "261215" & "100000" &
               "00001" & intSiire.ToString("000000") & If(intCyouai < 0, intSiire, intCyouai).ToString("000000") & strGenka.PadLeft(10) & Space(10) & Space(14)
    End Function

    ''' <summary>A pending file as the receive leaves it ("A" rows), sent by frmToDB's own loop; returns the rows' flags afterwards.</summary>
    Private Function SendFile(ByVal frm As frmToDB, ParamArray strRows() As String) As String
        ' The name has the form the receive leaves, so fncToDBfromHT handles it as a pending Ht
        ' file.
        Dim strFile As String = Path.Combine(mstrHandy, C_STAMP & "Ht.dat")
        File.WriteAllText(strFile, String.Concat(strRows.Select(Function(s) "A" & s & vbCrLf)))
        ' An empty return means the whole file went through without an abort message.
        Assert.Equal("", CallPrivate(frm, "fncToDBfromHT", strFile))
        ' The send rewrites each row's first character, so reading it back gives one flag per row,
        ' e.g. "CCCCEECC" with E for the two rejected rows.
        Dim strFlags As String = String.Concat(File.ReadAllLines(strFile).Select(Function(s) s.Substring(0, 1)))
        ' Deleted so a second SendFile in the same test does not meet the older file under the
        ' same name.
        File.Delete(strFile)
        Return strFlags
    End Function

    Private Function Rows(ByVal strSQL As String) As String()
        Dim lst As New List(Of String)
        Using cmd As New Oracle.DataAccess.Client.OracleCommand(strSQL, gobjCommDB.mcnnMate)
            Using odr = cmd.ExecuteReader()
                Do While odr.Read()
                    ' Decimal columns drop trailing zeros, so 100.000 becomes "100". A null column
                    ' becomes an empty string, which is why expected strings hold double spaces
                    ' where HINBAN is null.
                    lst.Add(String.Join(" ", Enumerable.Range(0, odr.FieldCount).Select(
                        Function(i) If(TypeOf odr(i) Is Decimal, CDec(odr(i)).ToString("0.###"), odr(i).ToString))))
                Loop
            End Using
        End Using
        Return lst.ToArray
    End Function

    ''' <summary>The edition, the error mode and the sample product are shared: back as shipped for the next test.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit disposes the test class after each test, so these globals and the sample product
        ' start every test as shipped.
        gintIniMATE = 1
        gblnErrOK = False
        gblnMate2UseSyohn = False
        Exec("update SYOHN set HINBAN = null, COLONO = null, SIZENO = null, KISETU = null where CD = 4901234567894")
    End Sub

    ''' <summary>The error data of the send (HtErr.dat): slip number and message of each line.</summary>
    Private Function ErrLines() As String()
        Return File.ReadAllLines(Path.Combine(mstrHandy, "HtErr.dat")).Select(Function(s) s.Split(","c)(3) & s.Split(","c)(10)).ToArray
    End Function

    <Fact>
    Public Sub SendMate1_SplitsSlipsByNumberAndSupplier_NumbersReturnFromSequence_MonitorShowsLines()
        Dim frm As frmToDB = StartSend(1)

        ' 伝票 101 の 2 行 (2 行目は原価 90 税込)、102 は仕入先 100 と 200 で別伝票、103 は仕入先なし、104 は部門なし、
        ' 返品 201 と伝票番号なしの返品
        Assert.Equal("CCCCEECC", SendFile(frm, Row("21", 101, 4901234567894L, 5, 100), Row("21", 101, 4909876543212L, 3, 100, , "90"),
                                               Row("21", 102, 4901234567894L, 2, 100), Row("21", 102, 4909876543212L, 4, 200),
                                               Row("21", 103, 4901234567894L, 1, 999), Row("21", 104, 4900000000099L, 1, 100),
                                               Row("50", 201, 4901234567894L, -2, 100), Row("50", 0, 4901234567894L, -1, 100)))

        ' The two E rows are slip 103, whose supplier 999 is unknown, and slip 104, whose
        ' product's department 99 is unknown. They are the only error lines.
        Assert.Equal({"00000103　／仕入先未登録", "00000104　／部門未登録"}, ErrLines())
        ' The first written key. Its SEQ is the base that the later keys are measured from.
        Dim intSeq As Integer = glstKey_SITZ(0).intSEQ
        ' The fifth written key is the numberless return: the keys run 101, 102 for supplier 100,
        ' 102 for supplier 200, 201, then this one.
        Dim key As clsSITZ.ClsSITZ.Data_Key = glstKey_SITZ(4)
        ' 伝票番号 0 は SIRTZSEQ から (SEQ の 1 つ前)
        Assert.Equal({intSeq + 5, intSeq + 4}, {key.intSEQ, key.intDENP})
        ' Slip 101 totals quantity 5 + 3 = 8, cost 5 × 100 + 3 × 82 = 746, and tax-included 5 ×
        ' 110 + 3 × 90 = 820. Returns have KUBN 2 and negative totals.
        Assert.Equal({"1 100 101 100 1 8 746 820 0", "1 100 102 100 1 2 200 220 0", "1 200 102 200 1 4 480 528 0",
                      "2 100 201 100 1 -2 -200 -220 0", "2 100 " & key.intDENP & " 100 1 -1 -100 -110 0"},
                     Rows("select KUBN, SIIRE, DENP, CYOUAI, TANTO, TKOSU, TDKEI, TDKEIN, DELDATE from SITZT order by SEQ"))
        ' The second line's tax-included cost of 90 shows as a tax-excluded 82 (90 / 1.1 ≈ 81.8).
        ' Its total is 3 × 90 = 270.
        Assert.Equal({"101 1 0 4901234567894 5 100 110 110 550 0", "101 2 0 4909876543212 3 82 90 90 270 0"},
                     Rows("select DENP, GYO, BGYO, JAN, KOSU, DKIN, DKINS, DKINN, DKEIN, DELDATE from SITZM where SEQ = " & intSeq & " order by GYO"))

        ' モニターのキーファイルとモニター表示 (MakeMonitorSiireSQL) は書いた明細を返す
        Write_DbXml(C_STAMP & "Ht.dat")
        ' Write_DbXml leaves the key file of the written slips under Data_Bak, named by the stamp
        ' plus "_SITZ".
        Assert.True(File.Exists(Path.Combine(mstrHandy, "Data_Bak", C_STAMP & "_SITZ.xml")))
        ' 帳票は前の表示でも使った同じ表の DefaultView を読む
        Assert.NotNull(gdtbMonitor.DefaultView)
        ' The third element is left Nothing and is read back as the report after the call.
        Dim args() As Object = {"26/12/15 10:00:00", "_SITZ", Nothing}
        Assert.Equal("", CallPrivate(H0601MH.My.MyProject.Forms.frmH0601MT, "MonitorDB", args))
        Assert.IsType(Of rptMonitor_Siire1)(args(2))
        ' Both lines of slip 102 are GYO 1 because each supplier became its own slip.
        Assert.Equal({"1 101 1 5", "1 101 2 3", "1 102 1 2", "1 102 1 4", "2 201 1 -2", "2 " & key.intDENP & " 1 -1"},
                     gdtbMonitor.DefaultView.Cast(Of DataRowView).Select(Function(r) r("KUBN").ToString & " " & r("DENP").ToString & " " &
                                                                            r("GYO").ToString & " " & CDec(r("KOSU")).ToString("0.###")))
    End Sub

    <Fact>
    Public Sub SendMate1_MinusPurchase_GrossProfitKeepsTheSign_TaxBaseIsPerSlip_SetPartsTakeTheirOwnTax()
        ' Below, slip 101 totals -2 × 100 = -200 with tax -20, and slip 102 totals 3 × 100 = 300
        ' with tax 30. Every cost sum keeps the quantity's sign.
        Dim frm As frmToDB = StartSend(1)

        ' 伝票 101 は数量 -2 の仕入、102 は 3
        Assert.Equal("CC", SendFile(frm, Row("21", 101, 4901234567894L, -2, 100), Row("21", 102, 4901234567894L, 3, 100)))

        ' 粗利益原価計は数量の符号のまま、粗利益の課税対象 (SD・SK) と税額は伝票ごと
        Assert.Equal({"101 -200 -200 -200 -200 -20", "102 300 300 300 300 30"},
                     Rows("select DENP, TDKEI, TSDKEI, SZEI_TAISYO_SD, SZEI_TAISYO_SK, TAXSKKIN from SITZT order by SEQ"))

        ' 外税 (0) のセット 2 個の仕入: 構成品 (内税 1) の N 金額は構成品の課税区分から
        Exec("insert into SYOHN (KAISYA, TENPO, CD, NM, BUMON, MAKER, SIIRE, URITAX, SIRTAX, ITAK, SETKUB, UKIN, UKINS, DKIN, DKINS, DELDATE) values " &
             "(1, 1, 4912010000014, '外税セット', 20, 1, 100, 1, 0, 0, 1, 500, 550, 300, 330, 0)")
        ' The 外税 set has parts per set of 2 and 1. Its part lines take their N amounts from the
        ' parts' own tax-included prices (99 and 121).
        Exec("insert into SETMF (KAISYA, TENPO, CD, GYO, JAN, KOSU, DKIN, DKINS, UKIN, UKINS) values " &
             "(1, 1, 4912010000014, 1, 4901234567894, 2, 90, 99, 140, 154), (1, 1, 4912010000014, 2, 4909876543212, 1, 110, 121, 190, 209)")
        Assert.Equal("C", SendFile(frm, Row("21", 103, 4912010000014L, 2, 100)))
        ' With two sets, the parts come to 4 and 2 pieces: DKEIN 4 × 99 = 396 and 2 × 121 = 242,
        ' UKEIN 4 × 154 = 616 and 2 × 209 = 418. BGYO > 0 selects only the part lines.
        Assert.Equal({"4901234567894 99 396 154 616", "4909876543212 121 242 209 418"},
                     Rows("select JAN, DKINN, DKEIN, UKINN, UKEIN from SITZM where DENP = 103 and BGYO > 0 order by BGYO"))
    End Sub

    <Fact>
    Public Sub SendMate2Syohn_MinusSetLine_GrossProfitKeepsTheSign_PartsTakeTheirOwnTaxAndName()
        Dim frm As frmToDB = StartSend(2)
        ' Mate-II path with gblnMate2UseSyohn on. Dispose turns it off.
        gblnMate2UseSyohn = True
        ' 外税 (0) のセットの構成品は内税 (1)、品番マスタに品名があるのは 1 行目の品番 CH-01 だけ
        Exec("insert into SYOHN (KAISYA, TENPO, CD, NM, BUMON, MAKER, SIIRE, URITAX, SIRTAX, ITAK, SETKUB, UKIN, UKINS, DKIN, DKINS, DELDATE) values " &
             "(1, 1, 4912010000014, '外税セット', 20, 1, 100, 1, 0, 0, 1, 500, 550, 300, 330, 0)")
        Exec("insert into SETMF (KAISYA, TENPO, CD, GYO, JAN, KOSU, DKIN, DKINS, UKIN, UKINS) values " &
             "(1, 1, 4912010000014, 1, 4901234567894, 2, 90, 99, 140, 154), (1, 1, 4912010000014, 2, 4909876543212, 1, 110, 121, 190, 209)")
        ' Only CH-01 has a name in HINBAN, so a name on the second part could only be carried over
        ' from the first.
        Exec("delete from HINBAN")
        Exec("insert into HINBAN (KAISYA, MAKER, HINBAN, NM) values (1, 1, 'CH-01', 'チョコ品番')")
        Dim strRowData(13) As String
        ' Splits the "A"-prefixed row into the 14-slot field array that fncSet_WriteData takes.
        subToArrayHtFormat("A" & Row("21", 701, 4912010000014L, -2, 100), strRowData)
        ' Zero is the success code. The return test shows the negative codes for rejected lines.
        Assert.Equal(0, CInt(CallPrivate(frm, "fncSet_WriteData", New Object() {strRowData})))

        ' バラの N 金額は構成品の課税区分 (内税) から、品名は前の構成品のものを引き継がない
        Dim lstBara = DirectCast(GetType(mod仕入Mate2).GetField("mlstBara", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of clsSITZ.ClsSITZ.Data_M))
        ' -2 sets × 2 × 99 = -396 and -2 × 1 × 121 = -242. The second part's name stays empty.
        Assert.Equal({"4901234567894 99 -396 チョコ品番", "4909876543212 121 -242 "},
                     lstBara.Select(Function(b) String.Join(" ", b.lngJAN, b.decDKINN.ToString("0.###"), b.decDKEIN.ToString("0.###"), b.strNAME)))
        ' 粗利益原価計と粗利益の税額は数量の符号のまま
        Assert.True(fnc仕入Mate2_1伝票_Insert())
        ' The set's cost of 300 × -2 gives -600 in all three sums, and the tax is -60.
        Assert.Equal({"-600 -600 -600 -60"}, Rows("select TDKEI, TSDKEI, SZEI_TAISYO_SK, TAXSKKIN from SITZT"))
    End Sub

    <Fact>
    Public Sub SendMate2_PurchaseTakesTheOpenOrder_NotFoundIsReportedAndKeptAsErrorLine()
        Dim frm As frmToDB = StartSend(2)
        ' Emptied so that only the two orders below can match.
        Exec("delete from HACYM")
        ' チョコレートは発注 10 のうち 4 仕入済、ボールペンの発注は仕入完了
        Exec("insert into HACYM (KAISYA, S_DATE, TENPO, KUBN, SIIRE, DENP, GYO, MGYO, JAN, MAKER, BUMON, TAXKUBN, KOSU, SIKOSU, DKIN, DKINS, UKIN, UKINS, NDATE, HINBAN, COLONO, SIZENO, KISETU, DELDATE) values " &
             "(1, 20261201, 1, 1, 100, 5001, 3, 2, 4901234567894, 1, 10, 0, 10, 4, 95, 104, 150, 165, 20261210, 'CH-01', 1, 2, 1, 0), " &
             "(1, 20261202, 1, 1, 200, 5002, 1, 0, 4909876543212, 2, 20, 0, 5, 5, 120, 132, 200, 220, 20261210, 'PN-01', 2, 1, 2, 0)")
        ' With errors continuing, the unmatched line is still written, as a void line.
        gblnErrOK = True
        Assert.Equal("CC", SendFile(frm, Row("21", 301, 4901234567894L, 6, 100), Row("21", 301, 4909876543212L, 2, 200)))

        Assert.Equal({"00000301　／発注未登録 又は 仕入完了"}, ErrLines())
        ' 発注の単価・品番・色サイズ名、発注への紐付け (6 + 4 で発注数に達して仕入完了日)、見つからない行は紐付けなしのエラー行
        Assert.Equal({"100 4901234567894 0 6 95 104 570 570 CH-01 レッド Ｍ 20261210 2 20261201 100 5001 3 6 301 20261215 0",
                      "200 4909876543212 0 2 0 0 0 0  未登録 未登録 0 0 0 200 0 0 2 301 20261215 99999999"},
                     Rows("select SIIRE, JAN, TAXKUBN, KOSU, DKIN, DKINS, DKEI, KKEI, HINBAN, COLOR, SSIZE, NDATE, MGYO," &
                          " HSDATE, HSIIRE, HDENP, HGYO, HSIKOSU, HSIDENP, HSIENDDATE, DELDATE from SITZM order by SEQ"))
        ' Supplier 200 becomes its own slip. It totals zero and is void as well.
        Assert.Equal({"100 6 570 57 0", "200 0 0 0 99999999"}, Rows("select SIIRE, TKOSU, TDKEI, TAXKIN, DELDATE from SITZT order by SEQ"))
    End Sub

    <Fact>
    Public Sub SendMate2_ReturnsCarryTheItemFields_SetReturnWritesItsParts()
        Dim frm As frmToDB = StartSend(2)
        Exec("insert into SYOHN (KAISYA, TENPO, CD, NM, BUMON, MAKER, SIIRE, URITAX, SIRTAX, ITAK, SETKUB, UKIN, UKINS, DKIN, DKINS, DELDATE) values " &
             "(1, 1, 4912010000014, '返品セット', 20, 1, 100, 1, 1, 0, 1, 500, 550, 300, 330, 0)")
        ' The parts per set are 2 and 1. A return of 2 sets writes parts of -4 × 99 = -396 and -2
        ' × 121 = -242 on GYO 1 with BGYO set to the SETMF line. The slip totals hold only the set
        ' line: -2 pieces, -2 × 330 = -660.
        Exec("insert into SETMF (KAISYA, TENPO, CD, GYO, JAN, KOSU, DKIN, DKINS, UKIN, UKINS) values " &
             "(1, 1, 4912010000014, 1, 4901234567894, 2, 90, 99, 140, 154), (1, 1, 4912010000014, 2, 4909876543212, 1, 110, 121, 190, 209)")

        ' 返品 401 と、伝票番号なしのセットの返品 (処分) 2 個
        Assert.Equal("CC", SendFile(frm, Row("50", 401, 4901234567894L, -1, 100), Row("53", 0, 4912010000014L, -2, 100)))

        ' The second written key is the numberless class-53 return.
        Dim key As clsSITZ.ClsSITZ.Data_Key = glstKey_SITZ(1)
        ' Class 53 is stored as KUBN 12 (50 as 2). Its slip number is one below its SEQ, as with
        ' the numberless return in the first test.
        Assert.Equal({12, key.intSEQ - 1}, {key.intKUBN, key.intDENP})
        ' バラは親の行で BGYO に SETMF の行、個数はセット当り × -2、品番・色サイズはバラの商品から
        Assert.Equal({"2 401 1 0 0 4901234567894 -1 -110 -110 CH-01 レッド Ｍ 1 0",
                      "12 " & key.intDENP & " 1 0 1 4912010000014 -2 -660 -660  未登録 未登録 1 0",
                      "12 " & key.intDENP & " 1 1 0 4901234567894 -4 -396 -396 CH-01 レッド Ｍ 1 0",
                      "12 " & key.intDENP & " 1 2 0 4909876543212 -2 -242 -242  未登録 未登録 1 0"},
                     Rows("select KUBN, DENP, GYO, BGYO, MKUBN, JAN, KOSU, DKEIN, KKEIN, HINBAN, COLOR, SSIZE, SIRTAX, DELDATE from SITZM order by SEQ, GYO, BGYO"))
        ' 伝票の合計にバラは入らない
        Assert.Equal({"2 -1 -110", "12 -2 -660"}, Rows("select KUBN, TKOSU, TDKEIN from SITZT order by SEQ"))
    End Sub

    <Fact>
    Public Sub ReturnMate2_UnknownSupplierDepartmentWholesaler_GiveTheirCodes_KeptAsErrorLinesWhenErrorsContinue()
        Dim frm As frmToDB = StartSend(2)
        ' Three lines of one return slip: unknown supplier 999, the product whose department is
        ' missing, and an unknown intCyouai of 888.
        Dim strRows() As String = {Row("50", 501, 4901234567894L, -1, 999), Row("50", 501, 4900000000099L, -1, 100),
                                   Row("50", 501, 4901234567894L, -1, 100, 888)}
        Dim Send = Function(s As String)
                       Dim strRowData(13) As String
                       subToArrayHtFormat("A" & s, strRowData)
                       Return CInt(CallPrivate(frm, "fncSet_WriteData", New Object() {strRowData}))
                   End Function

        ' Without gblnErrOK the codes are -2, -3 and -4, one for each kind of unknown code.
        Assert.Equal({-2, -3, -4}, strRows.Select(Send))
        gblnErrOK = True
        ' With errors continuing, each code is 10 lower and the line is kept. Only these three
        ' lines appear as GYO 1 to 3.
        Assert.Equal({-12, -13, -14}, strRows.Select(Send))
        ' All three kept lines and the slip header come back with DELDATE 99999999.
        Assert.True(fnc返品Mate2_1伝票_Insert())

        ' エラーのまま続けた行は無効 (99999999) の行として書かれ、伝票も無効
        Assert.Equal({"1 99999999", "2 99999999", "3 99999999", "T 99999999"},
                     Rows("select GYO, DELDATE from SITZM order by GYO").Concat(Rows("select 'T', DELDATE from SITZT")))
    End Sub

    <Fact>
    Public Sub InsertSlip_FailingLine_LeavesNoHeaderAndNoOpenTransaction()
        StartSend(1)
        ' Quantity 1 passes, but 500 breaks the check added below, so the second line fails after
        ' the first has been inserted.
        Dim udtM1 As New clsSITZ.ClsSITZ.Data_M With {.intLine = 1, .lngJAN = 4901234567894L, .decKOSU = 1}
        Dim udtM2 As New clsSITZ.ClsSITZ.Data_M With {.intLine = 2, .lngJAN = 4909876543212L, .decKOSU = 500}
        With gobjSITZ
            .mudtKey = New clsSITZ.ClsSITZ.Data_Key With {.intS_DATE = 20261215, .intTENPO = 1, .intKUBN = 1, .intSIIRE = 100, .intDDATE = 20261215, .intDENP = 601}
            ' Element 0 stays unused. The lines sit at 1 to mintM_udt_Max.
            .mudtM = {Nothing, udtM1, udtM2}
            ' A single empty slot with a maximum of 0 means the slip has no set parts.
            .mudtMB = New clsSITZ.ClsSITZ.Data_M(0) {}
            .mintM_udt_Max = 2
            .mintMB_udt_Max = 0
            .mintKaisya = 1
        End With
        Exec("alter table SITZM add constraint P10_KOSU check (KOSU < 100)")
        Try
            Assert.False(gobjSITZ.FncSITZ_Insert_Syori())
        Finally
            ' Dropped in Finally so that a failed assert still leaves SITZM usable for later
            ' tests.
            Exec("alter table SITZM drop constraint P10_KOSU")
        End Try

        ' Neither the header nor the already-inserted first line of slip 601 remains.
        Assert.Equal(0, CInt(Scalar("select count(*) from SITZT where DENP = 601")) + CInt(Scalar("select count(*) from SITZM where DENP = 601")))
        ' Starting a transaction here only works when no transaction is left open on the
        ' connection. It is rolled back at once.
        gobjCommDB.mcnnMate.BeginTransaction().Rollback()
    End Sub

End Class
