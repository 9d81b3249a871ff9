Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

''' <summary>
''' 仕入先マスタ(SIIRE)。キーは 会社(KAISYA)・コード(CD)、名称は NM。
''' </summary>
Public Class mclsSIIRE

    ''#構造体[内容]の定義
    Public Structure Data
        Public mintKAISYA As Integer        ' 会社
        Public mintCD As Integer            ' 仕入先コード
        Public mstrNM As String             ' 仕入先名
        Public mintTAXCOMP As Integer       ' 伝票消費税の端数処理
        Public mintTAXKUBN As Integer       ' 伝票消費税の計算(1:する)
        Public mintDKEI_COMP As Integer     ' 原価計の端数処理
        Public mintUKEI_COMP As Integer     ' 売価計の端数処理
        Public mintCYOUAI As Integer        ' 帳合先
        Public mintSOUGAKU As Integer       ' 総額入力(1:総額)
        Public mintHAHOU As Integer         ' 発注方法・配賦区分
        Public mintHAKUBN As Integer        ' 発注区分(1:発注外仕入先)
        Public mintNCYCLE1 As Integer       ' 納品サイクル 日曜
        Public mintNCYCLE2 As Integer       ' 納品サイクル 月曜
        Public mintNCYCLE3 As Integer       ' 納品サイクル 火曜
        Public mintNCYCLE4 As Integer       ' 納品サイクル 水曜
        Public mintNCYCLE5 As Integer       ' 納品サイクル 木曜
        Public mintNCYCLE6 As Integer       ' 納品サイクル 金曜
        Public mintNCYCLE7 As Integer       ' 納品サイクル 土曜
    End Structure

    ''##管理用変数=================================================
    Private Const C_PGMID As String = "clsSIIRE"
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB

    ''class モジュールレベル変数＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝
    Public mudtSIIRE() As Data

    ''名称チェック用
    Public mintKAISYA As Integer
    ''' <summary>
    ''' Keys for fncSIIRE_Check; mintKAISYA also selects the rows for fncSQL_DataTable_Index_Get.
    ''' These fields are separate from mudtSIIRE(0).
    ''' </summary>
    Public mintCD As Integer
    Public mstrSIIRE_Name As String = ""

    Public Sub New()
        ' Starts with one element so fnc仕入先_get can use element 0 at once.
        mudtSIIRE = New Data(0) {}
    End Sub

    ''#########################################
    ''## 概略   : 仕入先の読込
    ''## 機能   : mudtSIIRE(0) の KAISYA・CD の行を mudtSIIRE(0) に読む。あればTrue
    ''#########################################
    Public Function fnc仕入先_get() As Boolean
        Dim strSQL As String = ""
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim blnRet As Boolean = False

        ' Every column except KAISYA, CD and NM goes through nvl, so CInt gets 0 instead of null.
        ' A null NM becomes "" through ToString.
        strSQL &= " select KAISYA, CD, NM"
        strSQL &= " ,nvl(TAXCOMP  ,0) as TAXCOMP"
        strSQL &= " ,nvl(TAXKUBN  ,0) as TAXKUBN"
        strSQL &= " ,nvl(DKEI_COMP,0) as DKEI_COMP"
        strSQL &= " ,nvl(UKEI_COMP,0) as UKEI_COMP"
        strSQL &= " ,nvl(CYOUAI   ,0) as CYOUAI"
        strSQL &= " ,nvl(SOUGAKU  ,0) as SOUGAKU"
        strSQL &= " ,nvl(HAHOU    ,0) as HAHOU"
        strSQL &= " ,nvl(HAKUBN   ,0) as HAKUBN"
        strSQL &= " ,nvl(NCYCLE1  ,0) as NCYCLE1"
        strSQL &= " ,nvl(NCYCLE2  ,0) as NCYCLE2"
        strSQL &= " ,nvl(NCYCLE3  ,0) as NCYCLE3"
        strSQL &= " ,nvl(NCYCLE4  ,0) as NCYCLE4"
        strSQL &= " ,nvl(NCYCLE5  ,0) as NCYCLE5"
        strSQL &= " ,nvl(NCYCLE6  ,0) as NCYCLE6"
        strSQL &= " ,nvl(NCYCLE7  ,0) as NCYCLE7"
        strSQL &= " from SIIRE"
        strSQL &= " where KAISYA = :KAISYA"
        strSQL &= "   and CD = :CD"

        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                ' The search key comes from the same element that the result overwrites. Callers
                ' set mudtSIIRE(0).mintKAISYA and mintCD before calling.
                .Parameters.Add("KAISYA", mudtSIIRE(0).mintKAISYA)
                .Parameters.Add("CD", mudtSIIRE(0).mintCD)
            End With
            drdMate = objCmd.ExecuteReader
            ' On a miss the element is left unchanged, so fields from an earlier successful read
            ' remain beside the new key. Callers therefore go by the return value.
            If drdMate.Read Then
                With mudtSIIRE(0)
                    ' KAISYA and CD are rewritten with the values they were searched by.
                    .mintKAISYA = CInt(drdMate("KAISYA"))
                    .mintCD = CInt(drdMate("CD"))
                    .mstrNM = drdMate("NM").ToString
                    .mintTAXCOMP = CInt(drdMate("TAXCOMP"))
                    .mintTAXKUBN = CInt(drdMate("TAXKUBN"))
                    .mintDKEI_COMP = CInt(drdMate("DKEI_COMP"))
                    .mintUKEI_COMP = CInt(drdMate("UKEI_COMP"))
                    .mintCYOUAI = CInt(drdMate("CYOUAI"))
                    .mintSOUGAKU = CInt(drdMate("SOUGAKU"))
                    .mintHAHOU = CInt(drdMate("HAHOU"))
                    .mintHAKUBN = CInt(drdMate("HAKUBN"))
                    .mintNCYCLE1 = CInt(drdMate("NCYCLE1"))
                    .mintNCYCLE2 = CInt(drdMate("NCYCLE2"))
                    .mintNCYCLE3 = CInt(drdMate("NCYCLE3"))
                    .mintNCYCLE4 = CInt(drdMate("NCYCLE4"))
                    .mintNCYCLE5 = CInt(drdMate("NCYCLE5"))
                    .mintNCYCLE6 = CInt(drdMate("NCYCLE6"))
                    .mintNCYCLE7 = CInt(drdMate("NCYCLE7"))
                End With
                blnRet = True
            End If
            drdMate.Close()
        Catch ex As Exception
            ' Only the SQL is logged, and the False returned matches a miss.
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            blnRet = False
        Finally
            objCmd.Dispose()
        End Try

        Return blnRet

    End Function

    ''#########################################
    ''## 概略   : 名称チェック
    ''## 機能   : mintKAISYA・mintCD の名称を mstrSIIRE_Name に入れる。無い時は "" で False
    ''#########################################
    Public Function fncSIIRE_Check() As Boolean
        Dim strSQL As String = ""
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim blnRet As Boolean = False

        ' Cleared first so a miss or an error leaves "".
        mstrSIIRE_Name = ""

        strSQL &= " select NM"
        strSQL &= " from SIIRE"
        strSQL &= " where KAISYA = :KAISYA"
        strSQL &= "   and CD = :CD"

        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                ' Reads mintKAISYA and mintCD, not the fields of mudtSIIRE(0).
                .Parameters.Add("KAISYA", mintKAISYA)
                .Parameters.Add("CD", mintCD)
            End With
            drdMate = objCmd.ExecuteReader
            If drdMate.Read Then
                ' Only the first row is read. A null NM gives "" yet still returns True.
                mstrSIIRE_Name = drdMate("NM").ToString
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
        strSQL &= " from SIIRE"
        strSQL &= " where KAISYA = :KAISYA"
        strSQL &= " order by CD"

        ' The table is emptied before the query, so after an error it may hold only part of the
        ' rows. Callers must check the return value.
        dtb.Rows.Clear()
        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                ' The company comes from mintKAISYA, the same field used by fncSIIRE_Check.
                .Parameters.Add("KAISYA", mintKAISYA)
            End With
            drdMate = objCmd.ExecuteReader
            Do While drdMate.Read
                drw = dtb.NewRow
                ' The caller's table must have CD and NM columns. Rows are added in ascending CD
                ' order.
                drw("CD") = CInt(drdMate("CD"))
                drw("NM") = drdMate("NM").ToString
                dtb.Rows.Add(drw)
            Loop
            drdMate.Close()
            ' Returns True even when no supplier exists for the company, leaving the table empty.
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
