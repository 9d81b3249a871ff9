' Updates the shelf number of one product master row from an imported line. fnc棚番号更新 builds the
' UPDATE text and passes it to Write, which executes it on the shared connection and returns the
' affected row count.
Option Explicit On

Imports Oracle.DataAccess.Client

'**********************************************************************************
'　【　機能　】
'　　キー項目をJAN、書き込む情報を棚番に絞り書込
'**********************************************************************************
''' <summary>
''' Writes only the shelf number and audit columns onto an existing product record found by JAN; no
''' record is inserted.
''' </summary>
Module mod棚番号


#Region "棚番号更新"


    ''' <summary>棚番号更新</summary>
    ''' <param name="strRowData">棚番号取込ファイルの１行(商品マスタより追加抽出項目も有り)</param>
    ''' <returns>エラーの場合 -1</returns>
    ''' <remarks></remarks>
    Public Function fnc棚番号更新(ByVal strRowData() As String) As Integer

        Dim intInsCount As Integer = -1
        Dim strSQL_SYOHN_U As String = ""

        '更新更新項目の設定
        strSQL_SYOHN_U = " update SYOHN set "

        strSQL_SYOHN_U = strSQL_SYOHN_U & "  HENDATE = " & gobjCommDB.mintSYSDATE
        strSQL_SYOHN_U = strSQL_SYOHN_U & " ,KOSDATE = " & gobjCommDB.mintSYSDATE
        strSQL_SYOHN_U = strSQL_SYOHN_U & " ,KOSTIME = " & gobjCommDB.mintSYSDATE_Time
        ' 汎用 and 商品 must be numeric, and 店番 too when the store lock is off, or CInt/CLng raise an
        ' exception before any SQL runs.
        strSQL_SYOHN_U = strSQL_SYOHN_U & " ,TANABAN = " & CInt(strRowData(HtFldNum.汎用))
        strSQL_SYOHN_U = strSQL_SYOHN_U & " ,TNMTNO = " & gintIni端末
        strSQL_SYOHN_U = strSQL_SYOHN_U & " ,PGMID  = '" & gstrPGMID & "'"

        '更新条件の設定
        strSQL_SYOHN_U = strSQL_SYOHN_U & "  where "
        strSQL_SYOHN_U = strSQL_SYOHN_U & "        KAISYA = " & gintIni会社

        '店舗でロック
        If gintSyohnTenpoLock = 1 Then
            ' With gintSyohnTenpoLock = 1, the store-0 product record is updated whatever store
            ' the row names.
            strSQL_SYOHN_U = strSQL_SYOHN_U & "    and TENPO = 0"
        Else
            strSQL_SYOHN_U = strSQL_SYOHN_U & "    and TENPO = " & CInt(strRowData(HtFldNum.店番))
        End If

        strSQL_SYOHN_U = strSQL_SYOHN_U & "    and CD = " & CLng(strRowData(HtFldNum.商品))

        'SQLの発行
        intInsCount = Write(strSQL_SYOHN_U)

        ' Returns the number of rows updated: 0 when no product matches, and -1 when the statement
        ' failed.
        fnc棚番号更新 = intInsCount

    End Function

#End Region

#Region "自動発生_SQL実行"


    ''' <summary>IUSP</summary>
    ''' <param name="strSQL">SQL文</param>
    ''' <param name="oraTransaction">トランザクション(省略可)</param>
    ''' <returns>更新件数(エラーの場合 -1)</returns>
    ''' <remarks></remarks>
    Private Function Write(ByVal strSQL As String, _
                             Optional ByVal oraTransaction As OracleTransaction = Nothing) As Integer

        Dim objCMD As OracleCommand
        Dim intInsCount As Integer = 0

        objCMD = New OracleCommand

        Try

            With objCMD
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = gobjCommDB.mcnnMate

                'トランザクションがある場合はセットする
                If Not oraTransaction Is Nothing Then
                    .Transaction = oraTransaction
                End If

            End With

            intInsCount = objCMD.ExecuteNonQuery

        Catch ex As Exception
            ' Any exception is logged with the statement text and turned into -1. The command is
            ' disposed afterwards in either case.
            gobjCommDB.psbログ出力ERR_LOG(gstrPGMID, strSQL, Nothing)

            intInsCount = -1

        End Try

        objCMD.Dispose()

        Write = intInsCount

    End Function

#End Region

End Module
