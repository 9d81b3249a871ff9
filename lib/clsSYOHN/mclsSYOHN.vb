Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

''' <summary>
''' 商品マスタ(SYOHN)の読込Class。mudtSYOHN(0)が入出力レコード。
''' </summary>
Public Class mclsSYOHN

    ''#########################################
    ''## SYOHN：商品マスタ
    ''#########################################

    '#構造体[内容]の定義
    Public Structure Data
        ''' <summary>
        ''' KAISYA, TENPO and CD are the lookup key for fnc商品_get. Every other field is filled by
        ''' subSetData from the column with the same name, ignoring prefix and letter case, except
        ''' the last five.
        ''' </summary>
        Dim mintKAISYA As Integer
        Dim mintTENPO As Integer
        Dim mlngCD As Long
        Dim mlngSCD As Long
        Dim mstrNM As String
        Dim mstrKANA As String
        Dim mstrKIKAKU As String
        Dim mintBUMON As Integer
        Dim mintMAKER As Integer
        Dim mintCLASS As Integer
        Dim mintREPOT As Integer
        Dim mstrHINBAN As String
        Dim mstrCOLOR As String
        Dim mstrSSIZE As String
        Dim mintURITAX As Integer
        Dim mintSIRTAX As Integer
        Dim mintITAK As Integer
        Dim mintSETKUB As Integer
        Dim mintNKUBN1 As Integer
        Dim mintNKUBN2 As Integer
        Dim mintPBAISU As Integer
        Dim mintMIX As Integer
        Dim mintTANABAN As Integer
        Dim mlngTANTO As Long
        Dim mintSYUKYU As Integer
        Dim mdecDOSUU As Decimal
        Dim mdecYOURYOU As Decimal
        Dim mdecIRISUU As Decimal
        Dim mintTANI As Integer
        Dim mdecTEIKA As Decimal
        Dim mdecIDKIN As Decimal
        Dim mintSIIRE As Integer
        Dim mdecUKINS As Decimal
        Dim mdecUKIN As Decimal
        Dim mdecDKINS As Decimal
        Dim mdecDKIN As Decimal
        Dim mdecTUKINS As Decimal
        Dim mdecTUKIN As Decimal
        Dim mdecTDKINS As Decimal
        Dim mdecTDKIN As Decimal
        Dim mintSIIRE1 As Integer
        Dim mdecUKINS1 As Decimal
        Dim mdecUKIN1 As Decimal
        Dim mdecDKINS1 As Decimal
        Dim mdecDKIN1 As Decimal
        Dim mintSIIRE2 As Integer
        Dim mdecUKINS2 As Decimal
        Dim mdecUKIN2 As Decimal
        Dim mdecDKINS2 As Decimal
        Dim mdecDKIN2 As Decimal
        Dim mdecKUKIN1 As Decimal
        Dim mdecKUKIN2 As Decimal
        Dim mdecKUKIN3 As Decimal
        Dim mintUDATE As Integer
        Dim mintDELDATE As Integer
        Dim mintSSDATE As Integer
        Dim mintESDATE As Integer
        Dim mintCOLONO As Integer
        Dim mintSIZENO As Integer
        Dim mintKISETU As Integer
        Dim mintGENKA As Integer
        Dim mintPRES As Integer
        Dim mintKIKAKCD1 As Integer
        Dim mintKIKAKCD2 As Integer
        Dim mintKIKAKCD3 As Integer
        Dim mintKIKAKCD4 As Integer
        Dim mintKIKAKCD5 As Integer
        Dim mintKIKAKCD6 As Integer
        Dim mintHINKUBN1 As Integer
        Dim mintHINKUBN2 As Integer
        Dim mdecZKOSU As Decimal
        Dim mdecZDKEI As Decimal
        Dim mdecZUKEI As Decimal
        Dim mstrOPEN1 As String
        Dim mintKINKYU As Integer
        Dim mintKDATE As Integer
        Dim mdecHUkin1 As Decimal
        Dim mdecHUkin1S As Decimal
        Dim mdecHUkin2 As Decimal
        Dim mdecHUkin2S As Decimal
        Dim mdecHUkin3 As Decimal
        Dim mdecHUkin3S As Decimal
        Dim mdecHUkin4 As Decimal
        Dim mdecHUkin4S As Decimal
        Dim mdecHUkin5 As Decimal
        Dim mdecHUkin5S As Decimal
        Dim mdecHUkin6 As Decimal
        Dim mdecHUkin6S As Decimal
        Dim mdecHUkin7 As Decimal
        Dim mdecHUkin7S As Decimal
        Dim mdecHUkin8 As Decimal
        Dim mdecHUkin8S As Decimal
        Dim mdecHUkin9 As Decimal
        Dim mdecHUkin9S As Decimal
        Dim mdecHUkin10 As Decimal
        Dim mdecHUkin10S As Decimal
        Dim mintHTDATE As Integer
        Dim mintSMDATE As Integer
        Dim mstrMEMO As String
        Dim mintNBRitu As Integer
        Dim mintHMINSUU As Integer
        Dim mintHMAXSUU As Integer
        Dim mstrGAZOU As String
        Dim mintHINBAN_N As Integer
        Dim mintCOLOR_N As Integer
        Dim mintHKOSU As Integer
        Dim mintHCDATE As Integer
        Dim mintBHDATE As Integer
        Dim mintMENKUBN As Integer
        Dim mintHIRYONO As Integer
        Dim mintGEKIBUTU As Integer
        Dim mdecYUKIN As Decimal
        Dim mdecYUKINS As Decimal
        Dim mdecKIUKIN As Decimal
        Dim mdecKIUKINS As Decimal
        Dim mintTANABAN2 As Integer
        Dim mintTANABAN3 As Integer
        Dim mlngOYACD As Long
        Dim mintMKUBN As Integer
        ''' <summary>
        ''' These five are not read from SYOHN: subSetData copies DKIN and DKINS into the SDKIN pair
        ''' and sets the three BUDUMI fields to 0.
        ''' </summary>
        Dim mdecBUDUMI_KIN As Decimal
        Dim mdecBUDUMI_P As Decimal
        Dim mdecBUDUMI_PKIN As Decimal
        Dim mdecSDKIN As Decimal
        Dim mdecSDKINS As Decimal
    End Structure

    ''##管理用変数=================================================
    Public C_PGMID As String = "clsSYOHN"
    ''' <summary>
    ''' Must be open before any lookup; all queries run on it.
    ''' </summary>
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB
    ''' <summary>
    ''' Any value other than 1, including the default 0, makes lookups use the caller's store; 1
    ''' replaces it with store 0, in the query only.
    ''' </summary>
    Public mintSyohnTenpoLock As Integer          ' 1:商品マスタは店舗0で全店共通

    ''' <summary>
    ''' Only element 0 is used; it is both the key going into fnc商品_get and the record coming out.
    ''' </summary>
    Public mudtSYOHN() As Data

    ' fncSyohn_Check用のキーと名称
    Public mintKaisya As Integer
    ''' <summary>
    ''' With mintKaisya above and mlngCd below, this is the key for fncSyohn_Check and
    ''' fncSyohn_Check_NoDelete, kept apart from mudtSYOHN(0).
    ''' </summary>
    Public mintTenpo As Integer
    Public mlngCd As Long
    ''' <summary>
    ''' Output of the check functions; reset to an empty string at the start of each check.
    ''' </summary>
    Public mstrSyohn_Name As String = ""

    ''#########################################
    ''## コンストラクタ
    ''#########################################
    Public Sub New()
        ' One element, so mudtSYOHN(0) can take a key right after construction.
        ReDim mudtSYOHN(0)
    End Sub

    ''#########################################
    ''## 概略   : 商品レコードのクリア
    ''#########################################
    Public Sub sub商品_Clear_All()
        ' Drops all previous contents, key included, so the key must be set again before
        ' fnc商品_get.
        ReDim mudtSYOHN(0)
    End Sub

    ''#########################################
    ''## 概略   : 商品マスタ読込
    ''## 機能   : mudtSYOHN(0)の会社・店舗・CDで読み、全項目をセットする
    ''##          削除済(DELDATE>0)の商品もTrue。判定は呼出側で行う
    ''#########################################
    Public Function fnc商品_get() As Boolean
        Dim strSQL As String
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        ' A copy of the whole record, since Data is a structure; the key is taken from this copy
        ' after mudtSYOHN(0) is reset.
        Dim udtKey As Data = mudtSYOHN(0)
        Dim intTENPO As Integer
        Dim blnRtn As Boolean = False

        ' 店舗ロック時は店舗0の商品を読む。レコードの店舗は呼出側の値のまま
        intTENPO = udtKey.mintTENPO
        If mintSyohnTenpoLock = 1 Then
            intTENPO = 0
        End If

        ' キー以外はクリア(未登録時は0/空で返る)
        mudtSYOHN(0) = New Data
        ' The caller's store is put back, not the store used in the query. With the lock on, a
        ' lookup for store 5 reads the store 0 row, but the record still shows store 5.
        With mudtSYOHN(0)
            .mintKAISYA = udtKey.mintKAISYA
            .mintTENPO = udtKey.mintTENPO
            .mlngCD = udtKey.mlngCD
        End With

        ' subSetData reads columns by name, so the column order of select * does not matter. Each
        ' named column must exist, or the read throws and is logged as a failure.
        strSQL = "select * from SYOHN where KAISYA = :KAISYA and TENPO = :TENPO and CD = :CD"
        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                .Parameters.Add("KAISYA", udtKey.mintKAISYA)
                .Parameters.Add("TENPO", intTENPO)
                .Parameters.Add("CD", udtKey.mlngCD)
            End With
            drdMate = objCmd.ExecuteReader
            ' With no row, the record keeps only the key: numbers are 0 and strings are Nothing,
            ' not empty strings, because New Data sets nothing else.
            If drdMate.Read Then
                Call subSetData(drdMate)
                blnRtn = True
            End If
            drdMate.Close()
        Catch ex As Exception
            ' Logs only the SQL text. A failure inside subSetData leaves the fields read so far in
            ' the record and returns False.
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            blnRtn = False
        Finally
            objCmd.Dispose()
        End Try

        Return blnRtn
    End Function

    ''#########################################
    ''## 概略   : 読込行をmudtSYOHN(0)へセット(キー以外)
    ''#########################################
    Private Sub subSetData(ByVal drdMate As OracleDataReader)
        ' Numeric columns go through fncNvl, so NULL becomes 0 before conversion; string columns
        ' use ToString, which turns NULL into an empty string.
        With mudtSYOHN(0)
            .mlngSCD = CLng(fncNvl(drdMate("SCD")))
            .mstrNM = drdMate("NM").ToString
            .mstrKANA = drdMate("KANA").ToString
            .mstrKIKAKU = drdMate("KIKAKU").ToString
            .mintBUMON = CInt(fncNvl(drdMate("BUMON")))
            .mintMAKER = CInt(fncNvl(drdMate("MAKER")))
            .mintCLASS = CInt(fncNvl(drdMate("CLASS")))
            .mintREPOT = CInt(fncNvl(drdMate("REPOT")))
            .mstrHINBAN = drdMate("HINBAN").ToString
            .mstrCOLOR = drdMate("COLOR").ToString
            .mstrSSIZE = drdMate("SSIZE").ToString
            .mintURITAX = CInt(fncNvl(drdMate("URITAX")))
            .mintSIRTAX = CInt(fncNvl(drdMate("SIRTAX")))
            .mintITAK = CInt(fncNvl(drdMate("ITAK")))
            .mintSETKUB = CInt(fncNvl(drdMate("SETKUB")))
            .mintNKUBN1 = CInt(fncNvl(drdMate("NKUBN1")))
            .mintNKUBN2 = CInt(fncNvl(drdMate("NKUBN2")))
            .mintPBAISU = CInt(fncNvl(drdMate("PBAISU")))
            .mintMIX = CInt(fncNvl(drdMate("MIX")))
            .mintTANABAN = CInt(fncNvl(drdMate("TANABAN")))
            .mlngTANTO = CLng(fncNvl(drdMate("TANTO")))
            .mintSYUKYU = CInt(fncNvl(drdMate("SYUKYU")))
            .mdecDOSUU = CDec(fncNvl(drdMate("DOSUU")))
            .mdecYOURYOU = CDec(fncNvl(drdMate("YOURYOU")))
            .mdecIRISUU = CDec(fncNvl(drdMate("IRISUU")))
            .mintTANI = CInt(fncNvl(drdMate("TANI")))
            .mdecTEIKA = CDec(fncNvl(drdMate("TEIKA")))
            .mdecIDKIN = CDec(fncNvl(drdMate("IDKIN")))
            .mintSIIRE = CInt(fncNvl(drdMate("SIIRE")))
            .mdecUKINS = CDec(fncNvl(drdMate("UKINS")))
            .mdecUKIN = CDec(fncNvl(drdMate("UKIN")))
            .mdecDKINS = CDec(fncNvl(drdMate("DKINS")))
            .mdecDKIN = CDec(fncNvl(drdMate("DKIN")))
            .mdecTUKINS = CDec(fncNvl(drdMate("TUKINS")))
            .mdecTUKIN = CDec(fncNvl(drdMate("TUKIN")))
            .mdecTDKINS = CDec(fncNvl(drdMate("TDKINS")))
            .mdecTDKIN = CDec(fncNvl(drdMate("TDKIN")))
            .mintSIIRE1 = CInt(fncNvl(drdMate("SIIRE1")))
            .mdecUKINS1 = CDec(fncNvl(drdMate("UKINS1")))
            .mdecUKIN1 = CDec(fncNvl(drdMate("UKIN1")))
            .mdecDKINS1 = CDec(fncNvl(drdMate("DKINS1")))
            .mdecDKIN1 = CDec(fncNvl(drdMate("DKIN1")))
            .mintSIIRE2 = CInt(fncNvl(drdMate("SIIRE2")))
            .mdecUKINS2 = CDec(fncNvl(drdMate("UKINS2")))
            .mdecUKIN2 = CDec(fncNvl(drdMate("UKIN2")))
            .mdecDKINS2 = CDec(fncNvl(drdMate("DKINS2")))
            .mdecDKIN2 = CDec(fncNvl(drdMate("DKIN2")))
            .mdecKUKIN1 = CDec(fncNvl(drdMate("KUKIN1")))
            .mdecKUKIN2 = CDec(fncNvl(drdMate("KUKIN2")))
            .mdecKUKIN3 = CDec(fncNvl(drdMate("KUKIN3")))
            .mintUDATE = CInt(fncNvl(drdMate("UDATE")))
            .mintDELDATE = CInt(fncNvl(drdMate("DELDATE")))
            .mintSSDATE = CInt(fncNvl(drdMate("SSDATE")))
            .mintESDATE = CInt(fncNvl(drdMate("ESDATE")))
            .mintCOLONO = CInt(fncNvl(drdMate("COLONO")))
            .mintSIZENO = CInt(fncNvl(drdMate("SIZENO")))
            .mintKISETU = CInt(fncNvl(drdMate("KISETU")))
            .mintGENKA = CInt(fncNvl(drdMate("GENKA")))
            .mintPRES = CInt(fncNvl(drdMate("PRES")))
            .mintKIKAKCD1 = CInt(fncNvl(drdMate("KIKAKCD1")))
            .mintKIKAKCD2 = CInt(fncNvl(drdMate("KIKAKCD2")))
            .mintKIKAKCD3 = CInt(fncNvl(drdMate("KIKAKCD3")))
            .mintKIKAKCD4 = CInt(fncNvl(drdMate("KIKAKCD4")))
            .mintKIKAKCD5 = CInt(fncNvl(drdMate("KIKAKCD5")))
            .mintKIKAKCD6 = CInt(fncNvl(drdMate("KIKAKCD6")))
            .mintHINKUBN1 = CInt(fncNvl(drdMate("HINKUBN1")))
            .mintHINKUBN2 = CInt(fncNvl(drdMate("HINKUBN2")))
            .mdecZKOSU = CDec(fncNvl(drdMate("ZKOSU")))
            .mdecZDKEI = CDec(fncNvl(drdMate("ZDKEI")))
            .mdecZUKEI = CDec(fncNvl(drdMate("ZUKEI")))
            .mstrOPEN1 = drdMate("OPEN1").ToString
            .mintKINKYU = CInt(fncNvl(drdMate("KINKYU")))
            .mintKDATE = CInt(fncNvl(drdMate("KDATE")))
            .mdecHUkin1 = CDec(fncNvl(drdMate("HUKIN1")))
            .mdecHUkin1S = CDec(fncNvl(drdMate("HUKIN1S")))
            .mdecHUkin2 = CDec(fncNvl(drdMate("HUKIN2")))
            .mdecHUkin2S = CDec(fncNvl(drdMate("HUKIN2S")))
            .mdecHUkin3 = CDec(fncNvl(drdMate("HUKIN3")))
            .mdecHUkin3S = CDec(fncNvl(drdMate("HUKIN3S")))
            .mdecHUkin4 = CDec(fncNvl(drdMate("HUKIN4")))
            .mdecHUkin4S = CDec(fncNvl(drdMate("HUKIN4S")))
            .mdecHUkin5 = CDec(fncNvl(drdMate("HUKIN5")))
            .mdecHUkin5S = CDec(fncNvl(drdMate("HUKIN5S")))
            .mdecHUkin6 = CDec(fncNvl(drdMate("HUKIN6")))
            .mdecHUkin6S = CDec(fncNvl(drdMate("HUKIN6S")))
            .mdecHUkin7 = CDec(fncNvl(drdMate("HUKIN7")))
            .mdecHUkin7S = CDec(fncNvl(drdMate("HUKIN7S")))
            .mdecHUkin8 = CDec(fncNvl(drdMate("HUKIN8")))
            .mdecHUkin8S = CDec(fncNvl(drdMate("HUKIN8S")))
            .mdecHUkin9 = CDec(fncNvl(drdMate("HUKIN9")))
            .mdecHUkin9S = CDec(fncNvl(drdMate("HUKIN9S")))
            .mdecHUkin10 = CDec(fncNvl(drdMate("HUKIN10")))
            .mdecHUkin10S = CDec(fncNvl(drdMate("HUKIN10S")))
            .mintHTDATE = CInt(fncNvl(drdMate("HTDATE")))
            .mintSMDATE = CInt(fncNvl(drdMate("SMDATE")))
            .mstrMEMO = drdMate("MEMO").ToString
            .mintNBRitu = CInt(fncNvl(drdMate("NBRITU")))
            .mintHMINSUU = CInt(fncNvl(drdMate("HMINSUU")))
            .mintHMAXSUU = CInt(fncNvl(drdMate("HMAXSUU")))
            .mstrGAZOU = drdMate("GAZOU").ToString
            .mintHINBAN_N = CInt(fncNvl(drdMate("HINBAN_N")))
            .mintCOLOR_N = CInt(fncNvl(drdMate("COLOR_N")))
            .mintHKOSU = CInt(fncNvl(drdMate("HKOSU")))
            .mintHCDATE = CInt(fncNvl(drdMate("HCDATE")))
            .mintBHDATE = CInt(fncNvl(drdMate("BHDATE")))
            .mintMENKUBN = CInt(fncNvl(drdMate("MENKUBN")))
            .mintHIRYONO = CInt(fncNvl(drdMate("HIRYONO")))
            .mintGEKIBUTU = CInt(fncNvl(drdMate("GEKIBUTU")))
            .mdecYUKIN = CDec(fncNvl(drdMate("YUKIN")))
            .mdecYUKINS = CDec(fncNvl(drdMate("YUKINS")))
            .mdecKIUKIN = CDec(fncNvl(drdMate("KIUKIN")))
            .mdecKIUKINS = CDec(fncNvl(drdMate("KIUKINS")))
            .mintTANABAN2 = CInt(fncNvl(drdMate("TANABAN2")))
            .mintTANABAN3 = CInt(fncNvl(drdMate("TANABAN3")))
            .mlngOYACD = CLng(fncNvl(drdMate("OYACD")))
            .mintMKUBN = CInt(fncNvl(drdMate("MKUBN")))
            ' 歩積前の原価は商品マスタに無いので原単価とし、歩積は0
            .mdecSDKIN = .mdecDKIN
            ' Example: DKIN 120 and DKINS 110 give SDKIN 120 and SDKINS 110, with all three BUDUMI
            ' fields at 0.
            .mdecSDKINS = .mdecDKINS
            .mdecBUDUMI_P = 0
            .mdecBUDUMI_PKIN = 0
            .mdecBUDUMI_KIN = 0
        End With
    End Sub

    ''#########################################
    ''## 概略   : 商品存在チェック(削除済も含む)
    ''## 機能   : mintKaisya,mintTenpo,mlngCdで検索し名称をmstrSyohn_Nameへ
    ''#########################################
    Public Function fncSyohn_Check() As Boolean
        ' Finds deleted products too, so True here does not mean the product is usable.
        Return fncCheck(False)
    End Function

    ''#########################################
    ''## 概略   : 商品存在チェック(削除済を除く)
    ''#########################################
    Public Function fncSyohn_Check_NoDelete() As Boolean
        ' Adds DELDATE = 0 to the query, so a deleted product gives False and an empty name.
        Return fncCheck(True)
    End Function

    ''' <summary>
    ''' Shared body of both checks; blnNoDelete adds the DELDATE filter, and otherwise the two run
    ''' the same query with the same key fields.
    ''' </summary>
    Private Function fncCheck(ByVal blnNoDelete As Boolean) As Boolean
        Dim strSQL As String
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim intTENPO As Integer
        Dim blnRtn As Boolean = False

        ' Same store rule as fnc商品_get: with the lock set to 1 the query uses store 0, whatever
        ' mintTenpo holds.
        intTENPO = mintTenpo
        If mintSyohnTenpoLock = 1 Then
            intTENPO = 0
        End If
        ' Cleared first, so both a failed query and a missing product leave an empty name.
        mstrSyohn_Name = ""

        strSQL = "select NM from SYOHN where KAISYA = :KAISYA and TENPO = :TENPO and CD = :CD"
        ' Example: a product whose DELDATE is not 0 returns True from fncSyohn_Check but False
        ' from fncSyohn_Check_NoDelete.
        If blnNoDelete Then
            strSQL &= " and DELDATE = 0"
        End If
        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                .Parameters.Add("KAISYA", mintKaisya)
                .Parameters.Add("TENPO", intTENPO)
                .Parameters.Add("CD", mlngCd)
            End With
            drdMate = objCmd.ExecuteReader
            If drdMate.Read Then
                ' A NULL NM still counts as found, with an empty name.
                mstrSyohn_Name = drdMate("NM").ToString
                blnRtn = True
            End If
            drdMate.Close()
        Catch ex As Exception
            ' Logs only the SQL text and returns False; the name stays empty.
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            blnRtn = False
        Finally
            objCmd.Dispose()
        End Try

        Return blnRtn
    End Function

    ''#########################################
    ''## 概略   : NULLは0
    ''#########################################
    Private Function fncNvl(ByVal objValue As Object) As Object
        ' Returns a boxed Integer 0 for DBNull, which the CDec, CLng and CInt calls in subSetData
        ' convert to 0 of their own type; other values pass through unchanged.
        If IsDBNull(objValue) Then
            Return 0
        End If
        Return objValue
    End Function

End Class
