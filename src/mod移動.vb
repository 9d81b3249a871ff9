' Turns parsed transfer rows into one in-memory transfer slip, writes that slip through gobjIDOTZ,
' and builds a query that reads written slips back. Each row goes through fncAdd移動明細, which adds a
' detail line to mlstM; a set item is also expanded by fncAdd移動バラ into component rows in mlstBara.
' Callers add the rows of one slip, then call fnc移動_1伝票_Insert, which copies the lists into
' gobjIDOTZ, retries the write and clears the lists. The module-level key and lists are shared
' state between these calls. Keys of slips that were written build up in glstKey_IDOT, which
' MakeMonitorIdoSQL turns into a query.
Imports clsIDOT.ClsIDOT

Module mod移動
    ''' <summary>
    ''' Header key for the slip being built. Every call to fncAdd移動明細 overwrites it, so the slip is
    ''' written under the key of the last row added.
    ''' </summary>
    Private mudtKey As clsIDOT.ClsIDOT.Data_Key

    ''' <summary>
    ''' Detail lines of the current slip. intLine of a new line is its Count + 1, and
    ''' fncCheckSameJAN searches this list for duplicate JANs.
    ''' </summary>
    Private mlstM As New List(Of Data_M)
    ''' <summary>
    ''' Component rows expanded from set items. fncCheckSameJAN_Bara also searches this list so that
    ''' a missing component JAN is flagged only once.
    ''' </summary>
    Private mlstBara As New List(Of Data_M)
    ''' <summary>
    ''' Source record numbers for the current slip, passed to fncReWriteFlg_C after a successful
    ''' write. A record number is kept even when its zero-quantity row is left out of mlstM.
    ''' </summary>
    Private mlstRecNum As New List(Of Long)
    ''' <summary>
    ''' Keys of slips written successfully, appended after each insert. subClear移動 leaves this list
    ''' as it is.
    ''' </summary>
    Public glstKey_IDOT As New List(Of Data_Key)

    ''' <summary>
    ''' Builds one detail line from the raw fields and the product record, and appends it. It
    ''' returns 0, or the set-component count from fncAdd移動バラ when that runs. The row and its record
    ''' number are kept when the result is 0 or more, or when gblnErrOK is set.
    ''' </summary>
    Public Function fncAdd移動明細(strRowData() As String, udtSYOHN As clsSYOHN.mclsSYOHN.Data, int行番号 As Integer, intErrField As Integer) As Integer
        Dim lngSBIN As Integer
        Dim intRet As Integer
        Dim str1Line As String
        Dim udtM As New Data_M
        Dim int転区分 As Integer
        Dim int入庫店 As Integer
        Dim int出庫店 As Integer
        Dim int削除日 As Integer
        Dim decSDKIN As Decimal
        Dim decUKIN As Decimal
        Dim intOUT_Flag As Integer
        Dim intIN_Flag As Integer
        Dim int明細Flag As Integer

        str1Line = fncMake1Line(strRowData)


        intRet = 0
        int削除日 = 0
        lngSBIN = 1

        intIN_Flag = 0
        intOUT_Flag = 0
        int明細Flag = 0
        decSDKIN = 0
        decUKIN = 0
        ' Only numeric cost and price fields count; otherwise they stay 0 and the master prices
        ' are used below.
        If IsNumeric(strRowData(HtFldNum.原価)) Then
            decSDKIN = strRowData(HtFldNum.原価)
        End If
        If IsNumeric(strRowData(HtFldNum.売価)) Then
            decUKIN = strRowData(HtFldNum.売価)
        End If

        ' The general field holds two 4-character store codes, receiving store first. For example,
        ' "00120034" gives 入庫店 12 and 出庫店 34. A shorter or non-numeric field throws.
        int入庫店 = strRowData(HtFldNum.汎用).Substring(0, 4)
        int出庫店 = strRowData(HtFldNum.汎用).Substring(4, 4)
        If strRowData(HtFldNum.区分) = "40" Then
            int転区分 = 1
        Else
            int転区分 = 1
        End If


        mudtKey.intKAISYA = gintIni会社
        mudtKey.intS_DATE = gintPC処理日
        mudtKey.intTENPO = int入庫店
        mudtKey.intATEN = int出庫店
        mudtKey.intKUBN = int転区分
        ' The date field holds a two-digit year, so "20" is prefixed: "240315" becomes 20240315.
        mudtKey.intDDATE = CInt("20" & strRowData(HtFldNum.日付))
        mudtKey.intDENP = 0

        ' The slip-level person in charge is also overwritten per row, so the last row's value is
        ' written.
        gobjIDOTZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))

        ' Position among kept lines only, because zero-quantity rows are never added.
        udtM.intLine = mlstM.Count + 1
        udtM.intMKUBN = udtSYOHN.mintSETKUB
        udtM.intGYO = int行番号
        udtM.intBGYO = 0
        udtM.lngTANTO = CLng(strRowData(HtFldNum.担当))
        udtM.intSIIRE = udtSYOHN.mintSIIRE
        udtM.intMAKER = udtSYOHN.mintMAKER
        udtM.intBUMON = udtSYOHN.mintBUMON
        udtM.intABUMON = udtSYOHN.mintBUMON
        udtM.lngJAN = udtSYOHN.mlngCD
        udtM.intITAK = udtSYOHN.mintITAK
        udtM.intTAXKUBN = udtSYOHN.mintSIRTAX

        udtM.decKOSU = strRowData(HtFldNum.数量)
        udtM.decBUDUMI_P = udtSYOHN.mdecBUDUMI_P
        udtM.decBUDUMI_PKIN = udtSYOHN.mdecBUDUMI_PKIN
        udtM.decBUDUMI_KIN = udtSYOHN.mdecBUDUMI_KIN
        ' 歩積 totals are the per-unit amounts times quantity, rounded to 2 decimals. The unit cost
        ' adds both per-unit amounts to the master cost: 100 + 5 + 3 gives 108.
        udtM.decBUDUMI_PKEI = fncRound(udtM.decBUDUMI_PKIN * udtM.decKOSU, 2, gintRound歩積_原価)
        udtM.decBUDUMI_KEI = fncRound(udtM.decBUDUMI_KIN * udtM.decKOSU, 2, gintRound歩積_原価)
        udtM.decDKIN = udtSYOHN.mdecSDKIN + udtM.decBUDUMI_PKIN + udtM.decBUDUMI_KIN
        udtM.decDKINS = fncGet税込額(udtM.decDKIN, gint端数処理, udtSYOHN.mintBUMON, gintPC処理日)
        udtM.decSDKIN = udtSYOHN.mdecSDKIN
        udtM.decSDKINS = udtSYOHN.mdecSDKINS

        ' A zero master cost zeroes the 歩積 total and the combined cost, but decBUDUMI_PKEI keeps
        ' its value.
        If udtM.decSDKIN = 0 Then
            udtM.decBUDUMI_KEI = 0
            udtM.decDKIN = 0
            udtM.decDKINS = 0
        End If


        udtM.decSDKEI = fncRound(udtSYOHN.mdecSDKIN * udtM.decKOSU, 0, gintRound歩積_原価)
        udtM.decSDKEIS = fncGet税込額(udtM.decSDKEI, gint端数処理, udtSYOHN.mintBUMON, gintPC処理日)

        udtM.decUKIN = udtSYOHN.mdecUKIN
        udtM.decUKINS = udtSYOHN.mdecUKINS

        ' A positive input cost replaces the master cost. With tax code 2 the same value fills
        ' both fields. With tax code 1 the input is treated as tax-included and the net amount is
        ' derived. With any other code the input is net and the tax-included amount is derived.
        ' The combined cost and the cost total are then recomputed.
        If 0 < decSDKIN Then
            If udtM.intTAXKUBN = 2 Then
                udtM.decSDKIN = decSDKIN
                udtM.decSDKINS = decSDKIN
            Else
                udtM.decSDKIN = decSDKIN
                udtM.decSDKINS = fncGet税込額(udtM.decSDKIN, gint端数処理, udtM.intBUMON, gintPC処理日)
                If udtM.intTAXKUBN = 1 Then
                    udtM.decSDKINS = decSDKIN
                    udtM.decSDKIN = fncGet税抜額(udtM.decSDKINS, gint端数処理, udtM.intBUMON, gintPC処理日)
                End If
            End If
            udtM.decDKIN = udtM.decSDKIN + udtM.decBUDUMI_PKIN + udtM.decBUDUMI_KIN
            udtM.decDKINS = fncGet税込額(udtM.decDKIN, gint端数処理, udtSYOHN.mintBUMON, gintPC処理日)

            If udtM.decSDKIN = 0 Then
                udtM.decBUDUMI_KEI = 0
                udtM.decDKIN = 0
                udtM.decDKINS = 0
            End If

            ' Like the totals below, this total keeps the sign of the quantity.
            udtM.decSDKEI = fncRound(udtM.decSDKIN * udtM.decKOSU, 0, gintRound歩積_原価)
            udtM.decSDKEIS = fncGet税込額(udtM.decSDKEI, gint端数処理, udtSYOHN.mintBUMON, gintPC処理日)
        End If


        ' A positive input price replaces the master price. With tax code 2 both fields take it.
        ' Otherwise it is taken as tax-included, unless gintHT売価税種別 is 1, which treats it as net.
        ' The price branch reads the global setting, while the cost branch reads the item's tax
        ' code.
        If 0 < decUKIN Then
            If udtM.intTAXKUBN = 2 Then
                udtM.decUKIN = decUKIN
                udtM.decUKINS = decUKIN
            Else
                udtM.decUKINS = decUKIN
                udtM.decUKIN = fncGet税抜額(udtM.decUKINS, gint端数処理, udtM.intBUMON, gintPC処理日)
                If gintHT売価税種別 = 1 Then
                    udtM.decUKIN = decUKIN
                    udtM.decUKINS = fncGet税込額(udtM.decUKIN, gint端数処理, udtM.intBUMON, gintPC処理日)
                End If
            End If
        End If

        ' Line totals are unit amounts times quantity, rounded to whole units with the transfer
        ' rounding modes. Tax-included totals multiply the tax-included unit amount, and a
        ' negative quantity gives negative totals.
        udtM.decDKEI = fncRound(udtM.decDKIN * udtM.decKOSU, 0, gintRound移動_原価)
        udtM.decDKEIS = fncRound(udtM.decDKINS * udtM.decKOSU, 0, gintRound移動_原価)
        udtM.decUKEI = fncRound(udtM.decUKIN * udtM.decKOSU, 0, gintRound移動_売価)
        udtM.decUKEIS = fncRound(udtM.decUKINS * udtM.decKOSU, 0, gintRound移動_売価)

        ' These locals are set only at the top of this method, so the fields are always 0, 1, 0
        ' and 0 here.
        udtM.intFRKUBN = intIN_Flag
        udtM.intSKUBN = lngSBIN
        udtM.strMEMO = ""
        udtM.intZKOSIN = int明細Flag
        udtM.intNDATE = int削除日

        udtM.strHINBAN = udtSYOHN.mstrHINBAN
        udtM.intCOLONO = udtSYOHN.mintCOLONO
        udtM.intSIZENO = udtSYOHN.mintSIZENO
        udtM.intKISETU = udtSYOHN.mintKISETU
        udtM.intKIKAKCD1 = udtSYOHN.mintKIKAKCD1
        udtM.intKIKAKCD2 = udtSYOHN.mintKIKAKCD2
        udtM.intKIKAKCD3 = udtSYOHN.mintKIKAKCD3
        udtM.intKIKAKCD4 = udtSYOHN.mintKIKAKCD4
        udtM.intKIKAKCD5 = udtSYOHN.mintKIKAKCD5
        udtM.intKIKAKCD6 = udtSYOHN.mintKIKAKCD6
        udtM.intHINKUBN1 = udtSYOHN.mintHINKUBN1
        udtM.intHINKUBN2 = udtSYOHN.mintHINKUBN2
        udtM.intGENKA = udtSYOHN.mintGENKA
        udtM.intPRES = udtSYOHN.mintPRES
        udtM.decTEIKA = udtSYOHN.mdecTEIKA
        udtM.strNAME = udtSYOHN.mstrNM

        ' Names come either from the product record or from the lookup table. A name from the
        ' table is cut to 10 bytes.
        If gblnColorNameType = True Then
            udtM.strCOLONAME = udtSYOHN.mstrCOLOR
        Else
            udtM.strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, udtSYOHN.mintCOLONO)
            udtM.strCOLONAME = fncTrimByteSize(udtM.strCOLONAME, 10)
        End If

        If gblnSizeNameType = True Then
            udtM.strSIZENAME = udtSYOHN.mstrSSIZE
        Else
            udtM.strSIZENAME = fncGetNM_MyTable(gdtbSIZE, udtSYOHN.mintSIZENO)
            udtM.strSIZENAME = fncTrimByteSize(udtM.strSIZENAME, 10)
        End If

        udtM.intSIRTAX = udtSYOHN.mintSIRTAX

        ' A department not found gives a single space, not an empty name; the maker name below is
        ' handled the same way.
        gobjBUMON.mintKaisya = gintIni会社
        gobjBUMON.mintCd = udtSYOHN.mintBUMON
        If gobjBUMON.fncBumon_Check = True Then
            udtM.strBUMONNM = gobjBUMON.mstrBumon_Name
        Else
            udtM.strBUMONNM = " "
        End If

        udtM.strKISETUNM = fncGetNM_MyTable(gdtb季節, udtM.intKISETU)

        gobjMaker.mintKaisya = gintIni会社
        gobjMaker.mintCd = udtSYOHN.mintMAKER
        If gobjMaker.fncMaker_Check Then
            udtM.strHINKUBNNM = gobjMaker.mstrMaker_Name
        Else
            udtM.strHINKUBNNM = " "
        End If


        udtM.intHINBAN_N = udtSYOHN.mintHINBAN_N
        udtM.intCOLOR_N = udtSYOHN.mintCOLOR_N

        ' When a 払い除外店舗 is configured and the issuing store is a different one, the key's other
        ' store becomes 900 and the real issuing store is kept in intHINBAN_N. For example,
        ' setting 50 with 出庫店 34 gives ATEN 900 and intHINBAN_N 34. A setting of 0 turns this off.
        If 0 < gint払い除外店舗 And gint払い除外店舗 <> int出庫店 Then
            mudtKey.intATEN = 900
            udtM.intHINBAN_N = int出庫店
        End If


        udtM.intJAN_Out_Flag = 0
        udtM.intJAN_In_Flag = 0

        ' The JAN is checked against the key's other store, which may be 900 from the step above.
        ' If it is missing there, only the first line with that JAN is flagged 2, because the
        ' current line is not in mlstM yet.
        If 0 < udtM.lngJAN And intErrField = 0 Then
            gobjSYOHN.mintKaisya = gintIni会社
            gobjSYOHN.mintTenpo = mudtKey.intATEN
            gobjSYOHN.mlngCd = udtM.lngJAN
            If gobjSYOHN.fncSyohn_Check = False Then
                If fncCheckSameJAN(udtM.lngJAN) = False Then
                    udtM.intJAN_In_Flag = 2
                End If
            End If
        End If

        ' 99999999 marks an error line. Since int明細Flag stays 0, only intErrField decides.
        If intErrField = 0 And int明細Flag = 0 Then
            udtM.intERR = 0
        Else
            udtM.intERR = 99999999
        End If

        ' Only error-free set items with a nonzero quantity are expanded. A result of 0 means no
        ' components were found, so the line becomes a plain item. A negative result makes intRet
        ' negative, so the row is dropped unless gblnErrOK.
        If udtSYOHN.mintSETKUB = 1 AndAlso udtM.intERR = 0 AndAlso udtM.decKOSU <> 0 Then
            intRet = fncAdd移動バラ(udtM, udtSYOHN, int出庫店)
            If intRet = 0 Then
                udtM.intMKUBN = 0
            End If
        End If

        ' A zero-quantity row is not stored as a line, but its record number is still kept, so its
        ' flag is rewritten with the slip.
        If 0 <= intRet Or gblnErrOK = True Then
            If udtM.decKOSU <> 0 Then
                mlstM.Add(udtM)
            End If
            mlstRecNum.Add(glngNowRecNum)
        End If

        fncAdd移動明細 = intRet
    End Function

    ''' <summary>
    ''' Loads the set composition for the parent JAN, reading store 0 when gintSyohnTenpoLock is 1.
    ''' It appends one component row per entry to mlstBara and returns the entry count, or the
    ''' non-positive result of fncGetAll unchanged.
    ''' </summary>
    Private Function fncAdd移動バラ(udtM As Data_M, udtSYOHN As clsSYOHN.mclsSYOHN.Data, int出庫店 As Integer) As Integer
        Dim udtW As New Data_M
        Dim i As Integer

        Dim Out_count As Integer
        Dim In_count As Integer
        Dim intSETcount As Integer
        Dim CheckFlg As Boolean = True
        Dim blnFind As Boolean


        i = 0
        With gobjSETMF
            .mintKaisya = udtSYOHN.mintKAISYA
            .mintTenpo = udtSYOHN.mintTENPO
            .mlngCd = udtSYOHN.mlngCD

            If gintSyohnTenpoLock = 1 Then
                .mintTenpo = 0
            End If
        End With

        ' mudtSETMF is read from index 1 up to this count.
        intSETcount = gobjSETMF.fncGetAll()

        If intSETcount <= 0 Then
            fncAdd移動バラ = intSETcount
            Exit Function
        End If

        For i = 1 To intSETcount
            '3.商品マスタ索引/店舗　毎に存在チェック
            Out_count = 0
            In_count = 0
            ' The component is flagged In 2 when it is missing or deleted at the key's other store
            ' and its JAN is not yet in mlstBara.
            If udtM.intERR <> 99999999 Then
                gobjSYOHN.sub商品_Clear_All()
                gobjSYOHN.mudtSYOHN(0).mintKAISYA = gintIni会社
                gobjSYOHN.mudtSYOHN(0).mintTENPO = mudtKey.intATEN
                gobjSYOHN.mudtSYOHN(0).mlngCD = gobjSETMF.mudtSETMF(i).mlngJAN
                If gobjSYOHN.fnc商品_get() = False OrElse gobjSYOHN.mudtSYOHN(0).mintDELDATE <> 0 Then
                    If fncCheckSameJAN_Bara(gobjSYOHN.mudtSYOHN(0).mlngCD, mlstBara) = False Then
                        In_count = 2
                    End If
                End If
            End If

            ' A second lookup, at the parent product's own store, supplies the attributes copied
            ' into the component row.
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN.mudtSYOHN(0)
                .mintKAISYA = gintIni会社
                .mintTENPO = udtSYOHN.mintTENPO
                .mlngCD = gobjSETMF.mudtSETMF(i).mlngJAN
            End With
            blnFind = gobjSYOHN.fnc商品_get()


            ' CheckFlg is never changed from True, so each component gets a row whether or not
            ' blnFind.
            If blnFind = True Or CheckFlg = True Then

            With udtW
                .intLine = udtM.intLine
                .intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
                .intGYO = udtM.intGYO
                .intBGYO = gobjSETMF.mudtSETMF(i).mintGYO
                .lngTANTO = udtM.lngTANTO
                .intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE
                .intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                .intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
                ' The component keeps the parent's department in intABUMON, while intBUMON is its
                ' own.
                .intABUMON = udtSYOHN.mintBUMON
                .lngJAN = gobjSETMF.mudtSETMF(i).mlngJAN
                .intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                .intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX

                ' Component quantity is the set quantity times the parent quantity: 2 per set with
                ' parent -3 gives -6. Unit prices come from the set entry, not from the
                ' component's own record.
                .decKOSU = gobjSETMF.mudtSETMF(i).mdecKOSU * udtM.decKOSU
                .decDKIN = gobjSETMF.mudtSETMF(i).mdecDKIN
                .decDKINS = gobjSETMF.mudtSETMF(i).mdecDKINS
                .decUKIN = gobjSETMF.mudtSETMF(i).mdecUKIN
                .decUKINS = gobjSETMF.mudtSETMF(i).mdecUKINS

                .decDKEI = fncRound(.decDKIN * .decKOSU, 0, gintRound移動_原価)
                .decDKEIS = fncRound(.decDKINS * .decKOSU, 0, gintRound移動_原価)
                .decUKEI = fncRound(.decUKIN * .decKOSU, 0, gintRound移動_売価)
                .decUKEIS = fncRound(.decUKINS * .decKOSU, 0, gintRound移動_売価)

                .intFRKUBN = udtM.intFRKUBN
                .intSKUBN = udtM.intSKUBN
                .strMEMO = udtM.strMEMO

                .intZKOSIN = udtM.intZKOSIN
                .intNDATE = udtM.intNDATE

                ' Tax code 9 is replaced by the department's purchase tax code when the department
                ' is found.
                If .intTAXKUBN = 9 Then
                    gobjBUMON.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
                    gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
                    gobjBUMON.mudtBUMON(0).mintCD = .intBUMON
                    If gobjBUMON.fnc部門_get Then
                        .intTAXKUBN = gobjBUMON.mudtBUMON(0).mintSIRTAX
                    End If
                End If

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
                .decTEIKA = gobjSYOHN.mudtSYOHN(0).mdecTEIKA
                .strNAME = gobjSYOHN.mudtSYOHN(0).mstrNM

                If gblnColorNameType = True Then
                    .strCOLONAME = gobjSYOHN.mudtSYOHN(0).mstrCOLOR
                Else
                    .strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, gobjSYOHN.mudtSYOHN(0).mintCOLONO)
                    .strCOLONAME = fncTrimByteSize(.strCOLONAME, 10)
                End If

                If gblnSizeNameType = True Then
                    .strSIZENAME = gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                Else
                    .strSIZENAME = fncGetNM_MyTable(gdtbSIZE, gobjSYOHN.mudtSYOHN(0).mintSIZENO)
                    .strSIZENAME = fncTrimByteSize(.strSIZENAME, 10)
                End If

                '仕入課税区分
                .intSIRTAX = gobjSYOHN.mudtSYOHN(0).mintSIRTAX

                .intHINBAN_N = gobjSYOHN.mudtSYOHN(0).mintHINBAN_N
                .intCOLOR_N = gobjSYOHN.mudtSYOHN(0).mintCOLOR_N

                ' The same store condition as the parent line copies the parent's stored issuing
                ' store.
                If 0 < gint払い除外店舗 And gint払い除外店舗 <> int出庫店 Then
                    .intHINBAN_N = udtM.intHINBAN_N
                End If

                '部門名称のセット 
                gobjBUMON.mintKaisya = gintIni会社
                gobjBUMON.mintCd = gobjSYOHN.mudtSYOHN(0).mintBUMON
                If gobjBUMON.fncBumon_Check = True Then
                    .strBUMONNM = gobjBUMON.mstrBumon_Name
                Else
                    .strBUMONNM = " "
                End If
                '季節名称のセット
                .strKISETUNM = fncGetNM_MyTable(gdtb季節, .intKISETU)
                'メーカー名称のセット
                gobjMaker.mintKaisya = gintIni会社
                gobjMaker.mintCd = gobjSYOHN.mudtSYOHN(0).mintMAKER
                If gobjMaker.fncMaker_Check = True Then
                    .strHINKUBNNM = gobjMaker.mstrMaker_Name
                Else
                    .strHINKUBNNM = " "
                End If

                ' Out_count is never changed from 0 in this loop.
                .intJAN_Out_Flag = Out_count
                .intJAN_In_Flag = In_count
                mlstBara.Add(udtW)

            End With

            End If
        Next


        fncAdd移動バラ = intSETcount
    End Function

    ''' <summary>
    ''' Writes the collected lines as one slip and returns whether the write succeeded. The lists
    ''' are cleared in every case, so the lines of a failed slip are not kept.
    ''' </summary>
    Public Function fnc移動_1伝票_Insert() As Boolean
        Dim blnRet As Boolean
        Dim ii As Integer

        ' Arrays are one longer than the lists and filled from index 1, so slot 0 is left out. For
        ' example, 3 lines give length 4 and mintM_udt_Max 3.
        gobjIDOTZ.mudtM = New Data_M(mlstM.Count) {}
        gobjIDOTZ.mudtMB = New Data_M(mlstBara.Count) {}
        mlstM.CopyTo(gobjIDOTZ.mudtM, 1)
        mlstBara.CopyTo(gobjIDOTZ.mudtMB, 1)

        gobjIDOTZ.mudtKey = mudtKey
        With gobjIDOTZ
            .mintTNMTNO = gintIni端末
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID

            .mintM_udt_Max = .mudtM.Length - 1
            .mintMB_udt_Max = .mudtMB.Length - 1
        End With

        '書込処理     （リトライあり）
        ii = 1
        ' At most three attempts with a 5-second pause between them. The loop exits on success or
        ' on the third attempt, so ii in the log is the number of attempts made.
        Do
            blnRet = gobjIDOTZ.FncIdotz_Insert_Syori
            If blnRet = True OrElse ii = 3 Then
                Exit Do
            End If
            Threading.Thread.Sleep(5000)
            ii = ii + 1
        Loop Until ii > 3

        ' On success, the source records are re-flagged and the writer's key is kept for the
        ' monitor query. On failure, the line count is added to the failure total.
        If blnRet Then
            fncReWriteFlg_C(mlstRecNum)
            glstKey_IDOT.Add(gobjIDOTZ.mudtKey)
        Else
            gint書込失敗件数 = gint書込失敗件数 + gobjIDOTZ.mintM_udt_Max
        End If

        subPutLog("移動Insert Ret=" & blnRet.ToString & _
                  "  リトライ回数=" & ii.ToString & _
                  "  明細件数=" & gobjIDOTZ.mintM_udt_Max.ToString & _
                  "  バラ件数=" & gobjIDOTZ.mintMB_udt_Max.ToString _
                  )

        'メモリクリア
        subClear移動()

        fnc移動_1伝票_Insert = blnRet
    End Function

    ''' <summary>
    ''' Linear search of the current slip's detail lines for an equal JAN.
    ''' </summary>
    Private Function fncCheckSameJAN(lngJAN As Long) As Boolean
        Dim i As Integer

        fncCheckSameJAN = False
        For i = 0 To mlstM.Count - 1
            If lngJAN = mlstM(i).lngJAN Then
                fncCheckSameJAN = True
                Exit Function
            End If
        Next
    End Function

    ''' <summary>
    ''' Linear search of the given list for an equal JAN. It returns False for an empty list.
    ''' </summary>
    Private Function fncCheckSameJAN_Bara(lngJAN As Long, lstBara As List(Of Data_M)) As Boolean
        Dim W As Data_M

        For Each W In lstBara
            If W.lngJAN = lngJAN Then
                fncCheckSameJAN_Bara = True
                Exit Function
            End If
        Next

        fncCheckSameJAN_Bara = False
    End Function

    ''' <summary>
    ''' Clears only the three per-slip lists. mudtKey is overwritten by the next row instead.
    ''' </summary>
    Public Sub subClear移動()
        If Not mlstM Is Nothing Then
            mlstM.Clear()
        End If
        If Not mlstBara Is Nothing Then
            mlstBara.Clear()
        End If
        If Not mlstRecNum Is Nothing Then
            mlstRecNum.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Builds a query for the detail lines of the given slips. The product name is joined with
    ''' Oracle-style (+) outer joins, so a line without a product row still appears, with a blank
    ''' name.
    ''' </summary>
    Public Function MakeMonitorIdoSQL(lstKey As List(Of clsIDOT.ClsIDOT.Data_Key)) As String
        Dim SQL As String
        Dim S_Date() As Integer
        Dim Tenpos() As Integer
        Dim Seqs() As Integer

        SQL = ""

        ReDim S_Date(lstKey.Count - 1)
        ReDim Tenpos(lstKey.Count - 1)
        ReDim Seqs(lstKey.Count - 1)
        ' Splits each key into parallel arrays, so index j of each array comes from the same key.
        For i = 0 To lstKey.Count - 1
            S_Date(i) = lstKey(i).intS_DATE
            Tenpos(i) = lstKey(i).intTENPO
            Seqs(i) = lstKey(i).intSEQ
        Next

        SQL += " SELECT "
        SQL += "   coalesce(A.TENPO   ,0 ) as TENPO  "
        SQL += "  ,coalesce(A.S_DATE  ,0 ) as S_DATE "
        SQL += "  ,coalesce(A.ATEN    ,0 ) as ATEN   "
        SQL += "  ,coalesce(A.BUMON   ,0 ) as BUMON  "
        SQL += "  ,coalesce(A.ABUMON  ,0 ) as ABUMON "
        SQL += "  ,coalesce(A.DDATE   ,0 ) as DDATE  "
        SQL += "  ,coalesce(A.DENP    ,0 ) as DENP   "
        SQL += "  ,coalesce(A.SEQ     ,0 ) as SEQ    "
        SQL += "  ,coalesce(A.GYO     ,0 ) as GYO    "
        SQL += "  ,coalesce(A.JAN     ,0 ) as JAN    "
        SQL += "  ,coalesce(B.NM     ,' ') as JAN_NM "
        SQL += "  ,coalesce(A.KOSU    ,0 ) as KOSU   "
        SQL += "  ,coalesce(A.DKIN    ,0 ) as DKIN   "
        SQL += "  ,coalesce(A.UKIN    ,0 ) as UKIN   "
        SQL += "  ,coalesce(A.UKINS   ,0 ) as UKINS  "
        SQL += "  ,coalesce(A.DKEI    ,0 ) as DKEI   "
        SQL += "  ,coalesce(A.UKEI    ,0 ) as UKEI   "
        SQL += "  ,coalesce(A.UKEIS   ,0 ) as UKEIS  "
        SQL += "  ,coalesce(A.DELDATE ,0 ) as DELDATE "
        SQL += "  ,coalesce(A.MEMO  ,' ' ) as MEMO "
        SQL += " FROM IDOTZ A, SYOHN B"
        SQL += " WHERE "
        SQL += "      A.KAISYA = " & gintIni会社
        ' Rows are matched on the exact keys (date, store and sequence of one key together).
        SQL += "  AND ( " & String.Join(" OR ", Enumerable.Range(0, lstKey.Count).Select(Function(j) _
            "(A.S_DATE = " & S_Date(j) & " AND A.TENPO = " & Tenpos(j) & " AND A.SEQ = " & Seqs(j) & ")")) & " )"
        ' Only rows with DELDATE 0 or 99999999 are read.
        SQL += "  AND (A.DELDATE = 0 OR A.DELDATE = 99999999)"        '無効なデータは除外する
        ' BGYO 0 keeps the lines written from mlstM, whose intBGYO is always 0.
        SQL += "  AND A.BGYO = 0 "
        SQL += "  AND A.KAISYA = B.KAISYA(+)"
        ' Under the store lock, product names come from the store-0 master, matching the set
        ' lookup.
        If gintSyohnTenpoLock = 1 Then
            SQL += "  AND 0 = B.TENPO(+)"
        Else
            SQL += "  AND A.TENPO  = B.TENPO(+)"
        End If
        SQL += "  AND A.JAN    = B.CD(+)"

        ' Rows come back grouped by transfer type, then by slip key fields, then by line.
        SQL += " ORDER BY A.KUBN, A.S_DATE, A.TENPO, A.ATEN, A.DDATE, A.DENP, A.GYO "


        MakeMonitorIdoSQL = SQL
    End Function

End Module
