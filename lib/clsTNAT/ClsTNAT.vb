Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

''' <summary>
''' 棚卸データ(TNATZ)登録Class
''' mudtKey・mudtM・mudtMB を設定して FncTNATZ_Insert_Syori を呼ぶと、1伝票分を1トランザクションで登録する。
''' </summary>
Public Class ClsTNAT

    ''#構造体[Key]の定義 (XmlSerializerで保存されるため項目名は変更不可)
    Public Structure Data_Key
        ''' <summary>
        ''' TENPO, HTNO, DENP, KUBN and SEQ of this structure go into every row of the slip; the
        ''' KAISYA column comes from mintKaisya.
        ''' </summary>
        Dim intKAISYA As Integer        ' 会社
        Dim intTENPO As Integer         ' 店舗
        Dim intHTNO As Integer          ' ハンディ№
        Dim intDENP As Integer          ' 伝票№
        Dim intKUBN As Integer          ' 商品区分
        ''' <summary>
        ''' Whatever the caller sets here is replaced inside FncTNATZ_Insert_Syori, and the new
        ''' number stays here after the call.
        ''' </summary>
        Dim intSEQ As Integer           ' SEQ (登録時に発番)
    End Structure

    ''#構造体[明細]の定義
    Public Structure Data_M
        ''' <summary>
        ''' Written to the GYO column of TNATZ.
        ''' </summary>
        Dim intLine As Integer          ' 明細行(1～) → GYO
        Dim intMKUBN As Integer         ' 0:単品 1:親 2:子
        Dim intGYO As Integer           ' 取込用行番号
        Dim intBGYO As Integer          ' バラ行(親は0)
        Dim intSDATE As Integer         ' 棚卸日
        Dim intSTIME As Integer         ' 棚卸時間(HHMMSS)
        Dim intTANA As Integer          ' 棚番
        Dim lngTANTO As Long            ' 担当者
        Dim intSIIRE As Integer
        Dim intMAKER As Integer
        Dim intBUMON As Integer
        Dim lngJAN As Long
        Dim intITAK As Integer
        Dim intTAXKUBN As Integer
        Dim decKOSU As Decimal
        Dim decDKIN As Decimal
        Dim decDKINS As Decimal
        Dim decUKIN As Decimal
        Dim decUKINS As Decimal
        Dim decDKEI As Decimal
        Dim decDKEIS As Decimal
        Dim decUKEI As Decimal
        Dim decUKEIS As Decimal
        Dim intSKUBN As Integer
        Dim intTNAERR As Integer        ' 入力エラー対象(0:正常)
        Dim strHINBAN As String
        Dim intCOLONO As Integer
        Dim intSIZENO As Integer
        Dim intKISETU As Integer
        Dim intKIKAKCD1 As Integer
        Dim intKIKAKCD2 As Integer
        Dim intKIKAKCD3 As Integer
        Dim intKIKAKCD4 As Integer
        Dim intKIKAKCD5 As Integer
        Dim intKIKAKCD6 As Integer
        Dim intHINKUBN1 As Integer
        Dim intHINKUBN2 As Integer
        Dim intGENKA As Integer
        Dim intPRES As Integer
        Dim intJAN_Flag As Integer
        Dim strNAME As String
        Dim strCOLONAME As String
        Dim strSIZENAME As String
        Dim intSIRTAX As Integer
        Dim intSSDATE As Integer
        Dim intESDATE As Integer
        Dim intHINBAN_N As Integer
        Dim intCOLOR_N As Integer
    End Structure

    ''##管理用変数=================================================
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB

    Public mudtKey As Data_Key
    ''' <summary>
    ''' Both arrays are read from index 1 up to their max counts, so each needs at least max+1
    ''' elements; index 0 is not written.
    ''' </summary>
    Public mudtM() As Data_M            ' 明細(1～mintM_udt_Max)
    Public mudtMB() As Data_M           ' バラ明細(1～mintMB_udt_Max)
    ''' <summary>
    ''' A count of 0 skips that loop; with both counts at 0 the call commits no rows and still
    ''' returns True.
    ''' </summary>
    Public mintM_udt_Max As Integer
    Public mintMB_udt_Max As Integer

    ''' <summary>
    ''' mintTNMTNO and mstrPGMID are stamped into every inserted row; mstrPGMID also names the
    ''' program in error logs.
    ''' </summary>
    Public mintTNMTNO As Integer
    Public mintKaisya As Integer
    Public mstrPGMID As String
    Public mlngTANTO As Long

    Public Sub New()
    End Sub

    ''#########################################
    ''## 概略   : 棚卸データ登録
    ''## 機能   : SEQを発番し(店舗・ハンディ№毎の最大値+1)、明細・バラ明細をTNATZへ追加する。
    ''##          失敗時はロールバックしてFalseを返す(リトライは呼出側)。
    ''#########################################
    Public Function FncTNATZ_Insert_Syori() As Boolean
        Dim objTran As OracleTransaction = Nothing
        Dim objCmd As OracleCommand
        Dim strSQL As String = ""
        Dim i As Integer

        Try
            ' Called once before any row is written; Write reads mobjcommDB.mintSYSDATE and
            ' mintSYSDATE_Time for each row, so every row of the slip carries the same stamp.
            mobjcommDB.pfcGetSysdate()          ' システム日付退避

            ' The SEQ lookup and all inserts run in this one transaction, so either the whole slip
            ' is stored or none of it is.
            objTran = mcnnMate.BeginTransaction

            'SEQを確定
            strSQL = " select NVL(MAX(SEQ), 0) + 1 from TNATZ" _
                   & " where KAISYA = :KAISYA and TENPO = :TENPO and HTNO = :HTNO"
            ' SEQ is the highest existing SEQ for the same company, store and handy number plus 1,
            ' and NVL makes the first one 1: with SEQ 1 to 7 present the next is 8; with none it
            ' is 1. DENP and KUBN play no part in the numbering.
            objCmd = New OracleCommand(strSQL, mcnnMate)
            objCmd.Transaction = objTran
            objCmd.Parameters.Add("KAISYA", mintKaisya)
            objCmd.Parameters.Add("TENPO", mudtKey.intTENPO)
            objCmd.Parameters.Add("HTNO", mudtKey.intHTNO)
            ' Stored in mudtKey so Write puts the same SEQ on every main and bara row of this
            ' slip.
            mudtKey.intSEQ = CInt(objCmd.ExecuteScalar())

            ' The SQL text is built once and reused; Write creates a new command for each row.
            strSQL = MakeSQL_Insert()
            For i = 1 To mintM_udt_Max
                ' A result of 0 or less means the row was not inserted; the rollback also undoes
                ' the rows already written for this slip.
                If Write(strSQL, mudtM(i), objTran) <= 0 Then
                    objTran.Rollback()
                    mobjcommDB.psbログ出力ERR_LOG(mstrPGMID, strSQL, Nothing)
                    Return False
                End If
            Next
            ' Bara rows are written after all main rows with the same statement, told apart only
            ' by the values they carry, such as BGYO and MKUBN.
            For i = 1 To mintMB_udt_Max
                If Write(strSQL, mudtMB(i), objTran) <= 0 Then
                    objTran.Rollback()
                    mobjcommDB.psbログ出力ERR_LOG(mstrPGMID, strSQL, Nothing)
                    Return False
                End If
            Next

            objTran.Commit()
            Return True

        Catch ex As Exception
            ' objTran is Nothing when BeginTransaction itself failed, so there is nothing to roll
            ' back.
            If objTran IsNot Nothing Then objTran.Rollback()
            ' Unlike the row-count failures above, this log entry also carries the exception
            ' message.
            mobjcommDB.psbログ出力ERR_LOG(mstrPGMID, strSQL & vbCrLf & ex.Message, Nothing)
            Return False
        End Try

    End Function

    ''#########################################
    ''## 概略   : TNATZ 1行追加
    ''#########################################
    Private Function Write(ByVal strSQL As String, ByVal udtM As Data_M, ByVal objTran As OracleTransaction) As Integer
        ' ODP.NET binds parameters by position unless BindByName is set, so the Add order below
        ' must match the placeholder order in MakeSQL_Insert; a new column has to go at the same
        ' position in both.
        Dim objCmd As New OracleCommand(strSQL, mcnnMate)

        objCmd.Transaction = objTran
        With objCmd.Parameters
            .Add("KAISYA", mintKaisya)
            .Add("TENPO", mudtKey.intTENPO)
            .Add("HTNO", mudtKey.intHTNO)
            .Add("SEQ", mudtKey.intSEQ)
            .Add("DENP", mudtKey.intDENP)
            .Add("KUBN", mudtKey.intKUBN)
            .Add("GYO", udtM.intLine)
            .Add("BGYO", udtM.intBGYO)
            .Add("MKUBN", udtM.intMKUBN)
            .Add("SDATE", udtM.intSDATE)
            .Add("STIME", udtM.intSTIME)
            .Add("TANA", udtM.intTANA)
            .Add("TANTO", udtM.lngTANTO)
            .Add("SIIRE", udtM.intSIIRE)
            .Add("MAKER", udtM.intMAKER)
            .Add("BUMON", udtM.intBUMON)
            .Add("JAN", udtM.lngJAN)
            .Add("ITAK", udtM.intITAK)
            .Add("TAXKUBN", udtM.intTAXKUBN)
            .Add("KOSU", udtM.decKOSU)
            .Add("DKIN", udtM.decDKIN)
            .Add("DKINS", udtM.decDKINS)
            .Add("UKIN", udtM.decUKIN)
            .Add("UKINS", udtM.decUKINS)
            .Add("DKEI", udtM.decDKEI)
            .Add("DKEIS", udtM.decDKEIS)
            .Add("UKEI", udtM.decUKEI)
            .Add("UKEIS", udtM.decUKEIS)
            .Add("SKUBN", udtM.intSKUBN)
            .Add("TNAERR", udtM.intTNAERR)
            .Add("HINBAN", udtM.strHINBAN)
            .Add("COLONO", udtM.intCOLONO)
            .Add("SIZENO", udtM.intSIZENO)
            .Add("KISETU", udtM.intKISETU)
            ' COLOR and SSIZE receive the color and size names, while COLONO and SIZENO carry the
            ' numbers.
            .Add("COLOR", udtM.strCOLONAME)
            .Add("SSIZE", udtM.strSIZENAME)
            .Add("HINBAN_N", udtM.intHINBAN_N)
            .Add("COLOR_N", udtM.intCOLOR_N)
            ' SETDATE and KOSDATE both get the same system date.
            .Add("SETDATE", mobjcommDB.mintSYSDATE)
            .Add("KOSDATE", mobjcommDB.mintSYSDATE)
            .Add("KOSTIME", mobjcommDB.mintSYSDATE_Time)
            .Add("TNMTNO", mintTNMTNO)
            .Add("PGMID", mstrPGMID)
        End With

        ' Returns the number of rows inserted, which is 1 on success.
        Return objCmd.ExecuteNonQuery()
    End Function

    ''#########################################
    ''## 概略   : Insert文を生成する
    ''#########################################
    Private Function MakeSQL_Insert() As String
        Dim strSQL As String = ""

        strSQL &= " insert into TNATZ ( "
        strSQL &= "  KAISYA, TENPO, HTNO, SEQ, DENP, KUBN, GYO, BGYO, MKUBN "
        strSQL &= " ,SDATE, STIME, TANA, TANTO, SIIRE, MAKER, BUMON, JAN, ITAK, TAXKUBN "
        strSQL &= " ,KOSU, DKIN, DKINS, UKIN, UKINS, DKEI, DKEIS, UKEI, UKEIS "
        strSQL &= " ,SKUBN, TNAERR, HINBAN, COLONO, SIZENO, KISETU, COLOR, SSIZE, HINBAN_N, COLOR_N "
        strSQL &= " ,SETDATE, HENDATE, DELDATE, KOSDATE, KOSTIME, TNMTNO, PGMID "
        strSQL &= " ) VALUES ( "
        strSQL &= "  :KAISYA, :TENPO, :HTNO, :SEQ, :DENP, :KUBN, :GYO, :BGYO, :MKUBN "
        strSQL &= " ,:SDATE, :STIME, :TANA, :TANTO, :SIIRE, :MAKER, :BUMON, :JAN, :ITAK, :TAXKUBN "
        strSQL &= " ,:KOSU, :DKIN, :DKINS, :UKIN, :UKINS, :DKEI, :DKEIS, :UKEI, :UKEIS "
        strSQL &= " ,:SKUBN, :TNAERR, :HINBAN, :COLONO, :SIZENO, :KISETU, :COLOR, :SSIZE, :HINBAN_N, :COLOR_N "
        ' HENDATE and DELDATE are fixed 0 literals, so Write has no parameters for them and the
        ' positional order skips them.
        strSQL &= " ,:SETDATE, 0, 0, :KOSDATE, :KOSTIME, :TNMTNO, :PGMID "
        strSQL &= " ) "

        Return strSQL
    End Function

End Class
