''' <summary>
''' 端数処理 (四捨五入・切捨・切上)。
''' mdecInData を mintInType の方法で小数点以下 mintInKETA 桁に丸め、mdecOutData に返す。
''' 負の値 (返品・移動出の数量など) は絶対値で丸めて符号を戻す (-370.5 の切捨は -370)。
''' </summary>
Public Class mcls4Out5in

    Public mdecInData As Decimal        '入力値
    Public mintInType As Integer        '端数処理 0:切捨 1:四捨五入 2:切上
    Public mintInKETA As Integer        '小数点以下桁数
    Public mdecOutData As Decimal       '結果

    Public Sub sub4Out5In()
        Dim decKeta As Decimal = 1
        Dim decAbs As Decimal
        Dim i As Integer

        For i = 1 To mintInKETA
            decKeta = decKeta * 10
        Next

        decAbs = Math.Abs(mdecInData) * decKeta
        Select Case mintInType
            Case 0      '切捨
                decAbs = Math.Truncate(decAbs)
            Case 2      '切上
                decAbs = Math.Ceiling(decAbs)
            Case Else   '四捨五入
                decAbs = Math.Floor(decAbs + 0.5D)
        End Select

        mdecOutData = Math.Sign(mdecInData) * decAbs / decKeta
    End Sub

End Class
