Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

''' <summary>
''' 店別セット詳細マスタ(SETMF)の読込Class。mudtSETMF(1～件数)に構成品をセットする。
''' </summary>
Public Class mclsSETMF

    '#構造体[内容]の定義
    Public Structure Data
        ''' <summary>
        ''' Components are read in ascending order of this value.
        ''' </summary>
        Dim mintGYO As Integer          ' 行No(バラ行)
        Dim mlngJAN As Long             ' 構成品JAN
        Dim mdecKOSU As Decimal         ' セット1個当りの個数
        Dim mdecDKIN As Decimal         ' 原単価
        Dim mdecDKINS As Decimal        ' 原単価(税込)
        Dim mdecUKIN As Decimal         ' 売単価
        Dim mdecUKINS As Decimal        ' 売単価(税込)
    End Structure

    ''##管理用変数=================================================
    Public C_PGMID As String = "clsSETMF"
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB

    ' 検索キー(店舗ロックは呼出側でセット)
    Public mintKaisya As Integer
    ''' <summary>
    ''' Set all three keys before fncGetAll. Including TENPO makes the lookup specific to each
    ''' store.
    ''' </summary>
    Public mintTenpo As Integer
    Public mlngCd As Long

    ''' <summary>
    ''' Components occupy 1 to the count returned, and element 0 stays default.
    ''' </summary>
    Public mudtSETMF() As Data

    ''#########################################
    ''## コンストラクタ
    ''#########################################
    Public Sub New()
        ReDim mudtSETMF(0)
    End Sub

    ''#########################################
    ''## 概略   : セット構成品の全件読込
    ''## 機能   : 行No順にmudtSETMF(1～)へセットし件数を返す
    ''##          0:セットでない  -1:エラー
    ''#########################################
    Public Function fncGetAll() As Integer
        Dim strSQL As String
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim intCnt As Integer = 0

        ' Reset so that components from an earlier set never survive a new read.
        ReDim mudtSETMF(0)

        strSQL = "select GYO, JAN, KOSU, DKIN, DKINS, UKIN, UKINS from SETMF" _
               & " where KAISYA = :KAISYA and TENPO = :TENPO and CD = :CD order by GYO"
        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                .Parameters.Add("KAISYA", mintKaisya)
                .Parameters.Add("TENPO", mintTenpo)
                .Parameters.Add("CD", mlngCd)
            End With
            drdMate = objCmd.ExecuteReader
            Do While drdMate.Read
                ' Each row grows the array by one. For example, 3 component rows give indices 0 to
                ' 3 and a return value of 3.
                intCnt += 1
                ' Preserve keeps the rows already read while the array grows.
                ReDim Preserve mudtSETMF(intCnt)
                With mudtSETMF(intCnt)
                    ' fncNvl maps DB null to 0 before conversion, so a null column becomes 0
                    ' instead of throwing.
                    .mintGYO = CInt(fncNvl(drdMate("GYO")))
                    .mlngJAN = CLng(fncNvl(drdMate("JAN")))
                    .mdecKOSU = CDec(fncNvl(drdMate("KOSU")))
                    .mdecDKIN = CDec(fncNvl(drdMate("DKIN")))
                    .mdecDKINS = CDec(fncNvl(drdMate("DKINS")))
                    .mdecUKIN = CDec(fncNvl(drdMate("UKIN")))
                    .mdecUKINS = CDec(fncNvl(drdMate("UKINS")))
                End With
            Loop
            drdMate.Close()
        Catch ex As Exception
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            ' On an error the count is -1. Rows read before the error stay in mudtSETMF, so
            ' callers should rely on the return value.
            intCnt = -1
        Finally
            objCmd.Dispose()
        End Try

        Return intCnt
    End Function

    ''#########################################
    ''## 概略   : NULLは0
    ''#########################################
    Private Function fncNvl(ByVal objValue As Object) As Object
        If IsDBNull(objValue) Then
            ' Returns a boxed Integer 0, which CInt, CLng and CDec all accept.
            Return 0
        End If
        Return objValue
    End Function

End Class
