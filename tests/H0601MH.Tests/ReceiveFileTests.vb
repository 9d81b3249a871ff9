' 受信ファイルの追記と件数、ＣＳＶ出力の項目切り出し (データベースも画面表示も使わない)
Imports System.IO
Imports H0601MH

Public Class ReceiveFileTests

    <Fact>
    Public Sub AppendFile_CountsEachKindAndMarksHtRows()
        StartProgram()   ' the Handy folder, where the Ht rows are also kept in HtALL.dat
        Dim strDir As String = Path.Combine(Path.GetTempPath, "h0601mh_append")
        Directory.CreateDirectory(strDir)
        Dim strHt As String = Path.Combine(strDir, "Ht.dat")
        Dim strUri As String = Path.Combine(strDir, "Uri.dat")
        Dim strDest As String = Path.Combine(strDir, "151215120000Ht.dat")
        Dim strUriDest As String = Path.Combine(strDir, "151215120000Uri.dat")
        For Each f As String In {strDest, strUriDest}
            If File.Exists(f) Then File.Delete(f)
        Next
        File.WriteAllLines(strHt, {"100001A", "110001B", "200002C", "500002D", "230002E", "400003F", "410003G", "810003H", "990012I", "12"})
        File.WriteAllLines(strUri, {"600005X", "610005Y"})

        Using frm As New frmH0601MT
            SetPrivate(frm, "mintCnt", New Integer(10) {})
            frm.AppendFile(strHt, strDest)
            ' 棚卸 2, 発注 1, 返品 1, 仕入 1, 移動出 1, 移動入と入荷 2, 売変 0, その他 1; 6 文字未満は数えない
            Assert.Equal({0, 2, 1, 1, 1, 1, 2, 0, 1, 0, 0}, DirectCast(GetPrivate(frm, "mintCnt"), Integer()))
            Assert.Equal("0012", GetPrivate(frm, "mstr店番"))
            Assert.All(File.ReadAllLines(strDest), Sub(s) Assert.StartsWith("A", s))
            Assert.Equal("A12", File.ReadAllLines(strDest).Last)

            ' Uri.dat の行はそのまま、売上取消は件数から除く
            SetPrivate(frm, "mintCnt", New Integer(10) {})
            frm.AppendFile(strUri, strUriDest)
            Assert.Equal({"600005X", "610005Y"}, File.ReadAllLines(strUriDest))
            Assert.Equal(1, DirectCast(GetPrivate(frm, "mintCnt"), Integer())(7))
        End Using
        ' these short rows are no class-93 file for the main screen that later tests open
        File.Delete(Path.Combine(gstrAPL_PATH, "Handy", "HtALL.dat"))
    End Sub

    <Fact>
    Public Sub Make1LineCsv_CutsFieldsByHandyIniWidths()
        Using frm As New frmH0601MT
            ' the shipped INI\Handy_B.xml gives the widths
            Assert.True(CInt(CallPrivate(frm, "fncReadHandyIni")) > 0)
            Dim strLine As String = "10" & "0012" & "001" & "00000042" & "4901234567894" & "000012" & "261215" & "093000" & "00001"
            Assert.Equal("棚卸,0012,001,00000042,4901234567894,000012,261215,093000,00001,",
                         CallPrivate(frm, "Make1LineCsv", strLine))
            ' a row that ends after the quantity keeps the first six fields
            Assert.Equal("その他,0012,001,00000042,4901234567894,000012,",
                         CallPrivate(frm, "Make1LineCsv", "99" & strLine.Substring(2, 34)))
        End Using
    End Sub
End Class
