Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

''' <summary>
''' その他名称(SNAME)。キーは 会社(KAISYA)・大分類(MAIN)・小分類(SUB)。
''' MAIN 999 などの行は値１・値２(VALUE1/VALUE2)でパラメータを持ち、
''' カラー(8)・サイズ(6)・季節(3)などの行は名称(NM)を持つ。
''' </summary>
Public Class mclsSNAME

    ''#構造体[内容]の定義
    Public Structure Data
        Public mintKAISYA As Integer        ' 会社
        Public mintMAIN As Integer          ' 大分類
        ''' <summary>
        ''' Long, unlike the Integer CD that fncMainDBTable writes for the same column.
        ''' </summary>
        Public mlngSUB As Long              ' 小分類
        ''' <summary>
        ''' Read back through nvl, so a NULL value in the table arrives here as 0.
        ''' </summary>
        Public mdecVALUE1 As Decimal        ' 値１
        Public mdecVALUE2 As Decimal        ' 値２
    End Structure

    ''##管理用変数=================================================
    Private Const C_PGMID As String = "clsSNAME"
    ''' <summary>
    ''' Must be open; every query in this class runs on it.
    ''' </summary>
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB

    ''class モジュールレベル変数＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝
    Public mudtSNAME() As Data

    ''名称チェック用
    Public mintKaisya As Integer
    ''' <summary>
    ''' mintKaisya, mintMain and mlngSub are the inputs of fncSname_Check; fncMainDBTable uses
    ''' mintKaisya with its own main key.
    ''' </summary>
    Public mintMain As Integer
    Public mlngSub As Long
    Public mstrSname_Name As String = ""

    Public Sub New()
        ' One element, so that mudtSNAME(0) can be filled as soon as the object exists.
        mudtSNAME = New Data(0) {}
    End Sub

    ''#########################################
    ''## 概略   : その他名称の読込
    ''## 機能   : mudtSNAME(0) の KAISYA・MAIN・SUB の行を mudtSNAME(0) に読む。あればTrue
    ''#########################################
    Public Function fncその他名_get() As Boolean
        Dim strSQL As String = ""
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim blnRet As Boolean = False

        strSQL &= " select KAISYA, MAIN, SUB"
        strSQL &= " ,nvl(VALUE1,0) as VALUE1"
        strSQL &= " ,nvl(VALUE2,0) as VALUE2"
        strSQL &= " from SNAME"
        strSQL &= " where KAISYA = :KAISYA"
        strSQL &= "   and MAIN = :MAIN"
        strSQL &= "   and SUB = :SUB"

        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                ' Parameters follow the order of the placeholders in the SQL, matching ODP.NET's
                ' default positional binding.
                .Parameters.Add("KAISYA", mudtSNAME(0).mintKAISYA)
                .Parameters.Add("MAIN", mudtSNAME(0).mintMAIN)
                .Parameters.Add("SUB", mudtSNAME(0).mlngSUB)
            End With
            drdMate = objCmd.ExecuteReader
            ' With no match the element is left as it was, so VALUE1 and VALUE2 keep their earlier
            ' contents; check the result before using them.
            If drdMate.Read Then
                With mudtSNAME(0)
                    .mintKAISYA = CInt(drdMate("KAISYA"))
                    .mintMAIN = CInt(drdMate("MAIN"))
                    .mlngSUB = CLng(drdMate("SUB"))
                    .mdecVALUE1 = CDec(drdMate("VALUE1"))
                    .mdecVALUE2 = CDec(drdMate("VALUE2"))
                End With
                blnRet = True
            End If
            drdMate.Close()
        Catch ex As Exception
            ' Only the SQL text is logged here, not the exception message, and the result is
            ' False.
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            blnRet = False
        Finally
            objCmd.Dispose()
        End Try

        Return blnRet

    End Function

    ''#########################################
    ''## 概略   : 名称チェック
    ''## 機能   : mintKaisya・mintMain・mlngSub の名称を mstrSname_Name に入れる。
    ''##          無い時は "" で False
    ''#########################################
    Public Function fncSname_Check() As Boolean
        Dim strSQL As String = ""
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim blnRet As Boolean = False

        ' Cleared before the query, so any failure or missing row leaves an empty name.
        mstrSname_Name = ""

        strSQL &= " select NM"
        strSQL &= " from SNAME"
        strSQL &= " where KAISYA = :KAISYA"
        strSQL &= "   and MAIN = :MAIN"
        strSQL &= "   and SUB = :SUB"

        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                .Parameters.Add("KAISYA", mintKaisya)
                .Parameters.Add("MAIN", mintMain)
                .Parameters.Add("SUB", mlngSub)
            End With
            drdMate = objCmd.ExecuteReader
            If drdMate.Read Then
                ' A row whose NM is NULL still returns True, with an empty name.
                mstrSname_Name = drdMate("NM").ToString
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
    ''## 概略   : 大分類の一覧
    ''## 機能   : 呼出し側の表(CD Integer 主キー, NM)を空にして、mintKaisya・intMainKey の
    ''##          全小分類を CD=SUB, NM=名称 で入れる。
    ''##          lngGetMeisyoCode(1:名称)・lngListCode(0:全件) はプログラムが渡す値だけを扱う。
    ''#########################################
    Public Function fncMainDBTable(ByVal dtb As DataTable, ByVal intMainKey As Integer, _
                                   ByVal lngGetMeisyoCode As Long, ByVal lngListCode As Long) As Boolean
        Dim strSQL As String = ""
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim drw As DataRow
        Dim blnRet As Boolean = False

        strSQL &= " select SUB, NM"
        strSQL &= " from SNAME"
        strSQL &= " where KAISYA = :KAISYA"
        strSQL &= "   and MAIN = :MAIN"
        strSQL &= " order by SUB"

        ' Only rows are cleared, so the caller must supply CD and NM columns. Example: MAIN 8 with
        ' SUB values 1 and 2 gives two rows, CD 1 and CD 2, in SUB order.
        dtb.Rows.Clear()
        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                .Parameters.Add("KAISYA", mintKaisya)
                .Parameters.Add("MAIN", intMainKey)
            End With
            drdMate = objCmd.ExecuteReader
            Do While drdMate.Read
                drw = dtb.NewRow
                ' CInt throws for a SUB beyond the Integer range; that is logged, the result is
                ' False, and the rows added so far remain.
                drw("CD") = CInt(drdMate("SUB"))
                drw("NM") = drdMate("NM").ToString
                dtb.Rows.Add(drw)
            Loop
            drdMate.Close()
            ' True even when no row matched, so an empty table counts as success.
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
