''' <summary>
''' Builds one disposal slip from CSV rows and inserts it. Each call to fncAdd廃棄明細 turns one row and
''' its product record into a detail line, and pack products are also split into component lines by
''' fncAdd廃棄バラ. The slip key, the detail list, the component list and the source record numbers are
''' kept at module level and grow across calls. fnc廃棄_1伝票_Insert copies them into gobjIDOTZ, inserts
''' with up to three attempts, marks the source records on success and empties every list through
''' subClear廃棄. All rows of a slip must therefore be added before the insert, and the key reflects
''' the last row added.
''' </summary>
Module mod廃棄

    ''' <summary>
    ''' Overwritten by every added row, so the store, delivery date and other key fields of the last
    ''' row define the whole slip.
    ''' </summary>
    Private mudtKey As clsIDOT.ClsIDOT.Data_Key
    Private mlstM As New List(Of clsIDOT.ClsIDOT.Data_M)
    Private mlstBara As New List(Of clsIDOT.ClsIDOT.Data_M)
    ''' <summary>
    ''' Record numbers of accepted rows, handed to fncReWriteFlg_C after a successful insert; a row
    ''' with quantity zero still adds its number here even though no detail line is stored.
    ''' </summary>
    Private mlstRecNum As New List(Of Long)


    ''' <summary>
    ''' Returns 0 for a non-pack row, otherwise the value from fncAdd廃棄バラ (member count, or zero or
    ''' less); the detail is kept when that value is not negative or gblnErrOK is set.
    ''' </summary>
    Public Function fncAdd廃棄明細(ByVal strRowData() As String, ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, ByVal int行番号 As Integer, ByVal intErrField As Integer) As Integer

        Dim udtM As clsIDOT.ClsIDOT.Data_M = Nothing
        Dim intRet As Integer = 0

        'CSVより得るパラメータを定義
        Const TNAT_CD As Integer = 11
        Const KOSU As Integer = 5

        Dim intKUBN As Integer = 11
        Dim intTNATCD As Integer = 1
        Dim intSKUBN As Integer = 1 '商品区分
        Dim intZKOSIN As Integer = 0 '残高更新区分
        Dim intNDATE As Integer = 0 '入荷日
        Dim intChk As Integer = 0

        Dim dec単価 As Decimal = Decimal.Zero
        Dim dec売単価 As Decimal = Decimal.Zero

        ' Column 11 holds the cost price and column 12 the selling price; a non-numeric value
        ' leaves zero, which later means "keep the product master prices".
        If IsNumeric(strRowData(TNAT_CD)) Then dec単価 = CDec(strRowData(TNAT_CD))
        If IsNumeric(strRowData(TNAT_CD + 1)) Then dec売単価 = CDec(strRowData(TNAT_CD + 1))

        '伝票Keyに現在の会社・日付を設定
        mudtKey.intKAISYA = gintIni会社
        mudtKey.intS_DATE = gintPC処理日

        '伝票Keyに「店舗」：ＣＳＶ店舗、「相手店舗」：ＣＳＶ店舗 を設定
        mudtKey.intTENPO = CInt(strRowData(HtFldNum.店番))
        mudtKey.intATEN = CInt(strRowData(HtFldNum.店番))

        '伝票Keyのその他のフィールドに値を設定
        mudtKey.intKUBN = intKUBN           '区分
        ' The date column is prefixed with "20" before conversion, so a value carrying a two-digit
        ' year gains the century digits.
        mudtKey.intDDATE = CInt("20" & strRowData(HtFldNum.日付)) 'デリバリ－日付
        mudtKey.intDENP = 0                 '伝票№

        'ヘッダー項目に値を設定
        gobjIDOTZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))

        '明細へ代入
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

        udtM.decKOSU = CDec(strRowData(KOSU)) '個数
        udtM.decDKIN = udtSYOHN.mdecDKIN
        udtM.decDKINS = udtSYOHN.mdecDKINS
        udtM.decUKIN = udtSYOHN.mdecUKIN
        udtM.decUKINS = udtSYOHN.mdecUKINS
        ' Cost override: for tax class 2 the CSV price fills both fields. Otherwise it is first
        ' taken as tax-exclusive and the inclusive price is derived. Tax class 1 then reverses
        ' this, taking it as tax-inclusive and deriving the exclusive price.
        If dec単価 > 0 Then
            If udtM.intTAXKUBN = 2 Then
                udtM.decDKIN = dec単価
                udtM.decDKINS = dec単価
            Else
                udtM.decDKIN = dec単価
                udtM.decDKINS = fncGet税込額(udtM.decDKIN, gint端数処理, udtM.intBUMON, gintPC処理日)
                If udtM.intTAXKUBN = 1 Then
                    udtM.decDKINS = dec単価
                    udtM.decDKIN = fncGet税抜額(udtM.decDKINS, gint端数処理, udtM.intBUMON, gintPC処理日)
                End If
            End If
        End If
        ' Selling override: by default the CSV price is tax-inclusive and the exclusive price is
        ' derived. When gintHT売価税種別 is 1 it is treated as exclusive instead, except under tax
        ' class 2, where both fields take the CSV price.
        If dec売単価 > 0 Then
            If udtM.intTAXKUBN = 2 Then
                udtM.decUKIN = dec売単価
                udtM.decUKINS = dec売単価
            Else
                udtM.decUKINS = dec売単価
                udtM.decUKIN = fncGet税抜額(udtM.decUKINS, gint端数処理, udtM.intBUMON, gintPC処理日)
                If gintHT売価税種別 = 1 Then
                    udtM.decUKIN = dec売単価
                    udtM.decUKINS = fncGet税込額(udtM.decUKIN, gint端数処理, udtM.intBUMON, gintPC処理日)
                End If
            End If
        End If

        ' Line totals are unit price times quantity rounded to whole units with the cost or
        ' selling rounding mode; e.g. 105.5 × 3 = 316.5 becomes 316 or 317 depending on that mode.
        udtM.decDKEI = fncRound(udtM.decDKIN * udtM.decKOSU, 0, gintRound移動_原価)
        udtM.decDKEIS = fncRound(udtM.decDKINS * udtM.decKOSU, 0, gintRound移動_原価)
        udtM.decUKEI = fncRound(udtM.decUKIN * udtM.decKOSU, 0, gintRound移動_売価)
        udtM.decUKEIS = fncRound(udtM.decUKINS * udtM.decKOSU, 0, gintRound移動_売価)
        udtM.intFRKUBN = intTNATCD
        udtM.intSKUBN = intSKUBN
        udtM.strMEMO = ""
        udtM.intZKOSIN = intZKOSIN
        udtM.intNDATE = intNDATE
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
        udtM.strNAME = udtSYOHN.mstrNM

        If gblnColorNameType = True Then
            '300:カラー名称型
            udtM.strCOLONAME = udtSYOHN.mstrCOLOR
        Else
            'カラーマスタのカラー名称型
            udtM.strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, udtSYOHN.mintCOLONO)
            '（１０バイト以上の場合は、１１バイト目以降を削除する）
            udtM.strCOLONAME = fncTrimByteSize(udtM.strCOLONAME, 10)
        End If
        If gblnSizeNameType = True Then
            '301:サイズカナ名称型
            udtM.strSIZENAME = udtSYOHN.mstrSSIZE
        Else
            'サイズマスタのサイズ名型
            udtM.strSIZENAME = fncGetNM_MyTable(gdtbSIZE, gobjSYOHN.mudtSYOHN(0).mintSIZENO)
            '（１０バイト以上の場合は、１１バイト目以降を削除する）
            udtM.strSIZENAME = fncTrimByteSize(udtM.strSIZENAME, 10)
        End If

        udtM.intSIRTAX = udtSYOHN.mintSIRTAX
        udtM.intHINBAN_N = udtSYOHN.mintHINBAN_N
        udtM.intCOLOR_N = udtSYOHN.mintCOLOR_N
        udtM.intJAN_Out_Flag = 0
        udtM.intJAN_In_Flag = 0

        ' intChk is never changed from 0 here, so only intErrField decides; a non-zero value marks
        ' the line with the error code 99999999.
        If intErrField = 0 And intChk = 0 Then
            udtM.intERR = 0
        Else
            udtM.intERR = 99999999
        End If

        'パックの場合は、単品に分解
        If udtSYOHN.mintSETKUB = 1 Then

            ' Only error-free lines with a non-zero quantity are split. A result of 0 means the
            ' set master had no members, so the line is reset to a single-item line. A negative
            ' result blocks storing the detail unless gblnErrOK is set.
            If udtM.intERR = 0 AndAlso udtM.decKOSU <> 0 Then
                intRet = fncAdd廃棄バラ(udtM, udtSYOHN)
                If intRet = 0 Then
                    udtM.intMKUBN = 0
                End If
            End If
        End If

        If 0 <= intRet Or gblnErrOK = True Then
            ' Zero-quantity rows add no detail but still record their source record number.
            If udtM.decKOSU <> 0 Then mlstM.Add(udtM)
            mlstRecNum.Add(glngNowRecNum)
        End If

        fncAdd廃棄明細 = intRet

    End Function
    ''' <summary>
    ''' Loads the set master for the pack (store 0 when gintSyohnTenpoLock is 1) and builds one
    ''' component line per member into mlstBara. Returns the member count, or the non-positive
    ''' fncGetAll result unchanged.
    ''' </summary>
    Private Function fncAdd廃棄バラ(ByVal udtM As clsIDOT.ClsIDOT.Data_M, ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer

        Dim blnAddBara As Boolean = True
        Dim blnSYOHN As Boolean
        Dim udtBara As New clsIDOT.ClsIDOT.Data_M
        Dim ii As Integer = 0
        Dim intSETMF_MAX As Integer

        With gobjSETMF
            .mintKaisya = udtSYOHN.mintKAISYA
            .mintTenpo = udtSYOHN.mintTENPO
            .mlngCd = udtSYOHN.mlngCD
            If gintSyohnTenpoLock = 1 Then
                .mintTenpo = 0
            End If
        End With
        intSETMF_MAX = gobjSETMF.fncGetAll
        If intSETMF_MAX <= 0 Then
            fncAdd廃棄バラ = intSETMF_MAX
            Exit Function
        End If

        ' Members are read from index 1 to the count, so the set master array is treated as
        ' 1-based.
        For ii = 1 To intSETMF_MAX
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN.mudtSYOHN(0)
                .mintKAISYA = gintIni会社
                .mintTENPO = udtSYOHN.mintTENPO    'ロックがかかっているときは0が入る。
                .mlngCD = gobjSETMF.mudtSETMF(ii).mlngJAN
            End With
            blnSYOHN = gobjSYOHN.fnc商品_get()

            ' blnAddBara is never changed, so each member gets a line whether or not fnc商品_get
            ' found its product.
            If blnSYOHN = True Or blnAddBara = True Then
                ' Components share the parent's line and row numbers; intBGYO from the set master
                ' tells them apart.
                udtBara.intLine = udtM.intLine
                udtBara.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
                udtBara.intGYO = udtM.intGYO
                udtBara.intBGYO = gobjSETMF.mudtSETMF(ii).mintGYO
                udtBara.lngTANTO = udtM.lngTANTO
                udtBara.intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE
                udtBara.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                udtBara.intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
                udtBara.intABUMON = udtSYOHN.mintBUMON
                udtBara.lngJAN = gobjSETMF.mudtSETMF(ii).mlngJAN
                udtBara.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                udtBara.intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX

                '数量設定
                udtBara.decKOSU = gobjSETMF.mudtSETMF(ii).mdecKOSU * udtM.decKOSU
                '値段設定
                udtBara.decDKIN = gobjSETMF.mudtSETMF(ii).mdecDKIN
                udtBara.decDKINS = gobjSETMF.mudtSETMF(ii).mdecDKINS
                udtBara.decUKIN = gobjSETMF.mudtSETMF(ii).mdecUKIN
                udtBara.decUKINS = gobjSETMF.mudtSETMF(ii).mdecUKINS

                ' Member quantity is the set quantity times the parent quantity, e.g. 2 per pack ×
                ' 3 packs = 6. Unit prices come from the set master, so CSV price overrides on the
                ' parent never reach component lines.
                udtBara.decDKEI = fncRound(udtBara.decDKIN * udtBara.decKOSU, 0, gintRound移動_原価)
                udtBara.decDKEIS = fncRound(udtBara.decDKINS * udtBara.decKOSU, 0, gintRound移動_原価)
                udtBara.decUKEI = fncRound(udtBara.decUKIN * udtBara.decKOSU, 0, gintRound移動_売価)
                udtBara.decUKEIS = fncRound(udtBara.decUKINS * udtBara.decKOSU, 0, gintRound移動_売価)

                udtBara.intFRKUBN = udtM.intFRKUBN
                udtBara.intSKUBN = udtM.intSKUBN
                udtBara.strMEMO = udtM.strMEMO
                udtBara.intZKOSIN = udtM.intZKOSIN
                udtBara.intNDATE = udtM.intNDATE

                ' Tax class 9 is replaced by the department master's tax class; if that lookup
                ' fails the line keeps 9.
                If udtBara.intTAXKUBN = 9 Then
                    ReDim gobjBUMON.mudtBUMON(0)
                    With gobjBUMON.mudtBUMON(0)
                        .mintKaisya = gintIni会社
                        .mintCD = udtBara.intBUMON
                    End With
                    If gobjBUMON.fnc部門_get() Then
                        udtBara.intTAXKUBN = gobjBUMON.mudtBUMON(0).mintSIRTAX
                    End If
                End If

                udtBara.strHINBAN = gobjSYOHN.mudtSYOHN(0).mstrHINBAN
                udtBara.intCOLONO = gobjSYOHN.mudtSYOHN(0).mintCOLONO
                udtBara.intSIZENO = gobjSYOHN.mudtSYOHN(0).mintSIZENO
                udtBara.intKISETU = gobjSYOHN.mudtSYOHN(0).mintKISETU
                udtBara.intKIKAKCD1 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD1
                udtBara.intKIKAKCD2 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD2
                udtBara.intKIKAKCD3 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD3
                udtBara.intKIKAKCD4 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD4
                udtBara.intKIKAKCD5 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD5
                udtBara.intKIKAKCD6 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD6
                udtBara.intHINKUBN1 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN1
                udtBara.intHINKUBN2 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN2
                udtBara.intGENKA = gobjSYOHN.mudtSYOHN(0).mintGENKA
                udtBara.intPRES = gobjSYOHN.mudtSYOHN(0).mintPRES
                udtBara.strNAME = gobjSYOHN.mudtSYOHN(0).mstrNM

                If gblnColorNameType = True Then
                    '300:カラー名称型
                    udtBara.strCOLONAME = gobjSYOHN.mudtSYOHN(0).mstrCOLOR
                Else
                    'カラーマスタのカラー名称型
                    udtBara.strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, gobjSYOHN.mudtSYOHN(0).mintCOLONO)
                    '（１０バイト以上の場合は、１１バイト目以降を削除する）
                    udtBara.strCOLONAME = fncTrimByteSize(udtBara.strCOLONAME, 10)
                End If
                If gblnSizeNameType = True Then
                    '301:サイズカナ名称型
                    udtBara.strSIZENAME = gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                Else
                    'サイズマスタのサイズ名型
                    udtBara.strSIZENAME = fncGetNM_MyTable(gdtbSIZE, gobjSYOHN.mudtSYOHN(0).mintSIZENO)
                    '（１０バイト以上の場合は、１１バイト目以降を削除する）
                    udtBara.strSIZENAME = fncTrimByteSize(udtBara.strSIZENAME, 10)
                End If

                udtBara.intSIRTAX = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                udtBara.intHINBAN_N = gobjSYOHN.mudtSYOHN(0).mintHINBAN_N
                udtBara.intCOLOR_N = gobjSYOHN.mudtSYOHN(0).mintCOLOR_N

                'BUMONマスタ
                With gobjBUMON
                    ' A missing department stores a single space rather than an empty name; only
                    ' component lines get this name field.
                    .mintKaisya = gintIni会社
                    .mintCd = gobjSYOHN.mudtSYOHN(0).mintBUMON
                    If .fncBumon_Check Then
                        udtBara.strBUMONNM = .mstrBumon_Name
                    Else
                        udtBara.strBUMONNM = " "
                    End If
                End With

                udtBara.strKISETUNM = fncGetNM_MyTable(gdtb季節, udtBara.intKISETU)

                ' The maker master name is stored in strHINKUBNNM; a missing maker again yields a
                ' single space.
                With gobjMaker
                    .mintKaisya = gintIni会社
                    .mintCd = gobjSYOHN.mudtSYOHN(0).mintMAKER
                    If .fncMaker_Check Then
                        udtBara.strHINKUBNNM = .mstrMaker_Name
                    Else
                        udtBara.strHINKUBNNM = " "
                    End If
                End With

                udtBara.intJAN_Out_Flag = 0
                udtBara.intJAN_In_Flag = 0
                mlstBara.Add(udtBara)

            End If
        Next ii
        fncAdd廃棄バラ = intSETMF_MAX

    End Function

    Public Function fnc廃棄_1伝票_Insert() As Boolean

        Dim ii As Integer
        Dim blnRet As Boolean

        'エラーの明細が含まれていた場合は明細件数が異なってくる
        ReDim gobjIDOTZ.mudtM(mlstM.Count)
        ReDim gobjIDOTZ.mudtMB(mlstBara.Count)
        mlstM.CopyTo(gobjIDOTZ.mudtM, 1)
        mlstBara.CopyTo(gobjIDOTZ.mudtMB, 1)
        gobjIDOTZ.mudtKey = mudtKey

        With gobjIDOTZ
            .mintTNMTNO = gintIni端末
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            .mintM_udt_Max = gobjIDOTZ.mudtM.Length - 1
            .mintMB_udt_Max = gobjIDOTZ.mudtMB.Length - 1
        End With

        'リトライ回数：3回
        For ii = 1 To 3
            blnRet = gobjIDOTZ.FncIdotz_Insert_Syori()
            If blnRet Or ii = 3 Then Exit For
            Threading.Thread.Sleep(5000)
        Next ii

        ' On success the source records are flagged. On failure the failure counter grows by the
        ' number of detail lines, not by source records or component lines.
        If blnRet = True Then
            fncReWriteFlg_C(mlstRecNum)
        Else
            gint書込失敗件数 = gint書込失敗件数 + gobjIDOTZ.mintM_udt_Max
        End If

        subPutLog("廃棄Insert Ret=" & blnRet.ToString & "  リトライ回数=" & ii.ToString _
                                & "  明細件数=" & gobjIDOTZ.mintM_udt_Max.ToString _
                                & "  バラ件数=" & gobjIDOTZ.mintMB_udt_Max.ToString)

        ' The lists are cleared whatever the outcome, so the details of a failed slip are not
        ' carried into the next one.
        Call subClear廃棄()

        fnc廃棄_1伝票_Insert = blnRet

    End Function
    'あらたにデータが追加された場合にＪＡＮがかぶっている商品はないかチェック
    '同じＪＡＮがある場合はTRUEを返す
    Private Function fncCheckSameJAN(ByVal lngJAN As Long) As Boolean

        Dim ii As Integer
        ' Scans detail lines only, not components in mlstBara; an empty list returns False.
        For ii = 0 To mlstM.Count - 1
            If lngJAN = mlstM.Item(ii).lngJAN Then
                fncCheckSameJAN = True
                Exit Function
            End If
        Next

        fncCheckSameJAN = False

    End Function

    Sub subClear廃棄()
        ' The lists are created at declaration, so these checks only guard against them being set
        ' to Nothing elsewhere.
        If Not mlstM Is Nothing Then mlstM.Clear()
        If Not mlstBara Is Nothing Then mlstBara.Clear()
        If Not mlstRecNum Is Nothing Then mlstRecNum.Clear()
    End Sub
End Module
