Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

''' <summary>
''' 売上データ(URTZT 合計 / URTZM 明細)登録Class
''' mudtKey・mudtT・mudtM・mudtMB を設定して FncURTZ_Check で未登録を確認し、
''' FncURTZ_Insert_Syori で1伝票分を1トランザクションで登録する。
''' </summary>
Public Class ClsURTZ

    ''#構造体[Key]の定義
    Public Structure Data_Key
        ''' <summary>
        ''' S_DATE, TENPO, REGNO, KUBN, DDATE and DENP, together with mintKaisya, form the key that
        ''' FncURTZ_Check counts on; KYAKU is written to both tables but is not part of that check.
        ''' </summary>
        Dim intS_DATE As Integer        ' 売上日
        Dim intTENPO As Integer         ' 店番
        Dim intREGNO As Integer         ' レジ番号
        Dim intKUBN As Integer          ' データ区分
        Dim lngKYAKU As Long            ' 売上客コード
        ''' <summary>
        ''' Written only to URTZT; URTZM has no CCD column.
        ''' </summary>
        Dim lngCCD As Long              ' 発注者客コード
        Dim intDDATE As Integer         ' 伝票日付
        Dim intDENP As Integer          ' 伝票№
    End Structure

    ''#構造体[合計]の定義
    Public Structure Data_T
        Dim intGYO As Integer
        Dim lngTANTO As Long
        Dim intKYKSO As Integer
        Dim intUTIME As Integer
        Dim intDKUBN As Integer
        ''' <summary>
        ''' DATA1 to DATA13 go to columns DATA1 to DATA13 in the same order.
        ''' </summary>
        Dim DecDATA1 As Decimal
        Dim DecDATA2 As Decimal
        Dim DecDATA3 As Decimal
        Dim DecDATA4 As Decimal
        Dim DecDATA5 As Decimal
        Dim DecDATA6 As Decimal
        Dim DecDATA7 As Decimal
        Dim DecDATA8 As Decimal
        Dim DecDATA9 As Decimal
        Dim DecDATA10 As Decimal
        Dim DecDATA11 As Decimal
        Dim DecDATA12 As Decimal
        Dim DecDATA13 As Decimal
        Dim strMEMO1 As String
        Dim strMEMO2 As String
    End Structure

    ''#構造体[明細]の定義
    Public Structure Data_M
        ''' <summary>
        ''' Written to the GYO column of URTZM.
        ''' </summary>
        Dim intLine As Integer          ' 明細行(1～) → GYO
        Dim intMKUBN As Integer         ' 0:通常 1:セット 2:相殺
        Dim intGYO As Integer
        Dim intBGYO As Integer          ' バラ行(親は0)
        Dim lngTANTO As Long
        Dim intSIIRE As Integer
        Dim intMAKER As Integer
        Dim intBUMON As Integer
        Dim intKYKSU As Integer
        Dim lngJAN As Long
        Dim intMIX As Integer
        Dim intITAK As Integer
        Dim intTOKUBAI As Integer
        Dim intTAXKUBN As Integer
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
        Dim decURKIN As Decimal         ' 決定売値
        Dim decURKINS As Decimal
        Dim decDKEI As Decimal
        Dim decDKEIS As Decimal
        Dim decUKEI As Decimal
        Dim decUKEIS As Decimal
        Dim decURKEN As Decimal         ' 売上額 → URKEI
        Dim decURKES As Decimal         ' 売上額(税込) → URKEIS
        Dim intNKUBN As Integer
        Dim decNEBK As Decimal
        Dim decNEBKS As Decimal
        Dim decSKEIANBN As Decimal
        Dim decMIXANBN As Decimal
        Dim decTAXANBN As Decimal
        Dim intKYKSO As Integer
        Dim intKYKSO1 As Integer
        Dim intUTIME As Integer
        Dim intZKOSIN As Integer
        Dim intchkDelete As Integer
        Dim lngJan_Old As Long
        Dim decZKOSU_Old As Decimal
        Dim decZDKEI_Old As Decimal
        Dim decZUKEI_Old As Decimal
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
        Dim intHINBAN_N As Integer
        Dim intCOLOR_N As Integer
        Dim intSIRTAX As Integer
        Dim intCLASS As Integer
    End Structure

    ''##管理用変数=================================================
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB

    Public mudtKey As Data_Key
    Public mudtT() As Data_T            ' 合計(1～mintT_udt_Max、1は最終合計行)
    Public mudtM() As Data_M            ' 明細(1～mintM_udt_Max)
    Public mudtMB() As Data_M           ' バラ明細(1～mintMB_udt_Max)
    ''' <summary>
    ''' Each count sets how far the matching array is read from index 1; index 0 is not read, and a
    ''' count of 0 writes nothing from that array.
    ''' </summary>
    Public mintT_udt_Max As Integer
    Public mintM_udt_Max As Integer
    Public mintMB_udt_Max As Integer
    Public mintM_Raed_Max As Integer

    ''' <summary>
    ''' mintTNMTNO and mstrPGMID go into every inserted row of both tables; mstrPGMID also names the
    ''' program in error logs.
    ''' </summary>
    Public mintTNMTNO As Integer
    ''' <summary>
    ''' Supplies KAISYA for the check and for every inserted row; the key structure has no company
    ''' field.
    ''' </summary>
    Public mintKaisya As Integer
    Public mstrPGMID As String
    Public mlngTANTO As Long

    Public Sub New()
    End Sub

    ''#########################################
    ''## 概略   : 売上伝票 存在確認
    ''## 機能   : mudtKeyの伝票がURTZTに登録済みかを調べる。
    ''## 戻り値 : 0:未登録 1以上:登録済み(行数) -1:エラー
    ''#########################################
    Public Function FncURTZ_Check(ByVal blnRead As Boolean) As Integer
        ' Read-only count with no transaction. FncURTZ_Insert_Syori does not call this, so the
        ' caller runs it first and skips the insert when the count is above 0.
        Dim objCmd As OracleCommand
        Dim strSQL As String = ""

        strSQL &= " select COUNT(*) from URTZT "
        strSQL &= " where KAISYA = :KAISYA and S_DATE = :S_DATE and TENPO = :TENPO "
        strSQL &= "   and REGNO = :REGNO and KUBN = :KUBN and DDATE = :DDATE and DENP = :DENP "

        Try
            objCmd = New OracleCommand(strSQL, mcnnMate)
            With objCmd.Parameters
                .Add("KAISYA", mintKaisya)
                .Add("S_DATE", mudtKey.intS_DATE)
                .Add("TENPO", mudtKey.intTENPO)
                .Add("REGNO", mudtKey.intREGNO)
                .Add("KUBN", mudtKey.intKUBN)
                .Add("DDATE", mudtKey.intDDATE)
                .Add("DENP", mudtKey.intDENP)
            End With
            ' COUNT(*) always returns one row, so an unregistered slip gives 0 rather than
            ' Nothing; a slip stored with total rows GYO 1 and 2 counts as 2.
            Return CInt(objCmd.ExecuteScalar())

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR_LOG(mstrPGMID, strSQL & vbCrLf & ex.Message, Nothing)
            ' -1 keeps an error apart from counts of 0 and above, so callers must not treat every
            ' nonzero value as "registered".
            Return -1
        End Try

    End Function

    ''#########################################
    ''## 概略   : 売上データ登録
    ''## 機能   : 合計(URTZT、GYO=配列番号)・明細/バラ明細(URTZM)を追加する。
    ''##          失敗時はロールバックしてFalseを返す(リトライは呼出側)。
    ''#########################################
    Public Function FncURTZ_Insert_Syori() As Boolean
        Dim objTran As OracleTransaction = Nothing
        Dim strSQL As String = ""
        Dim i As Integer

        Try
            ' Called once before any row is written; WriteT and WriteM read mobjcommDB.mintSYSDATE
            ' and mintSYSDATE_Time for each row, so every row of both tables carries the same
            ' stamp.
            mobjcommDB.pfcGetSysdate()          ' システム日付退避

            ' A single transaction spans URTZT and URTZM, so a slip is stored in both tables or in
            ' neither.
            objTran = mcnnMate.BeginTransaction

            ' Totals are written first, then main details, then bara details; a failure at any
            ' step rolls back every row already written in this call.
            strSQL = MakeSQL_InsertT()
            For i = 1 To mintT_udt_Max
                ' The loop index i is passed as GYO, so mudtT(1) is stored as GYO 1, mudtT(2) as
                ' GYO 2, and so on.
                If WriteT(strSQL, i, mudtT(i), objTran) <= 0 Then
                    objTran.Rollback()
                    mobjcommDB.psbログ出力ERR_LOG(mstrPGMID, strSQL, Nothing)
                    Return False
                End If
            Next

            strSQL = MakeSQL_InsertM()
            For i = 1 To mintM_udt_Max
                ' A result of 0 or less means the row was not inserted; the rollback also removes
                ' the total rows and any detail rows written earlier in this call.
                If WriteM(strSQL, mudtM(i), objTran) <= 0 Then
                    objTran.Rollback()
                    mobjcommDB.psbログ出力ERR_LOG(mstrPGMID, strSQL, Nothing)
                    Return False
                End If
            Next
            For i = 1 To mintMB_udt_Max
                ' Bara rows reuse the URTZM statement and differ from main rows only in the values
                ' they carry, such as BGYO and MKUBN.
                If WriteM(strSQL, mudtMB(i), objTran) <= 0 Then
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
    ''## 概略   : URTZT 1行追加
    ''#########################################
    Private Function WriteT(ByVal strSQL As String, ByVal intGYO As Integer, ByVal udtT As Data_T, ByVal objTran As OracleTransaction) As Integer
        ' Parameters bind by position under ODP.NET's default, so this Add order must match the
        ' placeholder order in MakeSQL_InsertT.
        Dim objCmd As New OracleCommand(strSQL, mcnnMate)

        objCmd.Transaction = objTran
        With objCmd.Parameters
            .Add("KAISYA", mintKaisya)
            .Add("S_DATE", mudtKey.intS_DATE)
            .Add("TENPO", mudtKey.intTENPO)
            .Add("REGNO", mudtKey.intREGNO)
            .Add("KUBN", mudtKey.intKUBN)
            ' KYAKU and CCD both come from the key; URTZT is the only table that receives CCD.
            .Add("KYAKU", mudtKey.lngKYAKU)
            .Add("CCD", mudtKey.lngCCD)
            .Add("DDATE", mudtKey.intDDATE)
            .Add("DENP", mudtKey.intDENP)
            ' GYO comes from the intGYO argument, which is the caller's loop index.
            .Add("GYO", intGYO)
            .Add("TANTO", udtT.lngTANTO)
            .Add("KYKSO", udtT.intKYKSO)
            .Add("UTIME", udtT.intUTIME)
            .Add("DKUBN", udtT.intDKUBN)
            .Add("DATA1", udtT.DecDATA1)
            .Add("DATA2", udtT.DecDATA2)
            .Add("DATA3", udtT.DecDATA3)
            .Add("DATA4", udtT.DecDATA4)
            .Add("DATA5", udtT.DecDATA5)
            .Add("DATA6", udtT.DecDATA6)
            .Add("DATA7", udtT.DecDATA7)
            .Add("DATA8", udtT.DecDATA8)
            .Add("DATA9", udtT.DecDATA9)
            .Add("DATA10", udtT.DecDATA10)
            .Add("DATA11", udtT.DecDATA11)
            .Add("DATA12", udtT.DecDATA12)
            .Add("DATA13", udtT.DecDATA13)
            .Add("MEMO1", udtT.strMEMO1)
            .Add("MEMO2", udtT.strMEMO2)
            ' SETDATE and KOSDATE both get the same system date.
            .Add("SETDATE", mobjcommDB.mintSYSDATE)
            .Add("KOSDATE", mobjcommDB.mintSYSDATE)
            .Add("KOSTIME", mobjcommDB.mintSYSDATE_Time)
            .Add("TNMTNO", mintTNMTNO)
            .Add("PGMID", mstrPGMID)
        End With

        Return objCmd.ExecuteNonQuery()
    End Function

    ''#########################################
    ''## 概略   : URTZM 1行追加 (バラは親の行に BGYO を付けて追加)
    ''#########################################
    Private Function WriteM(ByVal strSQL As String, ByVal udtM As Data_M, ByVal objTran As OracleTransaction) As Integer
        ' Parameters bind by position under ODP.NET's default, so this Add order must match the
        ' placeholder order in MakeSQL_InsertM, which has no CCD.
        Dim objCmd As New OracleCommand(strSQL, mcnnMate)

        objCmd.Transaction = objTran
        With objCmd.Parameters
            .Add("KAISYA", mintKaisya)
            .Add("S_DATE", mudtKey.intS_DATE)
            .Add("TENPO", mudtKey.intTENPO)
            .Add("REGNO", mudtKey.intREGNO)
            .Add("KUBN", mudtKey.intKUBN)
            .Add("KYAKU", mudtKey.lngKYAKU)
            .Add("DDATE", mudtKey.intDDATE)
            .Add("DENP", mudtKey.intDENP)
            ' GYO comes from intLine, so a bara row that carries its parent's intLine shares the
            ' parent's GYO and differs only in BGYO: for example, parent (3, 0) and its bara rows
            ' (3, 1) and (3, 2).
            .Add("GYO", udtM.intLine)
            .Add("BGYO", udtM.intBGYO)
            .Add("MKUBN", udtM.intMKUBN)
            .Add("TANTO", udtM.lngTANTO)
            .Add("SIIRE", udtM.intSIIRE)
            .Add("MAKER", udtM.intMAKER)
            .Add("BUMON", udtM.intBUMON)
            .Add("KYKSU", udtM.intKYKSU)
            .Add("JAN", udtM.lngJAN)
            .Add("MIX", udtM.intMIX)
            .Add("ITAK", udtM.intITAK)
            .Add("TOKUBAI", udtM.intTOKUBAI)
            .Add("TAXKUBN", udtM.intTAXKUBN)
            .Add("KOSU", udtM.decKOSU)
            .Add("DKIN", udtM.decDKIN)
            .Add("DKINS", udtM.decDKINS)
            .Add("UKIN", udtM.decUKIN)
            .Add("UKINS", udtM.decUKINS)
            .Add("URKIN", udtM.decURKIN)
            .Add("URKINS", udtM.decURKINS)
            .Add("DKEI", udtM.decDKEI)
            .Add("DKEIS", udtM.decDKEIS)
            .Add("UKEI", udtM.decUKEI)
            .Add("UKEIS", udtM.decUKEIS)
            ' URKEI and URKEIS are fed from decURKEN and decURKES; the column names and field
            ' names differ.
            .Add("URKEI", udtM.decURKEN)
            .Add("URKEIS", udtM.decURKES)
            .Add("NKUBN", udtM.intNKUBN)
            .Add("NEBK", udtM.decNEBK)
            .Add("NEBKS", udtM.decNEBKS)
            .Add("SKEIANBN", udtM.decSKEIANBN)
            .Add("MIXANBN", udtM.decMIXANBN)
            .Add("TAXANBN", udtM.decTAXANBN)
            .Add("KYKSO", udtM.intKYKSO)
            .Add("UTIME", udtM.intUTIME)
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
    ''## 概略   : URTZT Insert文を生成する (項目は合計のみ登録時と同じ)
    ''#########################################
    Private Function MakeSQL_InsertT() As String
        ' The column list and the VALUES list must stay in the same order as the Add calls in
        ' WriteT, because binding is positional.
        Dim strSQL As String = ""

        strSQL &= " insert into URTZT ( "
        strSQL &= "  KAISYA, S_DATE, TENPO, REGNO, KUBN, KYAKU, CCD, DDATE, DENP, GYO "
        strSQL &= " ,TANTO, KYKSO, UTIME, DKUBN "
        strSQL &= " ,DATA1, DATA2, DATA3, DATA4, DATA5, DATA6, DATA7, DATA8, DATA9, DATA10, DATA11, DATA12, DATA13 "
        strSQL &= " ,MEMO1, MEMO2, SETDATE, HENDATE, DELDATE, KOSDATE, KOSTIME, TNMTNO, PGMID "
        strSQL &= " ) VALUES ( "
        strSQL &= "  :KAISYA, :S_DATE, :TENPO, :REGNO, :KUBN, :KYAKU, :CCD, :DDATE, :DENP, :GYO "
        strSQL &= " ,:TANTO, :KYKSO, :UTIME, :DKUBN "
        strSQL &= " ,:DATA1, :DATA2, :DATA3, :DATA4, :DATA5, :DATA6, :DATA7, :DATA8, :DATA9, :DATA10, :DATA11, :DATA12, :DATA13 "
        ' HENDATE and DELDATE are fixed 0 literals, so WriteT binds no parameters for them.
        strSQL &= " ,:MEMO1, :MEMO2, :SETDATE, 0, 0, :KOSDATE, :KOSTIME, :TNMTNO, :PGMID "
        strSQL &= " ) "

        Return strSQL
    End Function

    ''#########################################
    ''## 概略   : URTZM Insert文を生成する
    ''#########################################
    Private Function MakeSQL_InsertM() As String
        Dim strSQL As String = ""

        ' The column list and the VALUES list must stay in the same order as the Add calls in
        ' WriteM, because binding is positional.
        strSQL &= " insert into URTZM ( "
        strSQL &= "  KAISYA, S_DATE, TENPO, REGNO, KUBN, KYAKU, DDATE, DENP, GYO, BGYO, MKUBN "
        strSQL &= " ,TANTO, SIIRE, MAKER, BUMON, KYKSU, JAN, MIX, ITAK, TOKUBAI, TAXKUBN "
        strSQL &= " ,KOSU, DKIN, DKINS, UKIN, UKINS, URKIN, URKINS, DKEI, DKEIS, UKEI, UKEIS, URKEI, URKEIS "
        strSQL &= " ,NKUBN, NEBK, NEBKS, SKEIANBN, MIXANBN, TAXANBN, KYKSO, UTIME "
        strSQL &= " ,HINBAN, COLONO, SIZENO, KISETU, COLOR, SSIZE, HINBAN_N, COLOR_N "
        strSQL &= " ,SETDATE, HENDATE, DELDATE, KOSDATE, KOSTIME, TNMTNO, PGMID "
        strSQL &= " ) VALUES ( "
        strSQL &= "  :KAISYA, :S_DATE, :TENPO, :REGNO, :KUBN, :KYAKU, :DDATE, :DENP, :GYO, :BGYO, :MKUBN "
        strSQL &= " ,:TANTO, :SIIRE, :MAKER, :BUMON, :KYKSU, :JAN, :MIX, :ITAK, :TOKUBAI, :TAXKUBN "
        strSQL &= " ,:KOSU, :DKIN, :DKINS, :UKIN, :UKINS, :URKIN, :URKINS, :DKEI, :DKEIS, :UKEI, :UKEIS, :URKEI, :URKEIS "
        strSQL &= " ,:NKUBN, :NEBK, :NEBKS, :SKEIANBN, :MIXANBN, :TAXANBN, :KYKSO, :UTIME "
        strSQL &= " ,:HINBAN, :COLONO, :SIZENO, :KISETU, :COLOR, :SSIZE, :HINBAN_N, :COLOR_N "
        ' HENDATE and DELDATE are fixed 0 literals, so WriteM binds no parameters for them.
        strSQL &= " ,:SETDATE, 0, 0, :KOSDATE, :KOSTIME, :TNMTNO, :PGMID "
        strSQL &= " ) "

        Return strSQL
    End Function

End Class
