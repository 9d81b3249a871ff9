' Collects shared helpers: converting between tax-inclusive and tax-exclusive amounts with a rate
' looked up from the department and tax masters, choosing a printer, naming tax types, cleaning
' numeric and date text, validating product-code check digits, padding and trimming by Shift_JIS
' byte width, and rounding. The tax and rounding functions load inputs into global calculation
' objects (gobjBUMON, gobjTAXMF, gobj共通TAX, gobj共通4Out5in), call one of their methods and read the
' result back, so those objects' fields are overwritten on every call. The string helpers use
' Shift_JIS byte counts, in which most full-width characters take two bytes.
Option Explicit On
Imports H0601MH.modH0601MT
Module modMyTool


    ''' <summary>
    ''' 税込み額取得
    ''' </summary>
    ''' <param name="dec税抜額"></param>
    ''' <param name="int端数処理"></param>
    ''' <param name="intBumon"></param>
    ''' <param name="intDate"></param>
    ''' <returns></returns>
    Public Function fncGet税込額(ByVal dec税抜額 As Decimal, ByVal int端数処理 As Integer, ByVal intBumon As Integer, intDate As Integer) As Decimal
        ' Finds the rate in two steps, department to tax class and then tax class to rate, and
        ' only then runs the inclusive calculation. fncGet税抜額 repeats the same steps, so a change
        ' to the rate rules must be made in both.
        Dim blnRet As Boolean
        Dim intZei_Class As Integer
        Dim strErr As String
        Dim decRitu As Decimal

        ' Tax class 1 is used whenever no department is given, meaning intBumon is zero or less.
        intZei_Class = 1
        decRitu = 0

        blnRet = True


        '20151006 「部門マスタ」に税区分設定がなければマスタから取得しない
        If 0 < intBumon Then
            '部門マスタから税区分を求める
            ReDim gobjBUMON.mudtBUMON(0)
            ' The ReDim without Preserve above replaces the department array with one fresh
            ' element and discards whatever gobjBUMON held before. Other code that relies on an
            ' earlier load of that array will find it replaced.
            gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBUMON.mudtBUMON(0).mintCD = intBumon
            ' If the department is not found, blnRet becomes False, the tax master lookup is
            ' skipped and the rate stays 0.
            blnRet = gobjBUMON.fnc部門_get()
            If blnRet = True Then
                '税区分取得
                intZei_Class = gobjBUMON.mudtBUMON(0).mintTAXNO        '税区分
            End If
        End If

        If blnRet = True Then
            'TAXMFから税率の取得
            With gobjTAXMF
                .mintKAISYA = gintIni会社
                .mintCD = intZei_Class
                blnRet = .fncTAXMF_Check()
                ' mintZDATE works as a switchover value compared numerically with intDate: 0, or a
                ' value greater than intDate, selects RITU1, and anything else selects RITU2. For
                ' example, with mintZDATE 500, an intDate of 499 takes RITU1 and an intDate of 500
                ' takes RITU2.
                If blnRet = True Then
                    '消費税率 取得
                    If .mintZDATE = 0 Or .mintZDATE > intDate Then
                        decRitu = .mdecRITU1
                    Else
                        decRitu = .mdecRITU2
                    End If
                End If
            End With
        End If
        ' A failed lookup does not stop the calculation; the amount is still processed below, with
        ' rate 0.
        If blnRet = False Then
            strErr = "税率の取得失敗。 税率 = 0"
            'エラー時は値0
        End If


        With gobj共通TAX
            .mdecTAXOutData = dec税抜額
            .mintInType = int端数処理 '端数処理
            .mintInKeta = 0 '小数点以下桁数
            ' CInt rounds the rate to a whole number, sending halves to the even neighbour, so a
            ' rate of 8.5 is passed as 8.
            .mintTAX = CInt(decRitu) '消費税率
            .subTAXIN()
        End With
        ' The result is read from the shared object straight after subTAXIN, because another call
        ' in between would overwrite it.
        fncGet税込額 = gobj共通TAX.mdecTAXInData
    End Function

    ''' <summary>
    ''' 税抜き額取得
    ''' </summary>
    ''' <param name="dec税込額"></param>
    ''' <param name="int端数処理"></param>
    ''' <param name="intBumon"></param>
    ''' <param name="intDate"></param>
    ''' <returns></returns>
    Public Function fncGet税抜額(ByVal dec税込額 As Decimal, ByVal int端数処理 As Integer, ByVal intBumon As Integer, intDate As Integer) As Decimal
        ' Mirrors fncGet税込額 step for step, except that it loads the tax-inclusive amount into
        ' mdecTAXInData, calls subTAXOut and reads mdecTAXOutData.
        Dim blnRet As Boolean
        Dim intZei_Class As Integer
        Dim strErr As String
        Dim decRitu As Decimal

        intZei_Class = 1
        decRitu = 0

        blnRet = True


        '20151006 「部門マスタ」に税区分設定がなければマスタから取得しない
        If 0 < intBumon Then
            '部門マスタから税区分を求める
            ReDim gobjBUMON.mudtBUMON(0)
            gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBUMON.mudtBUMON(0).mintCD = intBumon
            blnRet = gobjBUMON.fnc部門_get()
            If blnRet = True Then
                '税区分取得
                intZei_Class = gobjBUMON.mudtBUMON(0).mintTAXNO        '税区分
            End If
        End If

        If blnRet = True Then
            'TAXMFから税率の取得
            With gobjTAXMF
                .mintKAISYA = gintIni会社
                .mintCD = intZei_Class
                blnRet = .fncTAXMF_Check()
                If blnRet = True Then
                    '消費税率 取得
                    If .mintZDATE = 0 Or .mintZDATE > intDate Then
                        decRitu = .mdecRITU1
                    Else
                        decRitu = .mdecRITU2
                    End If
                End If
            End With
        End If
        If blnRet = False Then
            strErr = "税率の取得失敗。 税率 = 0"
            'エラー時は値0
        End If


        With gobj共通TAX
            .mdecTAXInData = dec税込額
            .mintInType = int端数処理 '端数処理
            .mintInKeta = 0 '小数点以下桁数
            .mintTAX = CInt(decRitu) '消費税率
            .subTAXOut()
        End With
        fncGet税抜額 = gobj共通TAX.mdecTAXOutData
    End Function

    ''' <summary>
    ''' Chooses a printer in priority order: strMyPrinter if installed, otherwise the configured
    ''' gstrIniプリンター if installed, otherwise the system default printer, otherwise an empty string.
    ''' </summary>
    Public Function fncCheckPrinter(ByVal strMyPrinter As String) As String
        Dim strBuff As String = ""
        Dim blnIniPrinterExist As Boolean = False

        Dim csPrinter As Printing.PrinterSettings
        csPrinter = New Printing.PrinterSettings()

        For Each StrPrinter As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            ' Assigning PrinterName makes IsDefaultPrinter report on that printer, which is how
            ' the default is found while scanning.
            csPrinter.PrinterName = StrPrinter
            If csPrinter.IsDefaultPrinter = True Then
                strBuff = StrPrinter
            End If

            If StrPrinter = gstrIniプリンター Then
                blnIniPrinterExist = True
            End If

            ' Returning here ends the scan early, which does no harm because the requested printer
            ' outranks both fallbacks.
            If StrPrinter = strMyPrinter Then
                Return strMyPrinter
            End If
        Next

        If blnIniPrinterExist = True Then
            Return gstrIniプリンター
        Else
            Return strBuff
        End If
    End Function

    Sub subShowCalendar(ByVal sender As Object)
        Dim ctl As Control
        ctl = CType(sender, Control)
    End Sub

    Public Function fncGetTaxName(ByVal intTax As Integer) As String
        ' Codes outside 0 to 2 leave the name empty.
        Dim strTaxName As String = ""

        '消費税種類
        Select Case intTax
        '0:外税　1:内税　2:非課税
            Case 0
                strTaxName = "外税"
            Case 1
                strTaxName = "内税"
            Case 2
                strTaxName = "非課税"
        End Select
        Return strTaxName
    End Function

    ''' <summary>
    ''' Strips commas and backslashes from the value's text, so "\1,234" becomes "1234". Nothing
    ''' yields "0", but an empty string stays empty.
    ''' </summary>
    Public Function fncCheckNothing(ByVal objValue As Object) As String
        Dim strBuff As String = ""

        If objValue Is Nothing Then
            Return "0"
        End If

        strBuff = Replace(objValue.ToString, ",", "")
        strBuff = Replace(strBuff, "\", "")

        Return strBuff

    End Function

    ''' <summary>
    ''' Blank or all-space text gives 0. Otherwise commas, slashes and colons are removed before
    ''' CInt, so "1,200" gives 1200 and "12:30" gives 1230. Text that is still not numeric, or that
    ''' lies outside the Integer range, makes CInt throw.
    ''' </summary>
    Public Function fncCheck_CInt(ByVal strValue As String) As Integer

        If Trim(strValue) = "" Then
            Return 0
        Else
            Dim strMyvalue As String = Replace(strValue, ",", "")
            strMyvalue = Replace(strMyvalue, "/", "")
            strMyvalue = Replace(strMyvalue, ":", "")

            Return CInt(strMyvalue)
        End If
    End Function

    ''' <summary>
    ''' Applies the same cleanup as fncCheck_CInt but converts with CLng, so values beyond the
    ''' Integer range, such as "2,147,483,648", still convert.
    ''' </summary>
    Public Function fncCheck_CLng(ByVal strValue As String) As Long

        If Trim(strValue) = "" Then
            Return 0
        Else
            Dim strMyvalue As String = Replace(strValue, ",", "")
            strMyvalue = Replace(strMyvalue, "/", "")
            strMyvalue = Replace(strMyvalue, ":", "")

            Return CLng(strMyvalue)
        End If
    End Function

    ''' <summary>
    ''' Removes every occurrence of each character in strTrim anywhere in the text, not only at the
    ''' ends. The default set is backslash, slash, colon and space, so "12/31 10:00" becomes
    ''' "12311000". An empty strTrim returns the text unchanged.
    ''' </summary>
    Public Function fncAnyTrim(ByVal strValue As String, Optional ByVal strTrim As String = Nothing) As String
        Dim strAnyChar As Char
        Dim strBuff As String

        If strValue Is Nothing Then
            Return ""
        End If

        If strTrim Is Nothing Then
            strTrim = "\/: "
        End If

        strBuff = strValue
        For Each strAnyChar In strTrim
            strBuff = Replace(strBuff, strAnyChar, "")
        Next

        Return strBuff

    End Function


    'CDのチェックで使用
    Public Function fncCheckJAN_Tool(ByVal strJanValue As String, ByVal blnChk_Cancel As Boolean) As Boolean
        Dim strMsg As String
        Dim blnRet As Boolean = False

        strMsg = ""
        ' OrElse keeps CLng from running on an empty string; other non-numeric text still reaches
        ' CLng.
        If strJanValue = "" OrElse CLng(strJanValue) = 0 Then
            strMsg = "商品コードの入力がありません"
        Else
            gobj共通JAN.mlngInJAN = CLng(strJanValue)
            If gobj共通JAN.fncＪＡＮ_Chk() = True Then
                blnRet = True
            Else
                strMsg = "商品コードのチェックディジット エラー"
            End If
        End If

        If strMsg <> "" Then
            If blnChk_Cancel = False Then
                strMsg = "商品コードのチェックディジット エラー"
                MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        End If

        Return blnRet

    End Function

    ''' <summary>
    ''' 文字列をバイトサイズの長さにPAD
    ''' </summary>
    ''' <param name="strSorce">対象文字列</param>
    ''' <param name="intWidth">文字列のバイトサイズ</param>
    ''' <returns>変換済み文字列</returns>
    Public Function fncPadRightByte(ByVal strSorce As String, ByVal intWidth As Integer) As String
        ' Pads with spaces up to intWidth Shift_JIS bytes but never shortens. "商品A" counts 5
        ' bytes, so a width of 8 adds 3 spaces, while a string already at or over the width is
        ' returned as it is.
        Dim strReturn As String = strSorce
        Dim intCurWidth As Integer

        '文字列のバイト長を取得
        intCurWidth = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strSorce)
        If intWidth > intCurWidth Then
            'バイト数が足りない場合は空白をPAD
            strReturn = strSorce & Space(intWidth - intCurWidth)
        End If
        Return strReturn

    End Function

    ''' <summary>
    ''' 引数で指定したバイト数に文字列をトリミング
    ''' </summary>
    ''' <param name="strSorceIn">対処文字列</param>
    ''' <param name="intWidth">指定バイト数</param>
    ''' <returns>トリミングした文字列</returns>
    Public Function fncTrimByteSize(ByVal strSorceIn As String, ByVal intWidth As Integer) As String
        ' Concatenating with "" turns a Nothing argument into an empty string, which skips the
        ' loop and returns "".
        Dim strSorce As String = "" & strSorceIn
        Dim strReturn As String = "" & strSorceIn
        Dim intLoop As Integer
        Dim intCurWidth As Integer

        ' Tries ever shorter character prefixes, from the full length down, and keeps the first
        ' one that fits, so a double-byte character is never cut in half. For example, "商品A" at
        ' width 4 is 5 bytes, so the A is dropped and "商品" (4 bytes) is returned.
        For intLoop = strSorce.Length To 1 Step -1
            strReturn = strSorce.Substring(0, intLoop)

            '文字列のバイト長を取得
            intCurWidth = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strReturn)
            If intCurWidth <= intWidth Then
                Exit For
            End If
        Next
        Return strReturn

    End Function

    ''' <summary>
    ''' 2バイト文字を含む文字列か調べる
    ''' </summary>
    ''' <param name="strStr">対象文字列</param>
    ''' <returns></returns>
    Public Function fncCheck_2ByteStr(ByVal strStr As String) As Boolean

        Dim intByte As Integer
        intByte = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strStr)

        ' Any character that Shift_JIS encodes in two bytes pushes the byte count above the
        ' character count. Half-width katakana encode in one byte and so count as single-byte
        ' here.
        If strStr.Length = intByte Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' 日付チェック
    ''' </summary>
    ''' <param name="strValue">対処日付文字列</param>
    ''' <returns>1~8桁に対応</returns>
    Public Function fcCheckDate(ByVal strValue As String) As String
        ' Completes a partial date from today: the input's digits replace the tail of today's
        ' yyyyMMdd and any missing leading digits come from today. The result is formatted as
        ' yyyy/mm/dd and returned only if it is a real date; otherwise an empty string is
        ' returned.
        Dim strNow As String
        Dim intValue As Integer
        Dim strBuff As String

        strBuff = strValue.Replace("/", "")
        strNow = Format(Now, "yyyyMMdd")

        If strBuff = "" Then
            Return Format(Now, "yyyy/MM/dd")
        End If

        ' For example, "5" becomes day 05 of the current year and month, "1231" becomes December
        ' 31 of the current year, and a 5- or 6-digit entry keeps only today's first two year
        ' digits. More than 8 digits matches no case and leaves intValue at 0.
        Select Case Len(strBuff)
            Case 1, 2
                intValue = CInt(strNow.Substring(0, 6)) * 100 + CInt(strBuff)
            Case 3, 4
                intValue = CInt(strNow.Substring(0, 4)) * 10000 + CInt(strBuff)
            Case 5, 6
                intValue = CInt(strNow.Substring(0, 2)) * 1000000 + CInt(strBuff)
            Case 7
                intValue = CInt(strNow.Substring(0, 1)) * 10000000 + CInt(strBuff)
            Case 8
                intValue = CInt(strBuff)
        End Select

        ' The format inserts slashes by digit position, so a month of 13, or a day past the end of
        ' its month, fails IsDate and produces an empty string.
        If IsDate(Format(intValue, "####/##/##")) Then
            Return Format(intValue, "####/##/##")
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' 指定の桁で四捨五入します。但し小数以下を考慮しません。
    ''' </summary>
    ''' <param name="decValue"></param>
    ''' <param name="intDigit"></param>
    ''' <returns></returns>
    Public Function fncRound(ByVal decValue As Decimal, ByVal intDigit As Integer, ByVal int小数端数計算 As Integer) As Decimal
        ' Rounding is delegated to the shared gobj共通4Out5in object: intDigit and int小数端数計算 are
        ' stored as its digit and type settings, sub4Out5In runs, and mdecOutData is read straight
        ' back.
        With gobj共通4Out5in
            .mdecInData = decValue
            .mintInType = int小数端数計算
            .mintInKETA = intDigit
            .sub4Out5In()
        End With
        fncRound = gobj共通4Out5in.mdecOutData
    End Function

End Module
