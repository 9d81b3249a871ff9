''' <summary>
''' Turns split sales-record fields into detail rows (Data_M), set-component rows and total rows
''' (Data_T), then writes one voucher's worth of them through gobjURTZ. The detail and component
''' builders look up product and department data through record 0 of the shared gobjSYOHN and
''' gobjBUMON buffers, so each lookup overwrites the last, and a line's values are copied into its
''' new row before the next lookup. The first total row given to subSetGoukeiData also fills the
''' voucher key on gobjURTZ, which subCheckExistsInsert and the direct URTZT insert then use, so a
''' voucher's totals must be added before it is written. subCheckExistsInsert moves the caller's
''' lists into gobjURTZ's 1-based arrays, checks whether the voucher exists, inserts with one retry,
''' logs the outcome and empties the lists for the next voucher. Get原価率 supplies a fallback cost
''' rate from the last two months of sales when a department has none.
''' </summary>
Module mod売上共通

    ''' <summary>売上明細情報をセット</summary>
    ''' <param name="strFields">売上データ</param>
    ''' <param name="lstM">アップデート用List</param>
    Public Function fncSetMeisaiData(strFields() As String, lstM As List(Of clsURTZ.ClsURTZ.Data_M)) As String
        ' Returns the accumulated lookup warnings, each prefixed with a full-width space and
        ' slash, or an empty string; the detail row is appended to lstM even when a lookup fails,
        ' so the text is a warning rather than a rejection.
        Dim blnRet As Boolean
        Dim lngJAN As Long
        Dim intSOUSA As Integer
        Dim strErrMsg As String
        Dim udtM As New clsURTZ.ClsURTZ.Data_M

        ' The JAN field is converted implicitly from text, so non-numeric text throws
        ' InvalidCastException before any row is built; a JAN of 0 takes the department branch
        ' below.
        lngJAN = strFields(Field_M.JAN)
        intSOUSA = 0
        strErrMsg = ""

        'MKUBN
        '0:通常
        '1:セット
        '2:相殺
        'ジャンル未の時は、部門マスタ原単利率を使用して考える。
        ReDim gobjBUMON.mudtBUMON(0)
        ' The ReDim above leaves one fresh element 0 in the department buffer, which both branches
        ' use as lookup key and result; with no JAN, a product record is built from department
        ' data so the row-filling code below can read gobjSYOHN in either case.
        If lngJAN = 0 Then
            gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
            ' CInt throws on a non-numeric department field, as the implicit conversions elsewhere
            ' in this method do.
            gobjBUMON.mudtBUMON(0).mintCD = CInt(strFields(Field_M.BUMON))
            blnRet = gobjBUMON.fnc部門_get()
            If Not blnRet Then
                strErrMsg = strErrMsg & "　／部門未登録"
            End If
            ' The department's cost rate is a percentage; when it is 0 and the department was
            ' found, Get原価率 derives one from recent sales, and that helper returns 50 when there
            ' is no sales total to divide by.
            Dim decKaRate As Decimal = gobjBUMON.mudtBUMON(0).mdecGENKARITU
            If decKaRate = 0 And blnRet Then
                decKaRate = Get原価率(gobjBUMON.mudtBUMON(0).mintCD, strFields(Field_M.TENPO))
            End If
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN.mudtSYOHN(0)
                .mintURITAX = gobjBUMON.mudtBUMON(0).mintURITAX
                .mintBUMON = gobjBUMON.mudtBUMON(0).mintCD
                .mintITAK = gobjBUMON.mudtBUMON(0).mintIKUBN
                '2016/02/15 消費税増税対応　ここから
                .mdecSDKIN = CDec(strFields(Field_M.UKIN)) * decKaRate / 100
                .mdecSDKIN = fncRound(.mdecSDKIN, 0, gintRound歩積_原価)
                .mdecSDKINS = fncGet税込額(.mdecSDKIN, gintRound歩積_原価, .mintBUMON, gintPC処理日)
                '2016/02/15 消費税増税対応　ここまで
                .mdecBUDUMI_P = gobjBUMON.mudtBUMON(0).mdecBUDUMIP
                .mdecBUDUMI_KIN = gobjBUMON.mudtBUMON(0).mdecBUDUMIKIN
                ' The percentage part of 歩積 is kept to two decimals and the fixed part is added as
                ' is: with SDKIN 600, BUDUMI_P 2 and BUDUMI_KIN 5, BUDUMI_PKIN is 12.00 and DKIN
                ' is 617.
                .mdecBUDUMI_PKIN = fncRound(.mdecSDKIN * (.mdecBUDUMI_P / 100), 2, gintRound歩積_原価)
                .mdecDKIN = .mdecSDKIN + .mdecBUDUMI_PKIN + .mdecBUDUMI_KIN
                .mdecDKINS = fncGet税込額(.mdecDKIN, gintRound歩積_原価, .mintBUMON, gintPC処理日)
                .mdecUKIN = strFields(Field_M.UKIN)
                .mdecUKINS = strFields(Field_M.UKINS)
            End With
        Else
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN.mudtSYOHN(0)
                .mintKAISYA = gintIni会社
                ' The product is fetched by company, the record's store field and the JAN.
                .mintTENPO = strFields(Field_M.TENPO)
                .mlngCD = lngJAN
                blnRet = gobjSYOHN.fnc商品_get()
                If Not blnRet Then
                    strErrMsg = strErrMsg & "　／商品未登録"
                End If
                If gobjSYOHN.mudtSYOHN(0).mintURITAX = 9 Then
                    gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
                    gobjBUMON.mudtBUMON(0).mintCD = gobjSYOHN.mudtSYOHN(0).mintBUMON
                    If gobjBUMON.fnc部門_get() Then
                        'Binary文字列 + 税抜時の取り込み値（1：内税 2：外税 9：NULLは保持しない）='9' or Nullの場合、部門の課税区分を取得する
                        gobjSYOHN.mudtSYOHN(0).mintURITAX = gobjBUMON.mudtBUMON(0).mintURITAX
                    Else
                        ' When the department cannot be found either, the tax class falls back to
                        ' 1.
                        gobjSYOHN.mudtSYOHN(0).mintURITAX = 1
                    End If
                End If
            End With
        End If

        With udtM
            ' Line numbers are 1-based and follow the list's current size, so rows must be
            ' appended in order and lstM must be emptied between vouchers, which
            ' subCheckExistsInsert does; fncAdd売上バラ copies this number onto each component row.
            .intLine = lstM.Count + 1
            .intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
            .intGYO = strFields(Field_M.GYO)
            .intBGYO = 0
            .lngTANTO = strFields(Field_M.TANTO)
            .intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE
            .intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
            .intBUMON = strFields(Field_M.BUMON)
            .intKYKSU = strFields(Field_M.KYKSU)
            .lngJan_Old = 0
            .decZKOSU_Old = 0
            .decZDKEI_Old = 0
            .decZUKEI_Old = 0
            .lngJAN = strFields(Field_M.JAN)
            .intMIX = strFields(Field_M.MIX)
            .intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
            .intTOKUBAI = strFields(Field_M.TOKUBAI)
            .intTAXKUBN = strFields(Field_M.TAXKUBN)
            .decKOSU = strFields(Field_M.KOSU)
            .decBUDUMI_P = gobjSYOHN.mudtSYOHN(0).mdecBUDUMI_P
            .decBUDUMI_PKIN = gobjSYOHN.mudtSYOHN(0).mdecBUDUMI_PKIN
            .decBUDUMI_KIN = gobjSYOHN.mudtSYOHN(0).mdecBUDUMI_KIN
            ' Per-unit 歩積 amounts are multiplied by quantity at two decimals: BUDUMI_PKIN 12.00
            ' with KOSU 3 gives 36.00.
            .decBUDUMI_PKEI = fncRound((.decBUDUMI_PKIN * .decKOSU), 2, gintRound歩積_原価)
            .decBUDUMI_KEI = fncRound((.decBUDUMI_KIN * .decKOSU), 2, gintRound歩積_原価)
            .decDKIN = gobjSYOHN.mudtSYOHN(0).mdecDKIN
            .decDKINS = gobjSYOHN.mudtSYOHN(0).mdecDKINS
            .decSDKIN = gobjSYOHN.mudtSYOHN(0).mdecSDKIN
            .decSDKINS = gobjSYOHN.mudtSYOHN(0).mdecSDKINS
            ' A zero unit cost zeroes the fixed 歩積 total and both cost prices, so DKEI and DKEIS
            ' below also come out 0.
            If .decSDKIN = 0 Then
                .decBUDUMI_KEI = 0
                .decDKIN = 0
                .decDKINS = 0
            End If
            ' The cost total is rounded to whole units from the buffer's SDKIN and its
            ' tax-inclusive form is recomputed from that total rather than by multiplying SDKINS
            ' by quantity.
            .decSDKEI = fncRound((gobjSYOHN.mudtSYOHN(0).mdecSDKIN * .decKOSU), 0, gintRound歩積_原価)
            .decSDKEIS = fncGet税込額(.decSDKEI, gintRound歩積_原価, gobjSYOHN.mudtSYOHN(0).mintBUMON, gintPC処理日)
            .decUKIN = gobjSYOHN.mudtSYOHN(0).mdecUKIN
            .decUKINS = gobjSYOHN.mudtSYOHN(0).mdecUKINS
            .decURKIN = strFields(Field_M.URKIN)
            .decURKINS = strFields(Field_M.URKINS)
            ' Cost totals use gintRound売上_原価 and selling totals gintRound売上_売価, both to whole
            ' units; a UKIN of 1000 with KOSU 3 gives UKEI 3000.
            .decDKEI = fncRound((.decDKIN * .decKOSU), 0, gintRound売上_原価)
            .decDKEIS = fncRound((.decDKINS * .decKOSU), 0, gintRound売上_原価)
            .decUKEI = fncRound((.decUKIN * .decKOSU), 0, gintRound売上_売価)
            .decUKEIS = fncRound((.decUKINS * .decKOSU), 0, gintRound売上_売価)
            ' The sold totals URKEI and URKEIS come straight from the record, while UKEI is list
            ' price times quantity; the gap between them becomes the discount.
            .decURKEN = strFields(Field_M.URKEI)
            .decURKES = strFields(Field_M.URKEIS)
            .intNKUBN = strFields(Field_M.NKUBN)
            ' The discount is list total minus sold total: UKEI 3000 and URKEI 2700 give NEBK 300;
            ' it is forced to 0 when the record's NEBKS field is 0, so the record decides whether
            ' a discount exists.
            .decNEBK = .decUKEI - .decURKEN
            .decNEBKS = strFields(Field_M.NEBKS)
            If .decNEBKS = 0 Then
                .decNEBK = 0
            End If
            .decSKEIANBN = strFields(Field_M.SKEIANBN)
            .decMIXANBN = strFields(Field_M.MIXANBN)
            .decTAXANBN = strFields(Field_M.TAXANBN)
            .intKYKSO = strFields(Field_M.KYKSO)
            ' KYKSO is stored twice, once by implicit conversion and once through CInt; both throw
            ' on non-numeric or empty text.
            .intKYKSO1 = CInt(strFields(Field_M.KYKSO))
            .intUTIME = CInt(strFields(Field_M.UTIME))
            .intZKOSIN = 0
            .strHINBAN = gobjSYOHN.mudtSYOHN(0).mstrHINBAN
            .intCOLONO = gobjSYOHN.mudtSYOHN(0).mintCOLONO
            .intSIZENO = gobjSYOHN.mudtSYOHN(0).mintSIZENO
            .intKISETU = gobjSYOHN.mudtSYOHN(0).mintKISETU
            .intKIKAKCD1 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD1
            .intKIKAKCD2 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD2
            .intKIKAKCD3 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD3
            .intKIKAKCD4 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD4
            .intKIKAKCD5 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD5
            .intKIKAKCD6 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD6
            .intHINKUBN1 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN1
            .intHINKUBN2 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN2
            .intGENKA = gobjSYOHN.mudtSYOHN(0).mintGENKA
            .intPRES = gobjSYOHN.mudtSYOHN(0).mintPRES
            .intJAN_Flag = 0
            .strNAME = gobjSYOHN.mudtSYOHN(0).mstrNM
            'No2242 色、規格はメイト商品マスタ外管理(SKHNM_H)として追加するため、取得した色、規格はコピーしない
            If gintIniMATE <> 1 Then
                ' CommDBの色名称設定を参照
                If gblnColorNameType Then
                    ' With the color-name setting on, the product's own color text is used;
                    ' otherwise the name is looked up by color number in gdtbCOLOR and passed
                    ' through fncTrimByteSize with a size of 10, and sizes below follow the same
                    ' pattern with gdtbSIZE.
                    .strCOLONAME = gobjSYOHN.mudtSYOHN(0).mstrCOLOR
                Else
                    .strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, .intCOLONO)
                    .strCOLONAME = fncTrimByteSize(.strCOLONAME, 10)
                End If
                ' CommDBのサイズ名称設定を参照
                If gblnSizeNameType Then
                    .strSIZENAME = gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                Else
                    .strSIZENAME = fncGetNM_MyTable(gdtbSIZE, .intSIZENO)
                    .strSIZENAME = fncTrimByteSize(.strSIZENAME, 10)
                End If
                ' No2547 商品名(カナ)に加えて関連項目も取得
                .intHINBAN_N = gobjSYOHN.mudtSYOHN(0).mintHINBAN_N
                .intCOLOR_N = gobjSYOHN.mudtSYOHN(0).mintCOLOR_N
            End If
            .intSIRTAX = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
            .intCLASS = gobjSYOHN.mudtSYOHN(0).mintCLASS
            lstM.Add(udtM)
        End With

        Return strErrMsg
    End Function

    ''' <summary>売上セット分をセットする。</summary>
    Public Function fncAdd売上バラ(udtM As clsURTZ.ClsURTZ.Data_M, ByRef lstBara As List(Of clsURTZ.ClsURTZ.Data_M), intTenpo As Integer) As Integer
        ' blnRet is never changed from True, so the condition after each product lookup admits
        ' every component whether or not its product is found.
        Dim blnRet As Boolean = True
        Dim blnGet As Boolean
        Dim intLoop1 As Integer
        Dim intLoop2 As Integer
        Dim intRet As Integer
        Dim udtMB As New clsURTZ.ClsURTZ.Data_M

        intLoop1 = 0
        intLoop2 = 0

        ' The set master is keyed by company, store and the parent line's JAN; when
        ' gintSyohnTenpoLock is 1 the store key is forced to 0, while the product lookups below
        ' still use intTenpo.
        With gobjSETMF
            .mintKaisya = gintIni会社
            .mintTenpo = intTenpo
            .mlngCd = udtM.lngJAN
            If gintSyohnTenpoLock = 1 Then
                .mintTenpo = 0     '無条件で「0:全店」をセットする。
            End If
        End With
        ' fncGetAll's result is the number of component rows, read from index 1; 0 or a negative
        ' value is passed back unchanged with nothing appended.
        intRet = gobjSETMF.fncGetAll()
        If intRet <= 0 Then
            Return intRet
        End If

        ' Components are read from mudtSETMF(1) through mudtSETMF(intRet), each with its own
        ' product lookup into the shared buffer.
        For intLoop1 = 1 To intRet
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN.mudtSYOHN(0)
                .mintKAISYA = gintIni会社
                .mintTENPO = intTenpo
                .mlngCD = gobjSETMF.mudtSETMF(intLoop1).mlngJAN
                blnGet = gobjSYOHN.fnc商品_get()
                If blnGet = True Or blnRet = True Then
                    With udtMB
                        ' Each component keeps the parent's line number and is told apart by BGYO,
                        ' the set master's row number, so all components of one detail line share
                        ' intLine.
                        .intLine = udtM.intLine
                        .intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
                        .intBGYO = gobjSETMF.mudtSETMF(intLoop1).mintGYO
                        .lngTANTO = udtM.lngTANTO
                        .intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE
                        .intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                        .intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
                        .intKYKSU = 1
                        .lngJAN = gobjSETMF.mudtSETMF(intLoop1).mlngJAN
                        .intMIX = 0
                        .intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                        .intTOKUBAI = 0
                        .intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintURITAX
                        ' Component quantity is the per-set quantity times the parent quantity: 2
                        ' per set with 3 sets sold gives 6.
                        .decKOSU = gobjSETMF.mudtSETMF(intLoop1).mdecKOSU * udtM.decKOSU
                        ' Unit prices come from the set master rather than the product master, and
                        ' the sold price copies the list price, so each component carries no
                        ' discount and NEBK is 0.
                        .decDKIN = gobjSETMF.mudtSETMF(intLoop1).mdecDKIN
                        .decDKINS = gobjSETMF.mudtSETMF(intLoop1).mdecDKINS
                        .decUKIN = gobjSETMF.mudtSETMF(intLoop1).mdecUKIN
                        .decUKINS = gobjSETMF.mudtSETMF(intLoop1).mdecUKINS
                        .decURKIN = .decUKIN
                        .decURKINS = .decUKINS
                        .decDKEI = fncRound((.decDKIN * .decKOSU), 0, gintRound売上_原価)
                        .decDKEIS = fncRound((.decDKINS * .decKOSU), 0, gintRound売上_原価)
                        .decUKEI = fncRound((.decUKIN * .decKOSU), 0, gintRound売上_売価)
                        .decUKEIS = fncRound((.decUKINS * .decKOSU), 0, gintRound売上_売価)
                        ' Every total is unit price times quantity rounded to whole units; with
                        ' UKIN 150 and KOSU 6, UKEI and URKEN are both 900.
                        .decURKEN = fncRound((.decURKIN * .decKOSU), 0, gintRound売上_売価)
                        .decURKES = fncRound((.decURKINS * .decKOSU), 0, gintRound売上_売価)
                        .intNKUBN = 0
                        .decNEBK = 0
                        .decNEBKS = 0
                        .decSKEIANBN = 0
                        .decMIXANBN = 0
                        .decTAXANBN = 0
                        .intKYKSO = 0
                        .intKYKSO1 = 0
                        .intUTIME = udtM.intUTIME
                        .intZKOSIN = 0
                        .intchkDelete = 0
                        .strHINBAN = gobjSYOHN.mudtSYOHN(0).mstrHINBAN
                        .intCOLONO = gobjSYOHN.mudtSYOHN(0).mintCOLONO
                        .intSIZENO = gobjSYOHN.mudtSYOHN(0).mintSIZENO
                        .intKISETU = gobjSYOHN.mudtSYOHN(0).mintKISETU
                        .intKIKAKCD1 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD1
                        .intKIKAKCD2 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD2
                        .intKIKAKCD3 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD3
                        .intKIKAKCD4 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD4
                        .intKIKAKCD5 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD5
                        .intKIKAKCD6 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD6
                        .intHINKUBN1 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN1
                        .intHINKUBN2 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN2
                        .intGENKA = gobjSYOHN.mudtSYOHN(0).mintGENKA
                        .intPRES = gobjSYOHN.mudtSYOHN(0).mintPRES
                        .intJAN_Flag = 0
                        .strNAME = gobjSYOHN.mudtSYOHN(0).mstrNM
                        ' Unlike fncSetMeisaiData, a failed department lookup here leaves the tax
                        ' class at 9 instead of falling back to 1.
                        If .intTAXKUBN = 9 Then
                            gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
                            gobjBUMON.mudtBUMON(0).mintCD = .intBUMON
                            If gobjBUMON.fnc部門_get() Then
                                'Binary文字列 + 税抜時の取り込み値（1：内税 2：外税 9：NULLは保持しない）='9' or Nullの場合、部門の課税区分を取得する
                                .intTAXKUBN = gobjBUMON.mudtBUMON(0).mintURITAX
                            End If
                        End If
                        'No2242 色、規格はメイト商品マスタ外管理(SKHNM_H)として追加するため、取得した色、規格はコピーしない
                        If gintIniMATE <> 1 Then
                            ' CommDBの色名称設定を参照
                            If gblnColorNameType Then
                                .strCOLONAME = gobjSYOHN.mudtSYOHN(0).mstrCOLOR
                            Else
                                .strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, .intCOLONO)
                                .strCOLONAME = fncTrimByteSize(.strCOLONAME, 10)
                            End If
                            ' CommDBのサイズ名称設定を参照
                            If gblnSizeNameType Then
                                .strSIZENAME = gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                            Else
                                .strSIZENAME = fncGetNM_MyTable(gdtbSIZE, .intSIZENO)
                                .strSIZENAME = fncTrimByteSize(.strSIZENAME, 10)
                            End If
                        End If
                        .intSIRTAX = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                        .intCLASS = gobjSYOHN.mudtSYOHN(0).mintCLASS
                        lstBara.Add(udtMB)
                    End With
                End If
            End With
        Next

        ' Returns the set master's component count, which equals the number of rows appended
        ' because every component passes the condition above.
        Return intRet
    End Function

    ''' <summary>合計行の明細情報をセットする。</summary>
    Public Sub subSetGoukeiData(strFields() As String, lstT As List(Of clsURTZ.ClsURTZ.Data_T))
        ' Builds one total row per call and, on the first row of a voucher, fills the voucher key
        ' on gobjURTZ that the write step relies on.
        Dim udtT As New clsURTZ.ClsURTZ.Data_T
        With udtT
            ' GYO is the list size before adding, so total rows are numbered from 0.
            .intGYO = lstT.Count
            .lngTANTO = strFields(Field_G.TANTO)
            .intKYKSO = strFields(Field_G.KYKSO)
            .intUTIME = strFields(Field_G.UTIME)
            .intDKUBN = strFields(Field_G.DKUBN)
            ' DATA1 to DATA13 are read from fixed positions 14 to 26 rather than Field_G names, so
            ' the record needs at least 27 fields or indexing throws IndexOutOfRangeException.
            .DecDATA1 = strFields(14)
            .DecDATA2 = strFields(15)
            .DecDATA3 = strFields(16)
            .DecDATA4 = strFields(17)
            .DecDATA5 = strFields(18)
            .DecDATA6 = strFields(19)
            .DecDATA7 = strFields(20)
            .DecDATA8 = strFields(21)
            .DecDATA9 = strFields(22)
            .DecDATA10 = strFields(23)
            .DecDATA11 = strFields(24)
            .DecDATA12 = strFields(25)
            .DecDATA13 = strFields(26)
            .strMEMO1 = " "
            .strMEMO2 = " "

            lstT.Add(udtT)
        End With

        ' Only the first total row of a voucher sets the key and later rows leave it alone, so
        ' lstT must be emptied between vouchers for the next voucher's key to be taken.
        If lstT.Count = 1 Then
            With gobjURTZ
                .mudtKey.intS_DATE = strFields(Field_G.S_DATE)
                .mudtKey.intTENPO = strFields(Field_G.TENPO)
                .mudtKey.intREGNO = strFields(Field_G.REGNO)
                .mudtKey.intKUBN = strFields(Field_G.KUBN)
                .mudtKey.lngCCD = strFields(Field_G.CCD)
                gobjKmf.mintKaisya = gintIni会社
                ' A positive CCD is looked up in the customer master by that code and, when found,
                ' the master's CD becomes KYAKU; otherwise, and for 0 or negative codes, KYAKU
                ' repeats CCD.
                If 0 < .mudtKey.lngCCD Then
                    If gobjKmf.fncGetByCCD(.mudtKey.lngCCD) Then
                        .mudtKey.lngKYAKU = gobjKmf.mudtKMF(0).mlngCD
                    Else
                        .mudtKey.lngKYAKU = .mudtKey.lngCCD
                    End If
                Else
                    .mudtKey.lngKYAKU = .mudtKey.lngCCD
                End If
                .mudtKey.intDDATE = strFields(Field_G.DDATE)
                .mudtKey.intDENP = strFields(Field_G.DENP)
                ' With gblnUse売上PC処理日 set, both the sales date and the voucher date are replaced
                ' by the PC processing date, overriding the record's dates.
                If gblnUse売上PC処理日 Then
                    .mudtKey.intS_DATE = gintPC処理日
                    .mudtKey.intDDATE = gintPC処理日
                End If
            End With
        End If
    End Sub

    ''' <summary>FNC_URTZ_Checkを実行して、データが存在するか確認する。</summary>
    ''' <param name="strFileForLog">ログ出力用のファイルパス</param>
    ''' <param name="lstM">アップデート用List(普通の登録処理の時のみ)</param>
    ''' <param name="lstBara">アップデート用List(普通の登録処理の時のみ)</param>
    ''' <param name="lstT">アップデート用List</param>
    Public Sub subCheckExistsInsert(strFileForLog As String, lstM As List(Of clsURTZ.ClsURTZ.Data_M), lstBara As List(Of clsURTZ.ClsURTZ.Data_M), lstT As List(Of clsURTZ.ClsURTZ.Data_T), Optional blnOnly_T As Boolean = False)
        ' Requires lstT to hold at least one row and gobjURTZ.mudtKey to have been set by
        ' subSetGoukeiData; an empty lstT makes lstT(-1) throw ArgumentOutOfRangeException.
        Dim intRet As Integer
        Dim strLogic As String = ""
        Dim strResult As String = ""
        Dim intLoop As Integer
        Dim blnInsertReturn As Boolean = False

        ' ReDim to Count gives indexes 0 to Count and CopyTo at 1 fills 1 to Count, leaving
        ' element 0 unused so the arrays are 1-based, matching the UBound maxima set below.
        ReDim gobjURTZ.mudtM(lstM.Count)
        ReDim gobjURTZ.mudtMB(lstBara.Count)
        ReDim gobjURTZ.mudtT(lstT.Count)
        lstM.CopyTo(gobjURTZ.mudtM, 1)
        lstBara.CopyTo(gobjURTZ.mudtMB, 1)
        ' The last total row moves to index 1 and the others follow in their original order: rows
        ' a, b, c become c at 1, a at 2 and b at 3; the voucher's TANTO is then read from index 1.
        gobjURTZ.mudtT(1) = lstT(lstT.Count - 1)
        For intLoop = 0 To lstT.Count - 2
            gobjURTZ.mudtT(intLoop + 2) = lstT(intLoop)
        Next

        With gobjURTZ
            .mintTNMTNO = gintIni端末
            .mlngTANTO = gobjURTZ.mudtT(1).lngTANTO
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            ' These maxima equal the list counts because element 0 is left unused.
            .mintM_udt_Max = UBound(gobjURTZ.mudtM)
            .mintMB_udt_Max = UBound(gobjURTZ.mudtMB)
            .mintT_udt_Max = UBound(gobjURTZ.mudtT)
            .mintM_Raed_Max = 0
        End With

        ' The branches below read FncURTZ_Check's result as negative for a failed check, 0 for no
        ' existing voucher and positive for one already present; a negative result is tried once
        ' more before it is reported.
        intRet = gobjURTZ.FncURTZ_Check(False)

        'ERR出たらもう一度
        If intRet < 0 Then intRet = gobjURTZ.FncURTZ_Check(False)

        If intRet = 0 Then
            ' With blnOnly_T only the total row is written, through a direct INSERT built from
            ' lstT(0) and gobjURTZ.mudtKey, and exactly one affected row counts as success;
            ' otherwise FncURTZ_Insert_Syori writes from the arrays set above.
            If blnOnly_T Then
                Dim strSQL As String = fncMakeInsertSQL(lstT)
                If fncInsertT(strSQL) = 1 Then
                    blnInsertReturn = True
                End If
            Else
                blnInsertReturn = gobjURTZ.FncURTZ_Insert_Syori()
            End If
            ' A failed insert is attempted once more with the same data before it is reported as
            ' failed.
            If Not blnInsertReturn Then
                'ERR出たらもう一度
                If blnOnly_T Then
                    Dim strSQL As String = fncMakeInsertSQL(lstT)
                    If fncInsertT(strSQL) = 1 Then
                        blnInsertReturn = True
                    End If
                Else
                    blnInsertReturn = gobjURTZ.FncURTZ_Insert_Syori()
                End If
            End If
            If blnInsertReturn Then
                strResult = "○売上 書込成功。"
                strLogic = "    伝票番号=" & gobjURTZ.mudtKey.intDENP.ToString _
                    & "    レジ番号=" & gobjURTZ.mudtKey.intREGNO.ToString _
                    & "    ﾌｧｲﾙ名=" & strFileForLog
            Else
                ' A failure counts 1 for a totals-only write and the number of detail rows
                ' otherwise; the already-exists outcome leaves the counter unchanged.
                If blnOnly_T Then
                    gint書込失敗件数_売上 = gint書込失敗件数_売上 + 1
                Else
                    gint書込失敗件数_売上 = gint書込失敗件数_売上 + gobjURTZ.mintM_udt_Max
                End If
                strResult = "●売上 書込失敗。"
                strLogic = "    伝票番号=" & gobjURTZ.mudtKey.intDENP.ToString _
                    & "    レジ番号=" & gobjURTZ.mudtKey.intREGNO.ToString _
                    & "    ﾌｧｲﾙ名=" & strFileForLog
            End If
        ElseIf intRet < 0 Then
            If blnOnly_T Then
                gint書込失敗件数_売上 = gint書込失敗件数_売上 + 1
            Else
                gint書込失敗件数_売上 = gint書込失敗件数_売上 + gobjURTZ.mintM_udt_Max
            End If
            strResult = "●売上 存在確認失敗。"
            strLogic = "    伝票番号=" & gobjURTZ.mudtKey.intDENP.ToString _
                & "    レジ番号=" & gobjURTZ.mudtKey.intREGNO.ToString _
                & "    ﾌｧｲﾙ名=" & strFileForLog
        Else
            strResult = "●売上 既に存在。"
            strLogic = "    伝票番号=" & gobjURTZ.mudtKey.intDENP.ToString _
                & "    レジ番号=" & gobjURTZ.mudtKey.intREGNO.ToString _
                & "    ﾌｧｲﾙ名=" & strFileForLog
        End If
        ' Every outcome writes one log line with the voucher number, register number and source
        ' file name.
        subPutLog(strResult & strLogic)

        ' The lists are emptied on every outcome, including failure and already-exists, so the
        ' next voucher starts its line numbering and key-setting first total row afresh and a
        ' failed voucher is not kept for a later attempt.
        lstM.Clear()
        lstBara.Clear()
        lstT.Clear()
    End Sub

    ''' <summary>
    ''' Builds a one-row INSERT into URTZT whose key columns come from gobjURTZ.mudtKey and whose
    ''' data columns come from lstT(0) only, with GYO fixed at 1; values are concatenated into the
    ''' text, numbers through ToString and text with each single quote doubled.
    ''' </summary>
    Private Function fncMakeInsertSQL(lstT As List(Of clsURTZ.ClsURTZ.Data_T)) As String
        Dim strSQL As String = ""

        strSQL = strSQL & " INSERT   INTO  URTZT  ( "
        strSQL = strSQL & "  KAISYA  "
        strSQL = strSQL & " ,S_DATE  "
        strSQL = strSQL & " ,TENPO   "
        strSQL = strSQL & " ,REGNO   "
        strSQL = strSQL & " ,KUBN    "
        strSQL = strSQL & " ,KYAKU   "
        strSQL = strSQL & " ,CCD     "
        strSQL = strSQL & " ,DDATE   "
        strSQL = strSQL & " ,DENP    "
        strSQL = strSQL & " ,GYO     "
        strSQL = strSQL & " ,TANTO   "
        strSQL = strSQL & " ,KYKSO   "
        strSQL = strSQL & " ,UTIME   "
        strSQL = strSQL & " ,DKUBN   "
        strSQL = strSQL & " ,DATA1   "
        strSQL = strSQL & " ,DATA2   "
        strSQL = strSQL & " ,DATA3   "
        strSQL = strSQL & " ,DATA4   "
        strSQL = strSQL & " ,DATA5   "
        strSQL = strSQL & " ,DATA6   "
        strSQL = strSQL & " ,DATA7   "
        strSQL = strSQL & " ,DATA8   "
        strSQL = strSQL & " ,DATA9   "
        strSQL = strSQL & " ,DATA10  "
        strSQL = strSQL & " ,DATA11  "
        strSQL = strSQL & " ,DATA12  "
        strSQL = strSQL & " ,DATA13  "
        strSQL = strSQL & " ,MEMO1         "
        strSQL = strSQL & " ,MEMO2         "
        strSQL = strSQL & " ,SETDATE       "
        strSQL = strSQL & " ,HENDATE       "
        strSQL = strSQL & " ,DELDATE       "
        strSQL = strSQL & " ,KOSDATE       "
        strSQL = strSQL & " ,KOSTIME       "
        strSQL = strSQL & " ,TNMTNO        "
        strSQL = strSQL & " ,PGMID         "
        strSQL = strSQL & "     )  Values (  "

        With gobjURTZ
            strSQL = strSQL & "   " & gintIni会社
            strSQL = strSQL & " , " & .mudtKey.intS_DATE.ToString                              ''売上日
            strSQL = strSQL & " , " & .mudtKey.intTENPO.ToString                               ''店番
            strSQL = strSQL & " , " & .mudtKey.intREGNO.ToString                               ''レジ番号
            strSQL = strSQL & " , " & .mudtKey.intKUBN.ToString                                ''データ区分
            strSQL = strSQL & " , " & .mudtKey.lngKYAKU.ToString                               ''売上客コード
            strSQL = strSQL & " , " & .mudtKey.lngCCD.ToString                                 ''発注者客コード
            strSQL = strSQL & " , " & .mudtKey.intDDATE.ToString                               ''伝票日付
            strSQL = strSQL & " , " & .mudtKey.intDENP.ToString                                ''伝票更新Ｎｏ．

            'ヘッダ
            strSQL = strSQL & " , " & "1"                                                                          ''行
            With lstT(0)
                strSQL = strSQL & " , " & .lngTANTO.ToString                                       ''担当者
                strSQL = strSQL & " , " & .intKYKSO.ToString                                       ''客数
                strSQL = strSQL & " , " & .intUTIME.ToString                                       ''売上時間
                strSQL = strSQL & " , " & .intDKUBN.ToString                                       ''データ区分
                strSQL = strSQL & " , " & .DecDATA1.ToString                                       ''A
                strSQL = strSQL & " , " & .DecDATA2.ToString                                       ''B
                strSQL = strSQL & " , " & .DecDATA3.ToString                                       ''C
                strSQL = strSQL & " , " & .DecDATA4.ToString                                       ''D
                strSQL = strSQL & " , " & .DecDATA5.ToString                                       ''E
                strSQL = strSQL & " , " & .DecDATA6.ToString                                       ''F
                strSQL = strSQL & " , " & .DecDATA7.ToString                                       ''G
                strSQL = strSQL & " , " & .DecDATA8.ToString                                       ''H
                strSQL = strSQL & " , " & .DecDATA9.ToString                                       ''I
                strSQL = strSQL & " , " & .DecDATA10.ToString                                      ''J
                strSQL = strSQL & " , " & .DecDATA11.ToString                                      ''K
                strSQL = strSQL & " , " & .DecDATA12.ToString                                      ''L
                strSQL = strSQL & " , " & .DecDATA13.ToString                                      ''M
                strSQL = strSQL & " , '" & Replace(.strMEMO1, "'", "''") & "'"                     ''メモ1
                strSQL = strSQL & " , '" & Replace(.strMEMO2, "'", "''") & "'"                     ''メモ2
            End With
            ' SETDATE and KOSDATE get today's date as yyyyMMdd, KOSTIME the current time as
            ' HHmmss, and HENDATE and DELDATE are 0.
            strSQL = strSQL & " , " & Format(Today, "yyyyMMdd")                                    ''セット日
            strSQL = strSQL & " , 0 "                                                              ''変更日
            strSQL = strSQL & " , 0 "                                                              ''削除日
            strSQL = strSQL & " , " & Format(Today, "yyyyMMdd")                                    ''更新日付
            strSQL = strSQL & " , " & Format(Now, "HHmmss")                                        ''更新時間
            strSQL = strSQL & " , " & gintIni端末.ToString                                         ''端末番号
            strSQL = strSQL & " , '" & Replace(gstrPGMID, "'", "''") & "'"                         ''プログラムID
        End With

        strSQL = strSQL & "     ) "

        Return strSQL
    End Function

    ''' <summary>
    ''' Runs the statement on gobjCommDB.mcnnMate and returns the affected row count, or -1 after
    ''' logging the SQL when execution throws; the caller treats only 1 as success.
    ''' </summary>
    Private Function fncInsertT(strSQL As String) As Integer
        Dim ocmd As New Oracle.DataAccess.Client.OracleCommand
        Dim intRet As Integer = -1

        Try
            With ocmd
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = gobjCommDB.mcnnMate
            End With

            intRet = ocmd.ExecuteNonQuery()

        Catch ex As Exception
            gobjCommDB.psbログ出力ERR(gstrPGMID, strSQL, Nothing)
        End Try

        Return intRet

    End Function

    ''' <summary>歩積分を考慮した原単利率を求める。</summary>
    Public Function Get原価率(intBumon As Integer, strTenpo As String) As Decimal
        ' Returns cost as a percentage of selling price over one department's sales in one store
        ' from two months ago through today, or 50 when there is no selling total or the query
        ' fails.
        Dim strSQL As String = ""
        Dim decKEIKA As Decimal = 0
        Dim decKEIUR As Decimal = 0
        Dim decRate As Decimal = 50
        Dim ocmd As Oracle.DataAccess.Client.OracleCommand
        Dim dr As Oracle.DataAccess.Client.OracleDataReader
        Dim strFromDate As String

        ' Dates are compared as yyyyMMdd numbers, so BETWEEN includes both the start day and
        ' today.
        strFromDate = Today.AddMonths(-2).ToString("yyyyMMdd")
        strSQL = strSQL & " select"
        strSQL = strSQL & " NVL(SUM(DKEI), 0 ) as SUM_DEKI"
        strSQL = strSQL & ",NVL(SUM(UKEI), 0 ) as SUM_UEKI"
        strSQL = strSQL & " from SITZM"
        strSQL = strSQL & " where KAISYA = " & gintIni会社.ToString
        strSQL = strSQL & "  and TENPO = :TENPO"
        strSQL = strSQL & "  and BUMON = " & intBumon.ToString
        strSQL = strSQL & "  and S_DATE between " & strFromDate & " and " & Format(Today, "yyyyMMdd")
        ' Only rows with KUBN 1, MKUBN 0, BGYO 0, TOKUBAI 0 and DELDATE 0 are summed, and NVL
        ' turns empty sums into 0 so the reader still returns one row.
        strSQL = strSQL & "  and KUBN = 1"
        strSQL = strSQL & "  and MKUBN = 0"
        strSQL = strSQL & "  and BGYO = 0"
        strSQL = strSQL & "  and TOKUBAI = 0"
        strSQL = strSQL & "  and DELDATE = 0"

        ocmd = New Oracle.DataAccess.Client.OracleCommand
        With ocmd
            .CommandType = CommandType.Text
            .CommandText = strSQL
            .Connection = gobjCommDB.mcnnMate
            ' The store code is bound as the :TENPO parameter from the string, while company,
            ' department and dates are concatenated into the text.
            .Parameters.Add("TENPO", strTenpo)
        End With

        Try
            dr = ocmd.ExecuteReader
            With dr
                If .Read Then
                    decKEIKA = CDec(dr.Item(0))
                    decKEIUR = CDec(dr.Item(1))
                End If
            End With

        Catch ex As Exception
            subPutLog("Get原価率 ■SqlRead Failure  SQL = " & strSQL & "  " & ex.Message)
        Finally
            ' dr stays Nothing if ExecuteReader throws, so the check guards Close, and the command
            ' is disposed in every case.
            If dr IsNot Nothing Then dr.Close()
            ocmd.Dispose()
        End Try

        ' The ratio is rounded to two decimals: DKEI 6,000 over UKEI 10,000 gives 60.00; with a
        ' zero selling total the default of 50 is kept and no division happens.
        If decKEIUR <> 0 Then
            decRate = fncRound(decKEIKA / decKEIUR * 100, 2, 0)
        End If

        Return decRate
    End Function

End Module
