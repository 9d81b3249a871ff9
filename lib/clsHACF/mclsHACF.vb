Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client
Imports System.Text

''' <summary>
''' 発注検収共通データ(HACFL)の書込Class。mudtM(1～mintM_udt_Max)を発注行として追加する。
''' </summary>
Public Class mclsHACF

    '#構造体[内容]の定義
    Public Structure Data_M
        Dim intKAISYA As Integer
        Dim intTENPO As Integer
        Dim intSDATE As Integer         ' 処理日
        Dim intNDATE As Integer         ' 納品日
        Dim intHDATE As Integer         ' 発生日
        Dim lngJAN As Long
        Dim strJANNM As String          ' 商品名
        Dim intBUNRI As Integer         ' 分類
        Dim intBUMON As Integer
        Dim intSIIRE As Integer
        Dim strSIIRENM As String        ' 仕入先名
        Dim lngTANTO As Long            ' 担当者
        Dim intKUBN As Integer          ' 区分(1:取消)
        Dim intHAHOU As Integer         ' 発注方法
        Dim intIKUBN As Integer         ' 委託区分
        Dim intTAXKUBN As Integer       ' 消費税区分
        Dim intERFLAG As Integer        ' 1:エラー有り
        Dim decUKIN As Decimal
        Dim decUKINS As Decimal
        Dim decDKIN As Decimal
        Dim decDKINS As Decimal
        Dim decKOSU As Decimal          ' 数量
        Dim intKOSI As Integer          ' 個数
        Dim strMEMO1 As String
        Dim strMEMO2 As String
        Dim intHTNO As Integer          ' 発注端末番号
        Dim intTNMTNO As Integer        ' 端末№
        Dim strPGMID As String          ' プログラムID
    End Structure

    ''##管理用変数=================================================
    Public C_PGMID As String = "clsHACF"
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB

    ''' <summary>
    ''' Element 0 is not filled; the caller sizes the array to mintM_udt_Max and fills 1 to
    ''' mintM_udt_Max.
    ''' </summary>
    Public mudtM() As Data_M            ' 1から使用
    ''' <summary>
    ''' Loop bound; with 0 the transaction is committed with nothing written and True is returned.
    ''' </summary>
    Public mintM_udt_Max As Integer     ' mudtMの件数
    Public mintKaisya As Integer
    Public mlngTANTO As Long
    Public mintTNMTNO As Integer
    Public mstrPGMID As String = ""

    ''#########################################
    ''## コンストラクタ
    ''#########################################
    Public Sub New()
        ' Only slot 0 exists until the caller ReDims the array.
        ReDim mudtM(0)
    End Sub

    ''#########################################
    ''## 概略   : 発注データの追加
    ''## 機能   : mudtM(1～mintM_udt_Max)を1トランザクションで追加する
    ''##          SEQは会社・店舗・処理日ごとの最大値+1
    ''#########################################
    Public Function FncHACFL_Insert_Syori() As Boolean
        ' Needs an open mcnnMate with no transaction already started, and mobjcommDB.pfcGetSysdate
        ' called beforehand, since the dates and time written come from its mintSYSDATE values.
        Dim objTran As OracleTransaction
        Dim strSQL As String = ""
        Dim objCmd As OracleCommand
        Dim intSEQ As Integer
        Dim i As Integer

        ' Begun before the loop so every row shares one transaction.
        objTran = mcnnMate.BeginTransaction
        Try
            For i = 1 To mintM_udt_Max
                With mudtM(i)
                    ' Counted inside the same transaction, so rows inserted earlier in this loop
                    ' are seen: with a current maximum of 4, two rows for the same company, store
                    ' and processing date get 5 and 6, and a new key starts at 1.
                    strSQL = "select nvl(max(SEQ), 0) + 1 from HACFL" _
                           & " where KAISYA = :KAISYA and TENPO = :TENPO and SDATE = :SDATE"
                    objCmd = New OracleCommand(strSQL, mcnnMate)
                    objCmd.Transaction = objTran
                    objCmd.Parameters.Add("KAISYA", .intKAISYA)
                    objCmd.Parameters.Add("TENPO", .intTENPO)
                    objCmd.Parameters.Add("SDATE", .intSDATE)
                    intSEQ = CInt(objCmd.ExecuteScalar)
                    objCmd.Dispose()

                    ' The same text every row; only the parameter values change.
                    strSQL = MakeSQL_Insert()
                    objCmd = New OracleCommand(strSQL, mcnnMate)
                    objCmd.Transaction = objTran
                    ' The 32 parameters are added in the same order and with the same names as the
                    ' 32 placeholders, so binding works by name or by position.
                    objCmd.Parameters.Add("KAISYA", .intKAISYA)
                    objCmd.Parameters.Add("TENPO", .intTENPO)
                    objCmd.Parameters.Add("SDATE", .intSDATE)
                    objCmd.Parameters.Add("SEQ", intSEQ)
                    objCmd.Parameters.Add("NDATE", .intNDATE)
                    objCmd.Parameters.Add("HDATE", .intHDATE)
                    objCmd.Parameters.Add("JAN", .lngJAN)
                    objCmd.Parameters.Add("JANNM", .strJANNM)
                    objCmd.Parameters.Add("BUNRI", .intBUNRI)
                    objCmd.Parameters.Add("BUMON", .intBUMON)
                    objCmd.Parameters.Add("SIIRE", .intSIIRE)
                    objCmd.Parameters.Add("SIIRENM", .strSIIRENM)
                    objCmd.Parameters.Add("TANTO", .lngTANTO)
                    objCmd.Parameters.Add("KUBN", .intKUBN)
                    objCmd.Parameters.Add("HAHOU", .intHAHOU)
                    objCmd.Parameters.Add("IKUBN", .intIKUBN)
                    objCmd.Parameters.Add("TAXKUBN", .intTAXKUBN)
                    objCmd.Parameters.Add("ERFLAG", .intERFLAG)
                    objCmd.Parameters.Add("UKIN", .decUKIN)
                    objCmd.Parameters.Add("UKINS", .decUKINS)
                    objCmd.Parameters.Add("DKIN", .decDKIN)
                    objCmd.Parameters.Add("DKINS", .decDKINS)
                    objCmd.Parameters.Add("KOSU", .decKOSU)
                    objCmd.Parameters.Add("KOSI", .intKOSI)
                    objCmd.Parameters.Add("MEMO1", .strMEMO1)
                    objCmd.Parameters.Add("MEMO2", .strMEMO2)
                    objCmd.Parameters.Add("HTNO", .intHTNO)
                    ' SETDATE and KOSDATE both take the system date, and KOSTIME the time.
                    objCmd.Parameters.Add("SETDATE", mobjcommDB.mintSYSDATE)
                    objCmd.Parameters.Add("KOSDATE", mobjcommDB.mintSYSDATE)
                    objCmd.Parameters.Add("KOSTIME", mobjcommDB.mintSYSDATE_Time)
                    objCmd.Parameters.Add("TNMTNO", .intTNMTNO)
                    objCmd.Parameters.Add("PGMID", .strPGMID)
                    objCmd.ExecuteNonQuery()
                    objCmd.Dispose()
                End With
            Next

            ' All rows become visible together or not at all.
            objTran.Commit()
        Catch ex As Exception
            ' The rollback also removes rows inserted earlier in the loop; only the SQL text of
            ' the failing step is logged, without a message box.
            objTran.Rollback()
            Call mobjcommDB.psbログ出力ERR_LOG(C_PGMID, strSQL, Nothing)
            Return False
        End Try

        Return True
    End Function

    ''#########################################
    ''## 概略   : Insert文を生成する
    ''#########################################
    Private Function MakeSQL_Insert() As String
        ' Built with AppendLine, so each part ends with a line break, which Oracle treats as
        ' whitespace.
        Dim strSQL As New StringBuilder

        Call strSQL.AppendLine(" insert into HACFL ( ")
        Call strSQL.AppendLine("  KAISYA, TENPO, SDATE, SEQ, NDATE, HDATE, JAN, JANNM, BUNRI, BUMON ")
        Call strSQL.AppendLine(" ,SIIRE, SIIRENM, TANTO, KUBN, HAHOU, IKUBN, TAXKUBN, ERFLAG ")
        Call strSQL.AppendLine(" ,UKIN, UKINS, DKIN, DKINS, KOSU, KOSI, MEMO1, MEMO2, HTNO ")
        Call strSQL.AppendLine(" ,SETDATE, HENDATE, DELDATE, KOSDATE, KOSTIME, TNMTNO, PGMID ")
        Call strSQL.AppendLine(" ) VALUES ( ")
        Call strSQL.AppendLine("  :KAISYA, :TENPO, :SDATE, :SEQ, :NDATE, :HDATE, :JAN, :JANNM, :BUNRI, :BUMON ")
        Call strSQL.AppendLine(" ,:SIIRE, :SIIRENM, :TANTO, :KUBN, :HAHOU, :IKUBN, :TAXKUBN, :ERFLAG ")
        Call strSQL.AppendLine(" ,:UKIN, :UKINS, :DKIN, :DKINS, :KOSU, :KOSI, :MEMO1, :MEMO2, :HTNO ")
        ' HENDATE and DELDATE are written as literal 0 rather than bound.
        Call strSQL.AppendLine(" ,:SETDATE, 0, 0, :KOSDATE, :KOSTIME, :TNMTNO, :PGMID ")
        Call strSQL.AppendLine(" ) ")
        Return strSQL.ToString
    End Function

End Class
