Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

''' <summary>
''' 店舗マスタ(TENPO)。キーは 会社(KAISYA)・コード(CD)、名称は NM。
''' </summary>
Public Class mclsTENPO

    ''##管理用変数=================================================
    Private Const C_PGMID As String = "clsTENPO"
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB

    ''名称チェック用
    Public mintKAISYA As Integer
    ''' <summary>
    ''' mintKAISYA and mintCD are the keys for fncTENPO_Check; fncSQL_DataTable_Index_Get uses only
    ''' mintKAISYA.
    ''' </summary>
    Public mintCD As Integer
    ''' <summary>
    ''' Result of fncTENPO_Check, which clears it at its start.
    ''' </summary>
    Public mstrTENPO_Name As String = ""

    Public Sub New()
    End Sub

    ''#########################################
    ''## 概略   : 名称チェック
    ''## 機能   : mintKAISYA・mintCD の名称を mstrTENPO_Name に入れる。無い時は "" で False
    ''#########################################
    Public Function fncTENPO_Check() As Boolean
        Dim strSQL As String = ""
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim blnRet As Boolean = False

        ' Cleared first so a missing store or a failed query leaves an empty name rather than the
        ' previous store's name.
        mstrTENPO_Name = ""

        strSQL &= " select NM"
        strSQL &= " from TENPO"
        strSQL &= " where KAISYA = :KAISYA"
        strSQL &= "   and CD = :CD"

        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                .Parameters.Add("KAISYA", mintKAISYA)
                .Parameters.Add("CD", mintCD)
            End With
            drdMate = objCmd.ExecuteReader
            If drdMate.Read Then
                ' ToString turns a NULL NM into an empty string, so a row with no name still
                ' returns True with an empty mstrTENPO_Name.
                mstrTENPO_Name = drdMate("NM").ToString
                blnRet = True
            End If
            drdMate.Close()
        Catch ex As Exception
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            blnRet = False
        Finally
            objCmd.Dispose()
        End Try

        Return blnRet

    End Function

    ''#########################################
    ''## 概略   : インデックス表の作成
    ''## 機能   : 呼出し側の表(CD Integer 主キー, NM)を空にして、mintKAISYA の全行を入れる
    ''#########################################
    Public Function fncSQL_DataTable_Index_Get(ByVal dtb As DataTable) As Boolean
        Dim strSQL As String = ""
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim drw As DataRow
        Dim blnRet As Boolean = False

        strSQL &= " select CD, NM"
        strSQL &= " from TENPO"
        strSQL &= " where KAISYA = :KAISYA"
        strSQL &= " order by CD"

        ' The table is emptied before the query runs, so after a failure it is either empty or
        ' holds only the rows read before the error.
        dtb.Rows.Clear()
        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                .Parameters.Add("KAISYA", mintKAISYA)
            End With
            drdMate = objCmd.ExecuteReader
            ' Rows arrive ordered by CD, so the table's row order follows the store codes, e.g. 1,
            ' 2, 5.
            Do While drdMate.Read
                drw = dtb.NewRow
                ' The caller's table must already have columns named CD and NM; a missing column
                ' throws and ends in the Catch.
                drw("CD") = CInt(drdMate("CD"))
                drw("NM") = drdMate("NM").ToString
                dtb.Rows.Add(drw)
            Loop
            drdMate.Close()
            ' True once the reader is exhausted, including when the company has no stores and the
            ' table stays empty.
            blnRet = True
        Catch ex As Exception
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            blnRet = False
        Finally
            objCmd.Dispose()
        End Try

        Return blnRet

    End Function

End Class
