Imports Oracle.DataAccess.Client

''' <summary>
''' 発注残情報 (HACYM): 店舗・区分(・仕入先)・JAN で、まだ仕入が済んでいない発注明細を探す。
''' Mate-II の仕入(発注からの仕入)で使う。
''' </summary>
Public Class ClsHACY

    ''#構造体[Key]の定義
    Public Structure Data_Key
        Dim intS_DATE As Integer        ' 発注日
        Dim intTENPO As Integer         ' 店舗
        Dim intKUBN As Integer          ' 区分
        ''' <summary>
        ''' A value of 0 drops the supplier filter in FncFindJAN. After a hit this field holds the
        ''' first row's supplier, so a later call filters by that supplier unless the caller sets it
        ''' back to 0.
        ''' </summary>
        Dim intSIIRE As Integer         ' 仕入先
        Dim intDENP As Integer          ' 発注伝票№
    End Structure

    ''#構造体[明細]の定義
    Public Structure Data_M
        Dim intGYO As Integer
        Dim intMGYO As Integer
        Dim intMAKER As Integer
        Dim intBUMON As Integer
        Dim intTOKUBAI As Integer
        Dim intHAHOU As Integer
        Dim intITAK As Integer
        Dim intTAXKUBN As Integer
        ''' <summary>
        ''' Only rows where this exceeds decSIKOSU are read. For example, 10 ordered with 4 received
        ''' is read as 6 still open, while 10 with 10 is skipped.
        ''' </summary>
        Dim decKOSU As Decimal          ' 発注数
        Dim decSIKOSU As Decimal        ' 仕入済数
        Dim decDKIN As Decimal
        Dim decDKINS As Decimal
        Dim decUKIN As Decimal
        Dim decUKINS As Decimal
        Dim intNDATE As Integer
        Dim intNDATE1 As Integer
        Dim strHINBAN As String
        Dim intCOLONO As Integer
        Dim intSIZENO As Integer
        Dim intKISETU As Integer
        Dim strCOLONAME As String
        Dim strSIZENAME As String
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
    End Structure

    ''##管理用変数=================================================
    Private Const C_PGMID As String = "clsHACY"
    ''' <summary>
    ''' The connection must be open before FncFindJAN runs. mobjcommDB is used here only to log a
    ''' failed read.
    ''' </summary>
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB

    Public mintKaisya As Integer
    Public mudtKey As Data_Key
    ''' <summary>
    ''' Filled from index 1, and index 0 is an empty element. After every call, including a failed
    ''' one, the array has at least that element 0.
    ''' </summary>
    Public mudtM() As Data_M
    ''' <summary>
    ''' Number of rows placed in mudtM. It is 0 both when nothing matches and after a read error.
    ''' </summary>
    Public mintM_Raed_Max As Integer

    ''#########################################
    ''## 概略   : 発注残の検索
    ''## 機能   : mintKaisya・mudtKey.intTENPO・intKUBN (intSIIRE が 0 以外なら仕入先も) と JAN で
    ''##          仕入完了していない (発注数 > 仕入済数) 明細を古い発注から mudtM(1～) に読み、
    ''##          件数を mintM_Raed_Max に、先頭の発注のキーを mudtKey に入れる。
    ''##          読込エラーのときだけ False (該当なしは True で件数 0)。
    ''#########################################
    Public Function FncFindJAN(ByVal lngJAN As Long) As Boolean
        Dim objCmd As New OracleCommand
        Dim drdTemp As OracleDataReader
        Dim lstM As New List(Of Data_M)
        Dim udtM As Data_M
        ' The search works on a copy, so mudtKey is replaced only once the read has finished. On a
        ' read error mudtKey keeps the caller's values.
        Dim udtKey As Data_Key = mudtKey
        Dim strSQL As String

        ' The results are reset before the query so that a failure leaves no rows from the
        ' previous JAN.
        mintM_Raed_Max = 0
        mudtM = New Data_M(0) {}
        ' 見つからなければ発注日・発注伝票は 0 (前の行の発注を残さない)
        udtKey.intS_DATE = 0
        udtKey.intDENP = 0

        ' NVL turns null columns into 0 so the CInt and CDec conversions below never meet DBNull.
        ' HINBAN, COLOR and SSIZE go through ToString instead, and S_DATE, TENPO, SIIRE and DENP
        ' are converted as read.
        strSQL = " select S_DATE, TENPO, SIIRE, DENP, NVL(GYO,0) as GYO, NVL(MGYO,0) as MGYO" &
                 " ,NVL(MAKER,0) as MAKER, NVL(BUMON,0) as BUMON, NVL(TOKUBAI,0) as TOKUBAI" &
                 " ,NVL(HAHOU,0) as HAHOU, NVL(ITAK,0) as ITAK, NVL(TAXKUBN,0) as TAXKUBN" &
                 " ,NVL(KOSU,0) as KOSU, NVL(SIKOSU,0) as SIKOSU" &
                 " ,NVL(DKIN,0) as DKIN, NVL(DKINS,0) as DKINS, NVL(UKIN,0) as UKIN, NVL(UKINS,0) as UKINS" &
                 " ,NVL(NDATE,0) as NDATE, NVL(NDATE1,0) as NDATE1" &
                 " ,HINBAN, NVL(COLONO,0) as COLONO, NVL(SIZENO,0) as SIZENO, NVL(KISETU,0) as KISETU" &
                 " ,COLOR, SSIZE" &
                 " ,NVL(KIKAKCD1,0) as KIKAKCD1, NVL(KIKAKCD2,0) as KIKAKCD2, NVL(KIKAKCD3,0) as KIKAKCD3" &
                 " ,NVL(KIKAKCD4,0) as KIKAKCD4, NVL(KIKAKCD5,0) as KIKAKCD5, NVL(KIKAKCD6,0) as KIKAKCD6" &
                 " ,NVL(HINKUBN1,0) as HINKUBN1, NVL(HINKUBN2,0) as HINKUBN2" &
                 " ,NVL(GENKA,0) as GENKA, NVL(PRES,0) as PRES" &
                 " from HACYM" &
                 " where KAISYA = :KAISYA" &
                 "   and TENPO = :TENPO" &
                 "   and KUBN = :KUBN" &
                 "   and JAN = :JAN" &
                 "   and NVL(KOSU,0) > NVL(SIKOSU,0)" &
                 "   and NVL(DELDATE,0) = 0"
        ' BindByName is left at its default, so parameters bind by position. The Add order must
        ' follow the placeholders: KAISYA, TENPO, KUBN, JAN, and then SIIRE appended last.
        objCmd.Parameters.Add("KAISYA", mintKaisya)
        objCmd.Parameters.Add("TENPO", mudtKey.intTENPO)
        objCmd.Parameters.Add("KUBN", mudtKey.intKUBN)
        objCmd.Parameters.Add("JAN", lngJAN)
        ' With no supplier set, open orders of every supplier for this store and category are
        ' returned.
        If mudtKey.intSIIRE <> 0 Then
            strSQL &= "   and SIIRE = :SIIRE"
            objCmd.Parameters.Add("SIIRE", mudtKey.intSIIRE)
        End If
        ' Sorted by oldest order date first, then slip and line. This makes the first row read the
        ' one whose key is handed back.
        strSQL &= " order by S_DATE, DENP, GYO, MGYO"

        Try
            objCmd.CommandText = strSQL
            objCmd.Connection = mcnnMate
            drdTemp = objCmd.ExecuteReader

            Do While drdTemp.Read
                ' キーは先頭(一番古い)発注のもの
                If lstM.Count = 0 Then
                    ' Only the first, oldest row sets the key. KUBN stays as the caller gave it.
                    udtKey.intS_DATE = CInt(drdTemp("S_DATE"))
                    udtKey.intTENPO = CInt(drdTemp("TENPO"))
                    udtKey.intSIIRE = CInt(drdTemp("SIIRE"))
                    udtKey.intDENP = CInt(drdTemp("DENP"))
                End If
                ' A fresh structure is created for each row so no value from the previous row
                ' carries over.
                udtM = New Data_M
                udtM.intGYO = CInt(drdTemp("GYO"))
                udtM.intMGYO = CInt(drdTemp("MGYO"))
                udtM.intMAKER = CInt(drdTemp("MAKER"))
                udtM.intBUMON = CInt(drdTemp("BUMON"))
                udtM.intTOKUBAI = CInt(drdTemp("TOKUBAI"))
                udtM.intHAHOU = CInt(drdTemp("HAHOU"))
                udtM.intITAK = CInt(drdTemp("ITAK"))
                udtM.intTAXKUBN = CInt(drdTemp("TAXKUBN"))
                udtM.decKOSU = CDec(drdTemp("KOSU"))
                udtM.decSIKOSU = CDec(drdTemp("SIKOSU"))
                udtM.decDKIN = CDec(drdTemp("DKIN"))
                udtM.decDKINS = CDec(drdTemp("DKINS"))
                udtM.decUKIN = CDec(drdTemp("UKIN"))
                udtM.decUKINS = CDec(drdTemp("UKINS"))
                udtM.intNDATE = CInt(drdTemp("NDATE"))
                udtM.intNDATE1 = CInt(drdTemp("NDATE1"))
                udtM.strHINBAN = drdTemp("HINBAN").ToString
                udtM.intCOLONO = CInt(drdTemp("COLONO"))
                udtM.intSIZENO = CInt(drdTemp("SIZENO"))
                udtM.intKISETU = CInt(drdTemp("KISETU"))
                udtM.strCOLONAME = drdTemp("COLOR").ToString
                udtM.strSIZENAME = drdTemp("SSIZE").ToString
                udtM.intKIKAKCD1 = CInt(drdTemp("KIKAKCD1"))
                udtM.intKIKAKCD2 = CInt(drdTemp("KIKAKCD2"))
                udtM.intKIKAKCD3 = CInt(drdTemp("KIKAKCD3"))
                udtM.intKIKAKCD4 = CInt(drdTemp("KIKAKCD4"))
                udtM.intKIKAKCD5 = CInt(drdTemp("KIKAKCD5"))
                udtM.intKIKAKCD6 = CInt(drdTemp("KIKAKCD6"))
                udtM.intHINKUBN1 = CInt(drdTemp("HINKUBN1"))
                udtM.intHINKUBN2 = CInt(drdTemp("HINKUBN2"))
                udtM.intGENKA = CInt(drdTemp("GENKA"))
                udtM.intPRES = CInt(drdTemp("PRES"))
                lstM.Add(udtM)
            Loop
            drdTemp.Close()

        Catch ex As Exception
            ' The SQL text is logged with the exception message. mudtM and the count keep the
            ' empty state set before the query.
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL & " " & ex.Message, Nothing)
            Return False
        Finally
            objCmd.Dispose()
        End Try

        ' 1始まり (0番は空)
        ReDim mudtM(lstM.Count)
        ' ReDim to the row count gives indices 0 to count. For example, 3 rows make 4 elements,
        ' CopyTo starting at index 1 fills elements 1 to 3, and element 0 stays default.
        lstM.CopyTo(mudtM, 1)
        mintM_Raed_Max = lstM.Count
        ' The key is written back even when nothing matched. That leaves S_DATE and DENP at 0,
        ' with store and supplier as the caller set them.
        mudtKey = udtKey

        Return True

    End Function

End Class
