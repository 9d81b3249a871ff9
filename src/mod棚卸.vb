' Turns imported inventory-count rows into one slip and writes it to the database. fncAdd棚卸明細 is
' called once per row. It builds a detail line from the row and the product record, and lets
' imported cost and selling prices replace the master prices. For a set product it has fncAdd棚卸バラ
' expand the components from the set master into child lines. The key, parent lines, child lines
' and source record numbers collect in module state until fnc棚卸_1伝票_Insert copies them into
' gobjTNATZ, inserts them with retries and records the slip key. MakeMonitorTanaSQL builds a query
' that reads back the parent lines of such keys together with their product names.
Option Explicit On

'**********************************************************************************
'　【　機能　】
'　　競合は発生しない前提で棚卸Insert処理を行う
'　　セット商品はマスタを検索して子を取得しバラ明細を作成する
'**********************************************************************************
''' <summary>
''' Holds the lines of one slip in module-level lists between calls to fncAdd棚卸明細 and
''' fnc棚卸_1伝票_Insert, which always empties them whether the insert succeeds or fails.
''' </summary>
Module mod棚卸

    ''' <summary>
    ''' Keys of slips inserted successfully, appended by fnc棚卸_1伝票_Insert in insert order. Its
    ''' element type matches the list MakeMonitorTanaSQL takes, and nothing in this module clears
    ''' it.
    ''' </summary>
    Public glstKey_TANA As New List(Of clsTNAT.ClsTNAT.Data_Key)

    'Insert Head情報(親分)
    Dim mudtKey As clsTNAT.ClsTNAT.Data_Key

    ''' <summary>
    ''' Parent detail lines in the order added. Each line's intLine equals its 1-based position,
    ''' because it is taken from the count just before Add and zero-quantity lines are never added.
    ''' </summary>
    Dim mlstM As New List(Of clsTNAT.ClsTNAT.Data_M)
    ''' <summary>
    ''' Child lines of set products. Each carries its parent's intLine and its set master row number
    ''' in intBGYO.
    ''' </summary>
    Dim mlstBara As New List(Of clsTNAT.ClsTNAT.Data_M)
    ''' <summary>
    ''' Import record numbers (glngNowRecNum) of every accepted row, including zero-quantity rows
    ''' left out of mlstM. They are handed to fncReWriteFlg_C only after a successful insert.
    ''' </summary>
    Dim mlstRecNum As New List(Of Long)

    ''' <summary>
    ''' 棚卸明細追加処理
    ''' </summary>
    ''' <param name="strRowData">取込時データレコード値</param>
    ''' <param name="udtSYOHN">JANから取得した商品情報</param>
    ''' <param name="int行番号">取込用項目行番号</param>
    ''' <param name="intJAN_Flag">JANセットフラグ</param>
    ''' <param name="intErrField">入力エラー対象(作成時のみ-1)</param>
    ''' <returns>0以下は取込中止のリターンコード</returns>
    ''' <remarks></remarks>
    Public Function fncAdd棚卸明細(ByVal strRowData() As String, _
                                    ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, _
                                    ByVal int行番号 As Integer, _
                                    ByVal intJAN_Flag As Integer, _
                                    ByVal intErrField As Integer) As Integer

        Dim udtM As New clsTNAT.ClsTNAT.Data_M
        Dim intSKUBN As Integer = 1
        Dim intRet As Integer

        intRet = 0

        '2011/07/29 Add Start
        Dim decDKIN As Decimal = 0    '打消時原単価
        Dim decUKIN As Decimal = 0    '打消時売単価
        ' A non-numeric or empty price field leaves 0 here, and the checks further down treat 0 as
        ' no override, so the master price stands.
        If IsNumeric(strRowData(HtFldNum.原価)) = True Then    'IsNumericでチェック
            decDKIN = CDec(strRowData(HtFldNum.原価))
        End If

        If IsNumeric(strRowData(HtFldNum.売価)) = True Then    'IsNumericでチェック
            decUKIN = CDec(strRowData(HtFldNum.売価))
        End If
        '2011/07/29 Add End

        'Key用項目の設定
        mudtKey.intKAISYA = gintIni会社
        ' 店番, 担当, 汎用 and 数量 are converted without a numeric check, so the row must carry numbers
        ' there or CInt/CLng/CDec raise an exception. Only 号機 has a fallback, to terminal 1.
        mudtKey.intTENPO = CInt(strRowData(HtFldNum.店番))
        If IsNumeric(strRowData(HtFldNum.号機)) Then
            mudtKey.intHTNO = CInt(strRowData(HtFldNum.号機))
        Else
            mudtKey.intHTNO = 1         '2011/09/29 Add
        End If
        ' DENP is always 0 and KUBN always 1. Each call rewrites mudtKey, so the slip is inserted
        ' under the store and terminal of the last row added before fnc棚卸_1伝票_Insert.
        mudtKey.intDENP = 0
        mudtKey.intKUBN = intSKUBN
        ' The person in charge is set on gobjTNATZ as well as on each line, and as with the key,
        ' the last row added wins.
        gobjTNATZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))

        '----------------------------------------
        '明細用項目の設定
        '----------------------------------------
        udtM.intLine = (mlstM.Count + 1)
        udtM.intMKUBN = udtSYOHN.mintSETKUB
        udtM.intGYO = int行番号
        udtM.intBGYO = 0
        udtM.intSDATE = gintPC処理日
        ' A 6-digit time is taken as is, and a 4-digit one gets seconds "00" appended, e.g. "0930"
        ' becomes 93000. Any other length leaves intSTIME at its initial value.
        If strRowData(HtFldNum.時刻).Length = 6 Then
            udtM.intSTIME = CInt(strRowData(HtFldNum.時刻))
        ElseIf strRowData(HtFldNum.時刻).Length = 4 Then
            udtM.intSTIME = CInt(strRowData(HtFldNum.時刻) & "00")
        End If
        udtM.intTANA = CInt(strRowData(HtFldNum.汎用))
        udtM.lngTANTO = CLng(strRowData(HtFldNum.担当))
        udtM.intSIIRE = udtSYOHN.mintSIIRE
        udtM.intMAKER = udtSYOHN.mintMAKER
        udtM.intBUMON = udtSYOHN.mintBUMON
        udtM.lngJAN = udtSYOHN.mlngCD
        udtM.intITAK = udtSYOHN.mintITAK
        udtM.intTAXKUBN = udtSYOHN.mintSIRTAX
        udtM.decKOSU = CDec(strRowData(HtFldNum.数量))   '2011/04/05

        '金額の設定----------------------------------------
        '原単価
        udtM.decDKIN = udtSYOHN.mdecDKIN
        udtM.decDKINS = udtSYOHN.mdecDKINS

        '売単価
        udtM.decUKIN = udtSYOHN.mdecUKIN
        udtM.decUKINS = udtSYOHN.mdecUKINS

        '2011/07/29 Add Start
        '取込データが入力されている時はオーバーライドする
        If 0 < decDKIN Then '原単価
            ' Tax class 2 uses the imported cost for both net and gross. Otherwise the imported
            ' cost is first taken as net and the gross is computed. For tax class 1 this is then
            ' redone the other way: the imported cost is treated as gross and the net is derived.
            ' Both conversions use the line's department and the processing date.
            If udtSYOHN.mintSIRTAX = 2 Then
                udtM.decDKIN = decDKIN
                udtM.decDKINS = decDKIN
            Else
                udtM.decDKIN = decDKIN
                udtM.decDKINS = fncGet税込額(udtM.decDKIN, gint端数処理, udtM.intBUMON, gintPC処理日)

                If udtM.intTAXKUBN = 1 Then
                    udtM.decDKINS = decDKIN
                    udtM.decDKIN = fncGet税抜額(udtM.decDKINS, gint端数処理, udtM.intBUMON, gintPC処理日)
                End If
            End If
        End If

        ' Selling price follows the cost logic with the opposite default. Outside tax class 2, the
        ' imported price is taken as gross and the net is derived, unless gintHT売価税種別 is 1, in
        ' which case it is net and the gross is derived.
        If 0 < decUKIN Then '売単価
            If udtSYOHN.mintSIRTAX = 2 Then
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
        '2011/07/29 Add End

        '小計の設定----------------------------------------
        '原価小計
        udtM.decDKEI = fncRound(udtM.decDKIN * udtM.decKOSU, 0, gintRound棚卸_原価)
        ' Each subtotal is unit price times quantity, rounded to 0 decimals in the configured
        ' mode, e.g. 98.5 × 3 = 295.5 becomes 295 or 296 depending on gintRound棚卸_原価. Net and
        ' gross are rounded separately.
        udtM.decDKEIS = fncRound(udtM.decDKINS * udtM.decKOSU, 0, gintRound棚卸_原価)

        '売価小計
        udtM.decUKEI = fncRound(udtM.decUKIN * udtM.decKOSU, 0, gintRound棚卸_売価)
        udtM.decUKEIS = fncRound(udtM.decUKINS * udtM.decKOSU, 0, gintRound棚卸_売価)

        udtM.intSKUBN = 1

        ' A nonzero error field prevents a set product from being expanded below.
        udtM.intTNAERR = intErrField        '入力エラー対象

        '2009/06/29 項目追加 ----->>>>>
        udtM.strHINBAN = udtSYOHN.mstrHINBAN   '商品品番
        udtM.intCOLONO = udtSYOHN.mintCOLONO   'カラー
        udtM.intSIZENO = udtSYOHN.mintSIZENO   'サイズ
        '2011/08/29 Start Add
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
        '2011/08/29 End Add

        udtM.intJAN_Flag = intJAN_Flag      ' JANセット

        udtM.strNAME = udtSYOHN.mstrNM

        'カラー名称（漢字名）はシステムデバック使用後に仮名名称にするかに変更
        '2011/03/08 ADD START
        If gblnColorNameType = True Then
            udtM.strCOLONAME = udtSYOHN.mstrCOLOR
        Else
            ' When the flag is off, the name comes from the color table by number and is cut to 10
            ' bytes. The size name below follows the same rule.
            udtM.strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, udtSYOHN.mintCOLONO)
            udtM.strCOLONAME = fncTrimByteSize(udtM.strCOLONAME, 10)
        End If

        'サイズ（漢字名）はシステムデバック使用後に仮名名称にするかに変更
        '2011/03/08 ADD START
        If gblnSizeNameType = True Then
            udtM.strSIZENAME = udtSYOHN.mstrSSIZE
        Else
            udtM.strSIZENAME = fncGetNM_MyTable(gdtbSIZE, udtSYOHN.mintSIZENO)
            udtM.strSIZENAME = fncTrimByteSize(udtM.strSIZENAME, 10)
        End If
        '2009/06/29 項目追加 <<<<<-----


        '2013/11/07 計上日、納品日用に下記3件の項目補完 (返品取込でも補完がされていないバグがあったため仮対応)
        udtM.intSIRTAX = udtSYOHN.mintSIRTAX
        udtM.intSSDATE = udtSYOHN.mintSSDATE   '商品開始日
        udtM.intESDATE = udtSYOHN.mintESDATE   '商品終了日

        '2015/04/30 Add Start
        udtM.intHINBAN_N = udtSYOHN.mintHINBAN_N
        udtM.intCOLOR_N = udtSYOHN.mintCOLOR_N
        '2015/04/30 Add End


        'セット商品はバラ明細も追加する
        If udtSYOHN.mintSETKUB = 1 AndAlso _
            udtM.intTNAERR = 0 AndAlso udtM.decKOSU <> 0 Then

            ' Only an error-free set parent with a nonzero quantity is expanded. The parent line
            ' is passed by value, and its already fixed intLine is copied onto the child lines.
            intRet = fncAdd棚卸バラ(udtM, udtSYOHN)

            'SET商品で個数を取得できなかった場合、SET商品として取込ません
            '2010/06/24 ----->>>>>
            If intRet <= 0 Then
                ' When the set master yields no component rows, the line is kept as an ordinary
                ' item (intMKUBN 0) and the return code is reset to 0, so the row is still
                ' imported.
                udtM.intMKUBN = 0
                intRet = 0
            End If
            '2010/06/24  <<<<<-----

        End If

        If 0 <= intRet Or gblnErrOK = True Then
            'ヘッダーをキーに発生したエラーは登録対象外なり→他項目は現状通り取込む
            '2010/06/24 ----->>>>>
            '個数が０の場合は対象外となる、ジャーナルにはエラーコード(1306 $000001行目の入力個数が０です。登録除外とします。)を出力し、
            '取込データ内容(LOG)を出力する
            If udtM.decKOSU <> 0 Then
                ' A zero quantity drops the line, but the record number below is still collected,
                ' so that row is passed on with the rest of the slip.
                mlstM.Add(udtM)
            End If
            '2010/06/24 <<<<<-----

            mlstRecNum.Add(glngNowRecNum)

        End If

        ' Returns 0 for an ordinary line, or the number of set components when a set was expanded.
        fncAdd棚卸明細 = intRet

    End Function

    ''' <summary>
    ''' 棚卸(セット商品の)バラ明細追加処理
    ''' </summary>
    ''' <param name="udtM">棚卸バラ明細データ</param>
    ''' <param name="udtSYOHN">JANから取得した商品情報</param>
    ''' <returns>0以下は取込中止のリターンコード</returns>
    ''' <remarks></remarks>
    Private Function fncAdd棚卸バラ(ByVal udtM As clsTNAT.ClsTNAT.Data_M, _
                                    ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer

        ' Stays True, so the Or below adds a child line for every set master row even when the
        ' product lookup returns False.
        Dim blnAddBara As Boolean = True
        Dim blnRet As Boolean
        Dim intLOOP As Integer
        Dim intCNT As Integer
        Dim udtMB As New clsTNAT.ClsTNAT.Data_M

        intLOOP = 0

        ' The set master is searched by the parent's company, store and JAN. With
        ' gintSyohnTenpoLock = 1 the store is set to 0.
        With gobjSETMF
            .mintKaisya = udtSYOHN.mintKAISYA
            .mintTenpo = udtSYOHN.mintTENPO
            .mlngCd = udtSYOHN.mlngCD

            '2011/04/04 ADD START
            '店舗でロック
            If gintSyohnTenpoLock = 1 Then
                .mintTenpo = 0
            End If
            '2011/04/04 ADD   END
        End With

        ' fncGetAll returns the number of component rows, which are read from mudtSETMF at indices
        ' 1 to intCNT. A count of 0 or less returns at once with nothing added, and the caller
        ' then treats the line as a non-set item.
        intCNT = gobjSETMF.fncGetAll

        If intCNT <= 0 Then Return intCNT

        For intLOOP = 1 To intCNT
            'クリア
            gobjSYOHN.sub商品_Clear_All()

            '親商品SETキー入力
            With gobjSYOHN.mudtSYOHN(0)
                ' Each component is looked up in the product master by its own JAN under the
                ' parent's store.
                .mintKAISYA = gintIni会社
                .mintTENPO = udtSYOHN.mintTENPO
                .mlngCD = gobjSETMF.mudtSETMF(intLOOP).mlngJAN

            End With

            '商品を検索する
            blnRet = gobjSYOHN.fnc商品_get()

            If blnRet = True Or blnAddBara = True Then

                With udtMB
                    '名称の設定
                    .intLine = udtM.intLine         '親のLineをセット
                    .intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB       '0:単品 1:親 2:子
                    .intGYO = udtM.intGYO
                    .intBGYO = gobjSETMF.mudtSETMF(intLOOP).mintGYO
                    .intSDATE = udtM.intSDATE
                    .intSTIME = udtM.intSTIME
                    .intTANA = udtM.intTANA
                    .lngTANTO = udtM.lngTANTO
                    .intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE
                    .intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                    .intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
                    .lngJAN = gobjSETMF.mudtSETMF(intLOOP).mlngJAN
                    .intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                    .intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX

                    '数量の設定     
                    .decKOSU = gobjSETMF.mudtSETMF(intLOOP).mdecKOSU * udtM.decKOSU

                    '単価の設定
                    '原単価
                    .decDKIN = gobjSETMF.mudtSETMF(intLOOP).mdecDKIN
                    ' Unit prices come from the set master row, not from the component's product
                    ' record. The quantity above is component quantity times parent quantity, e.g.
                    ' 2 per set × 3 sets = 6.
                    .decDKINS = gobjSETMF.mudtSETMF(intLOOP).mdecDKINS

                    '売単価
                    .decUKIN = gobjSETMF.mudtSETMF(intLOOP).mdecUKIN
                    .decUKINS = gobjSETMF.mudtSETMF(intLOOP).mdecUKINS

                    '小計の設定
                    '原価小計
                    .decDKEI = fncRound(.decDKIN * .decKOSU, 0, gintRound棚卸_原価)
                    ' Child subtotals use the same rounding modes as parent lines.
                    .decDKEIS = fncRound(.decDKINS * .decKOSU, 0, gintRound棚卸_原価)

                    '売価小計                
                    .decUKEI = fncRound(.decUKIN * .decKOSU, 0, gintRound棚卸_売価)
                    .decUKEIS = fncRound(.decUKINS * .decKOSU, 0, gintRound棚卸_売価)

                    .intSKUBN = 1

                    .intTNAERR = 0                  '入力エラー対象
                    ' Tax class 9 is replaced by the department master's tax class, and stays 9 if
                    ' the department is not found.
                    If .intTAXKUBN = 9 Then '部門税区分
                        ' A fresh one-element array is assigned, so the department lookup starts
                        ' from a default record.
                        gobjBUMON.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
                        gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
                        gobjBUMON.mudtBUMON(0).mintCD = .intBUMON
                        If gobjBUMON.fnc部門_get = True Then
                            .intTAXKUBN = gobjBUMON.mudtBUMON(0).mintSIRTAX    '2012/02/06 Add 金額が出ない問題(SET警告問題)に伴い追加
                        End If
                    End If
                    '------------------------------------
                    '2009/06/29 項目追加 ----->>>>>
                    .strHINBAN = gobjSYOHN.mudtSYOHN(0).mstrHINBAN   '商品品番
                    .intCOLONO = gobjSYOHN.mudtSYOHN(0).mintCOLONO   'カラー
                    .intSIZENO = gobjSYOHN.mudtSYOHN(0).mintSIZENO   'サイズ

                    '2011/08/29 Start Add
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
                    '2011/08/29 End Add

                    .intJAN_Flag = 0        ' NORMAL

                    .strNAME = gobjSYOHN.mudtSYOHN(0).mstrNM

                    'カラー名称（漢字名）はシステムデバック使用後に仮名名称にするかに変更
                    '2011/03/08 ADD START
                    If gblnColorNameType = True Then
                        .strCOLONAME = gobjSYOHN.mudtSYOHN(0).mstrCOLOR
                    Else
                        .strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, gobjSYOHN.mudtSYOHN(0).mintCOLONO)
                        .strCOLONAME = fncTrimByteSize(.strCOLONAME, 10)
                    End If

                    'サイズ（漢字名）はシステムデバック使用後に仮名名称にするかに変更
                    '2011/03/08 ADD START
                    If gblnSizeNameType = True Then
                        .strSIZENAME = gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                    Else
                        .strSIZENAME = fncGetNM_MyTable(gdtbSIZE, gobjSYOHN.mudtSYOHN(0).mintSIZENO)
                        .strSIZENAME = fncTrimByteSize(.strSIZENAME, 10)
                    End If

                    '2013/11/07 計上日、納品日用に下記3件の項目補完 (返品取込でも補完がされていないバグがあったため仮対応)
                    .intSIRTAX = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                    .intSSDATE = gobjSYOHN.mudtSYOHN(0).mintSSDATE   '商品開始日
                    .intESDATE = gobjSYOHN.mudtSYOHN(0).mintESDATE   '商品終了日
                    '2015/04/30 Add Start
                    .intHINBAN_N = gobjSYOHN.mudtSYOHN(0).mintHINBAN_N
                    .intCOLOR_N = gobjSYOHN.mudtSYOHN(0).mintCOLOR_N
                    '2015/04/30 Add End
                    '2009/06/29 項目追加 <<<<<-----
                    mlstBara.Add(udtMB)
                End With

            End If

        Next

        ' Returns the number of set master rows, which equals the number of child lines added.
        Return intCNT

    End Function

