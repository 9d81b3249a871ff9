' Reads and writes rows of the Oracle table HTTZM for one company, keyed by company, store, S_DATE
' and SEQ, with GYO as the line number inside a key. The two read methods clear and refill the
' public list glstData with JAN and KOSU pairs, and GetJanKosu_ByDenp also leaves a row's key in
' gudtKey. Insert then writes every list entry under one newly numbered SEQ inside a single
' transaction. Reads and CheckSEQ only see rows with KOSI = 0, and UpDate_KOSI sets KOSI = 1 to
' drop a key's rows from them. All SQL goes through Read and Write on the shared connection
' mcnnMate, which log failures and return -1 instead of throwing.
Option Strict Off
Option Explicit On

Imports clsCommDB.clsCommDB
Imports Oracle.DataAccess.Client
Imports System.Text

Public Class clsHTTZM

    ''#########################################
    ''## HTTZM：配送終了データ（B照合順）取得Class
    ''#########################################

   ''#区分の定義          (0:配送終了、1:入荷データ)
   ''#構造体[Key]の定義
    Public Structure Data_Key
        ''' <summary>
        ''' Insert and UpDate_KOSI use all four key fields, while GetJanKosu_ByKey filters on
        ''' KAISYA, S_DATE and SEQ only, so rows of every TENPO under that date and SEQ are read.
        ''' </summary>
        Dim intKAISYA As Integer
        Dim intTENPO As Integer
        Dim intS_DATE As Integer
        Dim intSEQ As Integer
    End Structure

   '#構造体[内容]の定義
    Public Structure Data_M
        ''' <summary>
        ''' The read methods fill only lngJAN and decKOSU, so other fields stay at their defaults
        ''' unless the caller sets them. MakeSQL_Insert never reads intSETDATE, intHENDATE,
        ''' intKOSDATE, intKOSTIME or strPGMID.
        ''' </summary>
        Dim intKUBN As Integer          ' 0:配送伝票 1:入荷伝票
        Dim intDENP As Integer
        Dim intGYO As Integer
        Dim lngJAN As Long
        Dim decKOSU As Decimal
        Dim intKOSI As Integer          ' 訂正区分(0:訂正無し  1:訂正有り)
        Dim intHTNO As Integer          ' 配送No
        Dim intSETDATE As Integer       ' 作成日
        Dim intHENDATE As Integer       ' 変更日
        Dim intKOSDATE As Integer       ' 更新日
        Dim intKOSTIME As Integer       ' 更新時間(HH:MM:SS)
        Dim intTNMTNO As Integer        ' 端末№
        Dim strPGMID As String        ' プログラムID
    End Structure

    ''##管理用変数=================================================
    Public C_PGMID As String = "clsHTTZM"
    ''' <summary>
    ''' Supplies the connection mcnnMate, the system date and time, SEQ numbering and error logging
    ''' used by every method below.
    ''' </summary>
    Private mobjCommDB As clsCommDB.mclsCommDB
    Private mintKaisya As Integer
    Private mintTanmatu As Integer

    ''class モジュールレベル変数＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝
    Public gudtData As New Data_M
    Public gudtKey As New Data_Key
    ''' <summary>
    ''' Shared buffer. GetJanKosu_ByDenp and GetJanKosu_ByKey replace its contents, and Insert
    ''' writes whatever it holds, so a read followed by Insert copies the read rows under a new SEQ.
    ''' </summary>
    Public glstData As New List(Of Data_M)

    ''#########################################
    ''## コンストラクタ
    ''#########################################
    Public Sub New(ByVal objCommDB As clsCommDB.mclsCommDB)
        mobjCommDB = objCommDB
        ' The company from the settings filters CheckSEQ and GetJanKosu_ByDenp; the other methods
        ' take the company from the key they are given.
        mintKaisya = objCommDB.Xml初期設定.Xml会社
        mintTanmatu = objCommDB.Xml初期設定.Xml端末
    End Sub

    ''#########################################
    ''## 概略   : 対象データの存在チェック
    ''## 機能   : SEQ最大値を返す
    ''#########################################
    Public Function CheckSEQ(ByVal intDENP As Integer, ByVal intKUBN As Integer) As Integer
        Dim strSQL As New StringBuilder
        Dim drdTemp As OracleDataReader = Nothing
        Dim udtData As New Data_M
        Dim intCNT As Integer = -1

        Call strSQL.AppendLine(" select  count(*) as COUNT ")
        ' Grouping by SEQ makes the outer count the number of distinct SEQ values, not rows: rows
        ' with SEQ 5, 5 and 7 give 2.
        Call strSQL.AppendLine("  from ( select SEQ from HTTZM ")
        Call strSQL.AppendLine("      where KAISYA = " & mintKaisya.ToString)
        Call strSQL.AppendLine("          and DENP = " & intDENP.ToString)
        Call strSQL.AppendLine("          and KUBN = " & intKUBN.ToString)
        Call strSQL.AppendLine("          and KOSI = 0 ")
        Call strSQL.AppendLine("   group by SEQ )")

        ' Read returns 0 on success or -1 on failure, replacing the initial -1; on failure drdTemp
        ' stays Nothing.
        intCNT = Read(strSQL.ToString, drdTemp)

        ' count(*) over the subquery always yields one row on success, so the result is 0 or more
        ' then, and -1 only when the query failed.
        If intCNT = 0 Then
            If drdTemp.Read = True Then
                intCNT = CType(drdTemp(0), Integer)
            End If
        End If

        If drdTemp IsNot Nothing Then
            drdTemp.Close()
            drdTemp.Dispose()
        End If

        Return intCNT


    End Function

    ''#########################################
    ''## 概略   : 対象データの読込
    ''## 機能   : 伝票番号対象データを読み込む
    ''#########################################
    Public Function GetJanKosu_ByDenp(ByVal intDENP As Integer, ByVal intKUBN As Integer) As Integer
        Dim strSQL As New StringBuilder
        Dim drdTemp As OracleDataReader = Nothing
        Dim udtData As New Data_M
        Dim intCNT As Integer = 0

        Call strSQL.AppendLine(" select  ")
        Call strSQL.AppendLine("  nvl(JAN  ,  0) as JAN   ")
        Call strSQL.AppendLine(" ,nvl(KOSU ,  0) as KOSU  ")
        Call strSQL.AppendLine(" ,nvl(KAISYA, 0) as KAISYA")
        Call strSQL.AppendLine(" ,nvl(TENPO,  0) as TENPO ")
        Call strSQL.AppendLine(" ,nvl(S_DATE, 0) as S_DATE")
        Call strSQL.AppendLine(" ,nvl(SEQ   , 0) as SEQ   ")
        Call strSQL.AppendLine(" from HTTZM")
        Call strSQL.AppendLine("  where KAISYA = " & mintKaisya.ToString)
        Call strSQL.AppendLine("    and DENP = " & intDENP.ToString)
        Call strSQL.AppendLine("    and KUBN = " & intKUBN.ToString)
        Call strSQL.AppendLine("    and KOSI = 0 ")
 
        ' Clearing first means a failed read returns 0 with an empty list, the same as finding no
        ' rows.
        Call glstData.Clear()

        intCNT = Read(strSQL.ToString, drdTemp)

        If intCNT = 0 Then
            Do Until drdTemp.Read = False
                ' gudtKey is overwritten on every row, so after the loop it holds the key of the
                ' last row returned; the query has no order by, so which row that is is up to the
                ' database.
                Me.gudtKey.intKAISYA = CType(drdTemp.Item("KAISYA"), Integer)
                Me.gudtKey.intTENPO = CType(drdTemp.Item("TENPO"), Integer)
                Me.gudtKey.intS_DATE = CType(drdTemp.Item("S_DATE"), Integer)
                Me.gudtKey.intSEQ = CType(drdTemp.Item("SEQ"), Integer)
                udtData.lngJAN = CType(drdTemp.Item("JAN"), Long)
                udtData.decKOSU = CType(drdTemp.Item("KOSU"), Decimal)
                ' udtData is a structure reused for each row, so Add stores a copy and the next
                ' pass overwrites JAN and KOSU without touching the entries already added.
                Call glstData.Add(udtData)
            Loop
            intCNT = glstData.Count()
        End If

        If drdTemp IsNot Nothing Then
            drdTemp.Close()
            drdTemp.Dispose()
        End If

        ' The return value is the list size, so 0 covers both no matching rows and a failed query.
        Return glstData.Count

    End Function

    ''#########################################
    ''## 概略   : 対象データの読込
    ''## 機能   : キー対象データを読み込む
    ''#########################################
    Public Function GetJanKosu_ByKey(ByVal udtKey As Data_Key, ByVal intKUBN As Integer) As Integer
        Dim strSQL As New StringBuilder
        Dim drdTemp As OracleDataReader = Nothing
        Dim udtData As New Data_M
        Dim intCNT As Integer = 0

        Call strSQL.AppendLine(" select  ")
        Call strSQL.AppendLine("  nvl(JAN  , 0) as JAN   ")
        Call strSQL.AppendLine(" ,nvl(KOSU , 0) as KOSU  ")
        Call strSQL.AppendLine(" from HTTZM")
        Call strSQL.AppendLine(" where KAISYA = " & udtKey.intKAISYA.ToString)
        Call strSQL.AppendLine("   and S_DATE = " & udtKey.intS_DATE.ToString)
        Call strSQL.AppendLine("   and SEQ = " & udtKey.intSEQ.ToString)
        Call strSQL.AppendLine("   and KUBN = " & intKUBN.ToString)
        Call strSQL.AppendLine("   and KOSI = 0 ")
        ' Rows come back in stored line order, and Insert renumbers them 1, 2, 3 in this same
        ' order.
        Call strSQL.AppendLine(" order by GYO ")

        Call glstData.Clear()

        intCNT = Read(strSQL.ToString, drdTemp)

        If intCNT = 0 Then
            Do Until drdTemp.Read = False
                udtData.lngJAN = CType(drdTemp.Item("JAN"), Long)
                udtData.decKOSU = CType(drdTemp.Item("KOSU"), Decimal)
                Call glstData.Add(udtData)
            Loop
            intCNT = glstData.Count()
        End If

        If drdTemp IsNot Nothing Then
            drdTemp.Close()
            drdTemp.Dispose()
        End If

        Return glstData.Count


    End Function

    ''#########################################
    ''## 概略   : 対象データの挿入
    ''## 機能   : データを生成する
    ''#########################################
    Public Function Insert() As Boolean
        Dim strSQL As String
        Dim intRtnCnt As Integer = 0
        Dim intGYO As Integer = 0

        ' pfcGetSysdate must run before the statements are built, because MakeSQL_Insert reads
        ' mintSYSDATE and mintSYSDATE_Time from mobjCommDB.
        mobjCommDB.pfcGetSysdate()          ' システム日付退避場所(2011/11/28)
        mobjCommDB.pfcGetIdotzSEQ_999()     ' SEQ発番 

        'SEQを確定
        gudtKey.intSEQ = mobjCommDB.mintIdotzSEQ_999

        'Transaction開始
        Dim objTran As OracleTransaction = mobjCommDB.mcnnMate.BeginTransaction


        ' For Each over a list of structures yields copies, so setting intGYO below changes only
        ' the copy passed to MakeSQL_Insert and leaves glstData unchanged.
        For Each udtData As Data_M In glstData
            ' Line numbers restart at 1 for each call: three list entries are written as GYO 1, 2
            ' and 3 under the same new SEQ.
            intGYO += 1                     'キーを指定して、追加がへるので
            '------------------------------------------
            '   HTTZMへ追加  Table
            '------------------------------------------
            ' デバッグを入れやすく変数に入れる
            udtData.intGYO = intGYO
            strSQL = MakeSQL_Insert(udtData, gudtKey)
            intRtnCnt = Write(strSQL, objTran)
            ' Write gives -1 on an error and 0 if no row was inserted; either case rolls back
            ' every row already written in this call.
            If intRtnCnt <= 0 Then
                objTran.Rollback()
                Return False
            End If
        Next

        ' With an empty list nothing is written, the transaction commits, and True is returned,
        ' although a SEQ has still been taken.
        objTran.Commit()
        Return True

    End Function

    ''#########################################
    ''## 概略   : 字生成 汎用
    ''## 機能   : Insert文を生成する
    ''#########################################
    Public Function MakeSQL_Insert(ByVal udtM As Data_M, ByVal udtKey As Data_Key) As String
        Dim strSQL As New StringBuilder

        Call strSQL.AppendLine(" insert into HTTZM  ( ")
        Call strSQL.AppendLine("  KAISYA   ")
        Call strSQL.AppendLine(" ,TENPO    ")
        Call strSQL.AppendLine(" ,S_DATE   ")
        Call strSQL.AppendLine(" ,SEQ      ")
        Call strSQL.AppendLine(" ,KUBN     ")
        Call strSQL.AppendLine(" ,DENP     ")
        Call strSQL.AppendLine(" ,GYO     ")
        Call strSQL.AppendLine(" ,JAN     ")
        Call strSQL.AppendLine(" ,KOSU    ")
        Call strSQL.AppendLine(" ,KOSI    ")
        Call strSQL.AppendLine(" ,HTNO    ")
        Call strSQL.AppendLine(" ,SETDATE ")
        Call strSQL.AppendLine(" ,HENDATE ")
        Call strSQL.AppendLine(" ,KOSDATE ")
        Call strSQL.AppendLine(" ,KOSTIME ")
        Call strSQL.AppendLine(" ,TNMTNO  ")
        Call strSQL.AppendLine(" ,PGMID   ")
        Call strSQL.AppendLine(" ) VALUES ( ")
        ' Key values come from the udtKey parameter, not from gudtKey, and every value is placed
        ' in the statement as a literal.
        Call strSQL.AppendLine("   " & udtKey.intKAISYA)
        Call strSQL.AppendLine(" , " & udtKey.intTENPO)
        Call strSQL.AppendLine(" , " & udtKey.intS_DATE)
        Call strSQL.AppendLine(" , " & udtKey.intSEQ)
        Call strSQL.AppendLine(" , " & udtM.intKUBN)        ' 伝票区分
        Call strSQL.AppendLine(" , " & udtM.intDENP)        ' 伝票№
        Call strSQL.AppendLine(" ," & udtM.intGYO)         ' 行No
        Call strSQL.AppendLine(" ," & udtM.lngJAN)         ' 商品№
        Call strSQL.AppendLine(" ," & udtM.decKOSU)         ' 個数
        Call strSQL.AppendLine(" ," & udtM.intKOSI)         ' 訂正区分(0:訂正無し  1:訂正有り)
        Call strSQL.AppendLine(" ," & udtM.intHTNO)         ' 配送№
        ' SETDATE and KOSTIME take the system date and time held in mobjCommDB when the statement
        ' is built.
        Call strSQL.AppendLine(" , " & mobjCommDB.mintSYSDATE)
        ' HENDATE and KOSDATE are always written as 0 on insert.
        Call strSQL.AppendLine(" , 0")
        Call strSQL.AppendLine(" , 0")
        Call strSQL.AppendLine(" , " & mobjCommDB.mintSYSDATE_Time)
        Call strSQL.AppendLine(" , " & udtM.intTNMTNO)      ' 端末№
        ' PGMID is always this class's C_PGMID, whatever udtM.strPGMID holds.
        Call strSQL.AppendLine(" , '" & C_PGMID & "'")
        Call strSQL.AppendLine("  ) ")
        Return strSQL.ToString
    End Function

    ''#########################################
    ''## 概略   : 訂正区分 更新
    ''## 機能   : キー+区分を指定して 訂正区分=1 とする。
    ''## 作成   : 2010.01.15
    ''#########################################
    ''# BookClsよりコピー
    Public Function UpDate_KOSI(ByVal udtKey As Data_Key, ByVal intKUBN As Integer, _
                                Optional ByVal oraTransaction As OracleTransaction = Nothing) As Integer
        Dim strSQL As New StringBuilder

        ' Setting KOSI to 1 removes these rows from CheckSEQ and both read methods, which all
        ' filter on KOSI = 0. The result is the number of rows updated, or -1 if the statement
        ' failed.
        Call strSQL.AppendLine(" update HTTZM set ")
        Call strSQL.AppendLine("  KOSI = 1")
        Call strSQL.AppendLine(" where KAISYA = " & udtKey.intKAISYA)
        Call strSQL.AppendLine("   and TENPO = " & udtKey.intTENPO)
        Call strSQL.AppendLine("   and S_DATE = " & udtKey.intS_DATE)
        Call strSQL.AppendLine("   and SEQ = " & udtKey.intSEQ)
        Call strSQL.AppendLine("   and KUBN = " & intKUBN)

        ' Without a transaction the update runs on the connection alone rather than as part of a
        ' caller's transaction.
        Return Write(strSQL.ToString, oraTransaction)

    End Function

    ''#################################################################################
    ''## 概略   : データベースアクセスサブルーチン（読込用）
    ''## 作成   : 2010.01.15
    ''#################################################################################
    '' Book

    Public Function Read(ByVal strSQL As String, ByRef drdMate As OracleDataReader) As Integer

        Dim objCmd As New OracleCommand
        Dim intRtn As Integer = 0

        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mobjCommDB.mcnnMate
            End With

            ' On success the caller owns the open reader and must close and dispose it, as
            ' CheckSEQ and both read methods do.
            drdMate = objCmd.ExecuteReader
        Catch ex As Exception
            Call mobjCommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            ' On failure drdMate keeps the value it was passed with, which is Nothing in every
            ' caller here.
            intRtn = -1
        Finally
            objCmd.Dispose()
        End Try

        Return intRtn

    End Function


    ''#########################################
    ''## 概略   : データベースアクセスサブルーチン（書込用）
    ''## 作成   : 2010.01.15
    ''#########################################
    '' Book

    Public Function Write(ByVal strSQL As String, Optional ByVal oraTransaction As OracleTransaction = Nothing) As Integer

        Dim objCmd As New OracleCommand
        Dim intRtn As Integer = 0

        Try
            With objCmd
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = mobjCommDB.mcnnMate

                ' A transaction is attached only when one is passed, as Insert does, so the
                ' statements of one Insert commit or roll back together.
                If oraTransaction IsNot Nothing Then
                    .Transaction = oraTransaction
                End If
            End With
            ' ExecuteNonQuery returns the number of rows affected, which callers compare against
            ' zero.
            intRtn = objCmd.ExecuteNonQuery()

        Catch ex As Exception
            ' Write logs through psbログ出力ERR_LOG, while Read logs through psbログ出力ERR.
            Call mobjCommDB.psbログ出力ERR_LOG(C_PGMID, strSQL, Nothing)
            intRtn = -1
        End Try

        objCmd.Dispose()

        Return intRtn

    End Function

End Class
