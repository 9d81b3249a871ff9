Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

''' <summary>
''' 移動データ(IDOTZ)登録Class (移動・廃棄)
''' mudtKey・mudtM・mudtMB を設定して FncIdotz_Insert_Syori を呼ぶと、1伝票分を1トランザクションで登録する。
''' Data_Key は在庫振替・売変のモニタ用キーとしても使われる。
''' </summary>
Public Class ClsIDOT

    ''#構造体[Key]の定義 (XmlSerializerで保存されるため項目名は変更不可)
    Public Structure Data_Key
        Dim intKAISYA As Integer        ' 会社
        Dim intS_DATE As Integer        ' 処理日
        Dim intTENPO As Integer         ' 店舗
        Dim intATEN As Integer          ' 相手店舗
        Dim intKUBN As Integer          ' 区分 (1:移動 11:廃棄)
        Dim intDDATE As Integer         ' 伝票日付
        Dim intDENP As Integer          ' 伝票№
        ''' <summary>
        ''' FncIdotz_Insert_Syori overwrites this on every call before the transaction starts, so
        ''' any value set by the caller is replaced.
        ''' </summary>
        Dim intSEQ As Integer           ' SEQ (登録時に発番)
    End Structure

    ''#構造体[明細]の定義
    Public Structure Data_M
        ''' <summary>
        ''' Write sends this value, not intGYO, as the GYO column.
        ''' </summary>
        Dim intLine As Integer          ' 明細行(1～) → GYO
        Dim intMKUBN As Integer         ' 0:単品 1:親 2:子
        Dim intGYO As Integer           ' 取込用行番号
        Dim intBGYO As Integer          ' バラ行(親は0)
        Dim lngTANTO As Long
        Dim intSIIRE As Integer
        Dim intMAKER As Integer
        Dim intBUMON As Integer
        Dim intABUMON As Integer
        Dim lngJAN As Long
        Dim intITAK As Integer
        Dim intTAXKUBN As Integer
        ''' <summary>
        ''' Kept positive here; Write negates it when the key's KUBN is 11.
        ''' </summary>
        Dim decKOSU As Decimal
        Dim decBUDUMI_P As Decimal
        Dim decBUDUMI_PKIN As Decimal
        Dim decBUDUMI_KIN As Decimal
        Dim decBUDUMI_PKEI As Decimal
        Dim decBUDUMI_KEI As Decimal
        Dim decDKIN As Decimal
        Dim decDKINS As Decimal
        Dim decSDKIN As Decimal
        Dim decSDKINS As Decimal
        Dim decSDKEI As Decimal
        Dim decSDKEIS As Decimal
        Dim decUKIN As Decimal
        Dim decUKINS As Decimal
        Dim decDKEI As Decimal
        Dim decDKEIS As Decimal
        Dim decUKEI As Decimal
        Dim decUKEIS As Decimal
        Dim intFRKUBN As Integer
        Dim intSKUBN As Integer
        Dim strMEMO As String
        Dim intZKOSIN As Integer
        Dim intNDATE As Integer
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
        Dim decTEIKA As Decimal
        Dim strNAME As String
        Dim strCOLONAME As String
        Dim strSIZENAME As String
        Dim intSIRTAX As Integer
        Dim strBUMONNM As String
        Dim strKISETUNM As String
        Dim strHINKUBNNM As String
        Dim intHINBAN_N As Integer
        Dim intCOLOR_N As Integer
        Dim intJAN_Out_Flag As Integer
        Dim intJAN_In_Flag As Integer
        Dim intERR As Integer           ' 0:正常 99999999:エラー → DELDATE
    End Structure

    ''##管理用変数=================================================
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB

    Public mudtKey As Data_Key
    ''' <summary>
    ''' Both arrays are used from index 1. The insert loops run 1 to the matching max count, so that
    ''' count must not exceed the array's upper bound, and a count of 0 writes nothing from that
    ''' array.
    ''' </summary>
    Public mudtM() As Data_M            ' 明細(1～mintM_udt_Max)
    Public mudtMB() As Data_M           ' バラ明細(1～mintMB_udt_Max)
    Public mintM_udt_Max As Integer
    Public mintMB_udt_Max As Integer

    ''' <summary>
    ''' TNMTNO and mstrPGMID are written into every inserted row, and mstrPGMID is also the id
    ''' passed to the error log.
    ''' </summary>
    Public mintTNMTNO As Integer
    Public mintKaisya As Integer
    Public mstrPGMID As String
    Public mlngTANTO As Long

    Public Sub New()
    End Sub

    ''#########################################
    ''## 概略   : 移動データ登録
    ''## 機能   : SEQを発番し(IDOTZ SEQ)、明細・バラ明細をIDOTZへ追加する。
    ''##          失敗時はロールバックしてFalseを返す(リトライは呼出側)。
    ''#########################################
    Public Function FncIdotz_Insert_Syori() As Boolean
        Dim objTran As OracleTransaction = Nothing
        Dim strSQL As String = ""
        Dim i As Integer

        Try
            ' The system date is read first because Write stamps SETDATE, KOSDATE and KOSTIME from
            ' it. Every row of one slip therefore gets the same date and time.
            mobjcommDB.pfcGetSysdate()          ' システム日付退避
            ' Numbering runs before BeginTransaction, so it is not covered by the rollback below.
            mobjcommDB.pfcGetIdotzSEQ_999()     ' SEQ発番

            'SEQを確定
            mudtKey.intSEQ = mobjcommDB.mintIdotzSEQ_999

            ' One transaction covers every detail and bulk row, so either the whole slip commits
            ' or none of it does.
            objTran = mcnnMate.BeginTransaction

            ' The statement is built once and reused. Each Write call wraps it in a new command
            ' with its own parameters.
            strSQL = MakeSQL_Insert()
            For i = 1 To mintM_udt_Max
                ' A result of 0 or less means no row was inserted. The code then rolls back, logs
                ' and stops at the first such row.
                If Write(strSQL, mudtM(i), objTran) <= 0 Then
                    objTran.Rollback()
                    mobjcommDB.psbログ出力ERR_LOG(mstrPGMID, strSQL, Nothing)
                    Return False
                End If
            Next
            ' Bulk rows follow the detail rows under the same key and SEQ, each taking GYO from
            ' its own intLine.
            For i = 1 To mintMB_udt_Max
                If Write(strSQL, mudtMB(i), objTran) <= 0 Then
                    objTran.Rollback()
                    mobjcommDB.psbログ出力ERR_LOG(mstrPGMID, strSQL, Nothing)
                    Return False
                End If
            Next

            ' With both counts at 0, the transaction commits with no rows and the method still
            ' returns True.
            objTran.Commit()
            Return True

        Catch ex As Exception
            ' objTran is still Nothing when the failure happens before BeginTransaction, for
            ' example in the date or SEQ step, so rollback runs only if a transaction exists. This
            ' log includes the exception message.
            If objTran IsNot Nothing Then objTran.Rollback()
            mobjcommDB.psbログ出力ERR_LOG(mstrPGMID, strSQL & vbCrLf & ex.Message, Nothing)
            Return False
        End Try

    End Function

    ''#########################################
    ''## 概略   : IDOTZ 1行追加
    ''#########################################
    Private Function Write(ByVal strSQL As String, ByVal udtM As Data_M, ByVal objTran As OracleTransaction) As Integer
        Dim objCmd As New OracleCommand(strSQL, mcnnMate)
        Dim intPM As Integer = 1

        ' 区分 11 (廃棄・振替出) は数量と金額をマイナスで持つ (売変・在庫振替の MakeSQL_IDO と同じ)
        If mudtKey.intKUBN = 11 Then
            intPM = -1
        End If

        objCmd.Transaction = objTran
        With objCmd.Parameters
            ' BindByName is left false, so these bind by position in the same order as the
            ' placeholders in MakeSQL_Insert. A new column needs a placeholder and an Add at the
            ' matching place.
            .Add("KAISYA", mintKaisya)
            .Add("S_DATE", mudtKey.intS_DATE)
            .Add("TENPO", mudtKey.intTENPO)
            .Add("ATEN", mudtKey.intATEN)
            .Add("KUBN", mudtKey.intKUBN)
            .Add("MKUBN", udtM.intMKUBN)
            .Add("DDATE", mudtKey.intDDATE)
            .Add("SEQ", mudtKey.intSEQ)
            .Add("DENP", mudtKey.intDENP)
            .Add("GYO", udtM.intLine)
            .Add("BGYO", udtM.intBGYO)
            .Add("TANTO", udtM.lngTANTO)
            .Add("SIIRE", udtM.intSIIRE)
            .Add("MAKER", udtM.intMAKER)
            .Add("BUMON", udtM.intBUMON)
            .Add("ABUMON", udtM.intABUMON)
            .Add("JAN", udtM.lngJAN)
            .Add("ITAK", udtM.intITAK)
            .Add("TAXKUBN", udtM.intTAXKUBN)
            ' Only the quantity and the totals DKEI to UKEIS take the sign; unit prices go in as
            ' given. With KUBN 11, KOSU 5 and DKEI 500 are stored as -5 and -500.
            .Add("KOSU", udtM.decKOSU * intPM)
            .Add("DKIN", udtM.decDKIN)
            .Add("DKINS", udtM.decDKINS)
            .Add("UKIN", udtM.decUKIN)
            .Add("UKINS", udtM.decUKINS)
            .Add("DKEI", udtM.decDKEI * intPM)
            .Add("DKEIS", udtM.decDKEIS * intPM)
            .Add("UKEI", udtM.decUKEI * intPM)
            .Add("UKEIS", udtM.decUKEIS * intPM)
            .Add("FRKUBN", udtM.intFRKUBN)
            .Add("SKUBN", udtM.intSKUBN)
            .Add("MEMO", udtM.strMEMO)
            .Add("ZKOSIN", udtM.intZKOSIN)
            .Add("NDATE", udtM.intNDATE)
            ' SETDATE and KOSDATE both take the date saved by pfcGetSysdate.
            .Add("SETDATE", mobjcommDB.mintSYSDATE)
            ' The row's intERR goes into DELDATE unchanged, so a normal row gets 0.
            .Add("DELDATE", udtM.intERR)
            .Add("KOSDATE", mobjcommDB.mintSYSDATE)
            .Add("KOSTIME", mobjcommDB.mintSYSDATE_Time)
            .Add("TNMTNO", mintTNMTNO)
            .Add("PGMID", mstrPGMID)
            .Add("HINBAN", udtM.strHINBAN)
            .Add("COLONO", udtM.intCOLONO)
            .Add("SIZENO", udtM.intSIZENO)
            .Add("KISETU", udtM.intKISETU)
            .Add("SSIZE", udtM.strSIZENAME)
            .Add("COLOR", udtM.strCOLONAME)
            .Add("HINBAN_N", udtM.intHINBAN_N)
            .Add("COLOR_N", udtM.intCOLOR_N)
        End With

        Return objCmd.ExecuteNonQuery()
    End Function

    ''#########################################
    ''## 概略   : Insert文を生成する (項目は売変・在庫振替のIDOTZ追加と同じ)
    ''#########################################
    Private Function MakeSQL_Insert() As String
        Dim strSQL As String = ""

        strSQL &= " insert into IDOTZ ( "
        strSQL &= "  KAISYA, S_DATE, TENPO, ATEN, KUBN, MKUBN, DDATE, SEQ, DENP, GYO, BGYO "
        strSQL &= " ,TANTO, SIIRE, MAKER, BUMON, ABUMON, JAN, ITAK, TAXKUBN "
        strSQL &= " ,KOSU, DKIN, DKINS, UKIN, UKINS, DKEI, DKEIS, UKEI, UKEIS "
        strSQL &= " ,FRKUBN, SKUBN, MEMO, ZKOSIN, NDATE "
        strSQL &= " ,SETDATE, HENDATE, DELDATE, KOSDATE, KOSTIME, TNMTNO, PGMID, DENPR "
        strSQL &= " ,HINBAN, COLONO, SIZENO, KISETU, SSIZE, COLOR "
        strSQL &= " ,SIDATE, SISEQ, SIMGYO, SENDFLAG, HINBAN_N, COLOR_N "
        strSQL &= " ) VALUES ( "
        strSQL &= "  :KAISYA, :S_DATE, :TENPO, :ATEN, :KUBN, :MKUBN, :DDATE, :SEQ, :DENP, :GYO, :BGYO "
        strSQL &= " ,:TANTO, :SIIRE, :MAKER, :BUMON, :ABUMON, :JAN, :ITAK, :TAXKUBN "
        strSQL &= " ,:KOSU, :DKIN, :DKINS, :UKIN, :UKINS, :DKEI, :DKEIS, :UKEI, :UKEIS "
        strSQL &= " ,:FRKUBN, :SKUBN, :MEMO, :ZKOSIN, :NDATE "
        ' HENDATE and DENPR are fixed at 0 as literals, so they have no parameter in Write.
        strSQL &= " ,:SETDATE, 0, :DELDATE, :KOSDATE, :KOSTIME, :TNMTNO, :PGMID, 0 "
        strSQL &= " ,:HINBAN, :COLONO, :SIZENO, :KISETU, :SSIZE, :COLOR "
        ' SIDATE, SISEQ, SIMGYO and SENDFLAG are also literal 0 on every insert.
        strSQL &= " ,0, 0, 0, 0, :HINBAN_N, :COLOR_N "
        strSQL &= " ) "

        Return strSQL
    End Function

End Class
