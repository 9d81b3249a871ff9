' Builds one order record from a split input row and a product record, checks it against the
' supplier, product hold and department masters, and writes it through gobjHACF. Every failed
' check appends a slash-prefixed message to strErr but does not stop the write; it only marks the
' record with an error flag. The insert is tried up to three times, and on success the creation
' flag is updated for the record numbers gathered in mlstRecNum. fncGet納品日 supplies the delivery
' date from the supplier's weekly delivery days when the row gives none.
Option Strict Off
Option Explicit On

Module mod発注

    ''' <summary>
    ''' Holds the current row's record number between the insert and the flag update; it is cleared
    ''' at the end of every call, so it never carries numbers from one call into the next.
    ''' </summary>
    Private mlstRecNum As New List(Of Long)

    ''==============================================================================
    ''   機能: 発注データの作成
    ''   引数: 
    ''         strRowData As String()
    ''         udtSYOHN As clsSYOHN.mclsSYOHN.Data
    ''         strErr As String
    ''
    ''  戻り値: 
    ''         0       :   正常終了
    ''         -1      :   エラー発生
    ''==============================================================================
    Public Function fnc発注処理(ByVal strRowData As String(),
                            ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data,
                            ByRef strErr As String) As Integer
        Dim blnRtn As Boolean
        Dim i As Integer
        Dim intNOHDATE As Integer = 0
        Dim decDKIN As Decimal
        Dim decUKIN As Decimal
        Dim decSUU As Decimal
        Dim msg As String = ""
        Dim intSIIRE As Integer = udtSYOHN.mintSIIRE
        Dim intSIRTAX As Integer = udtSYOHN.mintSIRTAX
        Dim intHatERR As Integer = 0
        Dim intHatFLG As Integer = -1
        Dim tax As Integer = 0

        intNOHDATE = 0
        decDKIN = 0
        decUKIN = 0
        decSUU = 0
        msg = ""

        '原価・売価の設定
        If IsNumeric(strRowData(HtFldNum.原価)) Then '厳密な書式チェック
            ' A non-numeric cost or retail price leaves the value at 0, which later means the
            ' product master's prices are kept.
            decDKIN = CDec(strRowData(HtFldNum.原価))
        End If
        If IsNumeric(strRowData(HtFldNum.売価)) Then '厳密な書式チェック
            decUKIN = CDec(strRowData(HtFldNum.売価))
        End If

        '仕入先の設定
        If gintDataKeta >= 86 Then
            ' Only rows of 86 or more characters carry a supplier field; Val returns 0 for
            ' non-numeric text, so the product's own supplier stays in use.
            If Val(strRowData(HtFldNum.仕入)) > 0 Then
                intSIIRE = CInt(strRowData(HtFldNum.仕入))
            End If
        End If

        If gintDataKeta >= 99 Then
            ' Characters 2 to 14 of the department flag field become the record's first memo.
            msg = strRowData(HtFldNum.部門FLG).Substring(1, 13)
        End If

        '仕入先マスタを検索し納品日を取得する。
        gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
        gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
        gobjSIIRE.mudtSIIRE(0).mintCD = intSIIRE
        blnRtn = gobjSIIRE.fnc仕入先_get()
        If blnRtn = False Then
            strErr += "　／仕入先未登録"
        Else
            tax = gobjSIIRE.mudtSIIRE(0).mintTAXCOMP
        End If
        If gobjSIIRE.mudtSIIRE(0).mintHAKUBN = 1 Then
            strErr += "　／発注外仕入先"
        End If

        '納品日、支払日を設定　※（支払日が納品日となる）　
        If IsNumeric(strRowData(HtFldNum.汎用)) Then
            intNOHDATE = CInt(strRowData(HtFldNum.汎用)) + 20000000
        Else
            If blnRtn Then
                ' If the supplier was not found, the delivery date stays 0.
                intNOHDATE = fncGet納品日(gobjSIIRE.mudtSIIRE(0))  '納品日取得後の戻り値
            End If
        End If

        '商品保留マスタから発注停止区分が許可でなければエラーメッセージを出力
        gobjSYOHN_H.mudtSYOHN_H = New clsSYOHN_H.mclsSYOHN_H.Data(0) {}
        gobjSYOHN_H.mudtSYOHN_H(0).mintKAISYA = gintIni会社
        gobjSYOHN_H.mudtSYOHN_H(0).mintTENPO = CInt(strRowData(HtFldNum.店番))
        gobjSYOHN_H.mudtSYOHN_H(0).mlngCD = udtSYOHN.mlngCD
        ' With the store lock setting on, the hold lookup uses store 0 instead of the row's store.
        If gintSyohnTenpoLock = 1 Then
            gobjSYOHN_H.mudtSYOHN_H(0).mintTENPO = 0
        End If

        blnRtn = gobjSYOHN_H.fnc発注商品_get()
        ' Ordering is stopped only when a stop date is set and has already been reached by the
        ' processing date.
        If (blnRtn = True) And (gobjSYOHN_H.mudtSYOHN_H(0).mintHATDATE <> 0) And (gobjSYOHN_H.mudtSYOHN_H(0).mintHATDATE <= gintPC処理日) Then
            strErr += "　／発注停止"
        End If

        '部門マスタからグループ(部門CD)を取得する。
        gobjBUMON.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
        gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
        gobjBUMON.mudtBUMON(0).mintCD = udtSYOHN.mintBUMON
        blnRtn = gobjBUMON.fnc部門_get
        If blnRtn = False Then
            strErr += "　／部門未登録"
        End If

        ' Range example: minimum 6, maximum 0 (no maximum), quantity 4 fails; quantity 100 passes.
        decSUU = CDec(strRowData(HtFldNum.数量))
        ' The range check applies only when at least one of the minimum or maximum is set. A
        ' maximum of 0 means no maximum.
        If gblnCheck発注範囲 = True AndAlso
           (decSUU < udtSYOHN.mintHMINSUU Or (udtSYOHN.mintHMAXSUU <> 0 And decSUU > udtSYOHN.mintHMAXSUU)) AndAlso
           (udtSYOHN.mintHMINSUU <> 0 Or udtSYOHN.mintHMAXSUU <> 0) Then
            '発注数が範囲外
            strErr += "　／発注数が範囲外"
        End If

        ' Unit example: minimum 6, quantity 15 gives 15 Mod 6 = 3 and fails; quantity 12 passes.
        ' This check runs independently of the range check.
        If (gblnCheck最小発注数 = True AndAlso _
            udtSYOHN.mintHMINSUU <> 0 AndAlso _
            decSUU Mod udtSYOHN.mintHMINSUU <> 0) Then
            '発注単位エラー
            strErr += "　／発注単位エラー"
        End If

        ' strErr is ByRef, so text already passed in by the caller also marks the record as
        ' erroneous.
        If strErr <> "" Then
            intHatERR = 1
        End If

        ' Index 0 is left empty; only index 1 is filled, matching mintM_udt_Max = 1 below.
        ReDim gobjHACF.mudtM(1)
        With gobjHACF.mudtM(1)

            .intKAISYA = gintIni会社
            .intTENPO = CInt(strRowData(HtFldNum.店番)) '店舗CD
            .intSDATE = gintPC処理日
            .intNDATE = intNOHDATE  '納品日
            .intHDATE = CInt("20" & strRowData(HtFldNum.日付))  '発生日
            .lngJAN = CLng(strRowData(HtFldNum.商品))  'JANコード
            .strJANNM = udtSYOHN.mstrNM  '商品名
            .intBUNRI = gobjBUMON.mudtBUMON(0).mintGRUP   '分類
            .intBUMON = udtSYOHN.mintBUMON  '部門
            .intSIIRE = intSIIRE  '仕入先
            .strSIIRENM = gobjSIIRE.mudtSIIRE(0).mstrNM  '仕入れ先名
            .lngTANTO = CLng(strRowData(HtFldNum.担当))  '担当者
            .intKUBN = 0  '区分(1:取消) 0
            .intHAHOU = gobjSIIRE.mudtSIIRE(0).mintHAHOU   '発注方法
            .intIKUBN = udtSYOHN.mintITAK
            .intTAXKUBN = udtSYOHN.mintSIRTAX '消費税区分
            .intERFLAG = intHatERR
            .decUKIN = udtSYOHN.mdecUKIN      '売価
            .decDKIN = udtSYOHN.mdecDKIN      '原価
            ' Tax category 2 uses the entered cost for both amounts. Category 1 treats it as
            ' tax-included and derives the tax-excluded cost. Any other category treats it as
            ' tax-excluded and derives the tax-included cost.
            If 0 < decDKIN Then
                If .intTAXKUBN = 2 Then
                    .decDKIN = decDKIN
                    udtSYOHN.mdecDKINS = decDKIN
                Else
                    .decDKIN = decDKIN
                    udtSYOHN.mdecDKINS = fncGet税込額(.decDKIN, gint端数処理, .intBUMON, gintPC処理日)
                    If .intTAXKUBN = 1 Then
                        .decDKINS = decDKIN
                        .decDKIN = fncGet税抜額(.decDKINS, gint端数処理, .intBUMON, gintPC処理日)
                        udtSYOHN.mdecDKINS = .decDKINS
                    End If
                End If
            End If

            ' Unless the tax category is 2, the entered retail price is tax-included and the
            ' tax-excluded price is derived from it.
            If 0 < decUKIN Then  '売価入力チェック
                If .intTAXKUBN = 2 Then
                    .decUKIN = decUKIN
                    udtSYOHN.mdecUKINS = decUKIN   '税込金額
                Else
                    .decUKINS = decUKIN    '売価(税込)
                    .decUKIN = fncGet税抜額(.decUKINS, gint端数処理, .intBUMON, gintPC処理日)
                    udtSYOHN.mdecUKINS = .decUKINS  '売価(税込)
                End If
            End If

            ' The tax-included prices reach the record through udtSYOHN, so without entered prices
            ' the master's values are used.
            .decUKINS = udtSYOHN.mdecUKINS '売価(税込)
            .decDKINS = udtSYOHN.mdecDKINS '原価(税込)
            '↑HACMFのデータの更新

            .decKOSU = CDec(strRowData(HtFldNum.数量))  '数量
            .intKOSI = 0  '個数
            .strMEMO1 = msg 'メモ
            .strMEMO2 = " "
            If IsNumeric(strRowData(HtFldNum.号機)) Then
                .intHTNO = CInt(strRowData(HtFldNum.号機))  '発注端末番号　仮置
            Else
                ' A non-numeric terminal field defaults to terminal 1.
                .intHTNO = 1
            End If
            .intTNMTNO = gintIni端末  '伝送時の端末番号(呼び出し元の端末とする)
            .strPGMID = gstrPGMID    'プログラムID

        End With
        '↑発注検収共通データのセット

        With gobjHACF
            .mintM_udt_Max = 1
            .mintKaisya = gintIni会社
            .mlngTANTO = CLng(strRowData(HtFldNum.担当))
            .mintTNMTNO = gintIni端末  '伝送時の端末番号(呼び出し元の端末とする)
            .mstrPGMID = gstrPGMID    'プログラムID
        End With

        'lngNowRecNumをListに追加(書込後のフラグ更新に使用)
        mlstRecNum.Add(glngNowRecNum)

        For i = 1 To 3 '3回トライ
            ' A zero quantity skips the insert but counts as success, so the creation flag is
            ' still updated.
            If gobjHACF.mudtM(1).decKOSU = 0 Then
                blnRtn = True
                Exit For
            End If

            blnRtn = gobjHACF.FncHACFL_Insert_Syori() '商品をインサートする
            ' The wait follows only the first and second failures, so a failing row blocks for
            ' about 10 seconds before giving up.
            If blnRtn Or i = 3 Then Exit For

            '５秒待機後、再度発注処理を呼び出す
            System.Threading.Thread.Sleep(5000) '5秒待つ
        Next

        If blnRtn Then
            ''発注データの書き込みが成功ならば、作成済フラグを更新
            fncReWriteFlg_C(mlstRecNum)
            ' On failure intHatFLG stays -1.
            intHatFLG = 0
        Else
            ''発注データの書き込みが失敗なら、失敗件数をカウント
            gint書込失敗件数 += 1
        End If

        'mlstRecNumを初期化
        If mlstRecNum IsNot Nothing Then
            mlstRecNum.Clear()
        End If

        Return intHatFLG

    End Function

    Public Function fncGet納品日(udtSIIRE As clsSIIRE.mclsSIIRE.Data) As Integer
        Dim i As Integer
        ' The search starts from tomorrow on the system clock, not from the processing date.
        Dim startday As Integer = Date.Today.AddDays(1).DayOfWeek  '次の日を取得、0-6(0が日曜日)
        Dim intCYCLE(6) As Integer
        Dim psrtdate As Date = Nothing
        Dim intNOHNUM As Integer = 0

        intCYCLE(0) = udtSIIRE.mintNCYCLE1
        intCYCLE(1) = udtSIIRE.mintNCYCLE2
        intCYCLE(2) = udtSIIRE.mintNCYCLE3
        intCYCLE(3) = udtSIIRE.mintNCYCLE4
        intCYCLE(4) = udtSIIRE.mintNCYCLE5
        intCYCLE(5) = udtSIIRE.mintNCYCLE6
        intCYCLE(6) = udtSIIRE.mintNCYCLE7

        '次の日から土曜日までのチェック
        For i = startday To 6

            If intCYCLE(i) > 0 Then    '次の日から土曜日までの間で納品の日があればそこを納品日とする。
                ' Example: tomorrow is Thursday (4) and Friday (5) is a delivery day, so the date
                ' is today + (5 - 4 + 1), two days ahead.
                psrtdate = Today.AddDays(i - startday + 1)
                Exit For
            End If
        Next

        '納品がなければ日曜日から当日までの間で納品日を探す
        If psrtdate.Equals(Date.MinValue) Then
            ' When tomorrow is Sunday, the first loop has already covered the whole week.
            If startday > 0 Then
                For i = 0 To startday - 1

                    If intCYCLE(i) > 0 Then    '日曜日から当日までの間で納品の日があれば翌週のその日を納品日とする。
                        ' Example: today is Wednesday, so startday is 4; if only Monday (1) is
                        ' set, the date is today + (1 - 4 + 8) = 5 days, next Monday.
                        psrtdate = Today.AddDays(i - startday + 8)
                        Exit For
                    End If
                Next
            End If

        End If

        ' If no day in the cycle is positive, the result is 0.
        If psrtdate.Equals(Date.MinValue) = False Then
            intNOHNUM = CInt(Format(psrtdate, "yyyyMMdd"))
        End If

        '納品日を返す
        fncGet納品日 = intNOHNUM

    End Function

End Module
