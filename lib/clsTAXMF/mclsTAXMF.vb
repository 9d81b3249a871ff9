Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

''' <summary>
''' 消費税マスタ(TAXMF)の読込Class。
''' 税率の選択(ZDATEより前はRITU1、ZDATE以降はRITU2)は呼出側で行う。
''' </summary>
Public Class mclsTAXMF

    ''##管理用変数=================================================
    Public C_PGMID As String = "clsTAXMF"
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB

    ' キー
    Public mintKAISYA As Integer
    ''' <summary>
    ''' Key for fncTAXMF_Check together with mintKAISYA; both must be set before the call.
    ''' </summary>
    Public mintCD As Integer            ' 税区分
    ' 読込結果
    Public mintZDATE As Integer         ' 税率切替日(0:切替なし)
    Public mdecRITU1 As Decimal         ' 切替日前の税率(%)
    Public mdecRITU2 As Decimal         ' 切替日以降の税率(%)

    ''#########################################
    ''## コンストラクタ
    ''#########################################
    Public Sub New()
    End Sub

    ''#########################################
    ''## 概略   : 消費税マスタ読込
    ''## 機能   : mintKAISYA,mintCDで読み、切替日と税率をセットする
    ''#########################################
    Public Function fncTAXMF_Check() As Boolean
        Dim strSQL As String
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim blnRtn As Boolean = False

        ' Cleared up front, so a missing row returns False with the switch date and both rates at
        ' 0 rather than values from an earlier lookup.
        mintZDATE = 0
        mdecRITU1 = 0
        mdecRITU2 = 0

        ' nvl turns NULL columns into 0, so a row whose ZDATE is NULL reads the same as a row with
        ' no switch date, and a NULL rate reads as 0%.
        strSQL = "select nvl(ZDATE, 0) as ZDATE, nvl(RITU1, 0) as RITU1, nvl(RITU2, 0) as RITU2" _
               & " from TAXMF where KAISYA = :KAISYA and CD = :CD"
        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                .Parameters.Add("KAISYA", mintKAISYA)
                .Parameters.Add("CD", mintCD)
            End With
            drdMate = objCmd.ExecuteReader
            ' Only the first row is used; True only when a row exists.
            If drdMate.Read Then
                mintZDATE = CInt(drdMate("ZDATE"))
                mdecRITU1 = CDec(drdMate("RITU1"))
                mdecRITU2 = CDec(drdMate("RITU2"))
                blnRtn = True
            End If
            drdMate.Close()
        Catch ex As Exception
            ' On error the SQL is logged and False returned; fields assigned before the failing
            ' line keep their new values.
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            blnRtn = False
        Finally
            objCmd.Dispose()
        End Try

        Return blnRtn
    End Function

End Class
