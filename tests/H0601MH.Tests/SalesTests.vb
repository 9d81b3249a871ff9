' ハンディー売上 (Uri.dat) の本部送信: F7 送信の売上処理 Syori_UriageHT から clsURTZ で URTZT / URTZM へ
Imports System.IO
Imports System.Threading.Tasks
Imports H0601MH
Imports H0601MH.modH0601MT

''' <summary>
''' Tests build Uri.dat lines with L60/L61 and put them as the only pending file. They run
''' Syori_UriageHT, or the F7 button, and read URTZT/URTZM back as comma rows joined by "|",
''' narrowed by C_KEY plus a slip number.
''' </summary>
Public Class SalesTests

    Private Const C_FILE As String = "261215101500Uri.dat"
    ''' <summary>
    ''' Company, sale date, store, register and class match what L60/L61 produce. Each query appends
    ''' the slip number.
    ''' </summary>
    Private Const C_KEY As String = " where KAISYA = 1 and S_DATE = 20261215 and TENPO = 1 and REGNO = 1 and KUBN = 1 and DENP = "

    ''' <summary>数字欄 (負数は先頭に "-")</summary>
    Private Shared Function N(ByVal dec As Decimal, ByVal intLen As Integer) As String
        ' The width stays intLen either way: N(-450, 9) is "-" plus "00000450", and N(330, 9) is
        ' "000000330".
        Return If(dec < 0, "-" & Math.Abs(dec).ToString(New String("0"c, intLen - 1)), dec.ToString(New String("0"c, intLen)))
    End Function

    ''' <summary>明細行 60 (113 桁): 店 0001 レジ 001 担当 00007、税込 ("10")</summary>
    Friend Shared Function L60(ByVal strDenp As String, ByVal intGyo As Integer, ByVal strJan As String, ByVal intBumon As Integer, ByVal decKosu As Decimal, ByVal decKin As Decimal) As String
        Return "60" & "0001" & "001" & strDenp & intGyo.ToString("0000") & strJan & New String("0"c, 13) & "001" & intBumon.ToString("0000") &
               N(decKosu, 5) & N(decKin, 9) & "10" & "261215" & "00007" & "0" & N(0, 9) & "101500" & "000" & Space(17)
    End Function

    ''' <summary>最終合計行 61 (113 桁): 売上額、うち消費税、預り、釣銭</summary>
    Friend Shared Function L61(ByVal strDenp As String, ByVal decKin As Decimal, ByVal decTax As Decimal, ByVal decAzukari As Decimal, ByVal decTuri As Decimal, Optional ByVal strKubn As String = "61") As String
        ' The amount is written twice. strKubn lets the same 113-column layout serve the 71, 68
        ' and 69 lines.
        Return strKubn & "0001" & "001" & strDenp & "0000" & N(decKin, 9) & N(decTax, 7) & N(decKin, 9) & N(decAzukari, 9) & N(decTuri, 9) &
               "261215" & "101500" & "00007" & "0" & N(0, 9) & N(0, 13) & "001" & "1" & Space(9)
    End Function

    Private Shared ReadOnly Property HandyDir As String
        Get
            Return Application.StartupPath & C_DIR_HANDY
        End Get
    End Property

    ''' <summary>受信が残すのと同じ、受信時刻付きの未送信ファイルを置き、以前の結果を消す</summary>
    Private Shared Sub PutUriFile(ParamArray strLines() As String)
        Directory.CreateDirectory(HandyDir & "\Data_Bak")
        ' Clearing every .dat leaves this file as the only pending one.
        For Each f As String In Directory.GetFiles(HandyDir, "*.dat")
            File.Delete(f)
        Next
        ' Removes an earlier error copy, so the assertions read only this run's.
        If File.Exists(HandyDir & "\Data_Bak\E" & C_FILE) Then File.Delete(HandyDir & "\Data_Bak\E" & C_FILE)
        File.WriteAllLines(HandyDir & "\" & C_FILE, strLines)
    End Sub

    Private Shared Sub StartSales()
        StartProgram()
        Exec("delete from URTZT")
        Exec("delete from URTZM")
        gintPC処理日 = 20261215
        ' These counters are shared globals that the send adds to, so each test starts them at
        ' zero.
        gint対象件数_売上 = 0
        gint内容不正件数_売上 = 0
        gint書込失敗件数_売上 = 0
    End Sub

    ''' <summary>送信ログのうち、この送信で書かれた分</summary>
    Private Shared Function LogAfter(ByVal act As Action) As String
        Dim strLog As String = HandyDir & "\" & C_FILE_LOG
        ' The old log length is taken first, so the returned text is exactly what act appended.
        ' The log must exist afterwards.
        Dim strOld As String = If(File.Exists(strLog), File.ReadAllText(strLog), "")
        act()
        Return File.ReadAllText(strLog).Substring(strOld.Length)
    End Function

    Private Shared Function Rows(ByVal strSQL As String) As String
        Dim lst As New List(Of String)
        Using cmd As New Oracle.DataAccess.Client.OracleCommand(strSQL, gobjCommDB.mcnnMate)
            Using dr = cmd.ExecuteReader
                While dr.Read
                    Dim a(dr.FieldCount - 1) As String
                    For i As Integer = 0 To dr.FieldCount - 1
                        a(i) = If(TypeOf dr(i) Is Decimal, CDec(dr(i)).ToString("0.###"), dr(i).ToString)
                    Next
                    lst.Add(String.Join(",", a))
                End While
            End Using
        End Using
        Return String.Join("|", lst)
    End Function

    <Fact>
    Public Sub SendF7_WritesDetailAndTotalLinesAsOneSlipAndShowsTheCounts()
        StartSales()
        subMF_Index_Get_Tenpo(Nothing)
        ' チョコレート 2 個 330 円 (うち税 30)、ボールペン 1 本 220 円 (税 20)、合計 550、1000 円預り 450 円釣り
        PutUriFile(L60("0101", 1, "4901234567894", 10, 2, 330), L60("0101", 2, "4909876543212", 20, 1, 220),
                   L61("0101", 550, 50, 1000, 450))

        Using frm As New frmToDB, msg As New MessageCatcher
            ' The form is never shown, so Load runs by reflection before the button.
            CallPrivate(frm, "frmToDB_Load", frm, EventArgs.Empty)
            frm.NnsTxt処理日付.Text = "2026/12/15"
            ' The two 60 lines make a target count of 2. The slip is expected as header rows for
            ' total (3 points, 550, tax 50), deposit 1000 and change -450, and the 330 and 220
            ' lines are stored tax-excluded as 300 and 200.
            CallPrivate(frm, "btn実行_Click", frm, EventArgs.Empty)
            ' 売上の対象件数は明細 (60) と入金 (71-73) の行数
            Assert.Equal({"2", "0", "0"}, {frm.lbl対象件数_売上.Text, frm.lbl内容不正件数_売上.Text, frm.lbl書込失敗件数_売上.Text})
            Assert.Equal("本部データベースへの送信を正常に終了しました。", frm.lblResultMsg.Text)
        End Using

        ' 合計: 1 行目が最終合計 (点数 3、売上 550、税 50)、2 行目が預り 1000、3 行目が釣銭の返金
        Assert.Equal("1,0,7,1,3,550,50|2,0,7,1000,0,0,0|3,1,7,-450,0,0,0",
                     Rows("select GYO, DKUBN, TANTO, DATA1, DATA2, DATA8, DATA11 from URTZT" & C_KEY & "101 order by GYO"))
        ' 明細: 税込 330 → 税抜 300、商品マスタの仕入先・売価
        Assert.Equal("1,0,4901234567894,100,10,2,150,165,150,165,300,330,1|2,0,4909876543212,200,20,1,200,220,200,220,200,220,1",
                     Rows("select GYO, BGYO, JAN, SIIRE, BUMON, KOSU, UKIN, UKINS, URKIN, URKINS, URKEI, URKEIS, TAXKUBN from URTZM" & C_KEY & "101 order by GYO"))
        ' After the send, the processed file is in Data_Bak and no longer in the Handy folder.
        Assert.True(File.Exists(HandyDir & "\Data_Bak\" & C_FILE))
        Assert.False(File.Exists(HandyDir & "\" & C_FILE))
    End Sub

    <Fact>
    Public Sub SameSlipSentTwice_IsFoundByTheCheckAndNotWrittenAgain()
        StartSales()
        PutUriFile(L60("0102", 1, "4901234567894", 10, 1, 165), L61("0102", 165, 15, 165, 0))
        Syori_UriageHT(HandyDir & "\" & C_FILE)
        ' A change of 0 leaves two header rows: total and deposit.
        Assert.Equal(2, CInt(Scalar("select count(*) from URTZT" & C_KEY & "102")))
        ' The existence check reports the same two header rows.
        Assert.Equal(2, gobjURTZ.FncURTZ_Check(False))

        PutUriFile(L60("0102", 1, "4901234567894", 10, 1, 165), L61("0102", 165, 15, 165, 0))
        Dim strLog As String = LogAfter(Sub() Syori_UriageHT(HandyDir & "\" & C_FILE))
        ' The second send writes nothing new and is not counted as a failure. The log names the
        ' slip.
        Assert.Equal("2,1", Rows("select (select count(*) from URTZT" & C_KEY & "102), (select count(*) from URTZM" & C_KEY & "102) from DUAL"))
        Assert.Equal(0, gint書込失敗件数_売上)
        Assert.Contains("●売上 既に存在。    伝票番号=102", strLog)
    End Sub

    <Fact>
    Public Sub UnknownProduct_GoesToTheErrorDataAndTheSlipIsStillWritten()
        StartSales()
        PutUriFile(L60("0103", 1, "4900000000017", 10, 1, 110), L61("0103", 110, 10, 110, 0))
        Syori_UriageHT(HandyDir & "\" & C_FILE)

        Assert.Equal(1, gint内容不正件数_売上)
        Dim strErr As String = File.ReadAllText(HandyDir & "\Data_Bak\E" & C_FILE)
        ' The error copy is named E plus the file name. It holds the line as comma fields with the
        ' message.
        Assert.StartsWith("60,0001,001,0103,4900000000017,00001,20261215,101500,00007,10,　／商品未登録", strErr)
        ' 明細は商品マスタの値なしで登録される
        Assert.Equal("4900000000017,0,1,100,110", Rows("select JAN, SIIRE, KOSU, URKEI, URKEIS from URTZM" & C_KEY & "103"))
        ' The detail is still written without master values: SIIRE 0, and 110 tax-included becomes
        ' 100.
        Assert.Equal(2, CInt(Scalar("select count(*) from URTZT" & C_KEY & "103")))

        ' 同じ名前のファイルをもう一度: 前のエラーの写しは上書きされる
        File.WriteAllLines(HandyDir & "\" & C_FILE, {L60("0108", 1, "4900000000024", 10, 1, 110), L61("0108", 110, 10, 110, 0)})
        Syori_UriageHT(HandyDir & "\" & C_FILE)
        ' The copy now starts with slip 0108, so the earlier error content did not survive.
        Assert.StartsWith("60,0001,001,0108,4900000000024,", File.ReadAllText(HandyDir & "\Data_Bak\E" & C_FILE))
    End Sub

    <Fact>
    Public Sub TotalLinesWithoutItems_EndAndTheSlipTakesTheLastTotalRowsTanto()
        StartSales()
        ' 明細なしで税 10 の最終合計行、続いて 1 行だけの入金 (71)
        PutUriFile(L61("0106", 110, 10, 110, 0), L61("0107", 1000, 0, 1000, 0, "71"))
        ' Runs on a worker task with a 30-second wait, so a loop that never ends fails the test
        ' instead of hanging it.
        Dim tsk As Task = Task.Run(Sub() Syori_UriageHT(HandyDir & "\" & C_FILE))
        Assert.True(tsk.Wait(30000), "売上処理が終わらない")

        ' The total line with no detail lines gives slip 106 two header rows. The lone 71 line
        ' gives slip 107 one.
        Assert.Equal("2,1", Rows("select (select count(*) from URTZT" & C_KEY & "106), (select count(*) from URTZT where DENP = 107) from DUAL"))
        ' TANTO comes from the last total row read, staff 00007.
        Assert.Equal(7L, gobjURTZ.mlngTANTO)
    End Sub

    <Fact>
    Public Sub ReturnedSets_LooseItemsAddUpToTheirOwnSet()
        StartSales()
        ' セット A = チョコレート 1 + ボールペン 1、セット B = チョコレート 1 + ボールペン 2
        Exec("delete from SYOHN where CD in (2000000000011, 2000000000028)")
        Exec("delete from SETMF where CD in (2000000000011, 2000000000028)")
        ' Set A's parts sell at 150 + 200 = 350 against the set's 300, and set B's at 150 + 2 ×
        ' 200 = 550 against 500. That is a tax-excluded difference of 50 each.
        Exec("insert into SYOHN (KAISYA, TENPO, CD, NM, BUMON, URITAX, SETKUB, UKIN, UKINS, DELDATE) values (1, 1, 2000000000011, 'セットA', 10, 1, 1, 300, 330, 0), (1, 1, 2000000000028, 'セットB', 10, 1, 1, 500, 550, 0)")
        Exec("insert into SETMF (KAISYA, TENPO, CD, GYO, JAN, KOSU, UKIN, UKINS) values (1, 1, 2000000000011, 1, 4901234567894, 1, 150, 165), (1, 1, 2000000000011, 2, 4909876543212, 1, 200, 220)," &
             " (1, 1, 2000000000028, 1, 4901234567894, 1, 150, 165), (1, 1, 2000000000028, 2, 4909876543212, 2, 200, 220)")
        ' 返品: どちらも 1 セット、バラの合計との差 (税抜 50) の端数がそれぞれのバラに残る
        PutUriFile(L60("0109", 1, "2000000000011", 10, -1, -330), L60("0109", 2, "2000000000028", 10, -1, -550), L61("0109", -880, -80, -880, 0))
        Syori_UriageHT(HandyDir & "\" & C_FILE)

        ' Per GYO, the set line minus its parts is zero both tax-excluded and tax-included, so the
        ' whole difference lands on the parts.
        Assert.Equal("1,0,0|2,0,0", Rows("select GYO, sum(case when BGYO = 0 then URKEI else -URKEI end), sum(case when BGYO = 0 then URKEIS else -URKEIS end) from URTZM" & C_KEY & "109 group by GYO order by GYO"))
    End Sub

    <Fact>
    Public Sub CancelledSale_WritesTheReturnAndPassesOver68And69()
        StartSales()
        ' 取消: チョコレート 1 個 -165 円、続く 68 / 69 行は送信の対象外
        PutUriFile(L60("0104", 1, "4901234567894", 10, -1, -165), L61("0104", -165, -15, -165, 0),
                   L61("0104", -165, -15, -165, 0, "68"), L61("0104", -165, -15, -165, 0, "69"))
        Syori_UriageHT(HandyDir & "\" & C_FILE)

        ' Only the 60 line is counted. The 68 and 69 lines add nothing and raise no error.
        Assert.Equal({1, 0, 0}, {gint対象件数_売上, gint内容不正件数_売上, gint書込失敗件数_売上})
        ' -165 tax-included is stored as -150 tax-excluded.
        Assert.Equal("-1,-150,-165", Rows("select KOSU, URKEI, URKEIS from URTZM" & C_KEY & "104"))
        ' The total row carries -1 point, -165 and tax -15. The second row is zero in these
        ' columns.
        Assert.Equal("1,-1,-165,-15|2,0,0,0", Rows("select GYO, DATA2, DATA8, DATA11 from URTZT" & C_KEY & "104 order by GYO"))
    End Sub

    <Fact>
    Public Sub FailedLine_RollsTheWholeSlipBackAndCountsItsLines()
        StartSales()
        ' 2 行目と同じキーの明細が残っていると、その行で失敗する (再試行 1 回)
        Exec("insert into URTZM (KAISYA, S_DATE, TENPO, REGNO, KUBN, DDATE, DENP, GYO, BGYO) values (1, 20261215, 1, 1, 1, 20261215, 105, 2, 0)")
        PutUriFile(L60("0105", 1, "4901234567894", 10, 1, 165), L60("0105", 2, "4909876543212", 20, 1, 220), L61("0105", 385, 35, 385, 0))
        Dim strLog As String = LogAfter(Sub() Syori_UriageHT(HandyDir & "\" & C_FILE))

        ' Both lines of the failed slip are counted, not only the one that failed.
        Assert.Equal(2, gint書込失敗件数_売上)
        Assert.Equal("0,1", Rows("select (select count(*) from URTZT" & C_KEY & "105), (select count(*) from URTZM" & C_KEY & "105) from DUAL"))
        Assert.Contains("●売上 書込失敗。    伝票番号=105", strLog)
    End Sub
End Class
