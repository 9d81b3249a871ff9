' Validates and assembles received data rows and records the results. fncCheckNumeric checks the
' fields of one split row and returns the first problem found. fncMake1Line joins the fields back
' into one output line. fncReWriteFlg_C marks records in a fixed-length file, opened elsewhere
' under gintFileNum, by setting their first character to "C". Write_DbXml saves the key lists
' gathered by the purchase, move, transfer and stock-count modules as XML beside the backup data,
' then empties each list. The public counters are shared totals that other modules update and
' read.
Option Strict On

Imports System.IO
Imports System.Xml.Serialization

Module modToDB

    Public gint書込失敗件数 As Integer = 0
    Public glngNowRecNum As Long = 0
    Public gintFileNum As Integer = 0     'ＳＹＯＨＮファイルハンドル

    '************************************************
    '   売上関連 （会社から電卓に返すデータ)
    '************************************************

    '   画面起動時
    Public gint書込失敗件数_売上 As Integer = 0          'ＳＹＯＨＮＨファイルＷＲＩＴＥ失敗数
    Public gint対象件数_売上 As Integer = 0              '取込件数
    Public gint正常件数_売上 As Integer = 0
    Public gint内容不正件数_売上 As Integer = 0
    '   in frmRcvHan
    Public gintSum書込失敗件数 As Integer = 0          'ＳＹＯＨＮＨファイルＷＲＩＴＥ失敗数 計
    Public gintSum内容不正件数 As Integer = 0          '件数計
    Public gintSum書込失敗件数_売上 As Integer = 0          'ＳＹＯＨＮＨファイルＷＲＩＴＥ失敗数(売上) 計
    Public gintSum内容不正件数_売上 As Integer = 0          '件数計

    '************************************************

    Public Function fncMake1Line(ByVal strRowData() As String) As String

        ' Fields 0 to 13 are joined with no separator and CR LF is appended, so the input must
        ' have at least 14 elements. For example, fields "1","2",... give "12...13" followed by CR
        ' LF.
        Dim strRwtn(14) As String

        strRwtn(0) = strRowData(0)
        strRwtn(1) = strRowData(1)
        strRwtn(2) = strRowData(2)
        strRwtn(3) = strRowData(3)
        strRwtn(4) = strRowData(4)
        strRwtn(5) = strRowData(5)
        strRwtn(6) = strRowData(6)
        strRwtn(7) = strRowData(7)
        strRwtn(8) = strRowData(8)
        strRwtn(9) = strRowData(9)
        strRwtn(10) = strRowData(10)
        strRwtn(11) = strRowData(11)
        strRwtn(12) = strRowData(12)
        strRwtn(13) = strRowData(13)
        strRwtn(14) = vbCrLf

        ' String.Concat treats Nothing elements as empty, so a missing field adds no characters.
        fncMake1Line = String.Concat(strRwtn)

    End Function

    Public Function fncCheckNumeric(ByVal strRowData() As String) As String

        ' An empty result means every check passed. Each later check runs only while the result is
        ' still empty, so only the first failure is reported.
        fncCheckNumeric = ""

        If fncCheckNumeric = "" Then
            ' Unlike the other fields, 区分 has no empty-value exemption, and IsNumeric of an empty
            ' string is False, so a blank 区分 fails here.
            If Not IsNumeric(strRowData(HtFldNum.区分)) Then
                fncCheckNumeric = "区分コードが数値でない " & strRowData(HtFldNum.区分)
            End If
        End If

        If fncCheckNumeric = "" Then
            If Not String.IsNullOrEmpty(strRowData(HtFldNum.店番)) Then
                If Not IsNumeric(strRowData(HtFldNum.店番)) Then
                    fncCheckNumeric = "店番コードが数値でない " & strRowData(HtFldNum.店番)
                End If
            End If
        End If

        If fncCheckNumeric = "" Then
            If Not String.IsNullOrEmpty(strRowData(HtFldNum.号機)) Then
                If Not IsNumeric(strRowData(HtFldNum.号機)) Then
                    fncCheckNumeric = "号機番号が数値でない " & strRowData(HtFldNum.号機)
                End If
            End If
        End If

        If fncCheckNumeric = "" Then
            If Not String.IsNullOrEmpty(strRowData(HtFldNum.汎用)) Then
                If Not IsNumeric(strRowData(HtFldNum.汎用)) Then
                    fncCheckNumeric = "汎用コードが数値でない " & strRowData(HtFldNum.汎用)
                End If
            End If
        End If

        If fncCheckNumeric = "" Then
            If Not String.IsNullOrEmpty(strRowData(HtFldNum.商品)) Then
                If Not IsNumeric(strRowData(HtFldNum.商品)) Then
                    fncCheckNumeric = "商品コードが数値でない " & strRowData(HtFldNum.商品)
                End If
            End If
        End If

        If fncCheckNumeric = "" Then
            If Not String.IsNullOrEmpty(strRowData(HtFldNum.数量)) Then
                ' IsNumeric accepts a leading minus, so a value such as "-3" passes.
                If Not IsNumeric(strRowData(HtFldNum.数量)) Then '赤伝のため"-"1字が入る
                    fncCheckNumeric = "数量が数値でない " & strRowData(HtFldNum.数量)
                End If
            End If
        End If

        Dim strDate As String
        ' Field 6 is read as yyMMdd and becomes "20yy/MM/dd". Fewer than 4 characters give "",
        ' which fails IsDate.
        strDate = If(Len(strRowData(HtFldNum.日付)) < 4, "", "20" & strRowData(HtFldNum.日付).Insert(2, "/").Insert(5, "/"))

        ' For example, "240315" becomes "2024/03/15" and passes. A Nothing field has Len 0 and
        ' becomes "", so there is no exception here.
        If fncCheckNumeric = "" Then
            If Not IsDate(strDate) Then
                fncCheckNumeric = "日付の値が不正 " & strRowData(HtFldNum.日付)
            End If
        End If

        If fncCheckNumeric = "" Then
            If Not String.IsNullOrEmpty(strRowData(HtFldNum.時刻)) Then
                If Not IsNumeric(strRowData(HtFldNum.時刻)) Then
                    fncCheckNumeric = "時刻が数値でない " & strRowData(HtFldNum.時刻)
                End If
            End If
        End If
        If fncCheckNumeric = "" Then
            If Not String.IsNullOrEmpty(strRowData(HtFldNum.担当)) Then
                If Not IsNumeric(strRowData(HtFldNum.担当)) Then
                    fncCheckNumeric = "担当者コードが数値でない " & strRowData(HtFldNum.担当)
                End If
            End If
        End If
        If fncCheckNumeric = "" Then
            ' IsNullOrWhiteSpace is used here instead of IsNullOrEmpty, so a field of spaces only
            ' is skipped, not reported.
            If Not String.IsNullOrWhiteSpace(strRowData(HtFldNum.仕入)) Then
                If Not IsNumeric(strRowData(HtFldNum.仕入)) Then
                    fncCheckNumeric = "仕入先コードが数値でない " & strRowData(HtFldNum.仕入)
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' データ書込み成功分のフラグ更新
    ''' </summary>
    Public Function fncReWriteFlg_C(ByVal lstRecNum As List(Of Long)) As Integer

        Dim lngRecNum As Long
        Dim strWriteBuf As String

        Try

            For Each lngRecNum In lstRecNum
                ' The buffer is sized to the record length gintDataKeta + 3. With fixed-length
                ' reading, FileGet fills exactly that many characters from the record.
                strWriteBuf = Space(gintDataKeta + 3)
                FileGet(gintFileNum, strWriteBuf, lngRecNum, True)
                Seek(gintFileNum, lngRecNum)
                ' Only the first character changes, and the rest of the record is written back as
                ' it was read.
                Mid(strWriteBuf, 1, 1) = "C"
                FilePut(gintFileNum, strWriteBuf, lngRecNum, True)
            Next lngRecNum

            ' An empty list returns 0 without touching the file. On an exception, records already
            ' processed keep their "C", and later ones are left unchanged.
            Return 0

        Catch ex As Exception
            subPutLog("ＤＢ書込み成功行のﾌﾗｸﾞ更新ｴﾗｰ : " & ex.Message)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' DBへ書き込み XMLファイルに書き出し
    ''' </summary>
    ''' <param name="strRcvFileName">基となった受信データファイル名</param>
    ''' <returns>0：常に正常</returns>
    Public Function Write_DbXml(ByVal strRcvFileName As String) As Integer

        Dim strDir As String = Application.StartupPath & C_DIR_HANDY & "\Data_Bak\"
        Dim strXmlFileName As String = ""

        ' Each of the four blocks runs only for a non-empty list, so an empty list creates no file
        ' and leaves any earlier file of that name in place.
        With mod仕入.glstKey_SITZ
            If .Count > 0 Then

                ' The XML name is derived from the received file name. For example, "0101Ht.dat"
                ' becomes "0101_SITZ.xml" in the Data_Bak folder under the startup path.
                strXmlFileName = strDir & strRcvFileName.Replace("Ht.dat", "_SITZ.xml")
                Dim xmlSerializer As New XmlSerializer(GetType(List(Of clsSITZ.ClsSITZ.Data_Key)))
                ' False means an existing file is overwritten, not appended. The
                ' UTF8Encoding(False) writes no byte order mark.
                Using sw As New StreamWriter(strXmlFileName, False, New System.Text.UTF8Encoding(False))

                'シリアル化し、XMLファイルに保存する
                xmlSerializer.Serialize(sw, mod仕入.glstKey_SITZ)
                End Using
                ' The list is cleared only after its file is written. An exception from the write
                ' propagates out with the list still full, and later blocks are skipped.
                mod仕入.glstKey_SITZ.Clear()

            End If
        End With


        With mod移動.glstKey_IDOT
            If .Count > 0 Then

                strXmlFileName = strDir & strRcvFileName.Replace("Ht.dat", "_IDOT.xml")
                Dim xmlSerializer As New XmlSerializer(GetType(List(Of clsIDOT.ClsIDOT.Data_Key)))
                Using sw As New StreamWriter(strXmlFileName, False, New System.Text.UTF8Encoding(False))

                'シリアル化し、XMLファイルに保存する
                xmlSerializer.Serialize(sw, mod移動.glstKey_IDOT)
                End Using
                mod移動.glstKey_IDOT.Clear()

            End If
        End With


        With mod在庫振替.glstKey_FURI
            If .Count > 0 Then

                strXmlFileName = strDir & strRcvFileName.Replace("Ht.dat", "_FURI.xml")
                ' The transfer list is serialized with the same clsIDOT key type as the move list.
                Dim xmlSerializer As New XmlSerializer(GetType(List(Of clsIDOT.ClsIDOT.Data_Key)))
                Using sw As New StreamWriter(strXmlFileName, False, New System.Text.UTF8Encoding(False))

                'シリアル化し、XMLファイルに保存する
                xmlSerializer.Serialize(sw, mod在庫振替.glstKey_FURI)
                End Using
                mod在庫振替.glstKey_FURI.Clear()

            End If
        End With


        With mod棚卸.glstKey_TANA
            If .Count > 0 Then

                strXmlFileName = strDir & strRcvFileName.Replace("Ht.dat", "_TANA.xml")
                Dim xmlSerializer As New XmlSerializer(GetType(List(Of clsTNAT.ClsTNAT.Data_Key)))
                Using sw As New StreamWriter(strXmlFileName, False, New System.Text.UTF8Encoding(False))

                'シリアル化し、XMLファイルに保存する
                xmlSerializer.Serialize(sw, mod棚卸.glstKey_TANA)
                End Using
                mod棚卸.glstKey_TANA.Clear()

            End If
        End With

    End Function


End Module
