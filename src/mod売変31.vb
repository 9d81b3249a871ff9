' Applies a price change (売変) from one input row to the SYOHN product table, and records it in
' IDOTZ and TAGTR. fncAdd売変31 reads the quantity and the new price and fills both price columns.
' Execte売変 then compares the old and new prices. An unchanged price only adds a TAGTR line. A
' changed price on a 13-digit code that starts with gintJan1Hedda moves the keyed pieces to
' another code, either a new one from GetNewJAN or an existing one found by GetSameDataJAN. Any
' other code is repriced in place, with a price-difference line. Each of the three paths does its
' writes in one transaction on gobjCommDB.mcnnMate and commits only when every step returns 1. The
' shared counters gint売変Seq, gint売変IdoGyo and gint売変TagGyo number the lines across calls, and each
' slip that is written is listed once in glstKey_FURI.
Imports Oracle.DataAccess.Client

Module mod売変31

    ''****************************************************************
    ''   30売上商品マスタ、分類部分マスタに売変データ追加
    ''　i_Row(0) = Syohin Jan 2 digit
    ''　i_Row(1) = Syohin Jan 10 digit
    ''　i_Row(2) = Old Syohin Name
    ''　i_Row(3) = New Price
    ''　i_Row(4) = Syohin Name
    ''　i_Row(5) = Bai Qty
    ''****************************************************************
    Public Function fncAdd売変31(ByVal strRowData() As String, ByVal udtSyohn As clsSYOHN.mclsSYOHN.Data, ByVal intErrField As Integer) As Integer
        ' Returns 0 and touches nothing when the quantity is missing or zero. Returns -3 when the
        ' department lookup fails and gblnErrOK is off. Otherwise it returns whatever Execte売変
        ' returns, which is 1 on success. udtSyohn is the product as loaded and udtNewSyohn is
        ' that record with its prices replaced; Execte売変 gets both and decides the path from their
        ' prices.
        Dim intRtn As Integer = 0
        Dim decNewTanka As Decimal = 0
        Dim udtNewSyohn As clsSYOHN.mclsSYOHN.Data = udtSyohn
        Dim decKOSU As Decimal = 0

        ' IsNumeric guards CDec, so a blank or non-numeric quantity field counts as 0 instead of
        ' raising a conversion error.
        If IsNumeric(strRowData(HtFldNum.数量)) Then
            decKOSU = CDec(strRowData(HtFldNum.数量))
        End If
        ' A zero quantity leaves nothing to move or tag. The row ends here with 0, which is
        ' distinct from the negative failure codes returned elsewhere.
        If decKOSU = 0 Then
            Return 0
        End If


        ' A non-numeric price field leaves decNewTanka at 0, and the change then goes ahead with a
        ' price of 0.
        If IsNumeric(strRowData(HtFldNum.汎用)) Then
            decNewTanka = CDec(strRowData(HtFldNum.汎用))
        End If

        '売上消費税区分
        If udtNewSyohn.mintURITAX = 9 Then
            ' With URITAX 9 the product takes its URITAX from its department. A one-element
            ' gobjBUMON array is keyed by company and the product's BUMON, and fnc部門_get fills
            ' element 0, whose URITAX then replaces 9.
            gobjBUMON.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
            gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBUMON.mudtBUMON(0).mintCD = udtNewSyohn.mintBUMON
            If gobjBUMON.fnc部門_get() Then
                udtNewSyohn.mintURITAX = gobjBUMON.mudtBUMON(0).mintURITAX
            ElseIf gblnErrOK Then
                intRtn = -13
            Else
                Return -3
            End If
        End If

        ' URITAX 2 puts the same figure in UKIN and UKINS. Otherwise gintHT売価税種別 says which column
        ' the keyed price is. A value of 1 takes it as UKIN and derives UKINS with fncGet税込額. Any
        ' other value takes it as UKINS and derives UKIN with fncGet税抜額. Both calls use gint端数処理,
        ' the product's department and gintPC処理日.
        If udtNewSyohn.mintURITAX = 2 Then
            udtNewSyohn.mdecUKIN = decNewTanka
            udtNewSyohn.mdecUKINS = decNewTanka
        ElseIf gintHT売価税種別 = 1 Then
            udtNewSyohn.mdecUKIN = decNewTanka
            udtNewSyohn.mdecUKINS = fncGet税込額(udtNewSyohn.mdecUKIN, gint端数処理, udtNewSyohn.mintBUMON, gintPC処理日)
        Else
            udtNewSyohn.mdecUKINS = decNewTanka
            udtNewSyohn.mdecUKIN = fncGet税抜額(udtNewSyohn.mdecUKINS, gint端数処理, udtNewSyohn.mintBUMON, gintPC処理日)
        End If
        ' Execte売変 receives the record as loaded and the repriced one. Comparing their prices
        ' there decides which of the write paths runs.
        intRtn = Execte売変(udtSyohn, udtNewSyohn, decKOSU)

        Return intRtn
    End Function

    'Old value of Syohn
    'New value of Syohn
    '売変数量
    Private Function Execte売変(ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, ByVal udtNewSYOHN As clsSYOHN.mclsSYOHN.Data, ByVal decKOSU As Decimal) As Integer
        ' Returns 1 on success, -4 when the same-data search fails, or else the result of the path
        ' that ran. Only a changed price takes a slip line number and, on success, registers the
        ' slip key in glstKey_FURI. An unchanged price writes just a tag line, passes
        ' Create_TagTran no transaction, and leaves gint売変IdoGyo untouched.
        Dim decUKINDIFF As Decimal = 0
        Dim lngOldJan As Long = 0
        Dim intRtn As Integer = 1
        Dim strCDJan As String
        Dim udtKEY As clsIDOT.ClsIDOT.Data_Key

        ' The comparison uses the same column that gintHT売価税種別 made the keyed one in fncAdd売変31.
        ' The column that was derived from it never decides by itself whether a change happened.
        If gintHT売価税種別 = 1 Then
            decUKINDIFF = udtNewSYOHN.mdecUKIN - udtSYOHN.mdecUKIN
        Else
            decUKINDIFF = udtNewSYOHN.mdecUKINS - udtSYOHN.mdecUKINS
        End If

        If decUKINDIFF = 0 Then     '新売価が旧売価と同じ場合
            '旧商品のTagTranを作成
            intRtn = Create_TagTran(udtNewSYOHN, decKOSU, Nothing)
        Else
            If gint売変IdoGyo > 99 Then
                gobjCommDB.pfcGetIdotzSEQ_999()
                gint売変Seq = gobjCommDB.mintIdotzSEQ_999
                gint売変IdoGyo = 0
            End If

            gint売変IdoGyo += 1
            ' The split path needs 13 characters whose first two equal gintJan1Hedda as plain
            ' text. Substring takes two characters, so a one-digit gintJan1Hedda never matches,
            ' and such codes are repriced in place.
            strCDJan = udtSYOHN.mlngCD.ToString
            If strCDJan.Length = 13 AndAlso _
                strCDJan.Substring(0, 2) = gintJan1Hedda.ToString Then
                'Change for JAN 13; Find same data 
                '   create new jan, register tag
                '               or add data
                lngOldJan = GetSameDataJAN(udtSYOHN, udtNewSYOHN)
                ' GetSameDataJAN gives 0 when nothing matches, the matching code when a product is
                ' found, and -1 when its query fails. The -1 case ends here with -4, before any
                ' transaction is opened.
                If lngOldJan = 0 Then
                    '   CASE1:Same data is not exists
                    intRtn = Syori_NewJan(udtSYOHN, udtNewSYOHN, decKOSU)
                ElseIf lngOldJan > 0 Then
                    '   CASE2:Same data is exists
                    intRtn = Syori_FindedJan(udtSYOHN, lngOldJan, decKOSU)
                Else
                    '   exit with xxx
                    Return -4
                End If
            Else
                'ReWrite若しくは連番作成
                intRtn = Syori_UpdateJan(udtSYOHN, udtNewSYOHN, decKOSU)
            End If
            ' Each slip key is listed once, by the first of its lines that is written.
            If intRtn = 1 Then
                ' The key fields mirror what MakeSQL_IDO writes for these lines. Company,
                ' processing date (as both S_DATE and DDATE), store (as both TENPO and ATEN) and
                ' gint売変Seq (as both SEQ and DENP) are the same. KUBN is 0 here, although the
                ' lines themselves carry 11 or 12.
                udtKEY.intKAISYA = gintIni会社
                udtKEY.intS_DATE = gintPC処理日
                udtKEY.intTENPO = udtNewSYOHN.mintTENPO
                udtKEY.intATEN = udtKEY.intTENPO
                udtKEY.intKUBN = 0
                udtKEY.intDDATE = gintPC処理日
                udtKEY.intSEQ = gint売変Seq
                udtKEY.intDENP = gint売変Seq
                If Not glstKey_FURI.Contains(udtKEY) Then
                    glstKey_FURI.Add(udtKEY)
                End If
            End If
        End If

        Return intRtn
    End Function
    ''' <summary>
    ''' Splits the keyed quantity off the old product onto a newly issued code. The new product is
    ''' built from the repriced record with its code fields replaced. The old record keeps its
    ''' prices and loses the pieces. Returns -2 before any write when no code can be issued;
    ''' otherwise returns 1 or the first result of a step that was not 1.
    ''' </summary>
    Private Function Syori_NewJan(ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, ByVal udtNewSYOHN As clsSYOHN.mclsSYOHN.Data, ByVal decKOSU As Decimal) As Integer
        Dim strSQL As String = ""
        Dim dbTransact As OracleTransaction
        Dim intRtn As Integer = 1
        Dim lngNewJan As Long
        '新JANのチェック
        lngNewJan = GetNewJAN(udtSYOHN.mintMAKER)
        ' GetNewJAN gives 0 or -2 when it fails.
        If lngNewJan <= 0 Then
            Return -2
        End If
        ' CD and SCD both take the new code. The new product starts with exactly the moved pieces
        ' as stock, valued at its own cost price and new selling price. Example: 10 pieces at DKIN
        ' 500 and UKIN 800 give ZDKEI 5000 and ZUKEI 8000.
        udtNewSYOHN.mlngCD = lngNewJan
        udtNewSYOHN.mlngSCD = lngNewJan
        udtNewSYOHN.mdecZKOSU = decKOSU
        udtNewSYOHN.mdecZDKEI = decKOSU * udtNewSYOHN.mdecDKIN
        udtNewSYOHN.mdecZUKEI = decKOSU * udtNewSYOHN.mdecUKIN
        ' SSDATE and ESDATE are set to 0, so no date range from the old product carries over to
        ' the new code.
        udtNewSYOHN.mintSSDATE = 0
        udtNewSYOHN.mintESDATE = 0
        ' The transaction opens only after a code has been issued, so the -2 return above needs no
        ' rollback.
        dbTransact = gobjCommDB.mcnnMate.BeginTransaction

        ' Create_SSYOHN copies the row that Create_Syohn has just inserted, using INSERT ...
        ' SELECT from SYOHN. It must therefore follow Create_Syohn inside the same transaction,
        ' where the uncommitted row can be seen.
        intRtn = Create_Syohn(udtNewSYOHN, dbTransact)
        If intRtn = 1 Then
            intRtn = Create_SSYOHN(udtNewSYOHN, dbTransact)
        End If
        If intRtn = 1 Then
            ' Both IDOTZ lines use FRKUBN 99, so MakeSQL_IDO writes the quantity. KUBN 11 on the
            ' old code gives a negative KOSU and negative values, and KUBN 12 on the new code
            ' gives positive ones. Both lines share gint売変Seq and gint売変IdoGyo, so their SEQ and
            ' GYO are equal and only KUBN tells them apart.
            strSQL = MakeSQL_IDO(udtSYOHN, decKOSU, 11, 99)
            intRtn = dbWrite(strSQL, dbTransact)
        End If

        If intRtn = 1 Then
            strSQL = MakeSQL_IDO(udtNewSYOHN, decKOSU, 12, 99)
            intRtn = dbWrite(strSQL, dbTransact)
        End If

        '残数、残高の更新
        If intRtn = 1 Then
            ' The old record's totals fall at its own prices, not the new ones. Example: 30 in
            ' stock with 10 moved at DKIN 500 and UKIN 1000 leaves ZKOSU 20, with ZDKEI lowered by
            ' 5000 and ZUKEI by 10000. Update_Syohn also rewrites UKIN and UKINS, here with the
            ' old record's unchanged values.
            udtSYOHN.mdecZKOSU -= decKOSU
            udtSYOHN.mdecZDKEI -= decKOSU * udtSYOHN.mdecDKIN
            udtSYOHN.mdecZUKEI -= decKOSU * udtSYOHN.mdecUKIN
            intRtn = Update_Syohn(udtSYOHN, dbTransact)
        End If

        If intRtn = 1 Then
            ' The tag line is for the new code with the moved quantity. It is written in the same
            ' transaction, so a failed tag also undoes the product and stock writes.
            intRtn = Create_TagTran(udtNewSYOHN, decKOSU, dbTransact)
        End If

        ' Each step above runs only while intRtn is 1. The first result other than 1 therefore
        ' skips the remaining steps, leads to a rollback, and is what gets returned.
        If intRtn = 1 Then
            dbTransact.Commit()
        Else
            dbTransact.Rollback()
        End If

        Return intRtn
    End Function

    ''' <summary>
    ''' Moves the keyed quantity from the old product to an existing in-store code that already
    ''' carries the new price, with both products' stock. Returns -1 when that product cannot be
    ''' loaded. The transaction only opens after the load succeeds.
    ''' </summary>
    Private Function Syori_FindedJan(ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, ByVal lngNewJan As Long, ByVal decKOSU As Decimal) As Integer
        Dim strSQL As String = ""
        Dim dbTransact As OracleTransaction
        Dim intRtn As Integer = 1
        Dim udtNewSYOHN As clsSYOHN.mclsSYOHN.Data

        ' The lookup is keyed by company, the old record's store and the found code. fnc商品_get
        ' fills gobjSYOHN.mudtSYOHN(0), and element 0 is then used as the found product.
        With gobjSYOHN.mudtSYOHN(0)
            .mintKAISYA = gintIni会社
            .mintTENPO = udtSYOHN.mintTENPO
            .mlngCD = lngNewJan
        End With
        If gobjSYOHN.fnc商品_get() = False Then
            '             Integration Error SyohinMaster to database failed
            Return -1
        End If
        ' udtNewSYOHN now holds the found product's stored values, including its own prices and
        ' stock. The repriced record built in fncAdd売変31 is not used on this path.
        udtNewSYOHN = gobjSYOHN.mudtSYOHN(0)
        dbTransact = gobjCommDB.mcnnMate.BeginTransaction

        ' The found product takes TANTO from the old record, so its IDOTZ line and tag line carry
        ' the same TANTO as the old product's line.
        udtNewSYOHN.mlngTANTO = udtSYOHN.mlngTANTO
        '旧の商品の残数を売変分減らす
        strSQL = MakeSQL_IDO(udtSYOHN, decKOSU, 11, 99)
        ' Unlike Syori_NewJan, nothing is inserted into SYOHN or SSYOHN, because the found code
        ' already exists. The work is two IDOTZ lines, two stock updates and a tag line.
        intRtn = dbWrite(strSQL, dbTransact)

        '既存の商品の残数を売変分増やす
        If intRtn = 1 Then
            strSQL = MakeSQL_IDO(udtNewSYOHN, decKOSU, 12, 99)
            intRtn = dbWrite(strSQL, dbTransact)
        End If

        '残数、残高の更新
        If intRtn = 1 Then
            ' As in Syori_NewJan, each record moves the pieces at its own prices: the old one
            ' loses them and the found one gains them.
            udtSYOHN.mdecZKOSU -= decKOSU
            udtSYOHN.mdecZDKEI -= decKOSU * udtSYOHN.mdecDKIN
            udtSYOHN.mdecZUKEI -= decKOSU * udtSYOHN.mdecUKIN
            intRtn = Update_Syohn(udtSYOHN, dbTransact)
        End If
        If intRtn = 1 Then
            ' The found product's totals rise at its own prices, whose selling price
            ' GetSameDataJAN required to equal the new one. Example: holding 5 and gaining 10 at
            ' UKIN 800 gives ZKOSU 15, with ZUKEI up by 8000.
            udtNewSYOHN.mdecZKOSU += decKOSU
            udtNewSYOHN.mdecZDKEI += decKOSU * udtNewSYOHN.mdecDKIN
            udtNewSYOHN.mdecZUKEI += decKOSU * udtNewSYOHN.mdecUKIN
            intRtn = Update_Syohn(udtNewSYOHN, dbTransact)
        End If

        If intRtn = 1 Then
            intRtn = Create_TagTran(udtNewSYOHN, decKOSU, dbTransact)
        End If

        ' As in Syori_NewJan, the commit happens only when every step returned 1; otherwise every
        ' write on this path is rolled back.
        If intRtn = 1 Then
            dbTransact.Commit()
        Else
            dbTransact.Rollback()
        End If

        Return intRtn
    End Function
    ''' <summary>
    ''' Gets the product's current stock count. It sets up the form gFrm集計明細 with gblnFrmDisp False,
    ''' runs it, and reads TOT1_KOSU from the first row of gudtOutTable_1. No rows gives 0.
    ''' Syori_UpdateJan calls this before it opens its transaction, so the form runs outside any
    ''' transaction.
    ''' </summary>
    Private Function Get_ZKOSU(ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Decimal
        Dim decZKOSU As Decimal = 0

        With gFrm集計明細
            .subPara_new()
            .gintDataTableNo = 1
            .gintBaraType = 1
            .gblnFrmDisp = False
            .gintTanaDate = 0
            .gintSyohnTenpoLock = gintSyohnTenpoLock
            .gblnExistsSyohn = False

            ' Oracle index hints are passed as text to three of the form's query slots, each slot
            ' naming an index of the table it reads.
            .gParaヒント(4).strHinto = " /*+ INDEX(urtzm urtzm_idx_3) */ "
            .gParaヒント(6).strHinto = " /*+ INDEX(sitzm sitzm_idx_3) */ "
            .gParaヒント(8).strHinto = " /*+ INDEX(idotz idotz_idx_3) */ "

            .gPara基本(3).intGroup = 0
            .gPara基本(10).intGroup = 1

            .gPara基本(1).lngFrom = CLng(Today.ToString("yyyyMMdd"))
            .gPara基本(1).lngTo = CLng(Today.ToString("yyyyMMdd"))
            .gPara基本(1).blnWhereFlag = False
            .gPara基本(3).blnWhereFlag = gintSyohnTenpoLock <> 1
            .gPara基本(3).lngFrom = udtSYOHN.mintTENPO
            .gPara基本(3).lngTo = udtSYOHN.mintTENPO
            ' The product code and store filters are switched on, the store one not under
            ' gintSyohnTenpoLock = 1, where one product row serves every store. The date values
            ' are set with their where flag off.
            .gPara基本(10).blnWhereFlag = True
            .gPara基本(10).lngFrom = udtSYOHN.mlngCD
            .gPara基本(10).lngTo = udtSYOHN.mlngCD

            ' Items 1 and 7 to 10 are requested with intTotal41 set to 1 and item 11 with -1. Item
            ' 41 and detail 1 are also switched on, and the stock figure is then taken from the
            ' TOT1_KOSU column.
            .gPara取得(1).blnGetFlag = True
            .gPara取得(1).intTotal41 = 1

            .gPara取得(7).blnGetFlag = True
            .gPara取得(7).intTotal41 = 1
            .gPara取得(8).blnGetFlag = True
            .gPara取得(8).intTotal41 = 1
            .gPara取得(9).blnGetFlag = True
            .gPara取得(9).intTotal41 = 1
            .gPara取得(10).blnGetFlag = True
            .gPara取得(10).intTotal41 = 1
            .gPara取得(11).blnGetFlag = True
            .gPara取得(11).intTotal41 = -1

            .gPara取得(41).blnGetFlag = True

            .gPara明細(1).blnGetFlag = True

            ' ShowDialog is modal and returns only when the form closes, so gudtOutTable_1 is read
            ' after the form has finished its work.
            .ShowDialog()
        End With
        If gFrm集計明細.gudtOutTable_1.Rows.Count > 0 Then
            decZKOSU = gFrm集計明細.gudtOutTable_1.Rows(0).Item("TOT1_KOSU")
        End If
        Return decZKOSU
    End Function
    ''' <summary>
    ''' Reprices the existing code in place. The whole current stock from Get_ZKOSU is revalued at
    ''' the new prices and written with the new UKIN and UKINS, and SSYOHN is refreshed. A tag line
    ''' is written for the keyed quantity, and a price-difference IDOTZ line may follow. All writes
    ''' share one transaction. Returns 1 on success, or the first result that was not 1.
    ''' </summary>
    Private Function Syori_UpdateJan(ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, ByVal udtNewSYOHN As clsSYOHN.mclsSYOHN.Data, ByVal decKOSU As Decimal) As Integer
        Dim intRtn As Integer = 0
        Dim strSQL As String = ""
        Dim dbTransact As OracleTransaction
        ' Get_ZKOSU runs before BeginTransaction, so the transaction covers only the writes below.
        Dim decZKOSU As Decimal = Get_ZKOSU(udtSYOHN)

        dbTransact = gobjCommDB.mcnnMate.BeginTransaction
        ' The stock figures are replaced, not adjusted. ZKOSU comes from the totals and both
        ' values are recomputed from it. Example: 10 in stock at DKIN 500 with a new UKIN of 800
        ' gives ZDKEI 5000 and ZUKEI 8000.
        udtNewSYOHN.mdecZKOSU = decZKOSU
        udtNewSYOHN.mdecZDKEI = udtNewSYOHN.mdecZKOSU * udtNewSYOHN.mdecDKIN
        udtNewSYOHN.mdecZUKEI = udtNewSYOHN.mdecZKOSU * udtNewSYOHN.mdecUKIN

        '残数、残高の更新
        intRtn = Update_Syohn(udtNewSYOHN, dbTransact)
        If intRtn = 1 Then
            intRtn = Create_SSYOHN(udtNewSYOHN, dbTransact)
        End If
        If intRtn = 1 Then
            ' The tag uses the keyed quantity. decKOSU is then replaced by the full stock count,
            ' because the price-difference line covers every piece in stock, not just the keyed
            ' ones.
            intRtn = Create_TagTran(udtNewSYOHN, decKOSU, dbTransact)
            decKOSU = decZKOSU
        End If

        If intRtn = 1 Then
            ' After the subtraction, udtSYOHN holds old minus new in UKIN and UKINS, and the sign
            ' of UKIN picks the branch. Example: an old price of 1000 and a new one of 800 leave
            ' 200, which takes the downward branch.
            udtSYOHN.mdecUKIN -= udtNewSYOHN.mdecUKIN
            udtSYOHN.mdecUKINS -= udtNewSYOHN.mdecUKINS
            ' A difference of zero or less takes the upward branch. On both sides the cost
            ' prices are zeroed so the line carries only the retail difference. MakeSQL_IDO
            ' writes its quantity as 0 unless the transfer code is 99.
            If udtSYOHN.mdecUKIN > 0 Then
                '売価減があった場合はデータ作成
                udtSYOHN.mdecDKIN = 0
                udtSYOHN.mdecDKINS = 0
                If gint売価格下振替CD = 0 Or _
                    gint売価格下振替CD = 91 Then
                    '売価格下振替データ作成処理をしない
                    intRtn = 1
                Else
                    ' KUBN 11 makes MakeSQL_IDO negate the values. A drop of 200 with 10 in stock
                    ' therefore gives UKEI -2000, and DKEI is 0 because DKIN was zeroed just
                    ' above.
                    strSQL = MakeSQL_IDO(udtSYOHN, decKOSU, 11, gint売価格下振替CD)
                    intRtn = dbWrite(strSQL, dbTransact)
                End If
            ElseIf gint売価格上振替CD = 0 Or _
                    gint売価格上振替CD = 91 Then
                '売価格上振替データ作成処理をしない
                intRtn = 1
            Else
                ' On an upward change the difference is negative, so it is flipped before a
                ' KUBN 12 line is written, which MakeSQL_IDO keeps positive. Example: old 800
                ' and new 1000 give -200, flipped to 200, so UKEI is 2000 for 10 in stock.
                udtSYOHN.mdecDKIN = 0
                udtSYOHN.mdecDKINS = 0
                udtSYOHN.mdecUKIN = udtSYOHN.mdecUKIN * -1
                udtSYOHN.mdecUKINS = udtSYOHN.mdecUKINS * -1
                strSQL = MakeSQL_IDO(udtSYOHN, decKOSU, 12, gint売価格上振替CD)
                intRtn = dbWrite(strSQL, dbTransact)
            End If
        End If
        If intRtn = 1 Then
            dbTransact.Commit()
        Else
            dbTransact.Rollback()
        End If
        Return intRtn
    End Function

    ''' <summary>
    ''' Looks for a live product (DELDATE 0) that matches the old one in supplier, maker, HINBAN,
    ''' department, cost prices, color and size, and whose selling price already equals the new one.
    ''' The moved pieces can then join that product instead of a new code being issued. Returns the
    ''' first match's CD, 0 when none matches, or -1 when the query fails.
    ''' </summary>
    Public Function GetSameDataJAN(ByVal udtSyohn As clsSYOHN.mclsSYOHN.Data, ByVal udtNewSyohn As clsSYOHN.mclsSYOHN.Data) As Long
        Dim strSQL As String = ""
        Dim lngJan As Long = 0
        Dim odrJan As OracleDataReader = Nothing
        Dim strWhereClause As String = ""
        Dim intTENPO As Integer = udtSyohn.mintTENPO

        ' Under gintSyohnTenpoLock = 1 the products are kept under store 0, as in Create_Syohn.
        If gintSyohnTenpoLock = 1 Then
            intTENPO = 0
        End If
        strWhereClause = strWhereClause & " where KAISYA = " & gintIni会社.ToString
        strWhereClause &= "   and TENPO = " & intTENPO.ToString
        strWhereClause &= "   and SIIRE = " & udtSyohn.mintSIIRE.ToString
        strWhereClause &= "   and MAKER = " & udtSyohn.mintMAKER.ToString
        ' A blank HINBAN is matched with IS NULL because Oracle stores an empty string as NULL.
        ' This is what the trimmed blank HINBAN written by Create_Syohn becomes.
        If Trim(udtSyohn.mstrHINBAN) = "" Then
            strWhereClause &= "   and HINBAN is null "
        Else
            strWhereClause &= "   and HINBAN = '" & fncSQLStr(Trim(udtSyohn.mstrHINBAN)) & "'"
        End If
        strWhereClause &= "   and BUMON = " & udtSyohn.mintBUMON.ToString

        ' The cost prices come from the old record and the selling price from the new one. The
        ' price column is the one Execte売変 compared. The old product's price in that column
        ' differs from the new one, so the old product itself cannot be returned.
        strWhereClause &= "   and DKIN = " & udtSyohn.mdecDKIN.ToString
        strWhereClause &= "   and DKINS = " & udtSyohn.mdecDKINS.ToString
        If gintHT売価税種別 = 1 Then
            strWhereClause &= "   and UKIN = " & udtNewSyohn.mdecUKIN.ToString
        Else
            strWhereClause &= "   and UKINS = " & udtNewSyohn.mdecUKINS.ToString
        End If
        strWhereClause &= "   and DELDATE = 0"

        ' gblnColorNameType and gblnSizeNameType decide whether color and size are matched by
        ' their name text or by their number. A blank name matches both NULL and a single space.
        If gblnColorNameType Then
            If Trim(udtSyohn.mstrCOLOR) = "" Then
                strWhereClause &= "   and ( COLOR is null or COLOR = ' ' )"
            Else
                strWhereClause &= "   and COLOR = '" & fncSQLStr(udtSyohn.mstrCOLOR) & "'"
            End If
        Else
            strWhereClause &= "   and COLONO = " & udtSyohn.mintCOLONO.ToString
        End If
        If gblnSizeNameType Then
            If Trim(udtSyohn.mstrSSIZE) = "" Then
                strWhereClause &= "   and ( SSIZE is null or SSIZE = ' ' )"
            Else
                strWhereClause &= "   and SSIZE = '" & fncSQLStr(udtSyohn.mstrSSIZE) & "'"
            End If
        Else
            strWhereClause &= "   and SIZENO = " & udtSyohn.mintSIZENO.ToString
        End If
        strSQL &= " select CD from SYOHN"
        strSQL &= strWhereClause
        ' ROWNUM = 1 stops at one row without any ordering, so when several products match, any
        ' one of them may come back.
        strSQL &= "   and ROWNUM = 1"    'MAXでなければ[OR]でOK.

        ' A dbRead result of 0 means the query ran. An empty result then leaves lngJan at 0, which
        ' Execte売変 treats as no match. The reader is closed whether or not the read succeeded.
        If dbRead(strSQL, odrJan) = 0 Then
            If odrJan.Read() Then
                lngJan = odrJan.Item(0)
            End If
        Else
            lngJan = -1
        End If
        If odrJan IsNot Nothing Then
            odrJan.Close()
        End If
        Return lngJan
    End Function

    ''****************************************************************
    ''   最新のJANコードを取得
    ''　i_Int = MakeLCode
    ''　o_Str = Return JAN code
    ''****************************************************************
    Public Function GetNewJAN(ByVal intMaker As Integer) As Long
        ' Draws label sequence numbers until one yields a code that passes fncＪＡＮ_Chk_Add and is
        ' not yet in SYOHN for this company, then returns that code. Returns 0 when the existence
        ' query fails, and -2 when the sequence cannot be reset. A candidate that fails the check
        ' or is already taken simply draws the next number. intMaker is used only when
        ' gintJan1Type is 3.
        Dim lngNewJan As Long
        Dim intExistsCount As Integer
        intExistsCount = 0
        lngNewJan = 0
        Do
            gobjCommDB.pfcGetLabelSEQ_999()
            ' The default layout is gintJan1Hedda shifted ten decimal places left, plus the
            ' sequence value. The literal is a Long, so the product is computed in Long. Example:
            ' header 20 and sequence 123 give 200000000123.
            gobj共通JAN.mlngInJAN = gintJan1Hedda * 10000000000 + gobjCommDB.mintLabelSEQ_999
            ' Type 3 puts the maker into the code and leaves seven digits for the sequence. A
            ' larger sequence value drops and recreates the sequence, and the loop then starts
            ' again with a fresh draw.
            If gintJan1Type = 3 Then
                If gobjCommDB.mintLabelSEQ_999 > 9999999 Then
                    If ResetLabelSEQ_999() Then
                        Continue Do
                    Else
                        Return -2
                    End If
                End If
                ' The fixed-width formats build twelve digits when the maker fits in three: 2 for
                ' the header, 3 for the maker and 7 for the sequence. Example: header 20, maker 45
                ' and sequence 123 give 200450000123.
                gobj共通JAN.mlngInJAN = CLng(gintJan1Hedda.ToString("00") & intMaker.ToString("000") & gobjCommDB.mintLabelSEQ_999.ToString("0000000"))
            End If

            ' When fncＪＡＮ_Chk_Add succeeds, the candidate is taken from mlngOutJAN and counted in
            ' SYOHN. A count above 0 means the code is in use, so the loop draws again. A
            ' candidate that fails the check is also dropped.
            If gobj共通JAN.fncＪＡＮ_Chk_Add = True Then
                lngNewJan = gobj共通JAN.mlngOutJAN
                intExistsCount = CheckJanExist(lngNewJan)
                If intExistsCount = 0 Then
                    Exit Do
                ElseIf intExistsCount = -1 Then
                    Return 0
                End If
            End If
        Loop
        Return lngNewJan
    End Function

    ''****************************************************************
    ''   最新商品コードシーケンス削除
    ''****************************************************************
    Public Function ResetLabelSEQ_999() As Boolean
        ' Drops and recreates LABELSEQ_999, so the next draw starts again from 1; an ascending
        ' Oracle sequence starts at its MINVALUE by default. The new sequence tops out at 99999
        ' and cycles, which keeps it below GetNewJAN's seven-digit limit. Both statements run
        ' without a transaction. Any dbWrite result of 0 or more counts as success, and a failed
        ' drop skips the create.
        Dim strSQL As String = ""
        ResetLabelSEQ_999 = False
        strSQL = "DROP SEQUENCE LABELSEQ_999"
        If dbWrite(strSQL, Nothing) >= 0 Then
            strSQL = "CREATE SEQUENCE  LABELSEQ_999 MINVALUE 1 MAXVALUE 99999 CYCLE"
            If dbWrite(strSQL, Nothing) >= 0 Then
                ResetLabelSEQ_999 = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Counts the SYOHN rows that have this code for the company. TENPO is not in the condition, so
    ''' a code used by any store counts as taken. Returns the count (0 when the code is free) or -1
    ''' when the query fails.
    ''' </summary>
    Public Function CheckJanExist(ByVal lngJan As Long) As Integer
        Dim strSQL As String = ""
        Dim odrNewJan As OracleDataReader = Nothing
        Dim intRtn As Integer
        intRtn = 0
        strSQL &= "select count(*) from SYOHN"
        strSQL = strSQL & " where KAISYA  = " & gintIni会社.ToString
        strSQL &= "   and CD = " & lngJan.ToString
        If dbRead(strSQL, odrNewJan) = 0 Then
            If odrNewJan.Read() Then
                intRtn = odrNewJan.Item(0)
            End If
        Else
            intRtn = -1
        End If
        If odrNewJan IsNot Nothing Then
            odrNewJan.Close()
        End If
        Return intRtn
    End Function

    ''' <summary>
    ''' Inserts the record as a new SYOHN row in the given transaction and returns dbWrite's result.
    ''' The column list and the values list are built in the same order, so a column added to one
    ''' must be added to the other at the same position. The creation and change stamps, terminal
    ''' and program come from gobjCommDB, gintIni端末 and gstrPGMID, not from the record.
    ''' </summary>
    Private Function Create_Syohn(ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, ByVal dbTransact As OracleTransaction) As Integer
        Dim intRtn As Integer = 0
        Dim intTENPO As Integer
        Dim strSQL As String = ""

        intTENPO = udtSYOHN.mintTENPO
        ' Under gintSyohnTenpoLock = 1, products are kept under store 0. Every SYOHN and SSYOHN
        ' statement in this module replaces the record's store with 0, while the IDOTZ and TAGTR
        ' lines keep the real store.
        If gintSyohnTenpoLock = 1 Then
            intTENPO = 0
        End If
        strSQL = "insert into SYOHN("
        strSQL = strSQL & "  KAISYA"
        strSQL = strSQL & " ,TENPO"
        strSQL = strSQL & " ,CD"
        strSQL = strSQL & " ,SCD"
        strSQL = strSQL & " ,NM"
        strSQL = strSQL & " ,KANA"
        strSQL = strSQL & " ,KIKAKU"
        strSQL = strSQL & " ,BUMON"
        strSQL = strSQL & " ,MAKER"
        strSQL = strSQL & " ,CLASS"
        strSQL = strSQL & " ,REPOT"
        strSQL = strSQL & " ,HINBAN"
        strSQL = strSQL & " ,COLOR"
        strSQL = strSQL & " ,SSIZE"
        strSQL = strSQL & " ,URITAX"
        strSQL = strSQL & " ,SIRTAX"
        strSQL = strSQL & " ,ITAK"
        strSQL = strSQL & " ,SETKUB"
        strSQL = strSQL & " ,NKUBN1"
        strSQL = strSQL & " ,NKUBN2"
        strSQL = strSQL & " ,PBAISU"
        strSQL = strSQL & " ,MIX"
        strSQL = strSQL & " ,TANABAN"
        strSQL = strSQL & " ,TANTO"
        strSQL = strSQL & " ,SYUKYU"
        strSQL = strSQL & " ,DOSUU"
        strSQL = strSQL & " ,YOURYOU"
        strSQL = strSQL & " ,IRISUU"
        strSQL = strSQL & " ,TANI"
        strSQL = strSQL & " ,TEIKA"
        strSQL = strSQL & " ,IDKIN"
        strSQL = strSQL & " ,SIIRE"
        strSQL = strSQL & " ,UKINS"
        strSQL = strSQL & " ,UKIN"
        strSQL = strSQL & " ,DKINS"
        strSQL = strSQL & " ,DKIN"
        strSQL = strSQL & " ,TUKINS"
        strSQL = strSQL & " ,TUKIN"
        strSQL = strSQL & " ,TDKINS"
        strSQL = strSQL & " ,TDKIN"
        strSQL = strSQL & " ,SIIRE1"
        strSQL = strSQL & " ,UKINS1"
        strSQL = strSQL & " ,UKIN1"
        strSQL = strSQL & " ,DKINS1"
        strSQL = strSQL & " ,DKIN1"
        strSQL = strSQL & " ,SIIRE2"
        strSQL = strSQL & " ,UKINS2"
        strSQL = strSQL & " ,UKIN2"
        strSQL = strSQL & " ,DKINS2"
        strSQL = strSQL & " ,DKIN2"
        strSQL = strSQL & " ,KUKIN1"
        strSQL = strSQL & " ,KUKIN2"
        strSQL = strSQL & " ,KUKIN3"
        strSQL = strSQL & " ,UDATE"
        strSQL = strSQL & " ,SETDATE"
        strSQL = strSQL & " ,HENDATE"
        strSQL = strSQL & " ,DELDATE"
        strSQL = strSQL & " ,KOSDATE"
        strSQL = strSQL & " ,KOSTIME"
        strSQL = strSQL & " ,TNMTNO"
        strSQL = strSQL & " ,PGMID"
        strSQL = strSQL & " ,SSDATE"
        strSQL = strSQL & " ,ESDATE"
        strSQL = strSQL & " ,COLONO    "
        strSQL = strSQL & " ,SIZENO    "
        strSQL = strSQL & " ,KISETU    "
        strSQL = strSQL & " ,GENKA     "
        strSQL = strSQL & " ,PRES      "
        strSQL = strSQL & " ,KIKAKCD1   "
        strSQL = strSQL & " ,KIKAKCD2   "
        strSQL = strSQL & " ,KIKAKCD3   "
        strSQL = strSQL & " ,KIKAKCD4   "
        strSQL = strSQL & " ,KIKAKCD5   "
        strSQL = strSQL & " ,KIKAKCD6   "
        strSQL = strSQL & " ,HINKUBN1    "
        strSQL = strSQL & " ,HINKUBN2    "
        strSQL = strSQL & " ,ZKOSU       "
        strSQL = strSQL & " ,ZDKEI       "
        strSQL = strSQL & " ,ZUKEI       "
        strSQL = strSQL & " ,OPEN1       "
        strSQL = strSQL & " ,KINKYU "
        strSQL = strSQL & " ,KDATE "
        strSQL = strSQL & " ,HUkin1    "
        strSQL = strSQL & " ,HUkin1S   "
        strSQL = strSQL & " ,HUkin2    "
        strSQL = strSQL & " ,HUkin2S   "
        strSQL = strSQL & " ,HUkin3    "
        strSQL = strSQL & " ,HUkin3S   "
        strSQL = strSQL & " ,HUkin4    "
        strSQL = strSQL & " ,HUkin4S   "
        strSQL = strSQL & " ,HUkin5    "
        strSQL = strSQL & " ,HUkin5S   "
        strSQL = strSQL & " ,HUkin6    "
        strSQL = strSQL & " ,HUkin6S   "
        strSQL = strSQL & " ,HUkin7    "
        strSQL = strSQL & " ,HUkin7S   "
        strSQL = strSQL & " ,HUkin8    "
        strSQL = strSQL & " ,HUkin8S   "
        strSQL = strSQL & " ,HUkin9    "
        strSQL = strSQL & " ,HUkin9S   "
        strSQL = strSQL & " ,HUkin10   "
        strSQL = strSQL & " ,HUkin10S  "
        strSQL = strSQL & " ,HTDATE "
        strSQL = strSQL & " ,SMDATE "
        strSQL = strSQL & " ,MEMO "
        strSQL = strSQL & " ,NBRITU "
        strSQL = strSQL & " ,HMINSUU "
        strSQL = strSQL & " ,HMAXSUU "
        strSQL = strSQL & " ,GAZOU "
        strSQL = strSQL & " ,HINBAN_N"
        strSQL = strSQL & " ,COLOR_N "
        strSQL = strSQL & " ,HKOSU   "
        strSQL = strSQL & " ,HCDATE "
        strSQL = strSQL & " ,BHDATE "
        strSQL = strSQL & " ,MENKUBN "
        strSQL = strSQL & " ,HIRYONO "
        strSQL = strSQL & " ,GEKIBUTU "
        strSQL = strSQL & " ,YUKIN "
        strSQL = strSQL & " ,YUKINS "
        strSQL = strSQL & " ,KIUKIN "
        strSQL = strSQL & " ,KIUKINS "
        strSQL = strSQL & " ,TANABAN2 "
        strSQL = strSQL & " ,TANABAN3 "
        strSQL = strSQL & " ,OYACD "
        strSQL = strSQL & " ,MKUBN "
        strSQL = strSQL & ") VALUES("

        strSQL = strSQL & udtSYOHN.mintKAISYA
        strSQL = strSQL & "," & intTENPO
        strSQL = strSQL & "," & udtSYOHN.mlngCD
        strSQL = strSQL & "," & udtSYOHN.mlngSCD
        ' Text values are trimmed and have their quotes doubled by fncSQLStr. Numbers are joined
        ' in as their string form.
        strSQL = strSQL & ",'" & fncSQLStr(Trim(udtSYOHN.mstrNM)) & "'"
        strSQL = strSQL & ",'" & fncSQLStr(Trim(udtSYOHN.mstrKANA)) & "'"
        strSQL = strSQL & ",'" & fncSQLStr(Trim(udtSYOHN.mstrKIKAKU)) & "'"
        strSQL = strSQL & "," & udtSYOHN.mintBUMON
        strSQL = strSQL & "," & udtSYOHN.mintMAKER
        strSQL = strSQL & "," & udtSYOHN.mintCLASS
        strSQL = strSQL & "," & udtSYOHN.mintREPOT
        strSQL = strSQL & ",'" & fncSQLStr(Trim(udtSYOHN.mstrHINBAN)) & "'"
        strSQL = strSQL & ",'" & fncSQLStr(Trim(udtSYOHN.mstrCOLOR)) & "'"
        strSQL = strSQL & ",'" & fncSQLStr(Trim(udtSYOHN.mstrSSIZE)) & "'"
        strSQL = strSQL & "," & udtSYOHN.mintURITAX
        strSQL = strSQL & "," & udtSYOHN.mintSIRTAX
        strSQL = strSQL & "," & udtSYOHN.mintITAK
        strSQL = strSQL & "," & udtSYOHN.mintSETKUB
        strSQL = strSQL & "," & udtSYOHN.mintNKUBN1
        strSQL = strSQL & "," & udtSYOHN.mintNKUBN2
        strSQL = strSQL & "," & udtSYOHN.mintPBAISU
        strSQL = strSQL & "," & udtSYOHN.mintMIX
        strSQL = strSQL & "," & udtSYOHN.mintTANABAN
        strSQL = strSQL & "," & udtSYOHN.mlngTANTO
        strSQL = strSQL & "," & udtSYOHN.mintSYUKYU
        strSQL = strSQL & "," & udtSYOHN.mdecDOSUU
        strSQL = strSQL & "," & udtSYOHN.mdecYOURYOU
        strSQL = strSQL & "," & udtSYOHN.mdecIRISUU
        strSQL = strSQL & "," & udtSYOHN.mintTANI
        strSQL = strSQL & "," & udtSYOHN.mdecTEIKA
        strSQL = strSQL & "," & udtSYOHN.mdecIDKIN
        strSQL = strSQL & "," & udtSYOHN.mintSIIRE
        strSQL = strSQL & "," & udtSYOHN.mdecUKINS
        strSQL = strSQL & "," & udtSYOHN.mdecUKIN
        strSQL = strSQL & "," & udtSYOHN.mdecDKINS
        strSQL = strSQL & "," & udtSYOHN.mdecDKIN
        strSQL = strSQL & "," & udtSYOHN.mdecTUKINS
        strSQL = strSQL & "," & udtSYOHN.mdecTUKIN
        strSQL = strSQL & "," & udtSYOHN.mdecTDKINS
        strSQL = strSQL & "," & udtSYOHN.mdecTDKIN
        strSQL = strSQL & "," & udtSYOHN.mintSIIRE1
        strSQL = strSQL & "," & udtSYOHN.mdecUKINS1
        strSQL = strSQL & "," & udtSYOHN.mdecUKIN1
        strSQL = strSQL & "," & udtSYOHN.mdecDKINS1
        strSQL = strSQL & "," & udtSYOHN.mdecDKIN1
        strSQL = strSQL & "," & udtSYOHN.mintSIIRE2
        strSQL = strSQL & "," & udtSYOHN.mdecUKINS2
        strSQL = strSQL & "," & udtSYOHN.mdecUKIN2
        strSQL = strSQL & "," & udtSYOHN.mdecDKINS2
        strSQL = strSQL & "," & udtSYOHN.mdecDKIN2
        strSQL = strSQL & "," & udtSYOHN.mdecKUKIN1
        strSQL = strSQL & "," & udtSYOHN.mdecKUKIN2
        strSQL = strSQL & "," & udtSYOHN.mdecKUKIN3
        strSQL = strSQL & "," & udtSYOHN.mintUDATE
        ' SETDATE and KOSDATE take the system date, and HENDATE and DELDATE start at 0. The new
        ' row therefore meets GetSameDataJAN's DELDATE = 0 condition on later changes.
        strSQL = strSQL & "," & gobjCommDB.mintSYSDATE
        strSQL = strSQL & "," & "0"
        strSQL = strSQL & "," & "0"
        strSQL = strSQL & "," & gobjCommDB.mintSYSDATE
        strSQL = strSQL & "," & gobjCommDB.mintSYSDATE_Time
        strSQL = strSQL & "," & gintIni端末
        strSQL = strSQL & ",'" & gstrPGMID & "'"
        strSQL = strSQL & "," & udtSYOHN.mintSSDATE
        strSQL = strSQL & "," & udtSYOHN.mintESDATE
        strSQL = strSQL & " ," & udtSYOHN.mintCOLONO
        strSQL = strSQL & " ," & udtSYOHN.mintSIZENO
        strSQL = strSQL & " ," & udtSYOHN.mintKISETU
        strSQL = strSQL & " ," & udtSYOHN.mintGENKA
        strSQL = strSQL & " ," & udtSYOHN.mintPRES
        strSQL = strSQL & " ," & udtSYOHN.mintKIKAKCD1
        strSQL = strSQL & " ," & udtSYOHN.mintKIKAKCD2
        strSQL = strSQL & " ," & udtSYOHN.mintKIKAKCD3
        strSQL = strSQL & " ," & udtSYOHN.mintKIKAKCD4
        strSQL = strSQL & " ," & udtSYOHN.mintKIKAKCD5
        strSQL = strSQL & " ," & udtSYOHN.mintKIKAKCD6
        strSQL = strSQL & " ," & udtSYOHN.mintHINKUBN1
        strSQL = strSQL & " ," & udtSYOHN.mintHINKUBN2
        strSQL = strSQL & " ," & udtSYOHN.mdecZKOSU
        strSQL = strSQL & " ," & udtSYOHN.mdecZDKEI
        strSQL = strSQL & " ," & udtSYOHN.mdecZUKEI
        strSQL = strSQL & " ," & "'" & fncSQLStr(udtSYOHN.mstrOPEN1) & "'"
        strSQL = strSQL & " ," & udtSYOHN.mintKINKYU
        strSQL = strSQL & " ," & udtSYOHN.mintKDATE
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin1
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin1S
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin2
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin2S
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin3
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin3S
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin4
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin4S
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin5
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin5S
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin6
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin6S
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin7
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin7S
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin8
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin8S
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin9
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin9S
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin10
        strSQL = strSQL & " ," & udtSYOHN.mdecHUkin10S
        strSQL = strSQL & " ," & udtSYOHN.mintHTDATE
        strSQL = strSQL & " ," & udtSYOHN.mintSMDATE
        strSQL = strSQL & ",'" & fncSQLStr(Trim(udtSYOHN.mstrMEMO)) & "'"
        strSQL = strSQL & " ," & udtSYOHN.mintNBRitu
        strSQL = strSQL & " ," & udtSYOHN.mintHMINSUU
        strSQL = strSQL & " ," & udtSYOHN.mintHMAXSUU
        strSQL = strSQL & ",'" & fncSQLStr(Trim(udtSYOHN.mstrGAZOU)) & "'"
        strSQL = strSQL & " ," & udtSYOHN.mintHINBAN_N
        strSQL = strSQL & " ," & udtSYOHN.mintCOLOR_N
        strSQL = strSQL & " ," & udtSYOHN.mintHKOSU
        strSQL = strSQL & " ," & udtSYOHN.mintHCDATE
        strSQL = strSQL & " ," & udtSYOHN.mintBHDATE
        strSQL = strSQL & " ," & udtSYOHN.mintMENKUBN
        strSQL = strSQL & " , " & udtSYOHN.mintHIRYONO
        strSQL = strSQL & " , " & udtSYOHN.mintGEKIBUTU
        strSQL = strSQL & " , " & udtSYOHN.mdecYUKIN
        strSQL = strSQL & " , " & udtSYOHN.mdecYUKINS
        strSQL = strSQL & " , " & udtSYOHN.mdecKIUKIN
        strSQL = strSQL & " , " & udtSYOHN.mdecKIUKINS
        strSQL = strSQL & " , " & udtSYOHN.mintTANABAN2
        strSQL = strSQL & " , " & udtSYOHN.mintTANABAN3
        strSQL = strSQL & " , " & udtSYOHN.mlngOYACD
        strSQL = strSQL & " , " & udtSYOHN.mintMKUBN
        strSQL = strSQL & ")"
        intRtn = dbWrite(strSQL, dbTransact)
        Return intRtn
    End Function

    ''' <summary>
    ''' Rewrites the stamps, both selling prices and the three stock totals of one SYOHN row, and
    ''' leaves every other column alone. The row is found by company, store (0 under
    ''' gintSyohnTenpoLock = 1) and CD. Returns dbWrite's result; every caller goes on only when it
    ''' is 1.
    ''' </summary>
    Private Function Update_Syohn(ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, ByVal dbTransact As OracleTransaction) As Integer
        Dim intRtn As Integer = 0
        Dim strSQL As New Text.StringBuilder
        Dim intTENPO As Integer

        intTENPO = udtSYOHN.mintTENPO
        If gintSyohnTenpoLock = 1 Then
            intTENPO = 0
        End If

        strSQL.AppendLine(" update SYOHN set ")
        strSQL.AppendLine("  HENDATE = " & gobjCommDB.mintSYSDATE)
        strSQL.AppendLine(" ,KOSDATE = " & gobjCommDB.mintSYSDATE)
        strSQL.AppendLine(" ,KOSTIME = " & gobjCommDB.mintSYSDATE_Time)
        strSQL.AppendLine(" ,TNMTNO = " & gintIni端末)
        strSQL.AppendLine(" ,PGMID = '" & gstrPGMID & "'")
        strSQL.AppendLine(" ,UKIN  = " & udtSYOHN.mdecUKIN)
        strSQL.AppendLine(" ,UKINS = " & udtSYOHN.mdecUKINS)
        strSQL.AppendLine(" ,ZKOSU  = " & udtSYOHN.mdecZKOSU)
        strSQL.AppendLine(" ,ZDKEI = " & udtSYOHN.mdecZDKEI)
        strSQL.AppendLine(" ,ZUKEI = " & udtSYOHN.mdecZUKEI)
        strSQL.AppendLine(" where KAISYA = " & gintIni会社)
        strSQL.AppendLine("   and TENPO = " & intTENPO)
        strSQL.AppendLine("   and CD = " & udtSYOHN.mlngCD)
        intRtn = dbWrite(strSQL.ToString(), dbTransact)

        Return intRtn
    End Function
    ''' <summary>
    ''' Inserts one TAGTR line for the product and quantity, filed under the current gint売変Seq with
    ''' line number gint売変TagGyo. In the unchanged-price path it is called with Nothing, so no
    ''' transaction is passed to dbWrite.
    ''' </summary>
    Private Function Create_TagTran(ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, ByVal decKOSU As Decimal, ByVal dbTransact As OracleTransaction) As Integer
        Dim intRtn As Integer = 0
        Dim strSQL As String = ""
        Dim strBUMONNM As String = ""

        ' The line counter goes up before the insert and is not taken back if the write or its
        ' transaction fails, so the next tag line still gets a new number.
        gint売変TagGyo += 1
        strSQL = "insert into TAGTR( "
        strSQL &= "  KAISYA   "
        strSQL &= " ,S_DATE   "
        strSQL &= " ,TENPO    "
        strSQL &= " ,DENPNO   "
        strSQL &= " ,KUBN     "
        strSQL &= " ,SIIRE    "
        strSQL &= " ,DENP     "
        strSQL &= " ,SEQ      "
        strSQL &= " ,GYO      "
        strSQL &= " ,MGYO     "
        strSQL &= " ,LABELNO  "
        strSQL &= " ,NDATE    "
        strSQL &= " ,TANTO    "
        strSQL &= " ,ITAK     "
        strSQL &= " ,Maker    "
        strSQL &= " ,BUMON    "
        strSQL &= " ,BUMONNM  "
        strSQL &= " ,JAN      "
        strSQL &= " ,JANNM    "
        strSQL &= " ,TOKUBAI  "
        strSQL &= " ,KOSU     "
        strSQL &= " ,HKOSU    "
        strSQL &= " ,HDATE    "
        strSQL &= " ,IRISUU   "
        strSQL &= " ,UKIN     "
        strSQL &= " ,UKINS    "
        strSQL &= " ,DKIN     "
        strSQL &= " ,DKINS    "
        strSQL &= " ,HINBAN   "
        strSQL &= " ,COLONO   "
        strSQL &= " ,COLONM   "
        strSQL &= " ,SIZENO   "
        strSQL &= " ,SIZENM   "
        strSQL &= " ,KISETU   "
        strSQL &= " ,MEMO1    "
        strSQL &= " ,MEMO2    "
        strSQL &= " ,SETDATE  "
        strSQL &= " ,HENDATE  "
        strSQL &= " ,DELDATE  "
        strSQL &= " ,KOSDATE  "
        strSQL &= " ,KOSTIME  "
        strSQL &= " ,TNMTNO   "
        strSQL &= " ,PGMID    "
        strSQL &= " ,KISETUNM "
        strSQL &= " ,HINKUBNNM "
        strSQL &= " ,CM1 "
        strSQL &= " ,CM2 "
        strSQL &= " ,TEIKA "
        strSQL &= " ) VALUES( "

        strSQL &= gintIni会社                                     '  KAISYA   "
        strSQL &= "," & gintPC処理日                                       ' ,S_DATE   "
        strSQL &= "," & udtSYOHN.mintTENPO                                 ' ,TENPO    "
        strSQL &= ",10"                                        ' ,DENPNO   "
        strSQL &= ",0"                                        ' ,KUBN     "
        'THE INPUT DENPN IS OLY FOR CHECK. DO NOT INSERT INTO TAGTRAN TABLE
        strSQL &= "," & udtSYOHN.mintSIIRE                                 ' ,SIIRE    "
        strSQL &= "," & gint売変Seq                               ' ,DENP     "
        strSQL &= "," & gint売変Seq                               ' ,SEQ      "
        strSQL &= "," & gint売変TagGyo                                          ' ,GYO      "
        strSQL &= ",0"                                 ' ,MGYO     "
        strSQL &= ",0"                                 ' ,LABELNO  "
        strSQL &= ",0"                                 ' ,NDATE 
        strSQL &= "," & udtSYOHN.mlngTANTO                                 ' ,TANTO    "
        strSQL &= "," & udtSYOHN.mintITAK                                  ' ,ITAK     "
        strSQL &= "," & udtSYOHN.mintMAKER                                 ' ,MAKER    "
        strSQL &= "," & udtSYOHN.mintBUMON                                 ' ,BUMON 
        '_____________BUMONNM_____________
        strBUMONNM = fncGetNM_MyTable(gdtbBUMON, udtSYOHN.mintBUMON)
        strSQL &= ",'" & fncSQLStr(fncTrimByteSize(strBUMONNM, 20)) & "'"                   ' ,BUMONNM  "
        '__________________________________
        strSQL &= "," & udtSYOHN.mlngCD                                    ' ,JAN      "
        strSQL &= ",'" & fncSQLStr(udtSYOHN.mstrNM) & "'"                             ' ,JANNM    "
        strSQL &= ",0"                    ' ,TOKUBAI  "
        ' Every caller passes the keyed quantity here. Syori_UpdateJan calls this before it
        ' replaces decKOSU with the full stock.
        strSQL &= "," & decKOSU                                            ' ,KOSU     "
        strSQL &= ",0"                                                     ' ,HKOSU    "
        strSQL &= ",0"                                                     ' ,HDATE    "
        strSQL &= "," & udtSYOHN.mdecIRISUU                                ' ,IRISUU   "
        strSQL &= "," & udtSYOHN.mdecUKIN                                  ' ,UKIN     "
        strSQL &= "," & udtSYOHN.mdecUKINS                                 ' ,UKINS    "
        strSQL &= "," & udtSYOHN.mdecDKIN                                  ' ,DKIN     "
        strSQL &= "," & udtSYOHN.mdecDKINS                                 ' ,DKINS    "
        strSQL &= ",'" & fncSQLStr(udtSYOHN.mstrHINBAN) & "'"                         ' ,HINBAN   "
        strSQL &= "," & udtSYOHN.mintCOLONO                                ' ,COLONO   "
        strSQL &= ",'" & fncSQLStr(udtSYOHN.mstrCOLOR) & "'"                          ' ,COLONM   "
        strSQL &= "," & udtSYOHN.mintSIZENO                                ' ,SIZENO   "
        strSQL &= ",'" & fncSQLStr(udtSYOHN.mstrSSIZE) & "'"                          ' ,SIZENM   "
        strSQL &= "," & udtSYOHN.mintKISETU                              ' ,KISETU   "
        strSQL &= ",'" & fncSQLStr(udtSYOHN.mstrMEMO) & "'"                           ' ,MEMO1    "
        strSQL &= ",''"                   ' ,MEMO2    "
        strSQL &= "," & gobjCommDB.mintSYSDATE                                             ' ,SETDATE  "
        strSQL &= ",0"                                                     ' ,HENDATE  "
        strSQL &= ",0"                                                     ' ,DELDATE  "
        strSQL &= "," & gobjCommDB.mintSYSDATE                                             ' ,KOSDATE  "
        strSQL &= "," & gobjCommDB.mintSYSDATE_Time                                        ' ,KOSTIME  "
        strSQL &= "," & gintIni端末                                         ' ,TNMTNO   "
        strSQL &= ",'" & gstrPGMID & "'"                                   ' ,PGMID    "'
        strBUMONNM = fncGetNM_MyTable(gdtb季節, udtSYOHN.mintKISETU)
        strSQL &= ",'" & fncSQLStr(fncTrimByteSize(strBUMONNM, 20)) & "'"  ' ,KISETUNM "
        strBUMONNM = fncGetNM_MyTable(gdtbMAKER, udtSYOHN.mintMAKER)
        strSQL &= ",'" & fncSQLStr(fncTrimByteSize(strBUMONNM, 20)) & "'"    ' ,HINKUBNNM "
        strSQL &= ",0"                   ' ,CM1 "
        strSQL &= ",0"                   ' ,CM2 "
        strSQL &= "," & udtSYOHN.mdecTEIKA
        strSQL &= " )"

        intRtn = dbWrite(strSQL, dbTransact)
        Return intRtn
    End Function

    ''' <summary>
    ''' Refreshes the SSYOHN copy of a product. The old copy is deleted, then the current SYOHN row
    ''' is copied in by MakeSQL_ToSSYOHN, both in the given transaction. A delete that removes
    ''' nothing still lets the insert run, since any result of 0 or more is accepted. A negative
    ''' delete result is returned without inserting.
    ''' </summary>
    Private Function Create_SSYOHN(ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, ByVal dbTransact As OracleTransaction) As Integer
        Dim intRtn As Integer = 0
        Dim intTENPO As Integer
        Dim strSQL As String = ""

        intTENPO = udtSYOHN.mintTENPO
        If gintSyohnTenpoLock = 1 Then
            intTENPO = 0
        End If

        strSQL = ""
        strSQL &= " delete from SSYOHN "
        strSQL &= "  where "
        strSQL &= "        KAISYA = " & gintIni会社
        strSQL &= "    and TENPO  = " & intTENPO
        strSQL &= "    and CD     = " & udtSYOHN.mlngCD
        intRtn = dbWrite(strSQL, dbTransact)

        If intRtn >= 0 Then
            strSQL = MakeSQL_ToSSYOHN(udtSYOHN)
            intRtn = dbWrite(strSQL, dbTransact)
        End If

        Return intRtn
    End Function
    ''' <summary>
    ''' Builds an INSERT ... SELECT that copies one SYOHN row into SSYOHN, chosen by company, store
    ''' (0 under gintSyohnTenpoLock = 1) and CD. Only the key comes from the record, so the SYOHN
    ''' row must already hold the values to copy. The two column lists must match one to one;
    ''' DELFLAG is the only column not copied, and it is set to 0.
    ''' </summary>
    Private Function MakeSQL_ToSSYOHN(ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As String
        Dim intTENPO As Integer
        Dim strRtn As String = ""

        intTENPO = udtSYOHN.mintTENPO
        If gintSyohnTenpoLock = 1 Then
            intTENPO = 0
        End If

        strRtn = ""
        strRtn &= "insert into SSYOHN ("
        strRtn &= "  KAISYA  "
        strRtn &= " ,TENPO   "
        strRtn &= " ,CD      "
        strRtn &= " ,SCD     "
        strRtn &= " ,NM      "
        strRtn &= " ,KANA    "
        strRtn &= " ,KIKAKU  "
        strRtn &= " ,BUMON   "
        strRtn &= " ,MAKER   "
        strRtn &= " ,CLASS   "
        strRtn &= " ,REPOT   "
        strRtn &= " ,HINBAN  "
        strRtn &= " ,COLOR   "
        strRtn &= " ,SSIZE   "
        strRtn &= " ,URITAX  "
        strRtn &= " ,SIRTAX  "
        strRtn &= " ,ITAK    "
        strRtn &= " ,SETKUB  "
        strRtn &= " ,NKUBN1  "
        strRtn &= " ,NKUBN2  "
        strRtn &= " ,PBAISU  "
        strRtn &= " ,MIX     "
        strRtn &= " ,TANABAN "
        strRtn &= " ,TANTO   "
        strRtn &= " ,SYUKYU  "
        strRtn &= " ,DOSUU   "
        strRtn &= " ,YOURYOU "
        strRtn &= " ,IRISUU  "
        strRtn &= " ,TANI    "
        strRtn &= " ,TEIKA   "
        strRtn &= " ,IDKIN   "
        strRtn &= " ,SIIRE   "
        strRtn &= " ,UKINS   "
        strRtn &= " ,UKIN    "
        strRtn &= " ,DKINS   "
        strRtn &= " ,DKIN    "
        strRtn &= " ,TUKINS  "
        strRtn &= " ,TUKIN   "
        strRtn &= " ,TDKINS  "
        strRtn &= " ,TDKIN   "
        strRtn &= " ,SIIRE1  "
        strRtn &= " ,UKINS1  "
        strRtn &= " ,UKIN1   "
        strRtn &= " ,DKINS1  "
        strRtn &= " ,DKIN1   "
        strRtn &= " ,SIIRE2  "
        strRtn &= " ,UKINS2  "
        strRtn &= " ,UKIN2   "
        strRtn &= " ,DKINS2  "
        strRtn &= " ,DKIN2   "
        strRtn &= " ,KUKIN1  "
        strRtn &= " ,KUKIN2  "
        strRtn &= " ,KUKIN3  "
        strRtn &= " ,UDATE   "
        strRtn &= " ,SETDATE "
        strRtn &= " ,HENDATE "
        strRtn &= " ,DELDATE "
        strRtn &= " ,KOSDATE "
        strRtn &= " ,KOSTIME "
        strRtn &= " ,TNMTNO  "
        strRtn &= " ,PGMID   "
        strRtn &= " ,SSDATE  "
        strRtn &= " ,ESDATE  "
        strRtn &= " ,COLONO  "
        strRtn &= " ,SIZENO  "
        strRtn &= " ,KISETU  "
        strRtn &= " ,GENKA   "
        strRtn &= " ,PRES    "
        strRtn &= " ,KIKAKCD1"
        strRtn &= " ,KIKAKCD2"
        strRtn &= " ,KIKAKCD3"
        strRtn &= " ,KIKAKCD4"
        strRtn &= " ,KIKAKCD5"
        strRtn &= " ,KIKAKCD6"
        strRtn &= " ,HINKUBN1"
        strRtn &= " ,HINKUBN2"
        strRtn &= " ,ZKOSU   "
        strRtn &= " ,ZDKEI   "
        strRtn &= " ,ZUKEI   "
        strRtn &= " ,OPEN1   "
        strRtn &= " ,KINKYU "
        strRtn &= " ,KDATE "
        strRtn &= " ,HUkin1    "
        strRtn &= " ,HUkin1S   "
        strRtn &= " ,HUkin2    "
        strRtn &= " ,HUkin2S   "
        strRtn &= " ,HUkin3    "
        strRtn &= " ,HUkin3S   "
        strRtn &= " ,HUkin4    "
        strRtn &= " ,HUkin4S   "
        strRtn &= " ,HUkin5    "
        strRtn &= " ,HUkin5S   "
        strRtn &= " ,HUkin6    "
        strRtn &= " ,HUkin6S   "
        strRtn &= " ,HUkin7    "
        strRtn &= " ,HUkin7S   "
        strRtn &= " ,HUkin8    "
        strRtn &= " ,HUkin8S   "
        strRtn &= " ,HUkin9    "
        strRtn &= " ,HUkin9S   "
        strRtn &= " ,HUkin10   "
        strRtn &= " ,HUkin10S  "
        strRtn &= " ,HTDATE "
        strRtn &= " ,SMDATE "
        strRtn &= " ,MEMO "
        strRtn &= " ,NBRITU "
        strRtn &= " ,HMINSUU "
        strRtn &= " ,HMAXSUU "
        strRtn &= " ,GAZOU "
        strRtn &= " ,HINBAN_N"
        strRtn &= " ,COLOR_N "
        strRtn &= " ,HKOSU   "
        strRtn &= " ,HCDATE "
        strRtn &= " ,BHDATE "
        strRtn &= " ,MENKUBN "
        strRtn &= " ,HIRYONO "
        strRtn &= " ,GEKIBUTU "
        strRtn &= " ,YUKIN "
        strRtn &= " ,YUKINS "
        strRtn &= " ,KIUKIN "
        strRtn &= " ,KIUKINS "
        strRtn &= " ,TANABAN2 "
        strRtn &= " ,TANABAN3 "
        strRtn &= " ,OYACD "
        strRtn &= " ,MKUBN "
        strRtn &= " ,BUBIK "
        strRtn &= " ,DELFLAG "
        strRtn &= " ) "
        strRtn &= " SELECT  "
        strRtn &= "  KAISYA  "
        strRtn &= " ,TENPO   "
        strRtn &= " ,CD      "
        strRtn &= " ,SCD     "
        strRtn &= " ,NM      "
        strRtn &= " ,KANA    "
        strRtn &= " ,KIKAKU  "
        strRtn &= " ,BUMON   "
        strRtn &= " ,MAKER   "
        strRtn &= " ,CLASS   "
        strRtn &= " ,REPOT   "
        strRtn &= " ,HINBAN  "
        strRtn &= " ,COLOR   "
        strRtn &= " ,SSIZE   "
        strRtn &= " ,URITAX  "
        strRtn &= " ,SIRTAX  "
        strRtn &= " ,ITAK    "
        strRtn &= " ,SETKUB  "
        strRtn &= " ,NKUBN1  "
        strRtn &= " ,NKUBN2  "
        strRtn &= " ,PBAISU  "
        strRtn &= " ,MIX     "
        strRtn &= " ,TANABAN "
        strRtn &= " ,TANTO   "
        strRtn &= " ,SYUKYU  "
        strRtn &= " ,DOSUU   "
        strRtn &= " ,YOURYOU "
        strRtn &= " ,IRISUU  "
        strRtn &= " ,TANI    "
        strRtn &= " ,TEIKA   "
        strRtn &= " ,IDKIN   "
        strRtn &= " ,SIIRE   "
        strRtn &= " ,UKINS   "
        strRtn &= " ,UKIN    "
        strRtn &= " ,DKINS   "
        strRtn &= " ,DKIN    "
        strRtn &= " ,TUKINS  "
        strRtn &= " ,TUKIN   "
        strRtn &= " ,TDKINS  "
        strRtn &= " ,TDKIN   "
        strRtn &= " ,SIIRE1  "
        strRtn &= " ,UKINS1  "
        strRtn &= " ,UKIN1   "
        strRtn &= " ,DKINS1  "
        strRtn &= " ,DKIN1   "
        strRtn &= " ,SIIRE2  "
        strRtn &= " ,UKINS2  "
        strRtn &= " ,UKIN2   "
        strRtn &= " ,DKINS2  "
        strRtn &= " ,DKIN2   "
        strRtn &= " ,KUKIN1  "
        strRtn &= " ,KUKIN2  "
        strRtn &= " ,KUKIN3  "
        strRtn &= " ,UDATE   "
        strRtn &= " ,SETDATE "
        strRtn &= " ,HENDATE "
        strRtn &= " ,DELDATE "
        strRtn &= " ,KOSDATE "
        strRtn &= " ,KOSTIME "
        strRtn &= " ,TNMTNO  "
        strRtn &= " ,PGMID   "
        strRtn &= " ,SSDATE  "
        strRtn &= " ,ESDATE  "
        strRtn &= " ,COLONO  "
        strRtn &= " ,SIZENO  "
        strRtn &= " ,KISETU  "
        strRtn &= " ,GENKA   "
        strRtn &= " ,PRES    "
        strRtn &= " ,KIKAKCD1"
        strRtn &= " ,KIKAKCD2"
        strRtn &= " ,KIKAKCD3"
        strRtn &= " ,KIKAKCD4"
        strRtn &= " ,KIKAKCD5"
        strRtn &= " ,KIKAKCD6"
        strRtn &= " ,HINKUBN1"
        strRtn &= " ,HINKUBN2"
        strRtn &= " ,ZKOSU   "
        strRtn &= " ,ZDKEI   "
        strRtn &= " ,ZUKEI   "
        strRtn &= " ,OPEN1   "
        strRtn &= " ,KINKYU "
        strRtn &= " ,KDATE "
        strRtn &= " ,HUkin1    "
        strRtn &= " ,HUkin1S   "
        strRtn &= " ,HUkin2    "
        strRtn &= " ,HUkin2S   "
        strRtn &= " ,HUkin3    "
        strRtn &= " ,HUkin3S   "
        strRtn &= " ,HUkin4    "
        strRtn &= " ,HUkin4S   "
        strRtn &= " ,HUkin5    "
        strRtn &= " ,HUkin5S   "
        strRtn &= " ,HUkin6    "
        strRtn &= " ,HUkin6S   "
        strRtn &= " ,HUkin7    "
        strRtn &= " ,HUkin7S   "
        strRtn &= " ,HUkin8    "
        strRtn &= " ,HUkin8S   "
        strRtn &= " ,HUkin9    "
        strRtn &= " ,HUkin9S   "
        strRtn &= " ,HUkin10   "
        strRtn &= " ,HUkin10S  "
        strRtn &= " ,HTDATE "
        strRtn &= " ,SMDATE "
        strRtn &= " ,MEMO "
        strRtn &= " ,NBRITU "
        strRtn &= " ,HMINSUU "
        strRtn &= " ,HMAXSUU "
        strRtn &= " ,GAZOU "
        strRtn &= " ,HINBAN_N"
        strRtn &= " ,COLOR_N "
        strRtn &= " ,HKOSU   "
        strRtn &= " ,HCDATE "
        strRtn &= " ,BHDATE "
        strRtn &= " ,MENKUBN "
        strRtn &= " ,HIRYONO "
        strRtn &= " ,GEKIBUTU "
        strRtn &= " ,YUKIN "
        strRtn &= " ,YUKINS "
        strRtn &= " ,KIUKIN "
        strRtn &= " ,KIUKINS "
        strRtn &= " ,TANABAN2 "
        strRtn &= " ,TANABAN3 "
        strRtn &= " ,OYACD "
        strRtn &= " ,MKUBN "
        strRtn &= " ,BUBIK "
        strRtn &= " ,0       "
        strRtn &= " from SYOHN "
        strRtn &= "  where "
        strRtn &= "        KAISYA = " & gintIni会社
        strRtn &= "    and TENPO  = " & intTENPO
        strRtn &= "    and CD     = " & udtSYOHN.mlngCD

        Return strRtn
    End Function
    ''' <summary>
    ''' Builds one IDOTZ insert for a product line. KUBN 11 multiplies the quantity and the four
    ''' value columns by -1, and any other KUBN leaves them positive. Example: KUBN 11 with 10
    ''' pieces at UKIN 1000 gives UKEI -10000. The line is numbered from gint売変Seq and gint売変IdoGyo,
    ''' which this function reads but does not change.
    ''' </summary>
    Public Function MakeSQL_IDO(ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, _
                                ByVal decKOSU As Decimal, _
                                ByVal intKUBN As Integer, _
                                ByVal intFRKUBN As Integer, _
                                Optional intCalled As Integer = 0) As String
        Dim intSEQ As Integer
        Dim intGyo As Integer
        Dim strIDO As String = ""
        Dim intPM As Integer = 1
        intSEQ = gint売変Seq
        intGyo = gint売変IdoGyo
        ' With intCalled = 1, the line is numbered from gint在庫振替Seq and from one past
        ' gint在庫振替IdoGyo instead. Neither of these is changed, and the quantity is always written.
        If intCalled = 1 Then
            intSEQ = gint在庫振替Seq
            intGyo = gint在庫振替IdoGyo + 1
        End If
        If intKUBN = 11 Then
            intPM = -1
        End If
        strIDO = " insert into IDOTZ  ( "
        strIDO &= "  KAISYA   "
        strIDO &= " ,S_DATE   "
        strIDO &= " ,TENPO    "
        strIDO &= " ,ATEN     "
        strIDO &= " ,KUBN     "
        strIDO &= " ,MKUBN    "
        strIDO &= " ,DDATE    "
        strIDO &= " ,SEQ      "
        strIDO &= " ,DENP     "
        strIDO &= " ,GYO     "
        strIDO &= " ,BGYO    "
        strIDO &= " ,TANTO   "
        strIDO &= " ,SIIRE   "
        strIDO &= " ,MAKER   "
        strIDO &= " ,BUMON   "
        strIDO &= " ,ABUMON  "
        strIDO &= " ,JAN     "
        strIDO &= " ,ITAK    "
        strIDO &= " ,TAXKUBN "
        strIDO &= " ,KOSU    "
        strIDO &= " ,DKIN    "
        strIDO &= " ,DKINS   "
        strIDO &= " ,UKIN    "
        strIDO &= " ,UKINS   "
        strIDO &= " ,DKEI    "
        strIDO &= " ,DKEIS   "
        strIDO &= " ,UKEI    "
        strIDO &= " ,UKEIS   "
        strIDO &= " ,FRKUBN  "
        strIDO &= " ,SKUBN   "
        strIDO &= " ,MEMO    "
        strIDO &= " ,ZKOSIN  "
        strIDO &= " ,NDATE   "
        strIDO &= " ,SETDATE "
        strIDO &= " ,HENDATE "
        strIDO &= " ,DELDATE "
        strIDO &= " ,KOSDATE "
        strIDO &= " ,KOSTIME "
        strIDO &= " ,TNMTNO  "
        strIDO &= " ,PGMID   "
        strIDO &= " ,DENPR   "

        strIDO &= " ,HINBAN   "
        strIDO &= " ,COLONO   "
        strIDO &= " ,SIZENO   "
        strIDO &= " ,KISETU   "
        strIDO &= "  ,SSIZE "
        strIDO &= "  ,COLOR "
        strIDO &= " ,SIDATE "
        strIDO &= " ,SISEQ  "
        strIDO &= " ,SIMGYO "
        strIDO &= " ,SENDFLAG"
        strIDO &= " ,HINBAN_N"
        strIDO &= " ,COLOR_N"

        strIDO &= " ) VALUES ( "

        strIDO &= "   " & gintIni会社                                             '  KAISYA   "
        strIDO &= " , " & gintPC処理日                                               ' ,S_DATE   "
        ' TENPO and ATEN both take the record's own store, even under gintSyohnTenpoLock = 1.
        strIDO &= " , " & udtSYOHN.mintTENPO                                       ' ,TENPO    "
        strIDO &= " , " & udtSYOHN.mintTENPO                                               ' ,ATEN     "
        strIDO &= " , " & intKUBN                                                ' ,KUBN     "
        strIDO &= " , " & udtSYOHN.mintMKUBN                                           ' ,MKUBN    "
        strIDO &= " , " & gintPC処理日                                              ' ,DDATE    "
        strIDO &= " , " & intSEQ                                                 ' ,SEQ      "
        strIDO &= " , " & intSEQ                                                 ' ,DENP     "
        strIDO &= " ," & intGyo                                               ' ,GYO      "
        strIDO &= " ," & "0"                                               ' ,BGYO      "
        strIDO &= " ," & udtSYOHN.mlngTANTO                                    ' ,TANTO    "
        strIDO &= " ," & udtSYOHN.mintSIIRE                                    ' ,SIIRE    "
        strIDO &= " ," & udtSYOHN.mintMAKER                                    ' ,MAKER    "
        strIDO &= " ," & udtSYOHN.mintBUMON                                    ' ,BUMON    "
        strIDO &= " ," & udtSYOHN.mintBUMON                                    ' ,ABUMON   "
        strIDO &= " ," & udtSYOHN.mlngCD                                       ' ,JAN      "
        strIDO &= " ," & udtSYOHN.mintITAK                                     ' ,ITAK     "
        strIDO &= " ," & udtSYOHN.mintSIRTAX                                   ' ,TAXKUBN  "
        ' The value columns below are always price times quantity, whatever FRKUBN is. A
        ' price-difference line therefore carries value even when its KOSU is 0.
        If intFRKUBN = 99 Or intCalled = 1 Then
            strIDO &= " ," & decKOSU * intPM                                        ' ,KOSU     "
        Else
            strIDO &= " ," & "0"                                        ' ,KOSU     "
        End If
        strIDO &= " ," & udtSYOHN.mdecDKIN                                     ' ,DKIN     "
        strIDO &= " ," & udtSYOHN.mdecDKINS                                    ' ,DKINS    "
        strIDO &= " ," & udtSYOHN.mdecUKIN                                     ' ,UKIN     "
        strIDO &= " ," & udtSYOHN.mdecUKINS                                    ' ,UKINS    "
        strIDO &= " ," & udtSYOHN.mdecDKIN * decKOSU * intPM                    ' ,DKEI     "
        strIDO &= " ," & udtSYOHN.mdecDKINS * decKOSU * intPM                   ' ,DKEIS    "
        strIDO &= " ," & udtSYOHN.mdecUKIN * decKOSU * intPM                    ' ,UKEI     "
        strIDO &= " ," & udtSYOHN.mdecUKINS * decKOSU * intPM                   ' ,UKEIS    "
        strIDO &= " ," & intFRKUBN                                             ' ,FRKUBN   "
        strIDO &= " ," & "1"                                            ' ,SKUBN    "
        strIDO &= " ," & "'" & fncSQLStr(udtSYOHN.mstrMEMO) & "'"                 ' ,MEMO     "
        strIDO &= " ," & "0"                                                   ' ,ZKOSIN   "
        strIDO &= " ," & "0"                                                   ' ,NDATE    "
        strIDO &= " , " & gobjCommDB.mintSYSDATE                               ' ,SETDATE  "
        strIDO &= " , 0 "                                    ' ,HENDATE  "
        ' DELDATE is copied from the record, whereas Create_Syohn and Create_TagTran write 0.
        strIDO &= " ," & udtSYOHN.mintDELDATE.ToString
        strIDO &= " , " & gobjCommDB.mintSYSDATE                               ' ,KOSDATE  "
        strIDO &= " , " & gobjCommDB.mintSYSDATE_Time                          ' ,KOSTIME  "
        strIDO &= " , " & gintIni端末                                               ' ,TNMTNO   "
        strIDO &= " , '" & gstrPGMID & "'"                                         ' ,PGMID    "
        strIDO &= " , 0"

        strIDO &= " , '" & fncSQLStr(udtSYOHN.mstrHINBAN) & "'"
        strIDO &= " , " & udtSYOHN.mintCOLONO
        strIDO &= " , " & udtSYOHN.mintSIZENO
        strIDO &= " , " & udtSYOHN.mintKISETU                                    ' ,KISETU   "
        strIDO &= " ,'" & fncSQLStr(udtSYOHN.mstrSSIZE) & "'"
        strIDO &= " ,'" & fncSQLStr(udtSYOHN.mstrCOLOR) & "'"
        strIDO &= " , 0"                                                           ' ,SIDATE   "
        strIDO &= " , 0"                                                        ' ,SISEQ    "
        strIDO &= " , 0"                                                        ' ,SIMGYO   "
        strIDO &= " , 0"                                                        ' ,SENDFLAG   "
        strIDO &= " , " & udtSYOHN.mintHINBAN_N
        strIDO &= " , " & udtSYOHN.mintCOLOR_N
        strIDO &= "  ) "

        Return strIDO
    End Function

    'SQL文字列リテラル用に単一引用符をエスケープ
    Private Function fncSQLStr(ByVal strValue As String) As String
        ' Only single quotes are changed, so a value wrapped in quotes by its caller stays one SQL
        ' literal. Example: a'b becomes a''b.
        Return Replace(strValue, "'", "''")
    End Function
End Module