#Region "棚卸明細Insert"

    ''' <summary>
    ''' 棚卸データＩｎｓｅｒｔ
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>振替伝票発生時はそのデータまでの受信データをInsert</remarks>
    Public Function fnc棚卸_1伝票_Insert() As Boolean

        Dim blnRet As Boolean = False
        Dim intRetryCount As Integer
        ' Arrays are sized one past the list count and filled from index 1, so element 0 stays
        ' empty and the lines sit at 1..Count. For example, 3 lines give length 4 and a max of 3.
        ReDim gobjTNATZ.mudtM(mlstM.Count)
        ReDim gobjTNATZ.mudtMB(mlstBara.Count)
        mlstM.CopyTo(gobjTNATZ.mudtM, 1)
        mlstBara.CopyTo(gobjTNATZ.mudtMB, 1)

        gobjTNATZ.mudtKey = mudtKey
        gobjTNATZ.mintTNMTNO = gintIni端末
        gobjTNATZ.mintKaisya = gintIni会社
        gobjTNATZ.mstrPGMID = gstrPGMID
        gobjTNATZ.mintM_udt_Max = gobjTNATZ.mudtM.Length - 1
        gobjTNATZ.mintMB_udt_Max = gobjTNATZ.mudtMB.Length - 1

        'リトライしてみる
        intRetryCount = 1

        ' Makes up to three attempts, with a 5-second wait after the first and second failures.
        ' intRetryCount ends as the number of attempts made (1 to 3), and that is the value
        ' logged.
        Do
            blnRet = gobjTNATZ.FncTNATZ_Insert_Syori()

            If blnRet = True Or intRetryCount = 3 Then
                '成功したときかリトライオーバーの場合は終了
                Exit Do
            Else
                System.Threading.Thread.Sleep(5000) 'WAIT
            End If

            intRetryCount += 1

        Loop While intRetryCount <= 3

        ' mlstRecNum reaches fncReWriteFlg_C only on success, so a failed slip's records are left
        ' as they were.
        If blnRet = True Then
            '更新処理
            fncReWriteFlg_C(mlstRecNum)

            ' The key is read back from gobjTNATZ after the insert rather than taken from mudtKey.
            glstKey_TANA.Add(gobjTNATZ.mudtKey)

        Else
            ' On failure, the counter grows by the number of parent lines. Child lines and
            ' zero-quantity rows are not counted.
            gint書込失敗件数 = gint書込失敗件数 + gobjTNATZ.mintM_udt_Max
        End If
        subPutLog("棚卸Insert Ret=" & blnRet.ToString & "  リトライ回数=" & intRetryCount.ToString & _
                    "  明細件数=" & gobjTNATZ.mintM_udt_Max.ToString & "  バラ件数=" & gobjTNATZ.mintMB_udt_Max.ToString)

        subClear棚卸()
        Return blnRet

    End Function

    ''' <summary>
    ''' 棚卸データ クリア
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub subClear棚卸()

        ' mudtKey is not reset here; the next fncAdd棚卸明細 call overwrites it.
        If Not (mlstM Is Nothing) Then
            mlstM.Clear()
        End If

        If Not (mlstBara Is Nothing) Then
            mlstBara.Clear()
        End If

        If Not (mlstRecNum Is Nothing) Then
            mlstRecNum.Clear()
        End If

    End Sub

