Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

''' <summary>
''' 商品保留マスタ(SYOHN_H)の読込Class。mudtSYOHN_H(0)が入出力レコード。
''' </summary>
Public Class mclsSYOHN_H

    '#構造体[内容]の定義
    Public Structure Data
        Dim mintKAISYA As Integer
        Dim mintTENPO As Integer
        Dim mlngCD As Long
        Dim mintHATDATE As Integer      ' 発注停止日(0:停止なし)
    End Structure

    ''##管理用変数=================================================
    Public C_PGMID As String = "clsSYOHN_H"
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB

    ''' <summary>
    ''' Only element 0 is used: the caller puts 会社, 店舗 and CD into it, and fnc発注商品_get writes
    ''' mintHATDATE back into the same element.
    ''' </summary>
    Public mudtSYOHN_H() As Data

    ''#########################################
    ''## コンストラクタ
    ''#########################################
    Public Sub New()
        ' Creates element 0 so callers can set the keys right after construction; without it the
        ' array is Nothing and any access to index 0 throws.
        ReDim mudtSYOHN_H(0)
    End Sub

    ''#########################################
    ''## 概略   : 発注商品読込
    ''## 機能   : mudtSYOHN_H(0)の会社・店舗・CDで読み、発注停止日をセットする
    ''##          店舗ロックは呼出側で店舗0をセット済
    ''#########################################
    Public Function fnc発注商品_get() As Boolean
        Dim strSQL As String
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim blnRtn As Boolean = False

        ' Reset first, so a missing row or a NULL column leaves 0 instead of the value from the
        ' previous lookup.
        mudtSYOHN_H(0).mintHATDATE = 0

        strSQL = "select HATDATE from SYOHN_H where KAISYA = :KAISYA and TENPO = :TENPO and CD = :CD"
        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                .Parameters.Add("KAISYA", mudtSYOHN_H(0).mintKAISYA)
                .Parameters.Add("TENPO", mudtSYOHN_H(0).mintTENPO)
                .Parameters.Add("CD", mudtSYOHN_H(0).mlngCD)
            End With
            drdMate = objCmd.ExecuteReader
            ' Only the first row is read. True means the row exists, even when HATDATE is NULL and
            ' stays 0, so callers must check mintHATDATE and not only the result.
            If drdMate.Read Then
                If Not drdMate.IsDBNull(0) Then
                    mudtSYOHN_H(0).mintHATDATE = CInt(drdMate("HATDATE"))
                End If
                blnRtn = True
            End If
            drdMate.Close()
        Catch ex As Exception
            ' Any database or conversion error is logged with the SQL text and reported as False.
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            blnRtn = False
        Finally
            objCmd.Dispose()
        End Try

        Return blnRtn
    End Function

End Class
