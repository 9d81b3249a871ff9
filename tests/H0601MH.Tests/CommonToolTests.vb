' 端数処理 (fncRound)、消費税の税込・税抜 (fncGet税込額 / fncGet税抜額)、店内ＪＡＮの採番 (GetNewJAN / fncGetNewJAN)
Imports H0601MH
Imports H0601MH.modH0601MT

Public Class CommonToolTests

    <Fact>
    Public Sub FncRound_TruncatesRoundsHalfUpAndUpAlikeOnBothSigns()
        ' 0:切捨 1:四捨五入 2:切上。返品・移動出の負の数量は絶対値で丸める
        Assert.Equal({370D, 370D, 371D, 371D, 371D},
                     {fncRound(370.5D, 0, 0), fncRound(370.4D, 0, 1), fncRound(370.5D, 0, 1),
                      fncRound(370.1D, 0, 2), fncRound(371D, 0, 2)})
        Assert.Equal({-370D, -371D, -371D}, {fncRound(-370.5D, 0, 0), fncRound(-370.5D, 0, 1), fncRound(-370.1D, 0, 2)})
        ' 歩積は小数点以下 2 桁
        Assert.Equal(12.35D, fncRound(12.345D, 2, 1))
    End Sub

    <Fact>
    Public Sub TaxWrappers_TakeTheRateByDateFromBumonTaxmfAndRoundTheTax()
        StartProgram()
        ' 部門 10 は税区分 1: TAXMF 会社 1 区分 1 は 20191001 より前 8%、以後 10%
        Assert.Equal(1332D, fncGet税込額(1234D, 0, 10, 20190930))     '税 98.72 切捨
        Assert.Equal(1358D, fncGet税込額(1234D, 2, 10, 20191001))     '税 123.4 切上
        Assert.Equal(909D, fncGet税抜額(1000D, 1, 10, 20191001))      '税 90.909 四捨五入 91
        Assert.Equal(-910D, fncGet税抜額(-1000D, 0, 10, 20191001))    '返品: 税 -90.909 切捨 -90
        ' 部門マスタに無い部門は税率 0 のまま
        Using msg As New MessageCatcher
            Assert.Equal(1000D, fncGet税込額(1000D, 0, 99, 20191001))
        End Using
    End Sub

    <Fact>
    Public Sub NewInStoreJan_SkipsUsedCodesAndCarriesAValidCheckDigit()
        StartProgram()
        Try
            ' 採番し直した LABELSEQ_999 の 1 番 (450000000001 + CD) は登録済みなので 2 番へ進む
            Assert.True(ResetLabelSEQ_999())
            Exec("INSERT INTO SYOHN (KAISYA, TENPO, CD, NM, BUMON) VALUES (1, 2, " & WithCD(450000000001L) & ", '登録済', 10)")
            Assert.Equal(WithCD(450000000002L), GetNewJAN(1))

            ' 区分 3: 先頭 2 桁 + メーカー 3 桁 + 連番 7 桁
            gintJan1Type = 3
            Assert.Equal(WithCD(450070000003L), GetNewJAN(7))

            ' ＳＫ用: 21 + 連番 10 桁
            Assert.Equal(WithCD(210000000004L), fncGetNewJAN())
        Finally
            gintJan1Type = 0
            Exec("DELETE FROM SYOHN WHERE NM = '登録済'")
        End Try
    End Sub

    ''' <summary>12 桁に JAN のチェックディジット (奇数桁 ×1、偶数桁 ×3 のモジュラス 10) を付ける</summary>
    Private Shared Function WithCD(ByVal lngCode As Long) As Long
        Dim s As String = lngCode.ToString("000000000000")
        Dim intSum As Integer = 0
        For i As Integer = 0 To 11
            intSum += CInt(s.Substring(i, 1)) * If(i Mod 2 = 0, 1, 3)
        Next
        Return lngCode * 10 + (10 - intSum Mod 10) Mod 10
    End Function
End Class