#End Region

#Region "モニタリング用SQL"
    ''' <summary>
    ''' Builds an Oracle query for the parent lines of the given slip keys, with the product name
    ''' joined on. The key values are integers and are inserted directly into the text.
    ''' </summary>
    Public Function MakeMonitorTanaSQL(ByVal lstKey As List(Of clsTNAT.ClsTNAT.Data_Key)) As String

        Dim strSQL As String = ""

        Dim intHTNO() As Integer
        Dim intTENPO() As Integer
        Dim intSEQ() As Integer

        ' The caller must pass at least one key; an empty list produces an empty key condition.
        ReDim intHTNO(lstKey.Count - 1)
        ReDim intTENPO(lstKey.Count - 1)
        ReDim intSEQ(lstKey.Count - 1)

        '件数分ループ
        Dim i As Integer
        For i = 0 To lstKey.Count - 1
            intHTNO(i) = lstKey(i).intHTNO
            intTENPO(i) = lstKey(i).intTENPO
            intSEQ(i) = lstKey(i).intSEQ
        Next

        strSQL &= " SELECT "

        '-----------------------------
        '発生_明細
        '-----------------------------
        strSQL &= "   coalesce(A.TENPO   ,0 ) as TENPO  "
        strSQL &= "  ,coalesce(A.BUMON   ,0 ) as BUMON  "
        strSQL &= "  ,coalesce(A.MAKER   ,0 ) as MAKER  "
        strSQL &= "  ,coalesce(A.SDATE   ,0 ) as SDATE  "
        strSQL &= "  ,coalesce(A.DENP    ,0 ) as DENP   "
        strSQL &= "  ,coalesce(A.SEQ     ,0 ) as SEQ    "
        strSQL &= "  ,coalesce(A.HTNO    ,0 ) as HTNO "
        strSQL &= "  ,coalesce(A.GYO     ,0 ) as GYO    "
        strSQL &= "  ,coalesce(A.JAN     ,0 ) as JAN    "
        strSQL &= "  ,coalesce(B.NM     ,' ') as JAN_NM "
        strSQL &= "  ,coalesce(A.KOSU    ,0 ) as KOSU   "
        strSQL &= "  ,coalesce(A.DKIN    ,0 ) as DKIN   "
        strSQL &= "  ,coalesce(A.UKIN    ,0 ) as UKIN   "
        strSQL &= "  ,coalesce(A.UKINS   ,0 ) as UKINS  "
        strSQL &= "  ,coalesce(A.DKEI    ,0 ) as DKEI   "
        strSQL &= "  ,coalesce(A.UKEI    ,0 ) as UKEI   "
        strSQL &= "  ,coalesce(A.UKEIS   ,0 ) as UKEIS  "
        strSQL &= "  ,coalesce(A.TANA    ,0 ) as TANA "
        strSQL &= "  ,coalesce(A.TANTO   ,0 ) as TANTO "
        strSQL &= "  ,coalesce(A.TNAERR  ,0 ) as TNAERR "

        '2009/07/29 項目追加 ----->>>>>
        strSQL &= "  ,coalesce(A.HINBAN ,' ') as HINBAN "
        strSQL &= "  ,coalesce(A.COLONO  ,0 ) as COLONO "
        strSQL &= "  ,coalesce(A.SIZENO  ,0 ) as SIZENO "

        '2011/08/29 Start Add
        strSQL &= "  ,coalesce(A.KISETU  ,0 ) as KISETU "
        '2011/08/29 End Add

        strSQL &= "  ,coalesce(A.COLOR , ' ') as COLOR  "          ''カラー名称(漢字)
        strSQL &= "  ,coalesce(A.SSIZE , ' ') as SSIZE  "          ''サイズ名称(漢字)

        ' Comma join in which the (+) markers below make SYOHN the optional side. Lines whose JAN
        ' has no product record still appear, with JAN_NM blank.
        strSQL &= " FROM TNATZ A, SYOHN B"

        strSQL &= " WHERE "
        strSQL &= "      A.KAISYA = " & gintIni会社
        ' Rows are matched on the exact keys (terminal, store and sequence of one key together).
        strSQL &= "  AND ( " & String.Join(" OR ", Enumerable.Range(0, lstKey.Count).Select(Function(j) _
            "(A.HTNO = " & intHTNO(j) & " AND A.TENPO = " & intTENPO(j) & " AND A.SEQ = " & intSEQ(j) & ")")) & " )"
        ' Parent lines are built with intBGYO 0, and this filter keeps only those.
        strSQL &= "  AND A.BGYO = 0 "

        strSQL &= "  AND A.KAISYA = B.KAISYA(+)"

        '店舗でロック
        If gintSyohnTenpoLock = 1 Then
            ' With the store lock, product names come from store 0, matching the set master lookup
            ' in fncAdd棚卸バラ.
            strSQL &= "  AND 0 = B.TENPO(+)"
        Else
            strSQL &= "  AND A.TENPO  = B.TENPO(+)"
        End If

        strSQL &= "  AND A.JAN    = B.CD(+)"

        strSQL &= " ORDER BY A.TENPO, A.SEQ, A.GYO "

        Return strSQL

    End Function
#End Region

End Module
