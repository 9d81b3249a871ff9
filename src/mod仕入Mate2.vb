' Collects purchase detail lines from imported rows, one call per row, and writes them as one
' purchase slip. Each row call looks up the supplier (and, in the product path, the department),
' then overwrites the shared header key mudtKey. It prices the line by tax class, appends it to
' mlstM with the row's record number in mlstRecNum, and adds it to the running totals in
' gobjSITZ.mudtT. In the product path, set products also add component lines to mlstBara.
' fnc仕入Mate2_1伝票_Insert must run after all rows of a slip: it copies the lists into gobjSITZ,
' writes with retries and clears all accumulated state.
Option Strict On
Option Explicit On

Module mod仕入Mate2

    ''' <summary>
    ''' Header key of the slip being built; every row call overwrites it, so the insert stores the
    ''' values set by the last row processed.
    ''' </summary>
    Private mudtKey As clsSITZ.ClsSITZ.Data_Key
    ''' <summary>
    ''' Detail lines of the current slip; Count + 1 gives the next line number, and lines with
    ''' quantity 0 are never added.
    ''' </summary>
    Private mlstM As New List(Of clsSITZ.ClsSITZ.Data_M)
    ''' <summary>
    ''' Component lines produced from set products; each carries the intLine of the parent line it
    ''' was expanded from.
    ''' </summary>
    Private mlstBara As New List(Of clsSITZ.ClsSITZ.Data_M)
    Private mlstT As New List(Of clsSITZ.ClsSITZ.Data_T)
    ''' <summary>
    ''' Record numbers of the source rows, one per accepted row call even when its quantity is 0;
    ''' they are passed to fncReWriteFlg_C after a successful insert.
    ''' </summary>
    Private mlstRecNum As New List(Of Long)             '1.0.4

    '************************************************************************************************
    '* 関数名     : fncAdd仕入明細Mate2商品ﾏｽﾀ
    '* 構文       : fncAdd仕入明細Mate2商品ﾏｽﾀ(ByVal strRowData() As String) As Integer
    '* 機能       : 仕入明細をセット
    '*              セットした明細のチェック
    '*              商品マスタより商品情報取得
    '* 引数     1 : strRowData()    ：セットする明細データ
    '*            2 : udtSYOHN          ：商品マスタ構造体
    '*            3 : intErrField     ：明細インポートでエラーとなっている項目配列番号
    '*
    '* 戻り値     : 0      ：正常
    '*            -2     ：仕入先マスタなし
    '*            -3     ：部門マスタなし
    '*            -4     ：帳合先マスタなし
    '*            -11～-14：エラー明細として追加
    '*
    '* 備考       :
    '************************************************************************************************
    Public Function fncAdd仕入明細Mate2商品ﾏｽﾀ(ByVal strRowData() As String, _
                                         ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, _
                                         ByVal intErrField As Integer) As Integer

        ' Builds one line from the row plus the product master record udtSYOHN. Without gblnErrOK,
        ' a failed supplier, 帳合 or department lookup returns -2, -4 or -3 at once and nothing is
        ' recorded. With gblnErrOK, processing continues, the line is flagged and one of -11 to
        ' -14 is returned; a later failure overwrites an earlier code, so the last one found is
        ' returned.
        Dim strBuf As String
        Dim udtM As clsSITZ.ClsSITZ.Data_M
        Dim intTAXCOMP As Integer
        Dim intTAXKUBN As Integer

        Dim strData As String
        Dim intRetCode As Integer
        Dim intRet As Integer
        Dim intSIIRE As Integer
        Dim intKUBN As Integer
        Dim int名称文字数 As Integer
        Dim blnRet As Boolean

        '初期化
        strData = modToDB.fncMake1Line(strRowData)  '1.0.2
        udtM = New clsSITZ.ClsSITZ.Data_M
        intSIIRE = 0
        intKUBN = 1
        intRetCode = 0
        intTAXCOMP = 0
        intTAXKUBN = 0
        ' Byte limit passed to fncTrimByteSize for the color and size names read from the lookup
        ' tables.
        int名称文字数 = 10                 '名称取得文字数
        Dim intCYOUAI As Integer = 0
        intRet = 0

        Dim decHPRICE As Decimal = 0
        Dim decMEISAI_UKIN As Decimal = 0

        ' Row prices are used only when numeric; blank or non-numeric text leaves 0, and the later
        ' "> 0" checks then keep the master prices.
        If IsNumeric(strRowData(HtFldNum.原価)) = True Then
            decHPRICE = CDec(strRowData(HtFldNum.原価))
        End If
        If IsNumeric(strRowData(HtFldNum.売価)) = True Then
            decMEISAI_UKIN = CDec(strRowData(HtFldNum.売価))
        End If

        '-----------------
        '取引区分
        '-----------------
        If strRowData(HtFldNum.区分) = "23" Then
            intKUBN = 11
        End If

        '-----------

        If Not String.IsNullOrWhiteSpace(strRowData(HtFldNum.帳合)) Then
            intCYOUAI = CInt(strRowData(HtFldNum.帳合))
        End If

        If Not String.IsNullOrWhiteSpace(strRowData(HtFldNum.仕入)) Then
            intSIIRE = CInt(strRowData(HtFldNum.仕入))
        End If

        ' The 帳合 code is checked only when it differs from the supplier code, and then it must be
        ' nonzero and present in the supplier master. For example, supplier 5 with 帳合 0 gives -4,
        ' or -14 when gblnErrOK is set. Equal codes, including both 0, skip the check.
        If intSIIRE <> intCYOUAI Then
            If intCYOUAI = 0 Then
                If gblnErrOK Then
                    '読み飛ばさない。
                    intRet = -14
                Else
                    '1.0.2
                    Return -4
                End If

            Else
                ' A fresh one-element array is set up so that fnc仕入先_get reads the company and
                ' code from element 0 and leaves the found record there.
                gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data() {New clsSIIRE.mclsSIIRE.Data}      '20130310
                gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
                gobjSIIRE.mudtSIIRE(0).mintCD = intCYOUAI
                blnRet = gobjSIIRE.fnc仕入先_get()
                If blnRet = False Then
                    If gblnErrOK Then
                        '読み飛ばさない。
                        intRet = -14
                    Else
                        '1.0.2
                        Return -4
                    End If
                End If
            End If
        End If
        '--------------

        If gintDataKeta < 60 Then
            ' When gintDataKeta is below 60, the supplier comes from the product master instead of
            ' the row, after the 帳合 comparison above has already used the row value.
            intSIIRE = udtSYOHN.mintSIIRE
        End If

        '帳合先マスター読込
        gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data() {New clsSIIRE.mclsSIIRE.Data}      '20130310
        ' Looks up the final supplier code. On success, its tax settings and cost and sell
        ' rounding modes are taken, and the rounding globals feed every fncRound call for cost and
        ' sell totals below.
        gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
        gobjSIIRE.mudtSIIRE(0).mintCD = intSIIRE
        blnRet = gobjSIIRE.fnc仕入先_get()
        If blnRet = False Then
            If gblnErrOK Then
                '読み飛ばさない。
                intRet = -12
            Else
                '1.0.2
                Return -2
            End If
        Else
            intTAXCOMP = gobjSIIRE.mudtSIIRE(0).mintTAXCOMP
            intTAXKUBN = gobjSIIRE.mudtSIIRE(0).mintTAXKUBN
            '端数処理
            gintRound仕入_原価 = gobjSIIRE.mudtSIIRE(0).mintDKEI_COMP
            gintRound仕入_売価 = gobjSIIRE.mudtSIIRE(0).mintUKEI_COMP
            ' With gint帳合先Type 1, the 帳合 code stored in the key comes from the supplier master and
            ' replaces the row value.
            If gint帳合先Type = 1 Then
                intCYOUAI = gobjSIIRE.mudtSIIRE(0).mintCYOUAI
            End If
        End If

        '商品マスタセット時は部門マスタ読込必須
        If udtSYOHN.mintSIRTAX = 9 Then

            ' Product tax class 9 means the class is taken from the department master. The copy
            ' below runs even after a failed lookup under gblnErrOK, taking mintSIRTAX from
            ' whatever element 0 then holds.
            gobjBUMON.mudtBUMON = New clsBUMON.mclsBUMON.Data() {New clsBUMON.mclsBUMON.Data}      '20130310
            gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBUMON.mudtBUMON(0).mintCD = udtSYOHN.mintBUMON
            blnRet = gobjBUMON.fnc部門_get()
            If blnRet = False Then
                If gblnErrOK Then
                    '読み飛ばさない。
                    intRet = -13
                Else
                    '1.0.2
                    Return -3
                End If
            End If
            udtSYOHN.mintSIRTAX = gobjBUMON.mudtBUMON(0).mintSIRTAX
        End If

        '一括入力
        If gobjSIIRE.mudtSIIRE(0).mintSOUGAKU = 1 And udtSYOHN.mintSIRTAX <> 2 Then
            ' A supplier with mintSOUGAKU 1 forces tax class 1 unless the product is tax-free; for
            ' example, class 0 becomes 1 and class 2 stays 2.
            udtSYOHN.mintSIRTAX = 1
        End If

        '仕入ヘッドキー
        '-----------
        With mudtKey

            ' The row date is prefixed with "20" before CInt, so a two-digit-year value such as
            ' yyMMdd becomes the number 20yyMMdd.
            .intS_DATE = gintPC処理日
            .intTENPO = CInt(strRowData(HtFldNum.店番))
            .intKUBN = intKUBN
            .intSIIRE = intSIIRE
            .intDDATE = CInt("20" & strRowData(HtFldNum.日付))
            .intDENP = CInt(strRowData(HtFldNum.汎用))
            .intCYOUAI = intCYOUAI

        End With
        ' The person-in-charge code is held on gobjSITZ and copied into the line and, later, into
        ' the totals.
        gobjSITZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))

        '---------
        '仕入明細
        '---------
        udtM.intLine = mlstM.Count + 1
        ' Line numbers are one past the current count of mlstM. Zero-quantity rows are not added,
        ' so they do not use up a number.
        udtM.intMKUBN = 0               '0本
        udtM.intGYO = 0
        udtM.intBGYO = 0
        udtM.lngTANTO = gobjSITZ.mlngTANTO
        udtM.intMAKER = udtSYOHN.mintMAKER
        udtM.intBUMON = udtSYOHN.mintBUMON                    '1.0.7
        udtM.lngJAN = udtSYOHN.mlngCD
        udtM.intTOKUBAI = 0
        udtM.intHAHOU = gobjSIIRE.mudtSIIRE(0).mintHAHOU
        udtM.intITAK = udtSYOHN.mintITAK
        ' The tax class set here decides which of the price branches below applies and how the N
        ' fields are filled.
        udtM.intTAXKUBN = udtSYOHN.mintSIRTAX
        '税区分でこの後の処理が変わります。
        '0:外税
        '1:内税
        '2:非課税


        udtM.decKOSU = CDec(strRowData(HtFldNum.数量))
        '歩積(円/ｹｰｽ)
        udtM.decBUDUMI_P = udtSYOHN.mdecBUDUMI_P
        '売歩積(%)
        udtM.decBUDUMI_PKIN = udtSYOHN.mdecBUDUMI_PKIN
        '歩積金額(円/個)
        udtM.decBUDUMI_KIN = udtSYOHN.mdecBUDUMI_KIN



        ' Allowance totals are rounded to 2 decimals with the allowance rounding mode; for
        ' example, 1.5 per unit times quantity 3 gives 4.5.
        udtM.decBUDUMI_PKEI = fncRound(udtSYOHN.mdecBUDUMI_PKIN * udtM.decKOSU, 2, gintRound歩積_原価)
        '歩積金額(円/個)
        udtM.decBUDUMI_KEI = fncRound(udtSYOHN.mdecBUDUMI_KIN * udtM.decKOSU, 2, gintRound歩積_原価)
        ' Defaults from the product master; a positive row cost below replaces them.
        udtM.decDKIN = udtSYOHN.mdecDKIN
        udtM.decDKINS = udtSYOHN.mdecDKINS
        udtM.decSDKIN = udtSYOHN.mdecSDKIN
        udtM.decSDKINN = udtSYOHN.mdecSDKIN
        udtM.decSDKINS = udtSYOHN.mdecSDKINS

        ' A zero master net cost clears the allowance total and the gross costs. The same reset
        ' runs again after the row prices are applied.
        If udtM.decSDKIN = 0 Then
            udtM.decBUDUMI_KEI = 0
            udtM.decDKIN = 0
            udtM.decDKINS = 0
        End If

        ' Preliminary net totals from the master cost; all six values are recomputed after the
        ' tax-class branch from the final net cost.
        udtM.decSDKEI = fncRound(udtSYOHN.mdecSDKIN * udtM.decKOSU, 0, gintRound歩積_原価)
        udtM.decSDKEIS = fncGet税込額(udtM.decSDKEI, gintRound歩積_原価, udtSYOHN.mintBUMON, gintPC処理日)
        udtM.decSDKEIN = udtM.decSDKEI
        udtM.decSKKEI = udtM.decSDKEI
        udtM.decSKKEIN = udtM.decSDKEI
        udtM.decSKKEIS = udtM.decSDKEIS

        udtM.decUKIN = udtSYOHN.mdecUKIN
        udtM.decUKINS = udtSYOHN.mdecUKINS

        ' Tax class 0 means the row cost is exclusive: a positive value replaces the net cost, the
        ' inclusive value is derived from it, and gross cost adds both allowances. For example,
        ' cost 100 with allowances 2 and 3 gives a gross cost of 105.
        If udtM.intTAXKUBN = 0 Then
            '仕入単価が0,-(マイナス）は置き換えない
            If decHPRICE > 0 Then

                udtM.decSDKIN = decHPRICE
                udtM.decSDKINN = decHPRICE
                udtM.decSDKINS = fncGet税込額(udtM.decSDKIN, gint端数処理, udtM.intBUMON, gintPC処理日)

                udtM.decDKIN = udtM.decSDKIN + udtM.decBUDUMI_PKIN + udtM.decBUDUMI_KIN
                udtM.decDKINS = fncGet税込額(udtM.decDKIN, gint端数処理, udtSYOHN.mintBUMON, gintPC処理日)

            End If

            ' The row sell price is taken as tax-inclusive and the exclusive value is derived,
            ' unless gintHT売価税種別 is 1, in which case it is taken as exclusive and the inclusive
            ' value is derived.
            If decMEISAI_UKIN > 0 Then
                udtM.decUKINS = decMEISAI_UKIN
                udtM.decUKIN = fncGet税抜額(udtM.decUKINS, gint端数処理, udtM.intBUMON, mudtKey.intS_DATE)
                If gintHT売価税種別 = 1 Then
                    udtM.decUKIN = decMEISAI_UKIN
                    udtM.decUKINS = fncGet税込額(udtM.decUKIN, gint端数処理, udtM.intBUMON, mudtKey.intS_DATE)
                End If
            End If

        ElseIf udtM.intTAXKUBN = 1 Then
            '仕入単価が0,-(マイナス）は置き換えない
            If decHPRICE > 0 Then
                ' Tax class 1 means the row cost is inclusive: the exclusive net cost is derived
                ' with fncGet税抜額, and the gross cost is still built from that exclusive value plus
                ' the allowances.
                udtM.decSDKINS = decHPRICE
                udtM.decSDKINN = decHPRICE
                udtM.decSDKIN = fncGet税抜額(udtM.decSDKINS, gint端数処理, udtM.intBUMON, gintPC処理日)

                udtM.decDKIN = udtM.decSDKIN + udtM.decBUDUMI_PKIN + udtM.decBUDUMI_KIN
                udtM.decDKINS = fncGet税込額(udtM.decDKIN, gint端数処理, udtSYOHN.mintBUMON, gintPC処理日)

            End If
            If decMEISAI_UKIN > 0 Then
                udtM.decUKINS = decMEISAI_UKIN
                udtM.decUKIN = fncGet税抜額(udtM.decUKINS, gint端数処理, udtM.intBUMON, mudtKey.intS_DATE)
                If gintHT売価税種別 = 1 Then
                    udtM.decUKIN = decMEISAI_UKIN
                    udtM.decUKINS = fncGet税込額(udtM.decUKIN, gint端数処理, udtM.intBUMON, mudtKey.intS_DATE)
                End If
            End If

        ElseIf udtM.intTAXKUBN = 2 Then
            '仕入単価が0,-(マイナス）は置き換えない
            If decHPRICE > 0 Then
                ' Tax class 2 means tax-free: the row cost fills the exclusive, N and inclusive
                ' net fields with the same value. Any class other than 0, 1 or 2 leaves the master
                ' prices unchanged.
                udtM.decSDKIN = decHPRICE
                udtM.decSDKINN = decHPRICE
                udtM.decSDKINS = decHPRICE

                udtM.decDKIN = udtM.decSDKIN + udtM.decBUDUMI_PKIN + udtM.decBUDUMI_KIN
                udtM.decDKINS = fncGet税込額(udtM.decDKIN, gint端数処理, udtSYOHN.mintBUMON, gintPC処理日)

            End If
            If decMEISAI_UKIN > 0 Then
                udtM.decUKINS = decMEISAI_UKIN
                udtM.decUKIN = decMEISAI_UKIN
            End If
        End If

        '1.0.6
        If udtM.decSDKIN = 0 Then
            ' This only triggers when the master net cost was 0 and no positive row cost replaced
            ' it; for example, master 0 with a blank row cost keeps all gross cost amounts at 0.
            udtM.decBUDUMI_KEI = 0
            udtM.decDKIN = 0
            udtM.decDKINS = 0
        End If


        ' Like the cost and sell totals below, the net cost total keeps the sign of the quantity.
        ' For example, net cost 100 and quantity -2 give -200.
        udtM.decSDKEI = fncRound(udtM.decSDKIN * udtM.decKOSU, 0, gintRound歩積_原価)               '20121022  decSDKEI 原価から歩積金額を引いた額に変更
        ' The inclusive net total is derived from the rounded exclusive total, not from the unit
        ' inclusive price times the quantity.
        udtM.decSDKEIS = fncGet税込額(udtM.decSDKEI, gintRound歩積_原価, udtSYOHN.mintBUMON, gintPC処理日)
        udtM.decSDKEIN = udtM.decSDKEI
        ' The SK totals mirror the SD totals, and the SK exclusive total later feeds the slip's
        ' net-cost tax base.
        udtM.decSKKEI = udtM.decSDKEI                                                           '20120222【バラ？】商品の単価、数量より値を取得
        udtM.decSKKEIN = udtM.decSDKEI
        udtM.decSKKEIS = udtM.decSDKEIS

        ' Gross totals use the supplier's cost rounding mode at 0 decimals; for example, 105 times
        ' 3 gives 315.
        udtM.decDKEI = fncRound(udtM.decDKIN * udtM.decKOSU, 0, gintRound仕入_原価)
        udtM.decDKEIS = fncRound(udtM.decDKINS * udtM.decKOSU, 0, gintRound仕入_原価)

        ' Sell totals use the supplier's separate sell rounding mode.
        udtM.decUKEI = fncRound(udtM.decUKIN * udtM.decKOSU, 0, gintRound仕入_売価)
        udtM.decUKEIS = fncRound(udtM.decUKINS * udtM.decKOSU, 0, gintRound仕入_売価)
        '上代
        udtM.intZKOSIN = 0

        '1.0.8
        If udtM.intTAXKUBN = 1 Then
            ' For tax class 1, the N fields hold tax-inclusive values; for every other class, they
            ' hold the exclusive ones. The same applies to the unit prices and the totals.
            udtM.decDKINN = udtM.decDKINS
            udtM.decUKINN = udtM.decUKINS

            udtM.decDKEIN = udtM.decDKEIS
            udtM.decUKEIN = udtM.decUKEIS
        Else
            udtM.decDKINN = udtM.decDKIN
            udtM.decUKINN = udtM.decUKIN

            udtM.decDKEIN = udtM.decDKEI
            udtM.decUKEIN = udtM.decUKEI
        End If

        udtM.intchkDelete = 0
        ' The line is flagged 99999999 if the import reported a bad field or any lookup above
        ' failed. Flagged lines are left out of the totals and of set expansion.
        If intErrField = 0 And intRet = 0 Then
            udtM.intERR = 0
        Else
            udtM.intERR = 99999999
        End If

        '商品情報
        udtM.strHINBAN = "" & udtSYOHN.mstrHINBAN
        udtM.intCOLONO = udtSYOHN.mintCOLONO
        udtM.intSIZENO = udtSYOHN.mintSIZENO
        udtM.intKISETU = udtSYOHN.mintKISETU

        'Mate-II仕入から付加
        udtM.decKKEIN = udtM.decDKEIN
        udtM.decPKEIN = 0
        udtM.decKKEI = udtM.decDKEI
        udtM.decKKEIS = udtM.decDKEIS
        udtM.intNDATE1 = 0
        udtM.intKIKAKCD1 = udtSYOHN.mintKIKAKCD1
        udtM.intKIKAKCD2 = udtSYOHN.mintKIKAKCD2
        '20121115 企画コード3から追加
        udtM.intKIKAKCD3 = udtSYOHN.mintKIKAKCD3
        udtM.intKIKAKCD4 = udtSYOHN.mintKIKAKCD4
        udtM.intKIKAKCD5 = udtSYOHN.mintKIKAKCD5
        udtM.intKIKAKCD6 = udtSYOHN.mintKIKAKCD6


        udtM.intHINKUBN1 = udtSYOHN.mintHINKUBN1
        udtM.intHINKUBN2 = udtSYOHN.mintHINKUBN2
        udtM.intGENKA = udtSYOHN.mintGENKA
        udtM.intPRES = udtSYOHN.mintPRES
        udtM.intMGyo = 0

        '色・サイズ名称セット
        If gblnColorNameType = True Then
            ' gblnColorNameType chooses between the master's own color text and a lookup in
            ' gdtbCOLOR trimmed to 10 bytes; size names follow the same rule.
            udtM.strCOLONAME = "" & udtSYOHN.mstrCOLOR
        Else
            strBuf = fncGetNM_MyTable(gdtbCOLOR, udtM.intCOLONO)
            udtM.strCOLONAME = fncTrimByteSize(strBuf, int名称文字数)
        End If
        If gblnSizeNameType = True Then
            udtM.strSIZENAME = "" & udtSYOHN.mstrSSIZE
        Else
            strBuf = fncGetNM_MyTable(gdtbSIZE, udtM.intSIZENO)
            udtM.strSIZENAME = fncTrimByteSize(strBuf, int名称文字数)
        End If
        '品番区分名称セット
        udtM.strHINKUBNNM = fncGet品番区分名称(udtM.intHINKUBN1, udtM.intHINKUBN2)
        '季節名称セット
        udtM.strKISETUNM = fncGetNM_MyTable(gdtb季節, udtM.intKISETU)

        ' The department name stays empty here, while the order-based path fills it with
        ' fncGetBumonNMForTag.
        udtM.strBUMONNM = ""
        udtM.decTAGKOSU = 0
        udtM.intTAG_Flag = 0

        '# 店名取得用品番区分を付加
        udtM.intHINBAN_N = udtSYOHN.mintHINBAN_N

        '# 商品名取得用色を付加
        udtM.intCOLOR_N = udtSYOHN.mintCOLOR_N
        '品番有無チェック
        udtM.intHINBAN_Flag = 0
        ' The maker-code lookup runs only for a nonzero maker and a non-blank code. The name comes
        ' from the maker-code master when found; otherwise it is the product name trimmed to 30
        ' bytes. Flags 1 (found) and 2 (not found) are set only on the first line with that code
        ' in this slip, because fncCheckSameHINBAN searches lines already added.
        If udtM.intMAKER <> 0 And Trim(udtM.strHINBAN) <> "" Then
            gobjHinban.mintKAISYA = gintIni会社
            gobjHinban.mintMAKER = udtM.intMAKER
            gobjHinban.mstrHINBAN = "" & udtM.strHINBAN

            If gobjHinban.Fnc品番_Check() = True Then
                udtM.strNAME = "" & gobjHinban.mstrHINBAN_NM
                '2.6.2
                If fncCheckSameHINBAN(udtM.strHINBAN) = False Then
                    udtM.intHINBAN_Flag = 1
                End If
            Else

                '品番名称はメーカー品番マスターになければ、商品マスターとする
                udtM.strNAME = fncTrimByteSize("" & udtSYOHN.mstrNM, 30)
                '2.6.2
                If fncCheckSameHINBAN(udtM.strHINBAN) = False Then
                    udtM.intHINBAN_Flag = 2
                End If


            End If

        End If


        ' The purchase tax class stored on the line is the final class after the department and
        ' total-amount adjustments.
        udtM.intSIRTAX = udtM.intTAXKUBN
        '20130303 プログラム設計書No.24
        udtM.intLABELNO = 0
        udtM.intNDATE = 0

        udtM.lngJan_Old = 0
        udtM.decZKOSU_Old = 0
        udtM.decZDKEI_Old = 0
        udtM.decZUKEI_Old = 0

        'セット商品区分にセットされていた場合バラフラグを判断してバラ行を追加
        If udtSYOHN.mintSETKUB = 1 AndAlso udtM.intERR = 0 AndAlso udtM.decKOSU <> 0 Then '2.5.4 改善要望
            ' Only a set product on an error-free, nonzero line is expanded. A negative result
            ' flags the parent and returns -11. A positive count means component lines were added
            ' to mlstBara.
            intRetCode = fncAdd仕入バラ2(udtM, udtSYOHN)
            If intRetCode < 0 Then
                udtM.intERR = 99999999
                intRet = -11
            End If
            If intRetCode = 0 Then
                udtM.intMKUBN = 0           '商品マスター参照可能
            End If
        End If
        ' intRetCode stays 0 unless expansion failed. A failed expansion without gblnErrOK records
        ' neither the line nor the record number, and adds no component lines, since fncAdd仕入バラ2
        ' returns before its loop.
        If (0 <= intRetCode) Or gblnErrOK Then

            '0行は入れない
            If udtM.decKOSU <> 0 Then
                mlstM.Add(udtM)         '仕入明細（ＮＩＬまたは７７７ｻｲｽﾞＣＤは除く)
            End If

            ' The record number is kept even when the quantity is 0, so the flag rewrite after the
            ' insert also covers skipped zero rows.
            mlstRecNum.Add(glngNowRecNum)     '1.0.4

        End If


        '仕入合計ワーク加算
        If udtM.intERR = 0 And udtM.decKOSU <> 0 Then
            ' Only error-free, nonzero lines reach the totals, using the product's final tax class
            ' and the supplier's tax settings.
            Call subAdd仕入合計Mate2(udtM, udtSYOHN.mintSIRTAX, intTAXCOMP, intTAXKUBN)
        End If

        ' The slip's net-cost tax is recomputed on every row as the inclusive amount of the
        ' running SK base minus that base; for example, if fncGet税込額 turns 1000 into 1100, the tax
        ' is 100.
        gobjSITZ.mudtT.decTAXSKKIN = fncGet税込額(gobjSITZ.mudtT.decSZEI_TAISYO_SK, gint端数処理, 0, gintPC処理日) - gobjSITZ.mudtT.decSZEI_TAISYO_SK

        Return intRet

    End Function


    '************************************************************************************************
    '* 関数名     : fncAdd仕入明細Mate2
    '* 構文       : fncAdd仕入明細Mate2(ByVal strRowData() As String, ByVal objHACYU As clsHACY.ClsHACY, ByVal intErrField As Integer) As Integer
    '* 機能       : 仕入明細をセット
    '*              セットした明細のチェック
    '*              発注データより商品情報取得
    '* 引数     1 : strRowData()    ：セットする明細データ
    '*            2 : objHACYU        ：発注データクラス
    '*            3 : intErrField     ：明細インポートでエラーとなっている項目配列番号
    '* 戻り値     : 0      ：正常
    '*            -2     ：仕入先マスタなし
    '*            -4     ：帳合先マスタなし
    '*            -12,-14：エラー明細として追加
    '*
    '* 備考       :
    '************************************************************************************************
    Public Function fncAdd仕入明細Mate2(ByVal strRowData() As String, _
                                         ByVal objHACYU As clsHACY.ClsHACY, _
                                         ByVal intErrField As Integer) As Integer

        ' Builds one line from the row plus order data objHACYU, with the same header, supplier
        ' and totals flow as the product-master path. There is no department lookup, allowance,
        ' net-cost pricing or set expansion, so the possible returns are 0, -2 and -4, or -12 and
        ' -14 under gblnErrOK.
        Dim strBuf As String
        Dim udtM_HACY As clsHACY.ClsHACY.Data_M
        Dim udtM As clsSITZ.ClsSITZ.Data_M
        Dim intTAXCOMP As Integer
        Dim intTAXKUBN As Integer

        Dim strData As String
        Dim intRetCode As Integer
        Dim intRet As Integer
        Dim intSIIRE As Integer
        Dim intKUBN As Integer
        Dim int名称文字数 As Integer
        Dim blnRet As Boolean

        '初期化
        strData = modToDB.fncMake1Line(strRowData)  '1.0.2
        udtM = New clsSITZ.ClsSITZ.Data_M
        intSIIRE = 0
        intKUBN = 1
        intRetCode = 0
        intTAXCOMP = 0
        intTAXKUBN = 0
        int名称文字数 = 10                 '名称取得文字数
        ' Only element 1 of the order's detail array is read, so the caller must place the
        ' matching order line there.
        udtM_HACY = objHACYU.mudtM(1)

        '1.0.7
        Dim intCYOUAI As Integer = 0
        intRet = 0

        Dim decHPRICE As Decimal = 0                         ''2.1.3
        Dim decMEISAI_UKIN As Decimal = 0                    ''2.1.3

        If IsNumeric(strRowData(HtFldNum.原価)) = True Then
            decHPRICE = CDec(strRowData(HtFldNum.原価))
        End If
        If IsNumeric(strRowData(HtFldNum.売価)) = True Then
            decMEISAI_UKIN = CDec(strRowData(HtFldNum.売価))
        End If

        '-----------------
        '取引区分
        '-----------------
        If strRowData(HtFldNum.区分) = "23" Then
            intKUBN = 11
        End If

        '-----------

        If Not String.IsNullOrWhiteSpace(strRowData(HtFldNum.帳合)) Then
            intCYOUAI = CInt(strRowData(HtFldNum.帳合))
        End If

        If Not String.IsNullOrWhiteSpace(strRowData(HtFldNum.仕入)) Then
            intSIIRE = CInt(strRowData(HtFldNum.仕入))
        End If

        If intSIIRE <> intCYOUAI Then
            If intCYOUAI = 0 Then
                If gblnErrOK Then
                    '読み飛ばさない。
                    intRet = -14
                Else
                    '1.0.2
                    Return -4
                End If

            Else
                gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data() {New clsSIIRE.mclsSIIRE.Data}      '20130310
                gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
                gobjSIIRE.mudtSIIRE(0).mintCD = intCYOUAI
                blnRet = gobjSIIRE.fnc仕入先_get()
                If blnRet = False Then
                    If gblnErrOK Then
                        '読み飛ばさない。
                        intRet = -14
                    Else
                        '1.0.2
                        Return -4
                    End If
                End If
            End If
        End If
        '--------------

        If gintDataKeta < 60 Then
            ' When gintDataKeta is below 60, the supplier comes from the order header instead of
            ' the row.
            intSIIRE = objHACYU.mudtKey.intSIIRE
        End If

        '帳合先マスター読込
        gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data() {New clsSIIRE.mclsSIIRE.Data}      '20130310
        ' Unlike the product path, a successful lookup here never replaces the 帳合 code from the
        ' supplier master.
        gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
        gobjSIIRE.mudtSIIRE(0).mintCD = intSIIRE
        blnRet = gobjSIIRE.fnc仕入先_get()
        If blnRet = False Then
            If gblnErrOK Then
                '読み飛ばさない。
                intRet = -12
            Else
                '1.0.2
                Return -2
            End If
        Else
            intTAXCOMP = gobjSIIRE.mudtSIIRE(0).mintTAXCOMP
            intTAXKUBN = gobjSIIRE.mudtSIIRE(0).mintTAXKUBN
            '端数処理
            gintRound仕入_原価 = gobjSIIRE.mudtSIIRE(0).mintDKEI_COMP
            gintRound仕入_売価 = gobjSIIRE.mudtSIIRE(0).mintUKEI_COMP
        End If

        '--------

        '仕入ヘッドキー
        '-----------
        With mudtKey

            .intS_DATE = gintPC処理日
            .intTENPO = CInt(strRowData(HtFldNum.店番))
            .intKUBN = intKUBN
            .intSIIRE = intSIIRE
            .intDDATE = CInt("20" & strRowData(HtFldNum.日付))
            .intDENP = CInt(strRowData(HtFldNum.汎用))
            .intCYOUAI = intCYOUAI

        End With
        gobjSITZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))

        '---------
        '仕入明細
        '---------
        udtM.intLine = mlstM.Count + 1
        udtM.intMKUBN = 0               '0本
        udtM.intGYO = 0
        udtM.intBGYO = 0
        udtM.lngTANTO = gobjSITZ.mlngTANTO
        udtM.intMAKER = udtM_HACY.intMAKER
        udtM.intBUMON = udtM_HACY.intBUMON                    '1.0.7
        ' The product code comes from the row column and must be numeric, or CLng throws.
        udtM.lngJAN = CLng(strRowData(HtFldNum.商品))

        ' Special-sale flag, payment method, tax class and default prices are taken from the order
        ' line.
        udtM.intTOKUBAI = udtM_HACY.intTOKUBAI
        udtM.intHAHOU = udtM_HACY.intHAHOU
        udtM.intITAK = udtM_HACY.intITAK
        udtM.intTAXKUBN = udtM_HACY.intTAXKUBN

        udtM.decKOSU = CDec(strRowData(HtFldNum.数量))
        udtM.decDKIN = udtM_HACY.decDKIN
        udtM.decDKINS = udtM_HACY.decDKINS
        udtM.decUKIN = udtM_HACY.decUKIN
        udtM.decUKINS = udtM_HACY.decUKINS
        '----------------------------------
        '仕入単価が0,-(マイナス）は置き換えない
        If udtM.intTAXKUBN = 0 Then
            ' For tax class 0, the row cost is exclusive and its inclusive value is derived at the
            ' slip date intDDATE, while sell prices use the processing date intS_DATE. The row
            ' sell price here is always treated as exclusive.
            If decHPRICE > 0 Then
                udtM.decDKIN = decHPRICE
                udtM.decDKINS = fncGet税込額(udtM.decDKIN, gint端数処理, udtM.intBUMON, mudtKey.intDDATE)
            End If
            If decMEISAI_UKIN > 0 Then
                udtM.decUKIN = decMEISAI_UKIN
                udtM.decUKINS = fncGet税込額(udtM.decUKIN, gint端数処理, udtM.intBUMON, mudtKey.intS_DATE)
            End If
        ElseIf udtM.intTAXKUBN = 1 Then
            ' For tax class 1, both row prices are treated as inclusive and the exclusive values
            ' are derived.
            If decHPRICE > 0 Then
                udtM.decDKINS = decHPRICE
                udtM.decDKIN = fncGet税抜額(udtM.decDKINS, gint端数処理, udtM.intBUMON, mudtKey.intDDATE)
            End If
            If decMEISAI_UKIN > 0 Then
                udtM.decUKINS = decMEISAI_UKIN
                udtM.decUKIN = fncGet税抜額(udtM.decUKINS, gint端数処理, udtM.intBUMON, mudtKey.intS_DATE)
            End If
        ElseIf udtM.intTAXKUBN = 2 Then
            ' For tax class 2, each row price fills the exclusive and inclusive fields with the
            ' same value.
            If decHPRICE > 0 Then
                udtM.decDKINS = decHPRICE
                udtM.decDKIN = decHPRICE
            End If
            If decMEISAI_UKIN > 0 Then
                udtM.decUKINS = decMEISAI_UKIN
                udtM.decUKIN = decMEISAI_UKIN
            End If
        End If
        '----------------------------------------------

        '-----------------------------------------------------
        udtM.decDKEI = fncRound(udtM.decDKIN * udtM.decKOSU, 0, gintRound仕入_原価)
        ' These totals use the rounding modes set by the last successful supplier lookup, so a
        ' failed lookup leaves the modes from an earlier call in effect.
        udtM.decDKEIS = fncRound(udtM.decDKINS * udtM.decKOSU, 0, gintRound仕入_原価)

        udtM.decUKEI = fncRound(udtM.decUKIN * udtM.decKOSU, 0, gintRound仕入_売価)
        udtM.decUKEIS = fncRound(udtM.decUKINS * udtM.decKOSU, 0, gintRound仕入_売価)
        '上代
        udtM.intZKOSIN = 0

        '1.0.8
        If udtM.intTAXKUBN = 1 Then
            udtM.decDKINN = udtM.decDKINS
            udtM.decUKINN = udtM.decUKINS

            udtM.decDKEIN = udtM.decDKEIS
            udtM.decUKEIN = udtM.decUKEIS
        Else
            udtM.decDKINN = udtM.decDKIN
            udtM.decUKINN = udtM.decUKIN

            udtM.decDKEIN = udtM.decDKEI
            udtM.decUKEIN = udtM.decUKEI
        End If

        udtM.intchkDelete = 0
        ' The line is flagged 99999999 when the import reported a bad field or a lookup failed;
        ' flagged lines are not totalled.
        If intErrField = 0 And intRet = 0 Then
            udtM.intERR = 0
        Else
            udtM.intERR = 99999999
        End If

        '20121026 発注日、仕入日付項目追加
        '発注日
        udtM.intHSDate = objHACYU.mudtKey.intS_DATE
        ' These order key fields tie the purchase line back to its order line; intHSiire keeps the
        ' order's supplier.
        udtM.intHTenpo = objHACYU.mudtKey.intTENPO
        udtM.intHSiire = objHACYU.mudtKey.intSIIRE            '表示時の仕入先レート適用のため
        udtM.intHDenp = objHACYU.mudtKey.intDENP
        udtM.intHGyo = udtM_HACY.intGYO
        '仕入日
        udtM.intHSIDate = mudtKey.intS_DATE
        ' CInt rounds a fractional quantity to the nearest even integer at .5; for example, 2.5
        ' becomes 2.
        udtM.intHSIKosu = CInt(udtM.decKOSU)
        udtM.intHSIDenp = mudtKey.intDENP

        '商品情報
        udtM.strHINBAN = "" & udtM_HACY.strHINBAN
        udtM.intCOLONO = udtM_HACY.intCOLONO
        udtM.intSIZENO = udtM_HACY.intSIZENO
        udtM.intKISETU = udtM_HACY.intKISETU

        'Mate-II仕入から付加
        udtM.decKKEIN = udtM.decDKEIN
        udtM.decPKEIN = 0
        udtM.decKKEI = udtM.decDKEI
        udtM.decKKEIS = udtM.decDKEIS

        '20121026 仕入済フラグ判断　
        If udtM_HACY.decKOSU <= udtM.intHSIKosu + CInt(udtM_HACY.decSIKOSU) Then
            ' The order line counts as fully received when ordered quantity is no more than this
            ' quantity plus the quantity already received. For example, with 10 ordered and 6
            ' received, a row of 4 sets the end date, and a row of 3 leaves it at 0.
            udtM.intHSIENDDate = udtM.intHSIDate
        Else
            udtM.intHSIENDDate = 0
        End If

        udtM.intNDATE1 = udtM_HACY.intNDATE1

        udtM.intKIKAKCD1 = udtM_HACY.intKIKAKCD1
        udtM.intKIKAKCD2 = udtM_HACY.intKIKAKCD2
        '20121115 企画コード3から追加
        udtM.intKIKAKCD3 = udtM_HACY.intKIKAKCD3
        udtM.intKIKAKCD4 = udtM_HACY.intKIKAKCD4
        udtM.intKIKAKCD5 = udtM_HACY.intKIKAKCD5
        udtM.intKIKAKCD6 = udtM_HACY.intKIKAKCD6


        udtM.intHINKUBN1 = udtM_HACY.intHINKUBN1
        udtM.intHINKUBN2 = udtM_HACY.intHINKUBN2
        udtM.intGENKA = udtM_HACY.intGENKA
        udtM.intPRES = udtM_HACY.intPRES
        udtM.intMGyo = udtM_HACY.intMGYO

        '色・サイズ名称セット
        If gblnColorNameType = True Then
            udtM.strCOLONAME = "" & udtM_HACY.strCOLONAME
        Else
            strBuf = fncGetNM_MyTable(gdtbCOLOR, udtM.intCOLONO)
            udtM.strCOLONAME = fncTrimByteSize(strBuf, int名称文字数)
        End If
        If gblnSizeNameType = True Then
            udtM.strSIZENAME = "" & udtM_HACY.strSIZENAME
        Else
            strBuf = fncGetNM_MyTable(gdtbSIZE, udtM.intSIZENO)
            udtM.strSIZENAME = fncTrimByteSize(strBuf, int名称文字数)
        End If
        '品番区分名称セット
        udtM.strHINKUBNNM = fncGet品番区分名称(udtM.intHINKUBN1, udtM.intHINKUBN2)
        '季節名称セット
        udtM.strKISETUNM = fncGetNM_MyTable(gdtb季節, udtM.intKISETU)
        ' The department name comes from fncGetBumonNMForTag, using the department and the first
        ' plan code.
        udtM.strBUMONNM = fncGetBumonNMForTag(udtM.intBUMON, udtM.intKIKAKCD1)
        udtM.decTAGKOSU = 0
        udtM.intTAG_Flag = 0

        '品番有無チェック
        udtM.intHINBAN_Flag = 0
        ' The maker-code fields are filled before the check and the name starts empty, so a line
        ' with no maker or no code keeps an empty name unless the product lookup supplies one.
        gobjHinban.mintKAISYA = gintIni会社
        gobjHinban.mintMAKER = udtM.intMAKER
        gobjHinban.mstrHINBAN = "" & udtM.strHINBAN
        udtM.strNAME = ""
        ' Flags 1 and 2 are set only on the first line with this code in the slip; a missing
        ' maker-code record leaves the name empty here.
        If udtM.intMAKER <> 0 And Trim(gobjHinban.mstrHINBAN) <> "" Then
            If gobjHinban.Fnc品番_Check() = True Then
                udtM.strNAME = "" & gobjHinban.mstrHINBAN_NM
                If fncCheckSameHINBAN(udtM.strHINBAN) = False Then
                    udtM.intHINBAN_Flag = 1
                End If
            Else
                If fncCheckSameHINBAN(udtM.strHINBAN) = False Then
                    udtM.intHINBAN_Flag = 2                      '2.5.4 改善要望
                End If
            End If

        End If


        '20130201
        gobjSYOHN.mintKaisya = gintIni会社
        ' The product master is checked by company, store and product code. Only a flag-2 line
        ' takes the product name, so later lines with the same code keep an empty name. A missing
        ' product sets intJAN_Flag to 2.
        gobjSYOHN.mintTenpo = mudtKey.intTENPO
        gobjSYOHN.mlngCd = udtM.lngJAN
        If gobjSYOHN.fncSyohn_Check() = True Then
            '品名が品番マスタにない場合
            If udtM.intHINBAN_Flag = 2 Then         '2.5.4 改善要望
                udtM.strNAME = "" & gobjSYOHN.mstrSyohn_Name
            End If
        Else
            udtM.intJAN_Flag = 2
        End If

        udtM.intSIRTAX = udtM.intTAXKUBN
        '20130303 プログラム設計書No.24
        udtM.intLABELNO = 0
        ' The delivery date is copied from the order line; the product-master path sets it to 0.
        udtM.intNDATE = udtM_HACY.intNDATE

        udtM.lngJan_Old = 0
        udtM.decZKOSU_Old = 0
        udtM.decZDKEI_Old = 0
        udtM.decZUKEI_Old = 0

        ' intRetCode is never changed in this path, so the line is always recorded when its
        ' quantity is nonzero.
        If (0 <= intRetCode) Or gblnErrOK Then

            '0行は入れない
            If udtM.decKOSU <> 0 Then
                mlstM.Add(udtM)         '仕入明細（ＮＩＬまたは７７７ｻｲｽﾞＣＤは除く)
            End If

            mlstRecNum.Add(glngNowRecNum)     '1.0.4

        End If


        '仕入合計ワーク加算
        If udtM.intERR = 0 And udtM.decKOSU <> 0 Then
            ' The tax-base bucket is chosen by the order line's tax class, while the tax amount
            ' uses the supplier settings read above.
            Call subAdd仕入合計Mate2(udtM, udtM_HACY.intTAXKUBN, intTAXCOMP, intTAXKUBN)
        End If

        gobjSITZ.mudtT.decTAXSKKIN = fncGet税込額(gobjSITZ.mudtT.decSZEI_TAISYO_SK, gint端数処理, 0, gintPC処理日) - gobjSITZ.mudtT.decSZEI_TAISYO_SD

        Return intRet

    End Function
    '************************************************************************************************
    '* 関数名     : fncAdd仕入バラ2
    '* 構文       : fncAdd仕入バラ2(ByVal udtM As clsSITZ.ClsSITZ.Data_M, ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer
    '* 機能       : 仕入バラデータをセットする
    '* 引数     1 : udtM            : 仕入明細構造体
    '*            2 : udtSYOHN        : 商品マスタ構造体
    '*
    '* 戻り値     : セット明細件数（0以下はセット明細なし、またはエラー）
    ' *
    '* 備考       : 商品マスタ、セット明細マスタ、部門マスタ参照
    '************************************************************************************************
    Private Function fncAdd仕入バラ2( _
                               ByVal udtM As clsSITZ.ClsSITZ.Data_M, _
                               ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data _
                                      ) As Integer
        ' Expands a set product into component lines in mlstBara. It reads the set detail master
        ' for the product, then builds one line per entry with the parent's line number. It
        ' returns the entry count from fncGetAll; zero or a negative value means no lines were
        ' added.
        Dim blnSyohn As Boolean = True, blnRet As Boolean
        Dim intCnt As Integer
        Dim udtB As New clsSITZ.ClsSITZ.Data_M
        Dim intS_ARY As Integer
        Dim intBuff As Integer
        Dim int名称文字数 As Integer
        Dim strBuff As String

        intBuff = 0
        intS_ARY = 0
        strBuff = ""

        int名称文字数 = 10                 '名称取得文字数

        'セット明細マスタ読込
        With gobjSETMF
            ' Entries are keyed by the parent product. With gintSyohnTenpoLock 1, the store-0
            ' entries are read, so all stores share one set definition.
            .mintKaisya = udtSYOHN.mintKAISYA
            .mintTenpo = udtSYOHN.mintTENPO
            .mlngCd = udtSYOHN.mlngCD

            'セット品名称統一
            If gintSyohnTenpoLock = 1 Then
                .mintTenpo = 0
            End If
        End With

        ' Set entries are read from index 1 up to the returned count.
        intS_ARY = gobjSETMF.fncGetAll()
        If intS_ARY <= 0 Then
            Return intS_ARY
        End If

        '商品マスタ及び部門マスタセット
        For intCnt = 1 To intS_ARY

            '初期化                                             2.5.4 改善要望
            gobjSYOHN.sub商品_Clear_All()

            ' Each component is looked up under the parent's store and this program's company; the
            ' store lock above does not apply to this lookup.
            With gobjSYOHN.mudtSYOHN(0)
                .mintKAISYA = gintIni会社
                .mintTENPO = udtSYOHN.mintTENPO
                .mlngCD = gobjSETMF.mudtSETMF(intCnt).mlngJAN
                blnRet = gobjSYOHN.fnc商品_get()
            End With

            ' blnSyohn is True, so every entry becomes a line even when the product lookup fails,
            ' taking whatever values element 0 then holds.
            If blnRet = True Or blnSyohn = True Then
                With udtB
                    '共通項目
                    .intLine = udtM.intLine           '同じ値を登録
                    '----------------------------
                    .intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
                    .intBGYO = gobjSETMF.mudtSETMF(intCnt).mintGYO
                    .lngTANTO = udtM.lngTANTO
                    .intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                    .intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON             '1.0.7
                    .lngJAN = gobjSETMF.mudtSETMF(intCnt).mlngJAN           '20120418 bug No22 コードセット
                    .intTOKUBAI = 0
                    .intHAHOU = udtM.intHAHOU
                    .intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK                        '2.5.4 改善要望
                    .intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX  '2.2.2 修正

                    ' Component quantity is the per-set quantity times the parent quantity; for
                    ' example, 2 per set times 3 sets gives 6, and a negative parent gives -6.
                    .decKOSU = gobjSETMF.mudtSETMF(intCnt).mdecKOSU * udtM.decKOSU           '個数も数量だけの影響のみ受ける

                    ''バラ行はセット明細マスタより明細単価をセットする。
                    .decDKIN = gobjSETMF.mudtSETMF(intCnt).mdecDKIN
                    .decDKINS = gobjSETMF.mudtSETMF(intCnt).mdecDKINS
                    .decUKIN = gobjSETMF.mudtSETMF(intCnt).mdecUKIN
                    .decUKINS = gobjSETMF.mudtSETMF(intCnt).mdecUKINS

                    ' Component totals use the same supplier rounding modes as the parent line, at
                    ' 0 decimals.
                    .decDKEI = fncRound(udtB.decDKIN * udtB.decKOSU, 0, gintRound仕入_原価)
                    .decDKEIS = fncRound(udtB.decDKINS * udtB.decKOSU, 0, gintRound仕入_原価)

                    .decUKEI = fncRound(udtB.decUKIN * udtB.decKOSU, 0, gintRound仕入_売価)
                    .decUKEIS = fncRound(udtB.decUKINS * udtB.decKOSU, 0, gintRound仕入_売価)

                    '上代
                    .intZKOSIN = 0
                    '1.0.8
                    If udtB.intTAXKUBN = 1 Then
                        ' The N fields are chosen here while the tax class may still be 9, so a
                        ' class 9 component always takes the exclusive values, even when the
                        ' department later resolves it to 1.
                        udtB.decDKINN = udtB.decDKINS
                        udtB.decUKINN = udtB.decUKINS

                        udtB.decDKEIN = udtB.decDKEIS
                        udtB.decUKEIN = udtB.decUKEIS
                    Else
                        udtB.decDKINN = udtB.decDKIN
                        udtB.decUKINN = udtB.decUKIN

                        udtB.decDKEIN = udtB.decDKEI
                        udtB.decUKEIN = udtB.decUKEI
                    End If
                    .intchkDelete = 0

                    ' Class 9 is replaced by the department's purchase tax class only when the
                    ' department lookup succeeds; otherwise it stays 9.
                    If udtB.intTAXKUBN = 9 Then
                        gobjBUMON.mudtBUMON = New clsBUMON.mclsBUMON.Data() {New clsBUMON.mclsBUMON.Data}      '20130310
                        gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
                        gobjBUMON.mudtBUMON(0).mintCD = udtB.intBUMON
                        blnRet = gobjBUMON.fnc部門_get()
                        If blnRet = True Then
                            udtB.intTAXKUBN = gobjBUMON.mudtBUMON(0).mintSIRTAX
                        End If
                    End If

                    '商品情報セット
                    .strHINBAN = "" & gobjSYOHN.mudtSYOHN(0).mstrHINBAN
                    .intCOLONO = gobjSYOHN.mudtSYOHN(0).mintCOLONO
                    .intSIZENO = gobjSYOHN.mudtSYOHN(0).mintSIZENO
                    .intKISETU = gobjSYOHN.mudtSYOHN(0).mintKISETU

                    'Mate-II仕入から付加
                    .decKKEIN = .decDKEIN
                    .decPKEIN = 0
                    .decKKEI = .decDKEI
                    .decKKEIS = .decDKEIS
                    .intNDATE1 = 0
                    .intKIKAKCD1 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD1
                    .intKIKAKCD2 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD2

                    '20121115 企画コード3から追加
                    .intKIKAKCD3 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD3
                    .intKIKAKCD4 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD4
                    .intKIKAKCD5 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD5
                    .intKIKAKCD6 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD6

                    .intHINKUBN1 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN1
                    .intHINKUBN2 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN2
                    .intGENKA = gobjSYOHN.mudtSYOHN(0).mintGENKA
                    .intPRES = gobjSYOHN.mudtSYOHN(0).mintPRES
                    .intMGyo = 0

                    '色・サイズ名称セット
                    If gblnColorNameType = True Then
                        ' Color and size names follow the same master-or-table rule as the parent
                        ' line.
                        .strCOLONAME = "" & gobjSYOHN.mudtSYOHN(0).mstrCOLOR
                    Else
                        strBuff = fncGetNM_MyTable(gdtbCOLOR, .intCOLONO)
                        .strCOLONAME = fncTrimByteSize(strBuff, int名称文字数)
                    End If
                    If gblnSizeNameType = True Then
                        .strSIZENAME = "" & gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                    Else
                        strBuff = fncGetNM_MyTable(gdtbSIZE, .intSIZENO)
                        .strSIZENAME = fncTrimByteSize(strBuff, int名称文字数)
                    End If
                    '品番区分名称セット
                    .strHINKUBNNM = fncGet品番区分名称(.intHINKUBN1, .intHINKUBN2)
                    '季節名称セット
                    .strKISETUNM = fncGetNM_MyTable(gdtb季節, .intKISETU)

                    .strBUMONNM = ""
                    .decTAGKOSU = 0
                    .intTAG_Flag = 0

                    '# 店名取得用品番区分を付加
                    .intHINBAN_N = gobjSYOHN.mudtSYOHN(0).mintHINBAN_N
                    '# 商品名取得用色を付加
                    .intCOLOR_N = gobjSYOHN.mudtSYOHN(0).mintCOLOR_N
                    .intHINBAN_Flag = 0

                    ' 品名取得
                    .strNAME = ""
                    ' The name comes only from the maker-code master. Components get no
                    ' product-name fallback, and their code flag stays 0.
                    If .intMAKER <> 0 And Trim(.strHINBAN) <> "" Then
                        gobjHinban.mintKAISYA = gintIni会社
                        gobjHinban.mintMAKER = .intMAKER
                        gobjHinban.mstrHINBAN = "" & .strHINBAN

                        If gobjHinban.Fnc品番_Check() = True Then
                            .strNAME = "" & gobjHinban.mstrHINBAN_NM
                        End If
                    End If
                    .intJAN_Flag = 0
                    ' The stored purchase tax class is the value after the department resolution.
                    .intSIRTAX = .intTAXKUBN

                    '20130304 プログラム設計書No.24
                    .intLABELNO = 0
                    .intNDATE = 0
                    .lngJan_Old = 0
                    .decZKOSU_Old = 0
                    .decZDKEI_Old = 0
                    .decZUKEI_Old = 0

                    '20130201 修正
                    mlstBara.Add(udtB)                    '仕入（無事に追加できた時だけ）
                End With


            End If

        Next

        ' Returns the number of set entries read, which equals the number of component lines
        ' added.
        Return intS_ARY

    End Function

    '************************************************************************************************
    '* 関数名     : fnc仕入Mate2_1伝票_Insert
    '* 構文       : fnc仕入Mate2_1伝票_Insert() As Boolean
    '* 機能       : 仕入データのデータベース(仕入管理)への書き込み処理（仕入ＤＢのｸﾘｱﾌﾗｸﾞｾｯﾄも行う）
    '* 引数     1 : なし
    '*
    '* 戻り値     : True=正常、False=異常
    '*
    '* 備考       : 書き込み失敗時は最大3回まで再試行する
    '************************************************************************************************
    Public Function fnc仕入Mate2_1伝票_Insert() As Boolean
        ' Writes the slip built by the row calls. It must run after the last row of the slip and
        ' before rows of the next slip, since it clears all accumulated state.
        Dim blnRet As Boolean = False
        Dim intCnt As Integer

        ' Arrays are sized count + 1 and filled from index 1, leaving element 0 at its default;
        ' for example, 3 lines give an array of length 4 and a maximum index of 3.
        ReDim gobjSITZ.mudtM(0 To mlstM.Count)
        ReDim gobjSITZ.mudtMB(0 To mlstBara.Count)

        mlstM.CopyTo(gobjSITZ.mudtM, 1)         '2.6.1 (0 To 0に変更）
        mlstBara.CopyTo(gobjSITZ.mudtMB, 1)     '2.6.1 (0 To 0に変更）

        '端末登録データの場合 20120816
        If gintDataKeta < 60 Then
            ' When gintDataKeta is below 60, the slip number comes from a sequence and replaces
            ' the value taken from the row.
            gobjCommDB.pfcGetSirtzSEQ_999()
            mudtKey.intDENP = gobjCommDB.mintSirtzSEQ_999
        End If

        ' The key is assigned after the sequence step so that the stored key carries the generated
        ' slip number.
        gobjSITZ.mudtKey = mudtKey                  '2.6.1
        '20130405 update リトライ処理追加
        With gobjSITZ
            .mintTNMTNO = gintIni端末            ''20120223 商品
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            .mintM_udt_Max = gobjSITZ.mudtM.Length - 1
            .mintMB_udt_Max = gobjSITZ.mudtMB.Length - 1
        End With

        ' The write is tried up to three times, with a 5-second pause after each of the first two
        ' failures. intCnt ends as the number of attempts made.
        For intCnt = 1 To 3
            blnRet = gobjSITZ.FncSITZ_Insert_Syori()

            If blnRet = True Or intCnt = 3 Then
                Exit For
            Else
                System.Threading.Thread.Sleep(5000)
            End If
        Next

        ' On success, the processing flags of every recorded source row are rewritten and the key
        ' is added to glstKey_SITZ. On failure, the detail count is added to gint書込失敗件数.
        If blnRet = True Then
            'フラグセット                  '1.0.4
            Call fncReWriteFlg_C(mlstRecNum)        '1.0.4  'フラグを処理中から完了に書き戻す
            '今回更新レコードのキーを保持 '1.0.4

            mod仕入.glstKey_SITZ.Add(gobjSITZ.mudtKey)
        Else
            gint書込失敗件数 += gobjSITZ.mintM_udt_Max
        End If

        subPutLog("仕入Mate2Insert Ret=" & blnRet.ToString & "  " & "リトライ回数=" & intCnt.ToString & "  " & _
                  "明細件数=" & gobjSITZ.mintM_udt_Max.ToString & "  " & "バラ件数=" & gobjSITZ.mintMB_udt_Max.ToString)

        ' Totals and lists are cleared whether or not the write succeeded, so a failed slip's
        ' lines are discarded.
        Call subClearT()
        Call subClear仕入Mate2()

        Return blnRet
    End Function

    '************************************************************************************************
    '* 関数名     : subAdd仕入合計Mate2
    '* 構文       : subAdd仕入合計Mate2(ByVal udtM As clsSITZ.ClsSITZ.Data_M, ByVal intSIRTAX As Integer,
    '*                                  ByVal intTAXCOMP As Integer, ByVal intTAXKUBN As Integer)
    '* 機能       : 仕入合計ワークへの加算
    '* 引数     1 : udtM            : 仕入明細構造体
    '*            2 : intSIRTAX       : 商品マスタ参照区分
    '*            3 : intTAXCOMP      : 消費税端数処理
    '*            4 : intTAXKUBN      : 消費税区分
    '*
    '* 戻り値     : なし
    '*
    '* 備考       :
    '************************************************************************************************
    Private Sub subAdd仕入合計Mate2(ByVal udtM As clsSITZ.ClsSITZ.Data_M, _
                                    ByVal intSIRTAX As Integer, _
                                    ByVal intTAXCOMP As Integer, _
                                    ByVal intTAXKUBN As Integer)
        ' Adds one line to the running totals in gobjSITZ.mudtT. Quantity, amounts and tax bases
        ' accumulate across calls, while the tax amount is recomputed from the accumulated base
        ' and the other header fields are reset on every call.
        Dim decDKEI丸め As Decimal

        decDKEI丸め = 0

        With gobjSITZ

            '-----------2007.5.18追加
            .mudtT.lngTANTO = udtM.lngTANTO
            '-----------------------

            .mudtT.decTKOSU = .mudtT.decTKOSU + udtM.decKOSU

            .mudtT.decTDKEI = .mudtT.decTDKEI + udtM.decDKEI
            .mudtT.decTDKEIS = .mudtT.decTDKEIS + udtM.decDKEIS
            .mudtT.decTDKEIN = .mudtT.decTDKEIN + udtM.decDKEIN

            .mudtT.decTUKEI = .mudtT.decTUKEI + udtM.decUKEI
            .mudtT.decTUKEIS = .mudtT.decTUKEIS + udtM.decUKEIS
            .mudtT.decTUKEIN = .mudtT.decTUKEIN + udtM.decUKEIN

            ' Cost and sell totals go into the exclusive (0), inclusive (1) or exempt (2) tax-base
            ' bucket; any other class adds to no bucket.
            Select Case intSIRTAX
                Case 0
                    .mudtT.decSZEI_TAISYO_D = .mudtT.decSZEI_TAISYO_D + udtM.decDKEI
                    .mudtT.decSZEI_TAISYO_U = .mudtT.decSZEI_TAISYO_U + udtM.decUKEI
                Case 1
                    .mudtT.decUZEI_TAISYO_D = .mudtT.decUZEI_TAISYO_D + udtM.decDKEI
                    .mudtT.decUZEI_TAISYO_U = .mudtT.decUZEI_TAISYO_U + udtM.decUKEI
                Case 2
                    .mudtT.decHZEI_TAISYO_D = .mudtT.decHZEI_TAISYO_D + udtM.decDKEI
                    .mudtT.decHZEI_TAISYO_U = .mudtT.decHZEI_TAISYO_U + udtM.decUKEI
            End Select

            ' Tax is computed on the whole accumulated exclusive base with the supplier's tax
            ' rounding, so rounding applies once per slip rather than once per line. It is kept
            ' only when the supplier's tax class is 1.
            decDKEI丸め = fncGet税込額(.mudtT.decSZEI_TAISYO_D, intTAXCOMP, 0, mudtKey.intDDATE)
            .mudtT.decNEBIKI = 0
            .mudtT.decSORYO = 0

            If intTAXKUBN = 1 Then
                .mudtT.decTAXKIN = decDKEI丸め - .mudtT.decSZEI_TAISYO_D
            Else
                .mudtT.decTAXKIN = 0
            End If

            ' The consignment flag, like the person-in-charge code, takes the value from the most
            ' recently added line.
            .mudtT.intITAK = udtM.intITAK
            .mudtT.decSKEI = 0
            .mudtT.lngTEGATA = 0
            .mudtT.intTEDATE = 0
            .mudtT.decTESURYO = 0
            .mudtT.lngZAN = 0
            .mudtT.strMEMO = ""                 '2.5.4 改善要望

            ' The K totals and the K tax base mirror the D values after this line's addition.
            .mudtT.decTKKEI = .mudtT.decTDKEI
            .mudtT.decTKKEIS = .mudtT.decTDKEIS
            .mudtT.decTKKEIN = .mudtT.decTDKEIN
            .mudtT.decSZEI_TAISYO_K = .mudtT.decSZEI_TAISYO_D

            .mudtT.decTPKEIN = 0

            .mudtT.decTAXKKIN = .mudtT.decTAXKIN

            ' The net-cost SD and SK totals accumulate separately from the gross totals; both tax
            ' bases use the exclusive net total of each line.
            .mudtT.decTSDKEI = .mudtT.decTSDKEI + udtM.decSDKEI
            .mudtT.decTSDKEIS = .mudtT.decTSDKEIS + udtM.decSDKEIS
            .mudtT.decTSDKEIN = .mudtT.decTSDKEIN + udtM.decSDKEIN

            .mudtT.decTSKKEI = .mudtT.decTSKKEI + udtM.decSKKEI
            .mudtT.decTSKKEIS = .mudtT.decTSKKEIS + udtM.decSKKEIS
            .mudtT.decTSKKEIN = .mudtT.decTSKKEIN + udtM.decSKKEIN

            .mudtT.decSZEI_TAISYO_SD = .mudtT.decSZEI_TAISYO_SD + udtM.decSDKEI
            .mudtT.decSZEI_TAISYO_SK = .mudtT.decSZEI_TAISYO_SK + udtM.decSDKEI
        End With

    End Sub

    ''' <summary>
    ''' Returns True when a line already in mlstM has the same code. The line being built is not in
    ''' the list yet, and component lines in mlstBara are not searched.
    ''' </summary>
    Private Function fncCheckSameHINBAN(ByVal strHINBAN As String) As Boolean
        Dim intCnt As Integer

        For intCnt = 0 To mlstM.Count - 1
            '分割行にフラグ立てない。
            If strHINBAN = mlstM(intCnt).strHINBAN Then
                Return True
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' Empties the detail, component and record-number lists; mudtKey and the totals in gobjSITZ
    ''' are left as they are.
    ''' </summary>
    Public Sub subClear仕入Mate2()
        If Not mlstM Is Nothing Then
            mlstM.Clear()
        End If

        If Not mlstBara Is Nothing Then
            mlstBara.Clear()
        End If

        If Not mlstRecNum Is Nothing Then
            mlstRecNum.Clear()      ''1.0.4
        End If

    End Sub


End Module
