''' <summary>
''' Turns rows of purchase slip data into detail records and a running slip total, then writes one
''' slip at a time and builds a query to read written slips back. fncAdd仕入明細 is called once per row:
''' it checks the supplier and 帳合 codes, works out prices and tax amounts, and queues the line in
''' mlstM. Set products also queue their component lines in mlstBara. Each row also saves its record
''' number and adds to the totals in gobjSITZ.mudtT through subAdd仕入合計. fnc仕入_1伝票_Insert then copies
''' the queues into gobjSITZ, inserts them and clears the queues and totals, so rows for the next
''' slip start from zero. Keys of slips that were written build up in glstKey_SITZ, and
''' MakeMonitorSiireSQL turns that list into a SELECT statement.
''' </summary>
Module mod仕入

    Private mlstM As New List(Of clsSITZ.ClsSITZ.Data_M)
    Private mlstBara As New List(Of clsSITZ.ClsSITZ.Data_M)
    Private mudtKey As clsSITZ.ClsSITZ.Data_Key
    Private mlstT As New List(Of clsSITZ.ClsSITZ.Data_T)
    Private mlstRecNum As New List(Of Long)
    Public glstKey_SITZ As New List(Of clsSITZ.ClsSITZ.Data_Key)
    ''' <summary>
    ''' 仕入 明細Inset前処理
    ''' </summary>
    ''' <param name="strRowData"></param>
    ''' <param name="udtSYOHN"></param>
    ''' <param name="intErrField"></param>
    ''' <returns></returns>
    Public Function fncAdd仕入明細(strRowData() As String, udtSYOHN As clsSYOHN.mclsSYOHN.Data, intErrField As Integer) As Integer

        Dim strDbData As String = fncMake1Line(strRowData)

        Dim udtM As New clsSITZ.ClsSITZ.Data_M
        Dim intSIIRE_Def As Integer = 0
        ' Slip kind defaults to 1. Only a row kind of "23" switches it to 11; any other value
        ' keeps 1.
        Dim intKUBN As Integer = 1
        Dim intCyouai As Integer = 0
        Dim intTaxComp As Integer = 0
        Dim intTaxKubun As Integer = 0
        Dim intRet As Integer = 0
        ' In error-tolerant mode (gblnErrOK) a failure is recorded here as -11 to -14 and the row
        ' is still processed. Otherwise the function returns -2 to -4 at once.
        Dim intErr As Integer = 0
        Dim decMEISAI_DKIN As Decimal = 0
        Dim decMEISAI_UKIN As Decimal = 0

        Dim blnHit As Boolean = False

        ' A blank or non-numeric price stays 0. Only a price above 0 later overrides the product
        ' master price, so 0 means "use the master".
        If IsNumeric(strRowData(HtFldNum.原価)) Then decMEISAI_DKIN = CDec(strRowData(HtFldNum.原価))
        If IsNumeric(strRowData(HtFldNum.売価)) Then decMEISAI_UKIN = CDec(strRowData(HtFldNum.売価))

        '区分を数値に変換(code)
        If strRowData(HtFldNum.区分) = "23" Then
            intKUBN = 11
        End If

        ' CInt throws on a non-blank value that is not numeric; a blank value leaves the code at
        ' 0.
        If String.IsNullOrWhiteSpace(strRowData(HtFldNum.帳合)) = False Then intCyouai = CInt(strRowData(HtFldNum.帳合)) '帳合コードは"空"の場合あり。
        If String.IsNullOrWhiteSpace(strRowData(HtFldNum.仕入)) = False Then intSIIRE_Def = CInt(strRowData(HtFldNum.仕入)) '仕入先のコードは必須

        ' The 帳合 code is only checked when it differs from the supplier code. For example,
        ' supplier 120 with 帳合 0 is an error, supplier 120 with 帳合 135 requires supplier 135 to
        ' exist in the master, and 120 with 120 skips the check.
        If intSIIRE_Def <> intCyouai Then
            If intCyouai = 0 Then
                If gblnErrOK Then
                    intErr = -14
                Else
                    Return -4
                End If
            Else
                gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
                gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
                gobjSIIRE.mudtSIIRE(0).mintCD = intCyouai

                blnHit = gobjSIIRE.fnc仕入先_get()
                If blnHit = False Then
                    If gblnErrOK Then
                        intErr = -14
                    Else
                        Return -4
                    End If
                End If
            End If
        End If

        ' This check compares against the row's supplier code, but for narrower data the code is
        ' then replaced by the product's supplier before the lookup below.
        If gintDataKeta < 60 Then
            intSIIRE_Def = udtSYOHN.mintSIIRE '伝票側で仕入先コードを指定できるのは60桁系のみ
        End If

        'カーソル検索
        gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
        gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
        gobjSIIRE.mudtSIIRE(0).mintCD = intSIIRE_Def

        ' A hit supplies the tax settings for the slip total and the rounding modes that every
        ' later fncRound call in this module uses, including those in fncAdd仕入バラ.
        blnHit = gobjSIIRE.fnc仕入先_get()
        If blnHit = False Then
            If gblnErrOK Then
                intErr = -12
            Else
                Return -2
            End If
        Else
            intTaxComp = gobjSIIRE.mudtSIIRE(0).mintTAXCOMP
            intTaxKubun = gobjSIIRE.mudtSIIRE(0).mintTAXKUBN
            gintRound仕入_原価 = gobjSIIRE.mudtSIIRE(0).mintDKEI_COMP
            gintRound仕入_売価 = gobjSIIRE.mudtSIIRE(0).mintUKEI_COMP

            ' When gint帳合先Type is 1, the 帳合 code from the supplier master replaces the code read
            ' from the row.
            If gint帳合先Type = 1 Then
                intCyouai = gobjSIIRE.mudtSIIRE(0).mintCYOUAI
            End If
        End If

        ' Tax kind 9 on the product means "take the purchase tax kind from the department". The
        ' resolved value is also what subAdd仕入合計 later uses to pick a tax bucket.
        If udtSYOHN.mintSIRTAX = 9 Then
            gobjBUMON.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
            gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBUMON.mudtBUMON(0).mintCD = udtSYOHN.mintBUMON
            blnHit = gobjBUMON.fnc部門_get()
            If blnHit = False Then
                If gblnErrOK Then
                    intErr = -13
                Else
                    Return -3
                End If
            End If
            udtSYOHN.mintSIRTAX = gobjBUMON.mudtBUMON(0).mintSIRTAX
        End If

        ' A supplier with SOUGAKU = 1 forces tax kind 1 unless the kind is 2. For example, kind 0
        ' becomes 1 and kind 2 stays 2.
        If gobjSIIRE.mudtSIIRE(0).mintSOUGAKU = 1 And (udtSYOHN.mintSIRTAX <> 2) Then
            udtSYOHN.mintSIRTAX = 1
        End If

        ' mudtKey is shared at module level and is rewritten by every row, so the slip header that
        ' gets inserted carries the key of the last row added. "20" is put in front of the row's
        ' date field, so a six-digit value becomes an eight-digit integer.
        With mudtKey
            .intS_DATE = gintPC処理日
            .intTENPO = CInt(strRowData(HtFldNum.店番))
            .intKUBN = intKUBN
            .intSIIRE = intSIIRE_Def
            .intDDATE = CInt("20" & strRowData(HtFldNum.日付))
            .intDENP = CInt(strRowData(HtFldNum.汎用))
            .intCYOUAI = intCyouai
        End With

        gobjSITZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))

        With udtM
            ' Line numbers start at 1 and follow the count of queued lines. Rows with zero
            ' quantity are never queued (see the Add below), so they do not use up a number.
            .intLine = mlstM.Count + 1
            .intMKUBN = udtSYOHN.mintSETKUB
            .intBGYO = 0
            .lngTANTO = gobjSITZ.mlngTANTO
            .intMAKER = udtSYOHN.mintMAKER
            .intBUMON = udtSYOHN.mintBUMON
            .lngJAN = udtSYOHN.mlngCD
            .intTOKUBAI = 0
            .intHAHOU = gobjSIIRE.mudtSIIRE(0).mintHAHOU
            .intITAK = udtSYOHN.mintITAK
            .intTAXKUBN = udtSYOHN.mintSIRTAX
            .decKOSU = CDec(strRowData(HtFldNum.数量))
            .decBUDUMI_P = udtSYOHN.mdecBUDUMI_P
            .decBUDUMI_PKIN = udtSYOHN.mdecBUDUMI_PKIN
            .decBUDUMI_KIN = udtSYOHN.mdecBUDUMI_KIN
            ' 歩積 amounts are the unit amount times quantity, rounded to 2 decimals. For example,
            ' 1.5 × 3 = 4.5.
            .decBUDUMI_PKEI = fncRound(udtSYOHN.mdecBUDUMI_PKIN * .decKOSU, 2, gintRound歩積_原価)
            .decBUDUMI_KEI = fncRound(udtSYOHN.mdecBUDUMI_KIN * .decKOSU, 2, gintRound歩積_原価)
            '税抜入力対応
            .decDKIN = udtSYOHN.mdecDKIN
            .decDKINS = udtSYOHN.mdecDKINS
            .decSDKIN = udtSYOHN.mdecSDKIN
            .decSDKINN = udtSYOHN.mdecSDKIN
            .decSDKINS = udtSYOHN.mdecSDKINS
            If .decSDKIN = 0 Then
                '粗利益０．００明細値引き金額が０の値は採用しない
                .decBUDUMI_KEI = 0
                .decDKIN = 0
                .decDKINS = 0
            End If
            ' This first total is based on the master price. It is worked out again after the row
            ' prices have been applied.
            .decSDKEI = fncRound(udtSYOHN.mdecSDKIN * .decKOSU, 0, gintRound歩積_原価)
            '粗利益額(税込)の計算は粗利益額(税抜)の計上で行なう。
            .decSDKEIS = fncGet税込額(.decSDKEI, gintRound歩積_原価, udtSYOHN.mintBUMON, gintPC処理日)
            .decSDKEIN = .decSDKEI
            .decSKKEI = .decSDKEI
            .decSKKEIN = .decSDKEI
            .decSKKEIS = .decSDKEIS

            .decUKIN = udtSYOHN.mdecUKIN
            .decUKINS = udtSYOHN.mdecUKINS

            ' Kind 0 treats the row cost as tax-excluded and derives the tax-included value, kind
            ' 1 does the reverse, and kind 2 uses the same value for both. DKIN adds the 歩積 unit
            ' amounts, so SDKIN 100 with 2 and 3 gives DKIN 105.
            If .intTAXKUBN = 0 Then
                If (CDec(0) < decMEISAI_DKIN) Then
                    .decSDKIN = decMEISAI_DKIN
                    .decSDKINN = decMEISAI_DKIN
                    .decSDKINS = fncGet税込額(.decSDKIN, gint端数処理, .intBUMON, gintPC処理日)

                    .decDKIN = .decSDKIN + .decBUDUMI_PKIN + .decBUDUMI_KIN
                    .decDKINS = fncGet税込額(.decDKIN, gint端数処理, udtSYOHN.mintBUMON, gintPC処理日)
                End If
                ' The row selling price is first taken as tax-included. Only gintHT売価税種別 = 1 reads
                ' it as tax-excluded and derives the tax-included value instead.
                If (CDec(0) < decMEISAI_UKIN) Then
                    .decUKINS = decMEISAI_UKIN
                    .decUKIN = fncGet税抜額(.decUKINS, gint端数処理, .intBUMON, mudtKey.intS_DATE)

                    If gintHT売価税種別 = 1 Then
                        .decUKIN = decMEISAI_UKIN
                        .decUKINS = fncGet税込額(.decUKIN, gint端数処理, .intBUMON, mudtKey.intS_DATE)
                    End If
                End If
            ElseIf .intTAXKUBN = 1 Then
                If (CDec(0) < decMEISAI_DKIN) Then
                    .decSDKINS = decMEISAI_DKIN
                    .decSDKINN = decMEISAI_DKIN
                    .decSDKIN = fncGet税抜額(.decSDKINS, gint端数処理, .intBUMON, gintPC処理日)
                    .decDKIN = .decSDKIN + .decBUDUMI_PKIN + .decBUDUMI_KIN
                    .decDKINS = fncGet税込額(.decDKIN, gint端数処理, udtSYOHN.mintBUMON, gintPC処理日)
                End If
                If (CDec(0) < decMEISAI_UKIN) Then
                    .decUKINS = decMEISAI_UKIN
                    .decUKIN = fncGet税抜額(.decUKINS, gint端数処理, .intBUMON, mudtKey.intS_DATE)

                    If gintHT売価税種別 = 1 Then
                        .decUKIN = decMEISAI_UKIN
                        .decUKINS = fncGet税込額(.decUKIN, gint端数処理, .intBUMON, mudtKey.intS_DATE)
                    End If
                End If
            ElseIf .intTAXKUBN = 2 Then
                If (CDec(0) < decMEISAI_DKIN) Then
                    .decSDKIN = decMEISAI_DKIN
                    .decSDKINN = decMEISAI_DKIN
                    .decSDKINS = decMEISAI_DKIN
                    .decDKIN = .decSDKIN + .decBUDUMI_PKIN + .decBUDUMI_KIN
                    .decDKINS = fncGet税込額(.decDKIN, gint端数処理, udtSYOHN.mintBUMON, gintPC処理日)
                End If
                If (CDec(0) < decMEISAI_UKIN) Then
                    .decUKINS = decMEISAI_UKIN
                    .decUKIN = decMEISAI_UKIN
                End If
            End If

            ' The row prices may have changed SDKIN, so the zero check runs again on the final
            ' value.
            If .decSDKIN = CDec(0) Then
                '粗利益０．００明細値引き金額が０の値は採用しない
                .decBUDUMI_KEI = 0
                .decDKIN = 0
                .decDKINS = 0
            End If

            '粗利益額(税込)の計算は粗利益額(税抜)の計上で行なう。
            .decSDKEI = fncRound(.decSDKIN * .decKOSU, 0, gintRound歩積_原価)
            .decSDKEIS = fncGet税込額(.decSDKEI, gintRound歩積_原価, udtSYOHN.mintBUMON, gintPC処理日)
            .decSDKEIN = .decSDKEI
            .decSKKEI = .decSDKEI
            .decSKKEIN = .decSDKEI
            .decSKKEIS = .decSDKEIS


            ' Line totals are rounded to whole units using the supplier's rounding modes. For
            ' example, DKIN 105 × quantity 3 = 315.
            .decDKEI = fncRound(.decDKIN * .decKOSU, 0, gintRound仕入_原価)
            .decDKEIS = fncRound(.decDKINS * .decKOSU, 0, gintRound仕入_原価)
            .decUKEI = fncRound(.decUKIN * .decKOSU, 0, gintRound仕入_売価)
            .decUKEIS = fncRound(.decUKINS * .decKOSU, 0, gintRound仕入_売価)

            .intZKOSIN = 0
            ' The N fields hold amounts on the basis the prices were entered in: tax-included for
            ' kind 1, tax-excluded for any other kind.
            If .intTAXKUBN = 1 Then
                .decDKINN = .decDKINS
                .decUKINN = .decUKINS
                .decDKEIN = .decDKEIS
                .decUKEIN = .decUKEIS
            Else
                .decDKINN = .decDKIN
                .decUKINN = .decUKIN
                .decDKEIN = .decDKEI
                .decUKEIN = .decUKEI
            End If
            .intchkDelete = 0
            ' 99999999 marks the line as an error line. This happens when the caller passes a
            ' non-zero intErrField or when an error was recorded above.
            If intErrField = 0 And intErr = 0 Then
                .intERR = 0
            Else
                .intERR = 99999999
            End If
        End With

        ' A set product with a clean, non-zero line is expanded into its components. A negative
        ' result marks the parent line as an error. Zero components turn the line into an ordinary
        ' line by setting MKUBN to 0.
        If udtSYOHN.mintSETKUB = 1 AndAlso udtM.intERR = 0 AndAlso udtM.decKOSU <> 0 Then
            intRet = fncAdd仕入バラ(udtM, udtSYOHN)
            If intRet < 0 Then
                udtM.intERR = 99999999
                intErr = -11
            End If
            If intRet = 0 Then
                udtM.intMKUBN = 0
            End If
        End If

        ' Without error tolerance, a failed set expansion drops both the line and its record
        ' number. The record number is kept even for a zero-quantity row, so that row still gets
        ' flagged once the slip is written.
        If 0 <= intRet Or gblnErrOK Then
            If udtM.decKOSU <> 0 Then
                mlstM.Add(udtM)
            End If

            'レコード番号保管(仕入トランを参照しながら処理(gDBObj.obj仕入)するため)
            mlstRecNum.Add(glngNowRecNum)
        End If

        ' Only clean lines with a non-zero quantity add to the slip totals.
        If udtM.intERR = 0 And udtM.decKOSU <> 0 Then
            Call subAdd仕入合計(udtM, udtSYOHN, intTaxComp, intTaxKubun, mudtKey.intDDATE)
        End If

        ' The tax on the SK base is worked out again on the running total for every row, not
        ' summed line by line. It is the tax-included amount minus the base, with department 0.
        gobjSITZ.mudtT.decTAXSKKIN = (fncGet税込額(gobjSITZ.mudtT.decSZEI_TAISYO_SK, gint端数処理, 0, gintPC処理日) - gobjSITZ.mudtT.decSZEI_TAISYO_SK)

        ' Returns 0 when the row was clean; otherwise returns the negative code recorded in
        ' error-tolerant mode.
        Return intErr

    End Function


    ''' <summary>
    ''' 仕入 バラInset前処理(セット商品を構成する商品をセット，伝票から作る)
    ''' </summary>
    ''' <param name="udtM"></param>
    ''' <param name="udtSYOHN"></param>
    ''' <returns></returns>
    Private Function fncAdd仕入バラ(udtM As clsSITZ.ClsSITZ.Data_M, udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer

        Dim blnHit As Boolean = True
        Dim blnGet As Boolean
        Dim i As Integer = 0
        Dim cnt As Integer = 0
        Dim udtMB As New clsSITZ.ClsSITZ.Data_M

        ' When gintSyohnTenpoLock is 1, set definitions are read for store 0 instead of the
        ' product's store.
        With gobjSETMF
            .mintKaisya = udtSYOHN.mintKAISYA
            .mintTenpo = udtSYOHN.mintTENPO
            .mlngCd = udtSYOHN.mlngCD
            If gintSyohnTenpoLock = 1 Then
                .mintTenpo = 0
            End If
        End With
        ' Any count of 0 or less is returned unchanged to the caller, which treats 0 as "not a
        ' set" and a negative value as an error. The set entries are read from index 1 to cnt.
        cnt = gobjSETMF.fncGetAll()
        If cnt <= 0 Then
            Return cnt
        End If

        For i = 1 To cnt
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN.mudtSYOHN(0)
                .mintKAISYA = gintIni会社
                .mintTENPO = udtSYOHN.mintTENPO
                .mlngCD = gobjSETMF.mudtSETMF(i).mlngJAN
            End With

            blnGet = gobjSYOHN.fnc商品_get()
            ' blnHit stays True, so each component is added. When the product lookup misses, the
            ' product-based fields come from whatever sub商品_Clear_All left in the record.
            If blnGet Or blnHit Then
                With udtMB

                    ' Components share the parent's line number. BGYO, taken from the set master,
                    ' tells them apart.
                    .intLine = udtM.intLine
                    .intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
                    .intBGYO = gobjSETMF.mudtSETMF(i).mintGYO
                    .lngTANTO = udtM.lngTANTO
                    .intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                    .intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON

                    .lngJAN = gobjSETMF.mudtSETMF(i).mlngJAN
                    .intTOKUBAI = 0
                    .intHAHOU = udtM.intHAHOU
                    .intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                    .intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                    ' Component quantity is the per-set quantity times the parent quantity. For
                    ' example, 2 × 3 gives 6.
                    .decKOSU = gobjSETMF.mudtSETMF(i).mdecKOSU * udtM.decKOSU

                    '税抜入力対応
                    .decDKIN = gobjSETMF.mudtSETMF(i).mdecDKIN
                    .decDKINS = gobjSETMF.mudtSETMF(i).mdecDKINS
                    .decUKIN = gobjSETMF.mudtSETMF(i).mdecUKIN
                    .decUKINS = gobjSETMF.mudtSETMF(i).mdecUKINS

                    .decDKEI = fncRound(.decDKIN * .decKOSU, 0, gintRound仕入_原価)
                    .decDKEIS = fncRound(.decDKINS * .decKOSU, 0, gintRound仕入_原価)
                    .decUKEI = fncRound(.decUKIN * .decKOSU, 0, gintRound仕入_売価)
                    .decUKEIS = fncRound(.decUKINS * .decKOSU, 0, gintRound仕入_売価)

                    .intZKOSIN = 0

                    ' The N fields follow the component's own tax kind, not the parent product's.
                    If .intTAXKUBN = 1 Then
                        .decDKINN = .decDKINS
                        .decUKINN = .decUKINS
                        .decDKEIN = .decDKEIS
                        .decUKEIN = .decUKEIS
                    Else
                        .decDKINN = .decDKIN
                        .decUKINN = .decUKIN
                        .decDKEIN = .decDKEI
                        .decUKEIN = .decUKEI
                    End If

                    .intchkDelete = 0

                    ' Tax kind 9 is resolved only after the N fields above were filled, so a
                    ' kind-9 component took the tax-excluded values. A missed department lookup
                    ' leaves the kind at 9.
                    If .intTAXKUBN = 9 Then

                        gobjBUMON.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
                        gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
                        gobjBUMON.mudtBUMON(0).mintCD = .intBUMON
                        If gobjBUMON.fnc部門_get() = True Then
                            .intTAXKUBN = gobjBUMON.mudtBUMON(0).mintSIRTAX
                        End If
                    End If

                End With

                mlstBara.Add(udtMB)
            End If
        Next

        Return cnt

    End Function

    ''' <summary>
    ''' 1伝票分の仕入データを書き込む
    ''' </summary>
    ''' <returns></returns>
    Public Function fnc仕入_1伝票_Insert() As Boolean

        ' Detail and component arrays are sized to count + 1 and filled from index 1, so element 0
        ' stays empty and the max indexes below equal the line counts.
        Dim blnRet As Boolean = False
        Dim intRetryCnt As Integer = 0

        ReDim gobjSITZ.mudtM(mlstM.Count)
        ReDim gobjSITZ.mudtMB(mlstBara.Count)

        mlstM.CopyTo(gobjSITZ.mudtM, 1)
        mlstBara.CopyTo(gobjSITZ.mudtMB, 1)

        ' For data narrower than 60 digits, the slip number from the rows is replaced by a number
        ' taken from a sequence.
        If gintDataKeta < 60 Then
            gobjCommDB.pfcGetSirtzSEQ_999()
            mudtKey.intDENP = gobjCommDB.mintSirtzSEQ_999
        End If

        ' The key is copied only after the slip number may have been replaced, so the inserted key
        ' and the key saved below match.
        gobjSITZ.mudtKey = mudtKey

        With gobjSITZ
            .mintTNMTNO = gintIni端末
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            .mintM_udt_Max = gobjSITZ.mudtM.Length - 1
            .mintMB_udt_Max = gobjSITZ.mudtMB.Length - 1
        End With

        '仕入インサート
        For intRetryCnt = 1 To 3
            blnRet = gobjSITZ.FncSITZ_Insert_Syori()
            If blnRet = True Then
                Exit For
            ElseIf intRetryCnt = 3 Then
                Exit For
            End If
            Threading.Thread.Sleep(5000)    '5000msec 待機
        Next

        If blnRet = True Then
            ' On success the source records saved by fncAdd仕入明細 are flagged, and the key is kept
            ' for MakeMonitorSiireSQL.
            Call fncReWriteFlg_C(mlstRecNum)

            glstKey_SITZ.Add(gobjSITZ.mudtKey)

        Else
            ' On failure, every detail line of the slip is added to the failure count.
            gint書込失敗件数 = gint書込失敗件数 + gobjSITZ.mintM_udt_Max
        End If

        subPutLog("仕入Insert Ret=" & blnRet.ToString & "  リトライ回数=" & intRetryCnt.ToString _
                    & "  明細件数=" & gobjSITZ.mintM_udt_Max.ToString & "  バラ件数=" & gobjSITZ.mintMB_udt_Max.ToString)

        ' Totals and queues are cleared whatever the result, so the data of a failed slip is not
        ' kept for another attempt.
        Call subClearT()
        Call subClear仕入()

        Return blnRet

    End Function


    ''' <summary>
    ''' Adds one line into the slip total. Quantity and amount totals grow line by line, while the
    ''' person in charge and ITAK are overwritten, so the last line wins.
    ''' </summary>
    Public Sub subAdd仕入合計(udtM As clsSITZ.ClsSITZ.Data_M, udtSYOHN As clsSYOHN.mclsSYOHN.Data, intTAXCOMP As Integer, intTAXKUBN As Integer, intDDate As Integer)

        Dim decWORK税込額 As Decimal = 0

        With gobjSITZ

            .mudtT.lngTANTO = udtM.lngTANTO
            .mudtT.decTKOSU = .mudtT.decTKOSU + udtM.decKOSU
            .mudtT.decTDKEI = .mudtT.decTDKEI + udtM.decDKEI
            .mudtT.decTDKEIS = .mudtT.decTDKEIS + udtM.decDKEIS
            .mudtT.decTDKEIN = .mudtT.decTDKEIN + udtM.decDKEIN
            .mudtT.decTUKEI = .mudtT.decTUKEI + udtM.decUKEI
            .mudtT.decTUKEIS = .mudtT.decTUKEIS + udtM.decUKEIS
            .mudtT.decTUKEIN = .mudtT.decTUKEIN + udtM.decUKEIN

            ' Line totals are sorted into tax buckets by product tax kind 0, 1 or 2. Any other
            ' kind goes into no bucket.
            Select Case udtSYOHN.mintSIRTAX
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
            ' Tax is worked out on the whole running bucket with the supplier's rounding mode, and
            ' it is only kept when the supplier's tax kind is 1. Because it is recomputed on each
            ' call, it is not a sum of per-line rounded amounts.
            decWORK税込額 = fncGet税込額(.mudtT.decSZEI_TAISYO_D, intTAXCOMP, 0, intDDate)

            .mudtT.decNEBIKI = 0
            .mudtT.decSORYO = 0
            If intTAXKUBN = 1 Then
                .mudtT.decTAXKIN = decWORK税込額 - .mudtT.decSZEI_TAISYO_D
            Else
                .mudtT.decTAXKIN = 0
            End If

            .mudtT.intITAK = udtM.intITAK
            .mudtT.decSKEI = 0
            .mudtT.lngTEGATA = 0
            .mudtT.intTEDATE = 0
            .mudtT.decTESURYO = 0
            .mudtT.lngZAN = 0
            .mudtT.strMEMO = ""

            ' The K totals copy the D totals as they stand after this line.
            .mudtT.decTKKEI = .mudtT.decTDKEI
            .mudtT.decTKKEIS = .mudtT.decTDKEIS
            .mudtT.decTKKEIN = .mudtT.decTDKEIN
            .mudtT.decSZEI_TAISYO_K = .mudtT.decSZEI_TAISYO_D

            .mudtT.decTPKEIN = 0

            .mudtT.decTAXKKIN = .mudtT.decTAXKIN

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
    ''' Resets the running totals. It must run between slips, because subAdd仕入合計 adds to whatever it
    ''' finds.
    ''' </summary>
    Public Sub subClearT()

        With gobjSITZ
            .mudtT.intGYO = 0
            .mudtT.lngTANTO = 0
            .mudtT.decTKOSU = 0
            .mudtT.decTDKEI = 0
            .mudtT.decTDKEIS = 0
            .mudtT.decTDKEIN = 0
            .mudtT.decTUKEI = 0
            .mudtT.decTUKEIS = 0
            .mudtT.decTUKEIN = 0
            .mudtT.decSZEI_TAISYO_D = 0
            .mudtT.decSZEI_TAISYO_U = 0
            .mudtT.decUZEI_TAISYO_D = 0
            .mudtT.decUZEI_TAISYO_U = 0
            .mudtT.decHZEI_TAISYO_D = 0
            .mudtT.decHZEI_TAISYO_U = 0
            .mudtT.decNEBIKI = 0
            .mudtT.decSORYO = 0
            .mudtT.decTAXKIN = 0
            .mudtT.intITAK = 0
            .mudtT.decSKEI = 0
            .mudtT.lngTEGATA = 0
            .mudtT.intTEDATE = 0
            .mudtT.decTESURYO = 0
            .mudtT.lngZAN = 0
            .mudtT.strMEMO = " "
            .mudtT.decTSDKEI = 0
            .mudtT.decTSDKEIN = 0
            .mudtT.decTSDKEIS = 0
            .mudtT.decTSKKEI = 0
            .mudtT.decTSKKEIN = 0
            .mudtT.decTSKKEIS = 0
            .mudtT.decSZEI_TAISYO_SD = 0
            .mudtT.decSZEI_TAISYO_SK = 0
        End With

    End Sub

    ''' <summary>
    ''' Empties the three queues. mudtKey is not reset, because the next row rewrites it completely.
    ''' </summary>
    Public Sub subClear仕入()

        If mlstM IsNot Nothing Then
            mlstM.Clear()
        End If

        If mlstBara IsNot Nothing Then
            mlstBara.Clear()
        End If

        If mlstRecNum IsNot Nothing Then
            mlstRecNum.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Builds a SELECT that reads back the detail lines, their slip headers and product names for
    ''' the listed slip keys.
    ''' </summary>
    Public Function MakeMonitorSiireSQL(lstKey As List(Of clsSITZ.ClsSITZ.Data_Key)) As String

        Dim strSQL As String = ""

        Dim arrS_DATE As Integer()
        Dim arrTENPO As Integer()
        Dim arrSIIRE As Integer()
        Dim arrDDATE As Integer()
        Dim arrSEQ As Integer()

        ' An empty list gives zero-length arrays, because ReDim with -1 creates no elements.
        ReDim arrS_DATE(lstKey.Count - 1)
        ReDim arrTENPO(lstKey.Count - 1)
        ReDim arrSIIRE(lstKey.Count - 1)
        ReDim arrDDATE(lstKey.Count - 1)
        ReDim arrSEQ(lstKey.Count - 1)

        For I As Integer = 0 To lstKey.Count - 1
            arrS_DATE(I) = lstKey(I).intS_DATE
            arrTENPO(I) = lstKey(I).intTENPO
            arrSIIRE(I) = lstKey(I).intSIIRE
            arrDDATE(I) = lstKey(I).intDDATE
            arrSEQ(I) = lstKey(I).intSEQ
        Next

        '2-29.各伝の指定がまわるようにカーソルのヘッダ部のSQL生成
        strSQL = strSQL & " SELECT "
        strSQL = strSQL & "  coalesce(A.KUBN    ,0 ) AS KUBN   "
        strSQL = strSQL & " ,coalesce(A.TENPO   ,0 ) AS TENPO  "
        strSQL = strSQL & " ,coalesce(A.DDATE   ,0 ) AS DDATE  "
        strSQL = strSQL & " ,coalesce(A.DENP    ,0 ) AS DENP   "
        strSQL = strSQL & " ,coalesce(G.MEMO  ,' ' ) AS MEMO "
        strSQL = strSQL & " ,coalesce(A.GYO     ,0 ) AS GYO    "
        strSQL = strSQL & " ,coalesce(A.TANTO   ,0 ) AS TANTO  "
        strSQL = strSQL & " ,coalesce(A.JAN     ,0 ) AS JAN    "
        strSQL = strSQL & " ,coalesce(A.BUMON   ,0 ) AS BUMON  "
        strSQL = strSQL & " ,coalesce(B.NM     ,' ') AS JAN_NM "
        strSQL = strSQL & " ,coalesce(B.DKIN   ,0  ) AS JAN_DKIN "
        strSQL = strSQL & " ,coalesce(A.KOSU   ,0 ) AS KOSU   "
        strSQL = strSQL & " ,coalesce(A.DKINN  ,0 ) AS DKINN  "
        strSQL = strSQL & " ,coalesce(A.UKINN  ,0 ) AS UKINN  "
        strSQL = strSQL & " ,coalesce(A.DKEIN  ,0 ) AS DKEIN  "
        strSQL = strSQL & " ,coalesce(A.UKEIN  ,0 ) AS UKEIN  "
        strSQL = strSQL & " ,coalesce(A.DKIN   ,0 ) AS DKIN "
        strSQL = strSQL & " ,coalesce(A.UKINS  ,0 ) AS UKINS "
        strSQL = strSQL & " ,coalesce(A.SEQ    ,0 ) AS SEQ "
        strSQL = strSQL & " ,coalesce(A.S_DATE ,0 ) AS S_DATE  "
        strSQL = strSQL & " ,coalesce(A.KOSTIME ,0) AS KOSTIME "
        strSQL = strSQL & " ,coalesce(A.MAKER ,0 )  AS MAKER   "
        strSQL = strSQL & " ,coalesce(A.SIIRE ,0 )  AS SIIRE "
        strSQL = strSQL & " ,coalesce(A.ITAK  ,0 )  AS ITAK  "
        strSQL = strSQL & " ,coalesce(A.TAXKUBN ,0 ) AS TAXKUBN "
        strSQL = strSQL & " ,coalesce(A.DELDATE ,0 ) AS DELDATE "
        strSQL = strSQL & " ,coalesce(A.CYOUAI  ,0 ) AS CYOUAI "
        '2-35.品番コード
        strSQL = strSQL & "  ,coalesce(A.HINBAN ,' ') as HINBAN "
        '2-41.色,サイズ
        strSQL = strSQL & "  ,coalesce(A.COLONO  ,0 ) as COLONO "
        strSQL = strSQL & "  ,coalesce(A.SIZENO  ,0 ) as SIZENO "
        strSQL = strSQL & "  ,coalesce(A.KISETU  ,0 ) as KISETU "
        strSQL = strSQL & "  ,coalesce(A.COLOR , ' ') as COLOR  "
        strSQL = strSQL & "  ,coalesce(A.SSIZE , ' ') as SSIZE  "

        strSQL = strSQL & "  ,coalesce(G.SORYO  ,0 ) AS UNSOU "
        strSQL = strSQL & "  ,coalesce(G.TDKEIN ,0 ) AS TDKEIN  "
        strSQL = strSQL & "  ,coalesce(G.NEBIKI ,0 ) AS GNEBI "
        strSQL = strSQL & "  ,coalesce(G.MEMO ,' ' ) AS G_MEMO "

        strSQL = strSQL & " FROM SITZM A, SYOHN B, SITZT G"
        strSQL = strSQL & " WHERE "
        strSQL = strSQL & "      A.KAISYA  = G.KAISYA "
        strSQL = strSQL & "  AND A.S_DATE  = G.S_DATE "
        strSQL = strSQL & "  AND A.TENPO  = G.TENPO "
        strSQL = strSQL & "  AND A.KUBN  = G.KUBN "
        strSQL = strSQL & "  AND A.SIIRE  = G.SIIRE "
        strSQL = strSQL & "  AND A.SEQ  = G.SEQ "
        strSQL = strSQL & "  AND A.DDATE  = G.DDATE "
        strSQL = strSQL & "  AND A.DENP  = G.DENP "
        ' BGYO = 0 keeps only main detail lines and leaves out set-component lines.
        strSQL = strSQL & "  AND A.BGYO = 0 "

        strSQL = strSQL & "  AND G.KAISYA = " & gintIni会社.ToString
        ' Only headers whose DELDATE is 0 or 99999999 are returned.
        strSQL = strSQL & "  AND (G.DELDATE = 0 OR G.DELDATE = 99999999)"

        ' Rows are matched on the exact key combinations. An empty key list leaves the key
        ' condition empty.
        strSQL = strSQL & "  AND ( " & String.Join(" OR ", Enumerable.Range(0, lstKey.Count).Select(Function(j) _
            "(G.S_DATE = " & arrS_DATE(j) & " AND G.TENPO = " & arrTENPO(j) & " AND G.SIIRE = " & arrSIIRE(j) &
            " AND G.DDATE = " & arrDDATE(j) & " AND G.SEQ = " & arrSEQ(j) & ")")) & " )"

        ' The (+) outer join keeps detail lines that have no product record; coalesce then fills
        ' in a blank name and a zero price.
        strSQL = strSQL & "  AND A.KAISYA = B.KAISYA(+)"

        ' Follows the same store lock rule as the set lookup: with the lock on, product data comes
        ' from store 0.
        If gintSyohnTenpoLock = 1 Then
            strSQL = strSQL & "  AND 0 = B.TENPO(+)"
        Else
            strSQL = strSQL & "  AND A.TENPO  = B.TENPO(+)"
        End If

        strSQL = strSQL & "  AND A.JAN    = B.CD(+)"

        ' Orders rows so that each slip's lines come out together, in line order.
        strSQL = strSQL & " ORDER BY A.TENPO, A.S_DATE, A.SEQ, A.GYO "

        Return strSQL

    End Function

End Module
