' 棚卸 (区分 10/11) と移動 (区分 40/41): 送信画面の fncToDBfromHT が受信済ファイルを 1 行ずつ読み、
' 伝票の切替・行数上限で fnc棚卸_1伝票_Insert / fnc移動_1伝票_Insert から clsTNAT / clsIDOT へ書く道
Imports System.IO
Imports H0601MH

Public Class StockSlipTests

    ''' <summary>The program's start, the store index the send checks rows with, and the record widths of Handy_B.xml (as the main screen loads them).</summary>
    Private Function StartSend() As frmToDB
        StartProgram()
        subMF_Index_Get_Tenpo(Nothing)
        ' The record width is read by the main form's own private reader, as the main screen does
        ' at load.
        gintDataKeta = CInt(CallPrivate(H0601MH.My.MyProject.Forms.frmH0601MT, "fncReadHandyIni"))
        ' A fixed processing day, the SDATE that the rows below expect.
        gintPC処理日 = 20261215
        gint書込失敗件数 = 0
        ' Both key lists are cleared so Count and Single see only this test's slips.
        glstKey_TANA.Clear()
        glstKey_IDOT.Clear()
        Dim strErr As String = Path.Combine(gstrAPL_PATH, "Handy", "HtErr.dat")
        ' The error file is removed so its assertions see only this test's lines.
        If File.Exists(strErr) Then File.Delete(strErr)
        Return New frmToDB
    End Function

    ''' <summary>One handheld row of the 99-column layout (without the leading flag), handheld 009.</summary>
    Private Function Row(ByVal strKBN As String, ByVal strHanyo As String, ByVal lngJan As Long, ByVal intKosu As Integer) As String
        ' Widths 2+4+3+8+13+6+6+6+5+6+6+10+10+14 give 99 characters; the JAN fills 13 only because
        ' every code used has 13 digits.
        Return strKBN & "0001" & "009" & strHanyo & lngJan.ToString & intKosu.ToString("000000") & "261215" & "093000" & "00007" &
               "000000" & "000000" & "0000000000" & "0000000000" & Space(14)
    End Function

    ''' <summary>A pending file as the receive leaves it ("A" rows), sent by frmToDB's own loop; returns the rows' flags afterwards.</summary>
    Private Function SendFile(ByVal frm As frmToDB, ParamArray strRows() As String) As String
        Dim strFile As String = Path.Combine(gstrAPL_PATH, "Handy", "261215093000Ht.dat")
        ' Each row gets the "A" flag and a CRLF, as a pending received file has.
        File.WriteAllText(strFile, String.Concat(strRows.Select(Function(s) "A" & s & vbCrLf)))
        Assert.Equal("", CallPrivate(frm, "fncToDBfromHT", strFile))
        ' After the send each line's first character is its new flag: the tests expect C for
        ' written rows, E for rejected ones and B for rows of a slip whose insert failed.
        Dim strFlags As String = String.Concat(File.ReadAllLines(strFile).Select(Function(s) s.Substring(0, 1)))
        File.Delete(strFile)
        Return strFlags
    End Function

    Private Function Rows(ByVal strSQL As String) As String()
        Dim lst As New List(Of String)
        Using cmd As New Oracle.DataAccess.Client.OracleCommand(strSQL, gobjCommDB.mcnnMate)
            Using odr = cmd.ExecuteReader()
                Do While odr.Read()
                    lst.Add(String.Join(" ", Enumerable.Range(0, odr.FieldCount).Select(
                        Function(i) If(TypeOf odr(i) Is Decimal, CDec(odr(i)).ToString("0.###"), odr(i).ToString))))
                Loop
            End Using
        End Using
        Return lst.ToArray
    End Function

    <Fact>
    Public Sub SendStocktaking_SplitsTheSlipAtTheLineLimit()
        Dim frm As frmToDB = StartSend()
        ' With a limit of three lines, the fourth row of the same shelf must start a new slip.
        gintMax棚卸行番号 = 3

        ' 棚 41 の 4 行 (10 と 11 は同じ伝票): 3 行で上限、4 行目は次の伝票
        Assert.Equal("CCCC", SendFile(frm, Row("10", "00000041", 4901234567894L, 1), Row("11", "00000041", 4909876543212L, 2),
                                           Row("10", "00000041", 4901234567894L, 3), Row("10", "00000041", 4909876543212L, 4)))

        Assert.Equal(2, glstKey_TANA.Count)
        Dim intSeq As Integer = glstKey_TANA(0).intSEQ
        ' The second slip takes the next SEQ, with store 1, handheld 9 and slip 0.
        Assert.Equal({intSeq + 1, 1, 9, 0}, {glstKey_TANA(1).intSEQ, glstKey_TANA(1).intTENPO, glstKey_TANA(1).intHTNO, glstKey_TANA(1).intDENP})
        ' 行は伝票ごとに 1 から、単価・小計は商品マスタから、時刻は HHMMSS
        Assert.Equal({intSeq & " 1 41 4901234567894 1 100 150 165 100 150 165 93000 20261215 7 0",
                      intSeq & " 2 41 4909876543212 2 120 200 220 240 400 440 93000 20261215 7 0",
                      intSeq & " 3 41 4901234567894 3 100 150 165 300 450 495 93000 20261215 7 0",
                      intSeq + 1 & " 1 41 4909876543212 4 120 200 220 480 800 880 93000 20261215 7 0"},
                     Rows("select SEQ, GYO, TANA, JAN, KOSU, DKIN, UKIN, UKINS, DKEI, UKEI, UKEIS, STIME, SDATE, TANTO, TNAERR from TNATZ" &
                          " where KAISYA = 1 and TENPO = 1 and HTNO = 9 and TANA = 41 order by SEQ, GYO"))
        Assert.Equal(0, gint書込失敗件数)
    End Sub

    <Fact>
    Public Sub SendTransfer_WritesSetWithComponents_RefusesSameStore()
        Dim frm As frmToDB = StartSend()
        ' A set product (SETKUB 1) whose two components are given in SETMF below.
        Exec("insert into SYOHN (KAISYA, TENPO, CD, NM, BUMON, MAKER, SIIRE, URITAX, SIRTAX, ITAK, SETKUB, UKIN, UKINS, DKIN, DKINS, DELDATE) values " &
             "(1, 1, 4912009000017, '移動セット', 20, 1, 100, 1, 1, 0, 1, 500, 550, 300, 330, 0)")
        Exec("insert into SETMF (KAISYA, TENPO, CD, GYO, JAN, KOSU, DKIN, DKINS, UKIN, UKINS) values " &
             "(1, 1, 4912009000017, 1, 4901234567894, 2, 90, 99, 140, 154), (1, 1, 4912009000017, 2, 4909876543212, 1, 110, 121, 190, 209)")

        ' 店 1 と店 2 の間でセット 3 個と単品 5 個、同じ店どうしの移動は不正
        Assert.Equal("CCE", SendFile(frm, Row("40", "00010002", 4912009000017L, 3), Row("40", "00010002", 4901234567894L, 5),
                                          Row("40", "00010001", 4909876543212L, 1)))

        Dim key As clsIDOT.ClsIDOT.Data_Key = glstKey_IDOT.Single
        Assert.Equal({20261215, 1, 2, 1, 20261215, 0}, {key.intS_DATE, key.intTENPO, key.intATEN, key.intKUBN, key.intDDATE, key.intDENP})
        ' 構成品は親の行番号で、バラ行は SETMF の行、個数はセット当りの個数 × 3、単価は SETMF から、部門の親は ABUMON
        Assert.Equal({"1 0 1 4912009000017 3 300 500 900 1500 20 20 0",
                      "1 1 0 4901234567894 6 90 140 540 840 10 20 0",
                      "1 2 0 4909876543212 3 110 190 330 570 20 20 0",
                      "2 0 0 4901234567894 5 100 150 500 750 10 10 0"},
                     Rows("select GYO, BGYO, MKUBN, JAN, KOSU, DKIN, UKIN, DKEI, UKEI, BUMON, ABUMON, DELDATE from IDOTZ" &
                          " where KAISYA = 1 and KUBN = 1 and SEQ = " & key.intSEQ & " order by GYO, BGYO"))
        ' The error line is the row's fields joined by commas, followed by the message.
        Assert.Equal({"40,0001,009,00010001,4909876543212,000001,261215,093000,00007,000000,　／移動店舗番号 同一,本店, "},
                     File.ReadAllLines(Path.Combine(gstrAPL_PATH, "Handy", "HtErr.dat")))
        Assert.Equal(1, CInt(GetPrivate(frm, "mint内容不正件数")))
    End Sub

    <Fact>
    Public Sub FailingInsert_CountsWriteFailures_LeavesRowsUnmarked_NextSlipWritten()
        Dim frm As frmToDB = StartSend()
        ' 2 行目の書込みを失敗させる (3 回の試行とも)
        Exec("alter table TNATZ add constraint P9_KOSU check (KOSU < 100)")
        Try
            Assert.Equal("BBC", SendFile(frm, Row("10", "00000051", 4901234567894L, 1), Row("10", "00000051", 4909876543212L, 500),
                                              Row("10", "00000052", 4901234567894L, 2)))
        Finally
            Exec("alter table TNATZ drop constraint P9_KOSU")
        End Try

        ' 失敗した伝票は 1 行目も残らず、明細 2 行が書込失敗、キーは成功した伝票だけ
        Assert.Equal({"52 2"}, Rows("select TANA, KOSU from TNATZ where KAISYA = 1 and TENPO = 1 and HTNO = 9 and TANA in (51, 52)"))
        Assert.Equal(2, gint書込失敗件数)
        Assert.Equal(52, CInt(Scalar("select TANA from TNATZ where TENPO = 1 and HTNO = 9 and SEQ = " & glstKey_TANA.Single.intSEQ)))
    End Sub

    <Fact>
    Public Sub StockTransfer_FirstRowFails_KeyOfTheNumberCollectedOnce()
        StartSend()
        glstKey_FURI.Clear()
        gint在庫振替IdoGyo = 0
        gobjCommDB.pfcGetJYTUSEQ_999()
        ' A fresh number is fetched so the key can be compared with it.
        gint在庫振替Seq = gobjCommDB.mintJYTUSEQ_999
        Dim udt As New clsSYOHN.mclsSYOHN.Data With {.mintKAISYA = 1, .mintTENPO = 1, .mlngCD = 4901234567894L}
        Dim Furi = Function(intKosu As Integer) New String() {"49", "0001", "009", "00000000", "4901234567894", intKosu.ToString("000000"),
                                                              "261215", "093000", "00007", "000000", "000000", "0000000000", "0000000000", " 4909876543212"}
        ' 1 行目 (数量 500) の書込みを失敗させ、2・3 行目は書ける
        Exec("alter table IDOTZ add constraint P9_FURI check (KOSU > -100)")
        Try
            ' fncAdd在庫振替 returns -1 for the failed row and 1 for each row written.
            Assert.Equal({-1, 1, 1}, {fncAdd在庫振替(Furi(500), udt, 0), fncAdd在庫振替(Furi(2), udt, 0), fncAdd在庫振替(Furi(3), udt, 0)})
        Finally
            Exec("alter table IDOTZ drop constraint P9_FURI")
        End Try

        ' 書けた行のある番号のキーが 1 つだけ集まる
        Assert.Equal({gint在庫振替Seq, 1}, {glstKey_FURI.Single.intSEQ, glstKey_FURI.Single.intTENPO})
    End Sub

    <Fact>
    Public Sub NonNumericKindOrShortDate_IsRejectedWithItsMessage()
        Dim frm As frmToDB = StartSend()
        ' 区分が数値でない行は伝票の切替判定で止まらず、数値チェックのメッセージでエラーデータへ (E)
        Assert.Equal("E", SendFile(frm, Row("9X", "00000041", 4901234567894L, 1)))
        Assert.Equal({"9X,0001,009,00000041,4901234567894,000001,261215,093000,00007,000000,区分コードが数値でない 9X, , "},
                     File.ReadAllLines(Path.Combine(gstrAPL_PATH, "Handy", "HtErr.dat")))
        ' 日付欄が空でもメッセージを返す (前の欄が不正ならそのメッセージ)
        Dim strRow() As String = {"10", "0001", "009", "00000041", "4901234567894", "000001", "", "093000", "00007", "000000"}
        ' The empty date is appended after the message, leaving a trailing space.
        Assert.Equal("日付の値が不正 ", fncCheckNumeric(strRow))
        strRow(0) = "9X"
        ' With an earlier field also wrong, that earlier field's message is returned.
        Assert.Equal("区分コードが数値でない 9X", fncCheckNumeric(strRow))
    End Sub

    <Fact>
    Public Sub SameFileNameSentAgain_OverwritesItsErrorBackup()
        Dim frm As frmToDB = StartSend()
        Dim strFile As String = Path.Combine(gstrAPL_PATH, "Handy", "261215093000Ht.dat")
        Dim strBak As String = Path.Combine(gstrAPL_PATH, "Handy", "Data_Bak", "E261215093000Ht.dat")
        Directory.CreateDirectory(Path.GetDirectoryName(strBak))
        ' The old backup is deleted so the Contains check only sees this test's sends.
        If File.Exists(strBak) Then File.Delete(strBak)
        frm.NnsTxt処理日付.Text = "2026/12/15"
        ' 同じ名前のファイルが 2 度届く: 1 度目は同じ店どうしの移動、2 度目は入庫店舗 未登録。E バックアップは後のもの
        For Each strHanyo As String In {"00010001", "00010099"}
            File.WriteAllText(strFile, "A" & Row("40", strHanyo, 4909876543212L, 1) & vbCrLf)
            Using msg As New MessageCatcher
                ' ExecuteToDB returns 0 and shows no message box even though the row is rejected.
                Assert.Equal(0, CallPrivate(frm, "ExecuteToDB", strFile))
                Assert.Empty(msg.Texts)
            End Using
            ' Checked after each pass, so the second pass must leave its own row in the backup.
            Assert.Contains("40,0001,009," & strHanyo & ",", File.ReadAllText(strBak))
        Next
        File.Delete(strFile)
    End Sub

End Class
