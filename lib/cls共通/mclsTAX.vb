''' <summary>
''' 消費税計算。税率 mintTAX (%) の消費税額を mintInType の端数処理 (0:切捨 1:四捨五入 2:切上)
''' で小数点以下 mintInKeta 桁に丸め、税抜額と税込額を相互に求める。
''' subTAXIN  : 税抜 mdecTAXOutData → 税込 mdecTAXInData  (税 = 税抜 × 率 / 100)
''' subTAXOut : 税込 mdecTAXInData → 税抜 mdecTAXOutData (税 = 税込 × 率 / (100 + 率))
''' 負の額は絶対値で丸めて符号を戻す。税率 0 なら税額 0。
''' </summary>
Public Class mclsTAX

    Public mdecTAXOutData As Decimal    '税抜額
    Public mdecTAXInData As Decimal     '税込額
    Public mintInType As Integer        '端数処理
    Public mintInKeta As Integer        '小数点以下桁数
    Public mintTAX As Integer           '消費税率 (%)

    Private mobj4Out5in As New mcls4Out5in

    '税抜 → 税込
    Public Sub subTAXIN()
        mdecTAXInData = mdecTAXOutData + fncTAX(mdecTAXOutData * mintTAX / 100D)
    End Sub

    '税込 → 税抜
    Public Sub subTAXOut()
        mdecTAXOutData = mdecTAXInData - fncTAX(mdecTAXInData * mintTAX / (100D + mintTAX))
    End Sub

    '消費税額の端数処理
    Private Function fncTAX(ByVal decTAX As Decimal) As Decimal
        With mobj4Out5in
            .mdecInData = decTAX
            .mintInType = mintInType
            .mintInKETA = mintInKeta
            .sub4Out5In()
            Return .mdecOutData
        End With
    End Function

End Class
