' Builds purchase-journal return slips in memory and then writes them out. fncAdd返品明細 is called
' once per input row: it resolves supplier, chouai and tax category through the shared gobjSIIRE
' and gobjBUMON lookup objects, prices the line, and appends it to mlstM, with set products
' expanded into mlstBara through fncAdd返品バラ. Each row rewrites the module-level key mudtKey, so
' the slip written by fnc返品_1伝票_Insert takes its key from the last row added. fnc返品_1伝票_Insert
' copies the accumulated lines into gobjSITZ, inserts them with retries, flags the source records
' on success, and then empties the lists, so all rows of one slip must be added before each insert
' call.
Option Strict On
Option Explicit On

Imports System.Threading

Module mod返品
    ''' <summary>
    ''' Slip key. Every fncAdd返品明細 call overwrites every field, and fnc返品_1伝票_Insert may replace
    ''' intDENP before passing the key to gobjSITZ. subClear返品 does not reset it.
    ''' </summary>
    Private mudtKey As clsSITZ.ClsSITZ.Data_Key
    ''' <summary>
    ''' Detail lines of the slip being built, in input order. A new line's intLine is this list's
    ''' count plus one.
    ''' </summary>
    Private mlstM As New List(Of clsSITZ.ClsSITZ.Data_M)
    ''' <summary>
    ''' Component lines for set products, each carrying the intLine of its parent detail line.
    ''' </summary>
    Private mlstBara As New List(Of clsSITZ.ClsSITZ.Data_M)
    Private mlstT As New List(Of clsSITZ.ClsSITZ.Data_T)
    ''' <summary>
    ''' Input record numbers (glngNowRecNum) of the rows accepted for this slip. They are passed to
    ''' fncReWriteFlg_C only after a successful insert.
    ''' </summary>
    Private mlstRecNum As New List(Of Long)

    ''' <summary>
    ''' 仕訳データ返品明細レイアウト追加
    ''' </summary>
    ''' <returns>
    ''' 0      ：正常
    ''' -2     ：仕入先 該当なし
    ''' -3     ：部門 該当なし
    ''' -4     ：帳合先 該当なし
    ''' -11～-14：エラー継続時のエラー
    ''' </returns>
    ''' <remarks></remarks>
    Public Function fncAdd返品明細(ByVal strRowData() As String, _
                              ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, _
                              ByVal intErrField As Integer) As Integer

        ' With gblnErrOK True, lookup failures do not return: the code is kept in intERR, the line
        ' is marked with 99999999 and still stored, and the last recorded code is returned.
        ' Otherwise the first failure returns -2, -3 or -4 before anything is added.
        Dim udtSITZ As New clsSITZ.ClsSITZ.Data_M
        Dim blnRet As Boolean
        Dim intRet As Integer
        Dim decDKIN As Decimal
        Dim decUKIN As Decimal
        Dim intKUBN As Integer
        Dim intSIIRE As Integer
        Dim intSIIRE_Before As Integer
        Dim intCYOUAI As Integer
        Dim intWORK As Integer
        Dim intTAXCOMP_J As Integer
        Dim intSAXKUBN_J As Integer
        Dim intERR As Integer

        intERR = 0

        intSIIRE_Before = 0
        intCYOUAI = 0
        intTAXCOMP_J = 0
        intSAXKUBN_J = 0
        decDKIN = 0
        decUKIN = 0
        ' A blank or non-numeric cost or selling price leaves 0 here. The tax branches below
        ' override only when the value is positive, so the product master's unit prices are then
        ' used unchanged.
        If IsNumeric(strRowData(HtFldNum.原価)) = True Then decDKIN = CDec(strRowData(HtFldNum.原価))
        If IsNumeric(strRowData(HtFldNum.売価)) = True Then decUKIN = CDec(strRowData(HtFldNum.売価))

        intKUBN = 2

        If strRowData(HtFldNum.区分) = "53" Then
            ' 返品(処分)は、仕入区分「12」で作成する
            intKUBN = 12
        End If

        '伝票には必ず"卸コード"が存在する(!=0)
        '商品には"卸コード"が指定されず、個々に指定されている
        'したがって、伝票単位とする為に、鍵とする
        '弊社1商品のみの配賦を行っているのであれば、"仕入"を明細単位にする

        If gintDataKeta < 60 Then
            ' The product's supplier is used only when gintDataKeta is below 60; otherwise
            ' intSIIRE stays 0. In both cases a filled-in 仕入 field in the row takes precedence.
            intSIIRE = udtSYOHN.mintSIIRE
        End If

        '帳合先処理(仕入先・問屋)(2007.01.24)
        If String.IsNullOrWhiteSpace(strRowData(HtFldNum.帳合)) = False Then
            ' A non-blank chouai field is converted with CInt and then skips the lookup that would
            ' derive the chouai from the supplier.
            intCYOUAI = CInt(strRowData(HtFldNum.帳合))
        End If
        If String.IsNullOrWhiteSpace(strRowData(HtFldNum.仕入)) = False Then
            intSIIRE = CInt(strRowData(HtFldNum.仕入))
        End If


        '問屋が設定されていない場合の処理
        If intCYOUAI = 0 Then

            ' Without a chouai in the row, the supplier record for intSIIRE supplies it. If that
            ' supplier has none, intCYOUAI stays 0 and the check below fails whenever intSIIRE is
            ' nonzero.
            gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
            gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
            gobjSIIRE.mudtSIIRE(0).mintCD = intSIIRE

            blnRet = gobjSIIRE.fnc仕入先_get()

            If blnRet = False Then
                If gblnErrOK = True Then
                    intERR = -14
                Else
                    Return -4
                End If
            Else
                intCYOUAI = gobjSIIRE.mudtSIIRE(0).mintCYOUAI
            End If
        End If


        '仕入先が一致していないので、伝票マスタより取出す
        If intSIIRE <> intCYOUAI Then

            ' Reached when supplier and chouai differ. A zero chouai means none could be resolved,
            ' and a nonzero one must exist as a supplier record; for example, supplier 120 with
            ' chouai 300 looks up supplier 300.
            If intCYOUAI = 0 Then
                If gblnErrOK = True Then
                    intERR = -14
                Else
                    Return -4
                End If
            Else

                gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
                gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
                gobjSIIRE.mudtSIIRE(0).mintCD = intCYOUAI

                blnRet = gobjSIIRE.fnc仕入先_get()

                If blnRet = False Then
                    If gblnErrOK = True Then
                        intERR = -14
                    Else
                        Return -4
                    End If
                End If
            End If
        End If

        ' This must stay the last supplier lookup, because gobjSIIRE.mudtSIIRE(0) is read again
        ' further down for the 総額 flag and the 配賦 category. A lookup added after it would change
        ' which supplier those values come from.
        gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
        gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
        gobjSIIRE.mudtSIIRE(0).mintCD = intSIIRE

        blnRet = gobjSIIRE.fnc仕入先_get()
        If blnRet = False Then
            '0:GetError
            '1:No Data
            If gblnErrOK = True Then
                intERR = -12
            Else
                Return -2
            End If
        Else

            '仕入先（帳合先）を内部変数に格納
            intTAXCOMP_J = gobjSIIRE.mudtSIIRE(0).mintTAXCOMP
            ' intTAXCOMP_J and intSAXKUBN_J stay 0 when this lookup fails, and are only passed on
            ' to subAdd仕入合計.
            intSAXKUBN_J = gobjSIIRE.mudtSIIRE(0).mintTAXKUBN

            '小数点以下４桁表示対応
            gintRound仕入_原価 = gobjSIIRE.mudtSIIRE(0).mintDKEI_COMP
            ' These rounding settings are module globals passed to fncRound here and in
            ' fncAdd返品バラ, so they follow whichever supplier the current row resolved.
            gintRound仕入_売価 = gobjSIIRE.mudtSIIRE(0).mintUKEI_COMP

            If gint帳合先Type = 1 Then
                ' With gint帳合先Type 1, the key's chouai always becomes the supplier master's value,
                ' replacing any code given in the row.
                intCYOUAI = gobjSIIRE.mudtSIIRE(0).mintCYOUAI
            End If
        End If

        '商品取得時に課税区分が未設定に場合(="9")
        '部門マスタの課税区分をセット
        If udtSYOHN.mintSIRTAX = 9 Then
            ' Category 9 is treated as unset on the product, and the department's purchase tax
            ' category replaces it.
            gobjBUMON.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
            gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBUMON.mudtBUMON(0).mintCD = udtSYOHN.mintBUMON
            blnRet = gobjBUMON.fnc部門_get()

            If blnRet = False Then
                '0:GetError
                '1:No Data
                If gblnErrOK = True Then
                    intERR = -13
                Else
                    Return -3
                End If
            End If
            udtSYOHN.mintSIRTAX = gobjBUMON.mudtBUMON(0).mintSIRTAX
        End If

        '総額経費対応
        If gobjSIIRE.mudtSIIRE(0).mintSOUGAKU = 1 And udtSYOHN.mintSIRTAX <> 2 Then
            ' A supplier with 総額 flag 1 turns every taxable product into category 1 (内税), while
            ' category 2 is left alone. The test uses And, so both sides are always evaluated.
            udtSYOHN.mintSIRTAX = 1
        End If

        ' 共通部分 格納
        '条件キー
        mudtKey.intS_DATE = gintPC処理日                   ' 処理日
        ' All key fields are rewritten for each row, and the slip is inserted with the values left
        ' by the last row.
        mudtKey.intTENPO = CInt(strRowData(HtFldNum.店番))   ' 店舗
        mudtKey.intKUBN = intKUBN                          ' 区分
        mudtKey.intSIIRE = intSIIRE                        ' 仕入先
        ' The row date is prefixed with "20", so a six-digit YYMMDD field becomes an eight-digit
        ' key date. gint返品DDATE 1 replaces it with a fixed constant for every row.
        mudtKey.intDDATE = CInt("20" & strRowData(HtFldNum.日付)) ' DデータのKEY化する日付
        If gint返品DDATE = 1 Then
            mudtKey.intDDATE = 20991231
        End If
        mudtKey.intDENP = CInt(strRowData(HtFldNum.汎用))    ' 伝票
        mudtKey.intCYOUAI = intCYOUAI                      ' 帳合先

        ' Slip numbers 0 and 1 are treated as absent and replaced by the next value of the 999
        ' sequence from gobjCommDB.
        If mudtKey.intDENP <= 1 Then
            gobjCommDB.pfcGetSirtzSEQ_999()
            mudtKey.intDENP = gobjCommDB.mintSirtzSEQ_999
        End If


        ' The staff code is also stored on gobjSITZ, so the slip object ends up with the last
        ' row's value.
        gobjSITZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))
        ' Zero-quantity lines are never stored, so the row after one reuses its line number.
        udtSITZ.intLine = mlstM.Count + 1                  ' 行
        udtSITZ.intMKUBN = udtSYOHN.mintSETKUB             ' 伝票区分
        udtSITZ.intBGYO = 0                                ' No．バラ行
        udtSITZ.lngTANTO = gobjSITZ.mlngTANTO              ' 担当者
        udtSITZ.intMAKER = udtSYOHN.mintMAKER              ' メーカー
        udtSITZ.intBUMON = udtSYOHN.mintBUMON              ' 部門
        udtSITZ.lngJAN = udtSYOHN.mlngCD                   ' JANコード番号
        udtSITZ.intTOKUBAI = 0                             ' 特売区分
        udtSITZ.intHAHOU = gobjSIIRE.mudtSIIRE(0).mintHAHOU ' 配賦区分
        udtSITZ.intITAK = udtSYOHN.mintITAK                ' 委託区分
        udtSITZ.intTAXKUBN = udtSYOHN.mintSIRTAX           ' 課税区分
        ' Every total below is unit price times this quantity, so negative return quantities give
        ' negative totals.
        udtSITZ.decKOSU = CDec(strRowData(HtFldNum.数量)) ' 個数(マイナスセットにて返品を表している)

        '原単価外税・売上
        udtSITZ.decDKIN = udtSYOHN.mdecDKIN                ' 原単価外税
        udtSITZ.decDKINS = udtSYOHN.mdecDKINS              ' 原単価外税込み
        udtSITZ.decUKIN = udtSYOHN.mdecUKIN                ' 売単価外税
        udtSITZ.decUKINS = udtSYOHN.mdecUKINS              ' 売単価外税込み
        ' 課税区分にしたがってそれぞれ計算し直す

        ' 外税
        If udtSITZ.intTAXKUBN = 0 Then
            ' Category 0: the row cost is taken as tax-excluded and the included cost is derived
            ' with the key date. The row selling price is taken as tax-included and the excluded
            ' price is derived with the processing date, unless gintHT売価税種別 is 1, in which case it
            ' is taken as tax-excluded.
            If decDKIN > 0 Then                                                               ' 原価
                udtSITZ.decDKIN = decDKIN
                udtSITZ.decDKINS = fncGet税込額(udtSITZ.decDKIN, gint端数処理, udtSITZ.intBUMON, mudtKey.intDDATE)
            End If
            If decUKIN > 0 Then                                                           ' 売価
                'ADD start 20121015 複数税率対応
                udtSITZ.decUKINS = decUKIN
                udtSITZ.decUKIN = fncGet税抜額(udtSITZ.decUKINS, gint端数処理, udtSITZ.intBUMON, mudtKey.intS_DATE)
                'ADD start 20130514 複数税率対応
                If gintHT売価税種別 = 1 Then
                    udtSITZ.decUKIN = decUKIN
                    udtSITZ.decUKINS = fncGet税込額(udtSITZ.decUKIN, gint端数処理, udtSITZ.intBUMON, mudtKey.intS_DATE)
                End If
                'ADD end 20130514 複数税率対応
                'ADD end 20121015 複数税率対応
            End If

            ' 内税
        ElseIf udtSITZ.intTAXKUBN = 1 Then
            ' Category 1: the row cost is taken as tax-included and the excluded cost is derived
            ' from it. The selling price follows the same rule as category 0.
            If decDKIN > 0 Then
                udtSITZ.decDKINS = decDKIN
                udtSITZ.decDKIN = fncGet税抜額(udtSITZ.decDKINS, gint端数処理, udtSITZ.intBUMON, mudtKey.intDDATE)
            End If
            If decUKIN > 0 Then
                'ADD start 20121015 複数税率対応
                udtSITZ.decUKINS = decUKIN
                udtSITZ.decUKIN = fncGet税抜額(udtSITZ.decUKINS, gint端数処理, udtSITZ.intBUMON, mudtKey.intS_DATE)
                'ADD start 20130514 複数税率対応
                If gintHT売価税種別 = 1 Then
                    udtSITZ.decUKIN = decUKIN
                    udtSITZ.decUKINS = fncGet税込額(udtSITZ.decUKIN, gint端数処理, udtSITZ.intBUMON, mudtKey.intS_DATE)
                End If
                'ADD end 20130514 複数税率対応
                'ADD end 20121015 複数税率対応
            End If

            ' 非課税
        ElseIf udtSITZ.intTAXKUBN = 2 Then
            ' Category 2 has no tax, so both variants get the same row value. Any other category
            ' keeps the master prices.
            If decDKIN > 0 Then
                udtSITZ.decDKINS = decDKIN
                udtSITZ.decDKIN = decDKIN
            End If
            If decUKIN > 0 Then
                udtSITZ.decUKINS = decUKIN
                udtSITZ.decUKIN = decUKIN
            End If

        End If

        ' Each total is unit price times quantity, passed to fncRound with the supplier's setting;
        ' for example, unit cost 98 and quantity -3 give -294 before rounding.
        udtSITZ.decDKEI = fncRound(udtSITZ.decDKIN * udtSITZ.decKOSU, 0, gintRound仕入_原価)     ' 原価計
        udtSITZ.decDKEIS = fncRound(udtSITZ.decDKINS * udtSITZ.decKOSU, 0, gintRound仕入_原価)   ' 原価計込み
        udtSITZ.decUKEI = fncRound(udtSITZ.decUKIN * udtSITZ.decKOSU, 0, gintRound仕入_売価)     ' 売価計
        udtSITZ.decUKEIS = fncRound(udtSITZ.decUKINS * udtSITZ.decKOSU, 0, gintRound仕入_売価)   ' 売価計込み

        udtSITZ.intZKOSIN = 0                              ' ＳＵＭ画面用項目１
        ' The N columns hold tax-included figures only for category 1, and tax-excluded figures
        ' otherwise.
        If udtSITZ.intTAXKUBN = 1 Then
            udtSITZ.decDKINN = udtSITZ.decDKINS
            udtSITZ.decUKINN = udtSITZ.decUKINS
            udtSITZ.decDKEIN = udtSITZ.decDKEIS
            udtSITZ.decUKEIN = udtSITZ.decUKEIS
        Else
            udtSITZ.decDKINN = udtSITZ.decDKIN
            udtSITZ.decUKINN = udtSITZ.decUKIN
            udtSITZ.decDKEIN = udtSITZ.decDKEI
            udtSITZ.decUKEIN = udtSITZ.decUKEI
        End If
        udtSITZ.intchkDelete = 0                           ' 削除対象外フラグ

        'フィールドエラーと商品不在エラー（発注残は無視）をセットする
        If intErrField = 0 And intERR = 0 Then
            udtSITZ.intERR = 0
        Else
            udtSITZ.intERR = 99999999
        End If

        ' セット商品で個数が0以外の時
        If udtSYOHN.mintSETKUB = 1 AndAlso _
            udtSITZ.intERR = 0 AndAlso _
            udtSITZ.decKOSU <> 0 Then

            ' A negative result marks the line and makes the function return -11. A result of 0
            ' adds no component lines and clears the line's slip category, so it is stored as an
            ' ordinary item.
            intRet = fncAdd返品バラ(udtSITZ, udtSYOHN)
            If intRet < 0 Then
                udtSITZ.intERR = 99999999
                intERR = -11
            End If
            If intRet = 0 Then
                udtSITZ.intMKUBN = 0
            End If
        End If

        ' intRet stays 0 for rows that are not expanded, so only a failed expansion with gblnErrOK
        ' False drops the row, and its record number is then not kept either. Zero-quantity rows
        ' are not stored, but their record numbers are, so their source records are flagged with
        ' the slip.
        If intRet >= 0 Or gblnErrOK = True Then
            If udtSITZ.decKOSU <> 0 Then
                mlstM.Add(udtSITZ)
            End If

            mlstRecNum.Add(glngNowRecNum)
        End If

        ' Purchase totals and tax are accumulated only from error-free lines with a nonzero
        ' quantity.
        If udtSITZ.intERR = 0 And udtSITZ.decKOSU <> 0 Then
            '合計行データを作成する
            Call subAdd仕入合計(udtSITZ, udtSYOHN, intTAXCOMP_J, intSAXKUBN_J, mudtKey.intDDATE)                           '仕入合計＋税率＋税額
        End If

        ' Returns 0, -11, or the last lookup error recorded while continuing.
        Return intERR
    End Function

    ''' <summary>
    ''' 返品-バラレイアウト追加
    ''' </summary>
    ''' <param name="udtM"></param>
    ''' <param name="udtSYOHN"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function fncAdd返品バラ(ByVal udtM As clsSITZ.ClsSITZ.Data_M, _
                                   ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer

        ' Reads the set's component list through gobjSETMF and builds one line per entry. Each
        ' line carries the parent's line number, a quantity scaled by the parent's, and prices
        ' from the set master, and is appended to mlstBara. Returns fncGetAll's count, or its zero
        ' or negative result unchanged. gobjSYOHN is reloaded per component, so the caller's
        ' product data is taken only from udtSYOHN.
        Dim udtB As New clsSITZ.ClsSITZ.Data_M
        Dim intLCount As Integer
        Dim intSetCount As Integer
        Dim blnSYOHN_Flg As Boolean = True                              ' 商品存在判定フラグ
        Dim blnRet As Boolean
        Dim intRet As Integer

        intLCount = 0
        intSetCount = 0                                                 ' セット数格納用

        'セット詳細情報から商品を取得していく
        With gobjSETMF
            .mintKaisya = udtSYOHN.mintKAISYA         ' 会社コード
            .mintTenpo = udtSYOHN.mintTENPO           ' 店舗（伝票より）
            .mlngCd = udtSYOHN.mlngCD                 ' CDコード（伝票より）
            ' 商品の本部設定に従う
            If gintSyohnTenpoLock = 1 Then
                ' With gintSyohnTenpoLock 1, the set is looked up under store 0 instead of the
                ' product's store.
                .mintTenpo = 0
            End If
        End With                                                        ' 店別セット詳細マスタ検索キー

        intRet = gobjSETMF.fncGetAll()
        If intRet <= 0 Then
            Return intRet
        End If

        ' The component array is read from index 1 up to the returned count.
        For intLCount = 1 To intRet

            gobjSYOHN.sub商品_Clear_All()                                    ' 商品マスタクリア
            With gobjSYOHN.mudtSYOHN(0)
                .mintKAISYA = gintIni会社
                .mintTENPO = udtSYOHN.mintTENPO              ' 店コード
                .mlngCD = gobjSETMF.mudtSETMF(intLCount).mlngJAN           ' ＪＡＮコード
            End With
            blnRet = gobjSYOHN.fnc商品_get()

            ' blnSYOHN_Flg is never changed from True, so a line is added for each component
            ' whatever the product lookup returned.
            If blnRet = True Or blnSYOHN_Flg = True Then


                udtB.intLine = udtM.intLine                    ' 行
                udtB.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB           ' 伝票区分
                udtB.intBGYO = gobjSETMF.mudtSETMF(intLCount).mintGYO                      ' No．バラ行
                udtB.lngTANTO = udtM.lngTANTO                  ' 担当者コード
                udtB.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER ' メーカー（商品マスタより）
                udtB.intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON ' 部門（商品マスタより）

                udtB.lngJAN = gobjSETMF.mudtSETMF(intLCount).mlngJAN            ' ＪＡＮコード（2007.01.26）
                udtB.intTOKUBAI = 0                             ' 特売区分
                udtB.intHAHOU = udtM.intHAHOU                  ' 配賦区分
                udtB.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK    ' 委託区分
                udtB.intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX                          ' 課税区分

                ' Per-set quantity times the parent line's quantity; for example, 2 per set on a
                ' line of -3 gives -6.
                udtB.decKOSU = gobjSETMF.mudtSETMF(intLCount).mdecKOSU * udtM.decKOSU
                ' Unit prices come from the set detail master, not from the component's product
                ' record.
                udtB.decDKIN = gobjSETMF.mudtSETMF(intLCount).mdecDKIN        ' 原単価外税   ＤＢ＆印字用
                udtB.decDKINS = gobjSETMF.mudtSETMF(intLCount).mdecDKINS        ' 原単価外税込み
                udtB.decUKIN = gobjSETMF.mudtSETMF(intLCount).mdecUKIN          ' 売単価外税   ＤＢ＆印字用
                udtB.decUKINS = gobjSETMF.mudtSETMF(intLCount).mdecUKINS        ' 売単価外税込み

                '計算式変更 #543 ADD start 20131003
                udtB.decDKEI = fncRound(udtB.decDKIN * udtB.decKOSU, 0, gintRound仕入_原価)     ' 原価計
                udtB.decDKEIS = fncRound(udtB.decDKINS * udtB.decKOSU, 0, gintRound仕入_原価)   ' 原価計込み
                udtB.decUKEI = fncRound(udtB.decUKIN * udtB.decKOSU, 0, gintRound仕入_売価)     ' 売価計
                udtB.decUKEIS = fncRound(udtB.decUKINS * udtB.decKOSU, 0, gintRound仕入_売価)   ' 売価計込み
                '計算式変更 #543 ADD end 20131003
                udtB.intZKOSIN = 0                             ' ＳＵＭ画面用項目１
                ' The N columns here follow the parent product's tax category: 0 gives
                ' tax-excluded values, and anything else gives tax-included values.
                If udtSYOHN.mintSIRTAX = 0 Then
                    udtB.decDKINN = udtB.decDKIN
                    udtB.decUKINN = udtB.decUKIN
                    udtB.decDKEIN = udtB.decDKEI
                    udtB.decUKEIN = udtB.decUKEI
                Else
                    udtB.decDKINN = udtB.decDKINS
                    udtB.decUKINN = udtB.decUKINS
                    udtB.decDKEIN = udtB.decDKEIS
                    udtB.decUKEIN = udtB.decUKEIS
                End If
                udtB.intchkDelete = 0                          ' 削除対象外フラグ
                ' A component category of 9 is replaced by the department's only when that lookup
                ' succeeds, and the N columns above were chosen before this.
                If udtB.intTAXKUBN = 9 Then
                    gobjBUMON.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
                    gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
                    gobjBUMON.mudtBUMON(0).mintCD = udtB.intBUMON
                    blnRet = gobjBUMON.fnc部門_get()
                    If blnRet = True Then
                        udtB.intTAXKUBN = gobjBUMON.mudtBUMON(0).mintSIRTAX
                    End If
                End If
                mlstBara.Add(udtB)

            End If

        Next

        Return intRet

    End Function

    ''' <summary>伝票データ Insert</summary>
    Public Function fnc返品_1伝票_Insert() As Boolean
        ' Writes the slip built by the preceding fncAdd返品明細 calls. Whatever the outcome, it calls
        ' subClearT and empties the module lists, so each call consumes one slip's rows.
        fnc返品_1伝票_Insert = False

        'M
        ReDim gobjSITZ.mudtM(mlstM.Count)
        ' The arrays get upper bounds equal to the list counts and are filled from index 1,
        ' leaving element 0 unused, so the UBound values stored below equal the line counts.
        ReDim gobjSITZ.mudtMB(mlstBara.Count)
        mlstM.CopyTo(gobjSITZ.mudtM, 1)
        mlstBara.CopyTo(gobjSITZ.mudtMB, 1)

        ' A new sequence number replaces the last row's slip number when gintDataKeta is below 60
        ' or the number is not above gint自動伝票番号.
        If gintDataKeta < 60 Or mudtKey.intDENP <= gint自動伝票番号 Then
            gobjCommDB.pfcGetSirtzSEQ_999()
            mudtKey.intDENP = gobjCommDB.mintSirtzSEQ_999
        End If

        gobjSITZ.mudtKey = mudtKey
        Dim i As Integer
        With gobjSITZ
            .mintTNMTNO = gintIni端末                                       ' この処理で使用する端末番号をセットする
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            .mintM_udt_Max = UBound(gobjSITZ.mudtM)                         ' 明細数
            .mintMB_udt_Max = UBound(gobjSITZ.mudtMB)                       ' バラ数
        End With

        ' Up to three insert attempts, with a 5000 ms pause between them. Exit For leaves i
        ' holding the attempt count that the log reports.
        For i = 1 To 3
            fnc返品_1伝票_Insert = gobjSITZ.FncSITZ_Insert_Syori()
            If fnc返品_1伝票_Insert = True Or i = 3 Then Exit For
            Thread.Sleep(5000)
        Next

        If fnc返品_1伝票_Insert = True Then
            ' Only a successful insert flags the source records and records the key in
            ' glstKey_SITZ. A failure instead adds the detail line count to gint書込失敗件数.
            fncReWriteFlg_C(mlstRecNum)
            glstKey_SITZ.Add(gobjSITZ.mudtKey)
        Else
            gint書込失敗件数 += gobjSITZ.mintM_udt_Max
        End If

        subPutLog("返品Insert Ret=" & fnc返品_1伝票_Insert.ToString & _
                  "  リトライ回数=" & i.ToString & "  明細件数=" & gobjSITZ.mintM_udt_Max.ToString & "  バラ件数=" & gobjSITZ.mintMB_udt_Max.ToString)
        ' The lists are cleared after a failure too, so failed rows are not carried into the next
        ' slip.
        subClearT()
        subClear返品()

    End Function

    ''' <summary>全クリア</summary>
    Public Sub subClear返品()
        ' Clears the detail, component and record-number lists. mudtKey is left as it is until the
        ' next fncAdd返品明細 rewrites it.
        If mlstM IsNot Nothing Then mlstM.Clear()
        If mlstBara IsNot Nothing Then mlstBara.Clear()
        If mlstRecNum IsNot Nothing Then mlstRecNum.Clear()

    End Sub

End Module
