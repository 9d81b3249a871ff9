Imports Oracle.DataAccess.Client

''' <summary>
''' 仕入伝票(仕入・返品)の書込: ヘッダ SITZT と明細 SITZM。呼出側が mudtKey・mudtM/mudtMB(1始まり)・
''' mudtT を詰めて FncSITZ_Insert_Syori を呼ぶ。モニター用の SELECT 実行(FncSQL_DataTable_EXEC)も持つ。
''' </summary>
Public Class ClsSITZ

    ''#構造体[Key]の定義 (モニター用に XML 保存される: 項目名を変えないこと)
    Public Structure Data_Key
        ''' <summary>
        ''' All eight key fields are copied by both fncCols_T and fncCols_M, so the SITZT row and
        ''' every SITZM row of one slip carry identical key columns.
        ''' </summary>
        Dim intS_DATE As Integer        ' 処理日
        Dim intTENPO As Integer         ' 店舗
        Dim intKUBN As Integer          ' 1:仕入 11:仕入(23) 2:返品 12:返品(処分)
        Dim intSIIRE As Integer         ' 仕入先
        Dim intDDATE As Integer         ' 伝票日付
        Dim intDENP As Integer          ' 伝票№
        Dim intCYOUAI As Integer        ' 帳合先
        ''' <summary>
        ''' Whatever the caller leaves here is overwritten with the newly numbered SEQ before any
        ''' row is built. The value stays in mudtKey after the call, so the caller can read it back.
        ''' </summary>
        Dim intSEQ As Integer           ' SEQ (FncSITZ_Insert_Syori で発番)
    End Structure

    ''#構造体[明細]の定義 (mudtM:明細行 mudtMB:セットのバラ行)
    Public Structure Data_M
        ''' <summary>
        ''' fncCols_M writes this field, not intGYO, into the GYO column.
        ''' </summary>
        Dim intLine As Integer          ' 行 (SITZM.GYO)
        Dim intMKUBN As Integer         ' 0:単品 1:親 2:子
        ''' <summary>
        ''' Not part of the column list in fncCols_M, so its value never reaches SITZM.
        ''' </summary>
        Dim intGYO As Integer
        Dim intBGYO As Integer          ' バラ行 (0:親行)
        ''' <summary>
        ''' Written per row as SITZM.TANTO; the header's TANTO comes from mlngTANTO instead.
        ''' </summary>
        Dim lngTANTO As Long
        Dim intMAKER As Integer
        Dim intBUMON As Integer
        Dim lngJAN As Long
        Dim intTOKUBAI As Integer
        Dim intHAHOU As Integer         ' 配賦区分
        Dim intITAK As Integer          ' 委託区分
        Dim intTAXKUBN As Integer       ' 0:外税 1:内税 2:非課税
        Dim decKOSU As Decimal
        Dim decBUDUMI_P As Decimal
        Dim decBUDUMI_PKIN As Decimal
        Dim decBUDUMI_KIN As Decimal
        Dim decBUDUMI_PKEI As Decimal
        Dim decBUDUMI_KEI As Decimal
        Dim decDKIN As Decimal
        Dim decDKINS As Decimal
        Dim decDKINN As Decimal
        Dim decUKIN As Decimal
        Dim decUKINS As Decimal
        Dim decUKINN As Decimal
        Dim decDKEI As Decimal
        Dim decDKEIS As Decimal
        Dim decDKEIN As Decimal
        Dim decUKEI As Decimal
        Dim decUKEIS As Decimal
        Dim decUKEIN As Decimal
        Dim decSDKIN As Decimal
        Dim decSDKINS As Decimal
        Dim decSDKINN As Decimal
        Dim decSDKEI As Decimal
        Dim decSDKEIS As Decimal
        Dim decSDKEIN As Decimal
        Dim decSKKEI As Decimal
        Dim decSKKEIS As Decimal
        Dim decSKKEIN As Decimal
        Dim intZKOSIN As Integer
        Dim intchkDelete As Integer     ' 削除対象外フラグ (書込まない)
        ''' <summary>
        ''' Any nonzero value in an mudtM row also sets the header DELDATE to 99999999. Values in
        ''' mudtMB rows reach only their own SITZM row, because the header scan covers mudtM alone.
        ''' </summary>
        Dim intERR As Integer           ' 99999999:エラー行 (SITZM.DELDATE)
        'Mate-II
        Dim strHINBAN As String
        Dim intCOLONO As Integer
        Dim intSIZENO As Integer
        Dim intKISETU As Integer
        Dim strCOLONAME As String       ' SITZM.COLOR
        Dim strSIZENAME As String       ' SITZM.SSIZE
        Dim decKKEI As Decimal
        Dim decKKEIS As Decimal
        Dim decKKEIN As Decimal
        Dim decPKEIN As Decimal
        Dim intNDATE1 As Integer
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
        Dim intMGyo As Integer
        Dim intSIRTAX As Integer
        Dim intNDATE As Integer
        Dim intHINBAN_N As Integer
        Dim intCOLOR_N As Integer
        '発注との紐付け(発注残からの仕入)
        Dim intHSDate As Integer
        ''' <summary>
        ''' Together with intHSDate above, these fields are copied unchanged into the HSDATE through
        ''' HSIENDDATE columns of each row, mudtMB rows included; no lookup against the order data
        ''' happens here.
        ''' </summary>
        Dim intHTenpo As Integer
        Dim intHSiire As Integer
        Dim intHDenp As Integer
        Dim intHGyo As Integer
        Dim intHSIDate As Integer
        Dim intHSIKosu As Integer
        Dim intHSIDenp As Integer
        Dim intHSIENDDate As Integer
        '棚札・ラベル用 (書込まない)
        Dim strHINKUBNNM As String
        Dim strKISETUNM As String
        Dim strBUMONNM As String
        Dim strNAME As String
        Dim decTAGKOSU As Decimal
        Dim intTAG_Flag As Integer
        Dim intHINBAN_Flag As Integer
        Dim intJAN_Flag As Integer
        Dim intLABELNO As Integer
        Dim lngJan_Old As Long
        Dim decZKOSU_Old As Decimal
        Dim decZDKEI_Old As Decimal
        Dim decZUKEI_Old As Decimal
    End Structure

    ''#構造体[合計]の定義 (SITZT)
    Public Structure Data_T
        Dim intGYO As Integer
        Dim lngTANTO As Long
        ''' <summary>
        ''' From here on each field goes to the SITZT column of the same name without its type
        ''' prefix. Nothing in this class totals mudtM, so the header figures are stored exactly as
        ''' the caller computed them.
        ''' </summary>
        Dim decTKOSU As Decimal
        Dim decTDKEI As Decimal
        Dim decTDKEIS As Decimal
        Dim decTDKEIN As Decimal
        Dim decTUKEI As Decimal
        Dim decTUKEIS As Decimal
        Dim decTUKEIN As Decimal
        Dim decSZEI_TAISYO_D As Decimal
        Dim decSZEI_TAISYO_U As Decimal
        Dim decUZEI_TAISYO_D As Decimal
        Dim decUZEI_TAISYO_U As Decimal
        Dim decHZEI_TAISYO_D As Decimal
        Dim decHZEI_TAISYO_U As Decimal
        Dim decNEBIKI As Decimal
        Dim decSORYO As Decimal
        Dim decTAXKIN As Decimal
        Dim intITAK As Integer
        Dim decSKEI As Decimal
        Dim lngTEGATA As Long
        Dim intTEDATE As Integer
        Dim decTESURYO As Decimal
        Dim lngZAN As Long
        ''' <summary>
        ''' If left as Nothing, fncInsert binds DBNull, so MEMO is stored as NULL.
        ''' </summary>
        Dim strMEMO As String
        Dim decTKKEI As Decimal
        Dim decTKKEIS As Decimal
        Dim decTKKEIN As Decimal
        Dim decSZEI_TAISYO_K As Decimal
        Dim decTPKEIN As Decimal
        Dim decTAXKKIN As Decimal
        Dim decTSDKEI As Decimal
        Dim decTSDKEIS As Decimal
        Dim decTSDKEIN As Decimal
        Dim decTSKKEI As Decimal
        Dim decTSKKEIS As Decimal
        Dim decTSKKEIN As Decimal
        Dim decSZEI_TAISYO_SD As Decimal
        Dim decSZEI_TAISYO_SK As Decimal
        Dim decTAXSKKIN As Decimal
    End Structure

    ''##管理用変数=================================================
    Private Const C_PGMID As String = "clsSITZ"
    ''' <summary>
    ''' Must be open before FncSITZ_Insert_Syori runs, because the transaction is started on it and
    ''' every insert and query in this class uses it.
    ''' </summary>
    Public mcnnMate As OracleConnection
    ''' <summary>
    ''' Supplies the system date and time fields, the SEQ numbering and the error logging;
    ''' FncSITZ_Insert_Syori calls it before building any row.
    ''' </summary>
    Public mobjcommDB As clsCommDB.mclsCommDB

    Public mudtKey As Data_Key
    ''' <summary>
    ''' Rows are read from index 1 up to mintM_udt_Max, so index 0 is never written and the array
    ''' needs at least mintM_udt_Max + 1 elements.
    ''' </summary>
    Public mudtM() As Data_M
    ''' <summary>
    ''' Read from index 1 to mintMB_udt_Max and inserted after every mudtM row; with a count of 0
    ''' the loop body never runs.
    ''' </summary>
    Public mudtMB() As Data_M
    Public mudtT As Data_T
    ''' <summary>
    ''' When this is 0, FncSITZ_Insert_Syori returns True before taking a SEQ, so no header and no
    ''' mudtMB rows are written even if mintMB_udt_Max is above 0.
    ''' </summary>
    Public mintM_udt_Max As Integer
    Public mintMB_udt_Max As Integer

    ''' <summary>
    ''' Written as KAISYA on every row; the three fields below are written as TNMTNO, PGMID and the
    ''' header TANTO.
    ''' </summary>
    Public mintKaisya As Integer
    Public mintTNMTNO As Integer
    Public mstrPGMID As String
    Public mlngTANTO As Long

    ''#########################################
    ''## 概略   : 仕入伝票の書込
    ''## 機能   : SEQ を発番して mudtKey.intSEQ に入れ、SITZT 1行と SITZM (明細+バラ) を
    ''##          1トランザクションで書き込む。失敗時はロールバックして False。
    ''#########################################
    Public Function FncSITZ_Insert_Syori() As Boolean
        Dim objTran As OracleTransaction
        ' Stays 0 unless a main row carries an error flag; in that case it becomes the header
        ' DELDATE.
        Dim intDELDATE As Integer = 0
        Dim i As Integer

        ' 全行が数量0の伝票は書く明細が無いので、何も書かずに正常とする
        If mintM_udt_Max = 0 Then Return True

        ' Called first because fncCols_T and fncCols_M read mintSYSDATE and mintSYSDATE_Time from
        ' mobjcommDB for SETDATE, KOSDATE and KOSTIME; every row of the slip reads these same
        ' fields.
        mobjcommDB.pfcGetSysdate()
        ' The SEQ is numbered before the transaction begins and copied into mudtKey, where both
        ' column builders read it, so it has to be in place before the first insert.
        mobjcommDB.pfcGetSirtzSEQ_999()
        mudtKey.intSEQ = mobjcommDB.mintSirtzSEQ_999

        ' エラー行(gblnErrOK で残した行)を含む伝票はヘッダも 99999999
        For i = 1 To mintM_udt_Max
            If mudtM(i).intERR <> 0 Then intDELDATE = 99999999
        Next

        ' Every insert below is enlisted in this transaction, so the slip is written whole or not
        ' at all. Commit comes only after the header, all main rows and all mudtMB rows succeed.
        objTran = mcnnMate.BeginTransaction

        ' fncInsert gives -1 on an error and 0 if no row was inserted. Either counts as failure:
        ' the transaction rolls back and the method returns False, with the SEQ already set in
        ' mudtKey.
        If fncInsert("SITZT", fncCols_T(intDELDATE), objTran) <= 0 Then
            objTran.Rollback()
            Return False
        End If

        For i = 1 To mintM_udt_Max
            If fncInsert("SITZM", fncCols_M(mudtM(i)), objTran) <= 0 Then
                objTran.Rollback()
                Return False
            End If
        Next

        ' mudtMB rows follow the main rows. With mintM_udt_Max 1 and mintMB_udt_Max 2, the slip
        ' gets one header, one main row and two more SITZM rows, four inserts in all.
        For i = 1 To mintMB_udt_Max
            If fncInsert("SITZM", fncCols_M(mudtMB(i)), objTran) <= 0 Then
                objTran.Rollback()
                Return False
            End If
        Next

        objTran.Commit()
        Return True

    End Function

    ''#########################################
    ''## 概略   : SELECT 文を実行して DataTable に入れる (モニター用)
    ''## 機能   : dtb の行・列を作り直して結果を入れ、行数を返す。エラー時は -1。
    ''#########################################
    Public Function FncSQL_DataTable_EXEC(ByVal strSQL As String, ByVal dtb As DataTable) As Integer
        Dim objCmd As New OracleCommand
        Dim drdTemp As OracleDataReader
        Dim objRow() As Object
        Dim i As Integer
        Dim intCnt As Integer = 0

        ' Reset() は使わない (Mono では DefaultView が前の表のまま空になる)
        dtb.Rows.Clear()
        dtb.Columns.Clear()

        Try
            objCmd.CommandText = strSQL
            objCmd.Connection = mcnnMate
            ' If anything throws after some rows were added, dtb keeps those rows and columns
            ' while the result is -1, so the return value has to be tested first.
            drdTemp = objCmd.ExecuteReader

            ' 列は1行目の値の型で作る (NULL の列は Object)
            Do While drdTemp.Read
                ' Columns are made only on the first row; a query with no rows leaves dtb with no
                ' columns and returns 0.
                If intCnt = 0 Then
                    For i = 0 To drdTemp.FieldCount - 1
                        If drdTemp.IsDBNull(i) Then
                            dtb.Columns.Add(drdTemp.GetName(i), GetType(Object))
                        Else
                            ' A column is typed from the first row's value only; later rows may
                            ' still hold DBNull in it, which a DataTable column accepts by
                            ' default.
                            dtb.Columns.Add(drdTemp.GetName(i), drdTemp.GetValue(i).GetType)
                        End If
                    Next
                End If
                ' A fresh array is made per row and filled in reader column order, the same order
                ' the columns were added in, so Rows.Add places each value in its own column.
                ReDim objRow(drdTemp.FieldCount - 1)
                For i = 0 To drdTemp.FieldCount - 1
                    objRow(i) = drdTemp.GetValue(i)
                Next
                dtb.Rows.Add(objRow)
                intCnt += 1
            Loop
            drdTemp.Close()

        Catch ex As Exception
            ' The SQL text and the exception message are both logged, and -1 is returned instead
            ' of a row count.
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL & " " & ex.Message, Nothing)
            intCnt = -1
        Finally
            objCmd.Dispose()
        End Try

        Return intCnt

    End Function

    ''#########################################
    ''## 概略   : SITZT の列と値 (列名, 値, 列名, 値 …)
    ''#########################################
    Private Function fncCols_T(ByVal intDELDATE As Integer) As Object()
        ' The array alternates column name and value, and fncInsert reads it in steps of two, so a
        ' column must be added as a pair. Each name becomes both the column in the SQL text and
        ' the bind name. HENDATE is always 0, and DELDATE comes from the argument.
        With mudtT
            Return New Object() {
                "KAISYA", mintKaisya,
                "S_DATE", mudtKey.intS_DATE,
                "TENPO", mudtKey.intTENPO,
                "KUBN", mudtKey.intKUBN,
                "SIIRE", mudtKey.intSIIRE,
                "SEQ", mudtKey.intSEQ,
                "DDATE", mudtKey.intDDATE,
                "DENP", mudtKey.intDENP,
                "CYOUAI", mudtKey.intCYOUAI,
                "TANTO", mlngTANTO,
                "TKOSU", .decTKOSU,
                "TDKEI", .decTDKEI,
                "TDKEIS", .decTDKEIS,
                "TDKEIN", .decTDKEIN,
                "TUKEI", .decTUKEI,
                "TUKEIS", .decTUKEIS,
                "TUKEIN", .decTUKEIN,
                "SZEI_TAISYO_D", .decSZEI_TAISYO_D,
                "SZEI_TAISYO_U", .decSZEI_TAISYO_U,
                "UZEI_TAISYO_D", .decUZEI_TAISYO_D,
                "UZEI_TAISYO_U", .decUZEI_TAISYO_U,
                "HZEI_TAISYO_D", .decHZEI_TAISYO_D,
                "HZEI_TAISYO_U", .decHZEI_TAISYO_U,
                "NEBIKI", .decNEBIKI,
                "SORYO", .decSORYO,
                "TAXKIN", .decTAXKIN,
                "ITAK", .intITAK,
                "SKEI", .decSKEI,
                "TEGATA", .lngTEGATA,
                "TEDATE", .intTEDATE,
                "TESURYO", .decTESURYO,
                "ZAN", .lngZAN,
                "MEMO", .strMEMO,
                "TKKEI", .decTKKEI,
                "TKKEIS", .decTKKEIS,
                "TKKEIN", .decTKKEIN,
                "SZEI_TAISYO_K", .decSZEI_TAISYO_K,
                "TPKEIN", .decTPKEIN,
                "TAXKKIN", .decTAXKKIN,
                "TSDKEI", .decTSDKEI,
                "TSDKEIS", .decTSDKEIS,
                "TSDKEIN", .decTSDKEIN,
                "TSKKEI", .decTSKKEI,
                "TSKKEIS", .decTSKKEIS,
                "TSKKEIN", .decTSKKEIN,
                "SZEI_TAISYO_SD", .decSZEI_TAISYO_SD,
                "SZEI_TAISYO_SK", .decSZEI_TAISYO_SK,
                "TAXSKKIN", .decTAXSKKIN,
                "SETDATE", mobjcommDB.mintSYSDATE,
                "HENDATE", 0,
                "DELDATE", intDELDATE,
                "KOSDATE", mobjcommDB.mintSYSDATE,
                "KOSTIME", mobjcommDB.mintSYSDATE_Time,
                "TNMTNO", mintTNMTNO,
                "PGMID", mstrPGMID}
        End With
    End Function

    ''#########################################
    ''## 概略   : SITZM の列と値 (列名, 値, 列名, 値 …)  バラ行は親と同じ GYO で BGYO<>0
    ''#########################################
    Private Function fncCols_M(ByVal udtM As Data_M) As Object()
        ' Built the same way as fncCols_T. The key comes from mudtKey, while every per-row value
        ' comes from udtM, a ByVal copy, so nothing here changes the caller's arrays. DELDATE
        ' takes the row's intERR and GYO takes intLine.
        With udtM
            Return New Object() {
                "KAISYA", mintKaisya,
                "S_DATE", mudtKey.intS_DATE,
                "TENPO", mudtKey.intTENPO,
                "KUBN", mudtKey.intKUBN,
                "SIIRE", mudtKey.intSIIRE,
                "SEQ", mudtKey.intSEQ,
                "DDATE", mudtKey.intDDATE,
                "DENP", mudtKey.intDENP,
                "GYO", .intLine,
                "BGYO", .intBGYO,
                "CYOUAI", mudtKey.intCYOUAI,
                "MKUBN", .intMKUBN,
                "TANTO", .lngTANTO,
                "MAKER", .intMAKER,
                "BUMON", .intBUMON,
                "JAN", .lngJAN,
                "TOKUBAI", .intTOKUBAI,
                "HAHOU", .intHAHOU,
                "ITAK", .intITAK,
                "TAXKUBN", .intTAXKUBN,
                "KOSU", .decKOSU,
                "BUDUMI_P", .decBUDUMI_P,
                "BUDUMI_PKIN", .decBUDUMI_PKIN,
                "BUDUMI_KIN", .decBUDUMI_KIN,
                "BUDUMI_PKEI", .decBUDUMI_PKEI,
                "BUDUMI_KEI", .decBUDUMI_KEI,
                "DKIN", .decDKIN,
                "DKINS", .decDKINS,
                "DKINN", .decDKINN,
                "UKIN", .decUKIN,
                "UKINS", .decUKINS,
                "UKINN", .decUKINN,
                "DKEI", .decDKEI,
                "DKEIS", .decDKEIS,
                "DKEIN", .decDKEIN,
                "UKEI", .decUKEI,
                "UKEIS", .decUKEIS,
                "UKEIN", .decUKEIN,
                "SDKIN", .decSDKIN,
                "SDKINS", .decSDKINS,
                "SDKINN", .decSDKINN,
                "SDKEI", .decSDKEI,
                "SDKEIS", .decSDKEIS,
                "SDKEIN", .decSDKEIN,
                "SKKEI", .decSKKEI,
                "SKKEIS", .decSKKEIS,
                "SKKEIN", .decSKKEIN,
                "ZKOSIN", .intZKOSIN,
                "HINBAN", .strHINBAN,
                "COLONO", .intCOLONO,
                "SIZENO", .intSIZENO,
                "KISETU", .intKISETU,
                "COLOR", .strCOLONAME,
                "SSIZE", .strSIZENAME,
                "KKEI", .decKKEI,
                "KKEIS", .decKKEIS,
                "KKEIN", .decKKEIN,
                "PKEIN", .decPKEIN,
                "NDATE1", .intNDATE1,
                "KIKAKCD1", .intKIKAKCD1,
                "KIKAKCD2", .intKIKAKCD2,
                "KIKAKCD3", .intKIKAKCD3,
                "KIKAKCD4", .intKIKAKCD4,
                "KIKAKCD5", .intKIKAKCD5,
                "KIKAKCD6", .intKIKAKCD6,
                "HINKUBN1", .intHINKUBN1,
                "HINKUBN2", .intHINKUBN2,
                "GENKA", .intGENKA,
                "PRES", .intPRES,
                "MGYO", .intMGyo,
                "SIRTAX", .intSIRTAX,
                "NDATE", .intNDATE,
                "HINBAN_N", .intHINBAN_N,
                "COLOR_N", .intCOLOR_N,
                "HSDATE", .intHSDate,
                "HTENPO", .intHTenpo,
                "HSIIRE", .intHSiire,
                "HDENP", .intHDenp,
                "HGYO", .intHGyo,
                "HSIDATE", .intHSIDate,
                "HSIKOSU", .intHSIKosu,
                "HSIDENP", .intHSIDenp,
                "HSIENDDATE", .intHSIENDDate,
                "SETDATE", mobjcommDB.mintSYSDATE,
                "HENDATE", 0,
                "DELDATE", .intERR,
                "KOSDATE", mobjcommDB.mintSYSDATE,
                "KOSTIME", mobjcommDB.mintSYSDATE_Time,
                "TNMTNO", mintTNMTNO,
                "PGMID", mstrPGMID}
        End With
    End Function

    ''#########################################
    ''## 概略   : 1行 Insert (列名と :列名 のバインド)
    ''## 機能   : 件数を返す。エラー時はログを出して -1。
    ''#########################################
    Private Function fncInsert(ByVal strTable As String, ByVal objCols() As Object, ByVal objTran As OracleTransaction) As Integer
        Dim objCmd As New OracleCommand
        Dim lstName As New List(Of String)
        Dim intRtn As Integer
        Dim i As Integer

        ' objCols must hold an even number of entries, names at even indexes and values at odd
        ' ones. Example: {"KAISYA", 1, "TENPO", 5} with strTable SITZM yields insert into SITZM
        ' (KAISYA,TENPO) values (:KAISYA,:TENPO).
        For i = 0 To objCols.Length - 1 Step 2
            lstName.Add(CStr(objCols(i)))
            ' 未設定(Nothing)の文字列は NULL
            objCmd.Parameters.Add(CStr(objCols(i)), If(objCols(i + 1), DBNull.Value))
        Next

        With objCmd
            .CommandType = CommandType.Text
            ' Parameters were added in the same order as the column list, so the statement binds
            ' correctly even though ODP.NET binds by position unless BindByName is set.
            .CommandText = " insert into " & strTable & " (" & String.Join(",", lstName) & ")" &
                           " values (:" & String.Join(",:", lstName) & ")"
            .Connection = mcnnMate
            ' Ties this insert to the caller's transaction, so a rollback in FncSITZ_Insert_Syori
            ' also undoes it.
            .Transaction = objTran
        End With

        Try
            ' A successful single-row insert returns 1. Errors are caught here, so the caller
            ' never sees an exception, only -1.
            intRtn = objCmd.ExecuteNonQuery()
        Catch ex As Exception
            ' Logs the generated statement with the message; the values are in bind parameters and
            ' do not appear in the text.
            Call mobjcommDB.psbログ出力ERR_LOG(C_PGMID, objCmd.CommandText & " " & ex.Message, Nothing)
            intRtn = -1
        End Try

        objCmd.Dispose()
        Return intRtn

    End Function

End Class
