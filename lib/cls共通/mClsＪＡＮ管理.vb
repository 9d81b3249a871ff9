''' <summary>
''' ＪＡＮ (EAN) コードのチェックディジット (モジュラス10 ウェイト3-1)。
''' fncＪＡＮ_Chk_Add : mlngInJAN (チェックディジット無し、12桁まで) に付加して mlngOutJAN へ。
'''                     例 490123400000 → 4901234000001
''' fncＪＡＮ_Chk     : mlngInJAN (チェックディジット付き) の最終桁を検査する。
''' </summary>
Public Class mClsＪＡＮ管理

    Public mlngInJAN As Long        '入力コード
    Public mlngOutJAN As Long       'チェックディジット付きコード

    'チェックディジット付加
    Public Function fncＪＡＮ_Chk_Add() As Boolean
        mlngOutJAN = 0
        If mlngInJAN <= 0 Or mlngInJAN > 999999999999 Then
            Return False
        End If
        mlngOutJAN = mlngInJAN * 10 + fncCD(mlngInJAN)
        Return True
    End Function

    'チェックディジット検査
    Public Function fncＪＡＮ_Chk() As Boolean
        If mlngInJAN < 10 Or mlngInJAN > 9999999999999 Then
            Return False
        End If
        Return (mlngInJAN Mod 10) = fncCD(mlngInJAN \ 10)
    End Function

    '本体 (右端の桁からウェイト 3,1,3,1…) のチェックディジット
    Private Function fncCD(ByVal lngCode As Long) As Integer
        Dim intSum As Integer = 0
        Dim intWeight As Integer = 3

        Do While lngCode > 0
            intSum += CInt(lngCode Mod 10) * intWeight
            intWeight = 4 - intWeight
            lngCode = lngCode \ 10
        Loop
        Return (10 - intSum Mod 10) Mod 10
    End Function

End Class
