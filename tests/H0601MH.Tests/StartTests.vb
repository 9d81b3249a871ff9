' プログラムの開始と終了: 共通設定、システムパラメータ・その他名称、マスターの索引、設定の書き戻し
Imports System.IO
Imports H0601MH
Imports H0601MH.modH0601MT

Public Class StartTests

    Private ReadOnly mstrIni As String = Path.Combine(Application.StartupPath, "INI", "初期設定.xml")

    <Fact>
    Public Sub Start_ReadsSettingsParametersAndMasters()
        StartProgram()
        ' 初期設定.xml の会社・店舗、データベースの日付、SYSTM・SNAME(999/48) の値
        Assert.Equal(1, gintIni会社)
        Assert.Equal(1, gintIni店舗)
        ' The start date is today as a yyyyMMdd integer.
        Assert.Equal(CInt(Today.ToString("yyyyMMdd")), gintSTART_Date)
        Assert.Equal(10, gintMax棚卸行番号)
        Assert.Equal(45, gintJan1Hedda)
        Assert.Equal(21, gintJan2Hedda)

        ' frmH0601MT_Shown と同じ順のマスター索引
        subMF_Index_Get_その他名(gdtbCOLOR, 8, Nothing)
        subMF_Index_Get_Tenpo(Nothing)
        subMF_Index_Get_Maker(Nothing)
        subMF_Index_Get_Siire(Nothing)
        subMF_Index_Get_Bumon(Nothing)
        Assert.Equal("港店", fncGetNM_MyTable(gdtbTENPO, 12))
        Assert.Equal("雑貨", fncGetNM_MyTable(gdtbBUMON, 20))
        Assert.Equal("川村物産", fncGetNM_MyTable(gdtbMAKER, 2))
        Assert.Equal("南北物流", fncGetNM_MyTable(gdtbSIIRE, 200))
        Assert.Equal("ブルー", fncGetNM_MyTable(gdtbCOLOR, 2))
        ' A store code not in the table gives C_NM_NG rather than an exception.
        Assert.Equal(C_NM_NG, fncGetNM_MyTable(gdtbTENPO, 99))
    End Sub

    <Fact>
    Public Sub Start_FailsWithItsCallersMessage()
        ' 設定ファイルが無い: fncStartMain が False (frmH0601MT_Load は End)
        File.Move(mstrIni, mstrIni & ".away")
        Try
            ' A new mclsCommDB drops settings read by earlier tests.
            gobjCommDB = New clsCommDB.mclsCommDB
            Using msg As New MessageCatcher
                Assert.False(fncStartMain())
                Assert.Equal({"プログラム開始できませんでした。強制終了いたします。"}, msg.Texts)
            End Using
        Finally
            File.Move(mstrIni & ".away", mstrIni)
        End Try

        ' 開けないデータベース: 画面の Shown がその言葉を出して閉じる (新しいプロセスではマスターの部品はまだ無い)
        gobjCommDB = New clsCommDB.mclsCommDB
        Assert.True(fncStartMain())
        ' The _NONE suffix gives a connection that cannot open.
        gobjCommDB.Xml初期設定.Xmlオラクル = C_TEST_CONNECT & "_NONE"
        ' Clearing gobjTENPO makes Shown build the master parts again, as in a fresh process.
        gobjTENPO = Nothing
        ' MessageCatcher answers the box, so Shown does not wait for a user.
        Using frm As New frmH0601MT, msg As New MessageCatcher
            CallPrivate(frm, "frmH0601MT_Shown", frm, EventArgs.Empty)
            Assert.Equal("データベースに接続できませんでした。強制終了いたします。", msg.Texts.Last)
        End Using
    End Sub

    <Fact>
    Public Sub Close_WritesSettingsBackForTheNextStart()
        ' The original settings bytes are kept and written back in Finally.
        Dim bytIni() As Byte = File.ReadAllBytes(mstrIni)
        Dim strUserDir As String = Path.Combine(Application.StartupPath, "USERS")
        Try
            StartProgram()
            glngIni担当者 = 7
            gintIni担当Level = 2
            gstrIniCSV_WRITE_PATHLast = "C:\ＣＳＶ出力"
            ' SYS_TYPE 1 together with USER_DIR and USER_ID makes the next start use
            ' USERS\U01\Handy as its handheld folder.
            gobjCommDB.Xml初期設定.XmlSYS_TYPE = "1"
            gobjCommDB.Xml初期設定.XmlUSER_DIR = "USERS"
            gobjCommDB.Xml初期設定.XmlUSER_ID = "U01"
            Using frm As New frmH0601MT
                ' Calling the close handler directly with UserClosing writes the settings back.
                CallPrivate(frm, "frmH0601MT_FormClosed", frm, New FormClosedEventArgs(CloseReason.UserClosing))
            End Using

            ' 次の開始は書き戻した値を読み、ユーザー別のフォルダを使う
            gobjCommDB = New clsCommDB.mclsCommDB
            Assert.True(fncStartMain())
            ' Clerk 7 comes back padded to five digits.
            Assert.Equal("00007", gobjCommDB.Xml初期設定.Xml担当者)
            Assert.Equal(2, gintIni担当Level)
            Assert.Equal("C:\ＣＳＶ出力", gstrIniCSV_WRITE_PATHLast)
            Assert.Equal("\USERS\U01\Handy", C_DIR_HANDY)
            Assert.True(Directory.Exists(Path.Combine(strUserDir, "U01", "Handy")))
        Finally
            ' Restores the settings, removes the user folder and starts again, so later tests see
            ' the original settings and folder.
            File.WriteAllBytes(mstrIni, bytIni)
            If Directory.Exists(strUserDir) Then Directory.Delete(strUserDir, True)
            gobjCommDB = New clsCommDB.mclsCommDB
            fncStartMain()
        End Try
    End Sub
End Class
