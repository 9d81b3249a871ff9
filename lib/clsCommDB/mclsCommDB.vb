' clsCommDB: the common database and settings class of the head-office programs.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Oracle.DataAccess.Client

''' <summary>
''' Shared through mobjcommDB by classes such as mclsBUMON and mclsHACF, which use its error logging
''' and mintSYSDATE values. The dependencies fix an order: set mstrPATH, then pfc共通開始, then
''' pfcDBOpen, then pfcGetSysdate and the numbering calls, and psb共通終了 last.
''' </summary>
Public Class mclsCommDB

    Private Const C_PGMID As String = "clsCommDB"
    ''' <summary>
    ''' Appended directly to mstrPATH, so mstrPATH should not end with a backslash.
    ''' </summary>
    Private Const C_INI_FILE As String = "\INI\初期設定.xml"     '共通設定ファイル (mstrPATH 配下)

    ''' <summary>
    ''' Also the fallback log folder when XmlLOG_PATH is empty.
    ''' </summary>
    Public mstrPATH As String = ""
    Public Xml初期設定 As New clsCommon.初期設定
    Public gintSYS_TYPE As Integer
    Public mstrUSER_DIR As String = ""
    Public gstrUSER_ID As String = ""
    ''' <summary>
    ''' True suppresses the message box in psbログ出力ERR; the log line is still written.
    ''' </summary>
    Public mblnMsgBox禁止 As Boolean
    Public mcnnMate As OracleConnection
    ''' <summary>
    ''' Stays 0 until pfcGetSysdate succeeds; mclsHACF writes these values into SETDATE, KOSDATE and
    ''' KOSTIME.
    ''' </summary>
    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    ''' <summary>
    ''' Each holds the last number fetched by its pfcGet method; a new call overwrites it.
    ''' </summary>
    Public mintIdotzSEQ_999 As Integer
    Public mintSirtzSEQ_999 As Integer
    Public mintLabelSEQ_999 As Integer
    Public mintJYTUSEQ_999 As Integer
    Public mintPrintSEQ_999 As Integer

    ''' <summary>
    ''' 共通開始: mstrPATH\INI\初期設定.xml (Shift_JIS) を Xml初期設定 へ読込み、
    ''' システム区分・ユーザーフォルダ・ユーザーIDを設定する。ファイルが無いか読めなければ False。
    ''' </summary>
    Public Function pfc共通開始(ByVal objOwner As Object) As Boolean
        Dim strFileName As String = mstrPATH & C_INI_FILE

        ' Logged with subログ書込 directly, so no message box appears even when allowed.
        If File.Exists(strFileName) = False Then
            subログ書込("ERR", C_PGMID & "," & "設定ファイルがありません " & strFileName)
            Return False
        End If

        Try
            Dim objXml As New XmlSerializer(GetType(clsCommon.初期設定))
            Using objSR As New StreamReader(strFileName, Encoding.GetEncoding("shift_jis"))
                ' Deserialize replaces the whole object; if it throws, the previous Xml初期設定 stays
                ' in place.
                Xml初期設定 = CType(objXml.Deserialize(objSR), clsCommon.初期設定)
            End Using

            '2017/08/22 標準化対応 (1:ユーザー別フォルダ)
            gintSYS_TYPE = CInt(Xml初期設定.XmlSYS_TYPE)
            mstrUSER_DIR = Xml初期設定.XmlUSER_DIR
            gstrUSER_ID = Xml初期設定.XmlUSER_ID
        Catch ex As Exception
            subログ書込("ERR", C_PGMID & "," & "設定ファイルの読込みエラー " & strFileName & " " & ex.Message)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' 共通終了: Xml初期設定 を設定ファイルへ書き戻す。mcnnMate はそのまま (呼び出し側が Close する)。
    ''' </summary>
    Public Sub psb共通終了()
        Dim strFileName As String = mstrPATH & C_INI_FILE

        Try
            Dim objXml As New XmlSerializer(GetType(clsCommon.初期設定))
            Using objSW As New StreamWriter(strFileName, False, Encoding.GetEncoding("shift_jis"))
                objXml.Serialize(objSW, Xml初期設定)
            End Using
        Catch ex As Exception
            subログ書込("ERR", C_PGMID & "," & "設定ファイルの書込みエラー " & strFileName & " " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' ＤＢオープン: Xmlオラクル の接続文字列で mcnnMate を作成して開く。
    ''' </summary>
    Public Function pfcDBOpen() As Boolean
        Try
            ' The connection string comes from the file read by pfc共通開始, so that method must have
            ' run first.
            mcnnMate = New OracleConnection(Xml初期設定.Xmlオラクル)
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            psbログ出力ERR(C_PGMID, "データベースに接続できませんでした。" & ex.Message, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' データベースの時計から mintSYSDATE (yyyyMMdd) と mintSYSDATE_Time (HHmmss) を取得する。
    ''' </summary>
    Public Function pfcGetSysdate() As Boolean
        ' Both values come from one statement, so date and time belong to the same instant; CInt
        ' drops a leading zero, e.g. "093015" becomes 93015.
        Dim strSQL As String = "SELECT TO_CHAR(SYSDATE,'YYYYMMDD'), TO_CHAR(SYSDATE,'HH24MISS') FROM DUAL"

        Try
            Dim cmd As New OracleCommand(strSQL, mcnnMate)
            Dim rdr As OracleDataReader = cmd.ExecuteReader()
            If rdr.Read() Then
                mintSYSDATE = CInt(rdr.GetValue(0))
                mintSYSDATE_Time = CInt(rdr.GetValue(1))
            End If
            rdr.Close()
            Return True
        Catch ex As Exception
            psbログ出力ERR(C_PGMID, strSQL & " " & ex.Message, Nothing)
            Return False
        End Try
    End Function

    '移動伝票№
    Public Function pfcGetIdotzSEQ_999() As Boolean
        Return fncGetNEXTVAL("IDOTZSEQ_999", mintIdotzSEQ_999)
    End Function

    '仕入伝票№
    Public Function pfcGetSirtzSEQ_999() As Boolean
        Return fncGetNEXTVAL("SIRTZSEQ_999", mintSirtzSEQ_999)
    End Function

    'ラベル(インストアJAN)№
    Public Function pfcGetLabelSEQ_999() As Boolean
        Return fncGetNEXTVAL("LABELSEQ_999", mintLabelSEQ_999)
    End Function

    '在庫振替№
    Public Function pfcGetJYTUSEQ_999() As Boolean
        Return fncGetNEXTVAL("JYTUSEQ_999", mintJYTUSEQ_999)
    End Function

    ''' <summary>
    ''' 帳票印刷文書管理番号管理テーブル (RRINR) より、会社別の帳票印刷文書管理番号を採番して
    ''' mintPrintSEQ_999 へ入れる (1～99999999 で循環)。開いているトランザクションが無ければ自前で行う。
    ''' </summary>
    Public Function pfcGetRrinrSEQ_999() As Boolean
        Dim trn As OracleTransaction = Nothing
        Dim strSQL As String = ""
        Dim intKAISYA As Integer

        Try
            Try
                ' Starting a transaction fails with InvalidOperationException when the connection
                ' already has one; the work then runs inside the caller's transaction, which this
                ' method neither commits nor rolls back.
                trn = mcnnMate.BeginTransaction()
            Catch ex As InvalidOperationException
                trn = Nothing       '呼び出し側のトランザクション中
            End Try

            ' Xml会社 picks the company's counter row.
            intKAISYA = CInt(Xml初期設定.Xml会社)

            ' Updating before reading locks the company's row until commit, so concurrent callers
            ' get different numbers; MOD wraps 99999999 back to 1, while 5 becomes 6.
            strSQL = "UPDATE RRINR SET SEQ = MOD(SEQ, 99999999) + 1 WHERE KAISYA = :KAISYA"
            Dim cmd As New OracleCommand(strSQL, mcnnMate)
            cmd.Parameters.Add("KAISYA", intKAISYA)
            ' No row yet for the company: one is inserted and the first number is 1.
            If cmd.ExecuteNonQuery() = 0 Then
                strSQL = "INSERT INTO RRINR (KAISYA, SEQ) VALUES (:KAISYA, 1)"
                cmd = New OracleCommand(strSQL, mcnnMate)
                cmd.Parameters.Add("KAISYA", intKAISYA)
                cmd.ExecuteNonQuery()
            End If

            strSQL = "SELECT SEQ FROM RRINR WHERE KAISYA = :KAISYA"
            cmd = New OracleCommand(strSQL, mcnnMate)
            cmd.Parameters.Add("KAISYA", intKAISYA)
            mintPrintSEQ_999 = CInt(cmd.ExecuteScalar())

            If trn IsNot Nothing Then trn.Commit()
            Return True
        Catch ex As Exception
            Try
                ' A rollback error is swallowed so the original error is still logged.
                If trn IsNot Nothing Then trn.Rollback()
            Catch
            End Try
            psbログ出力ERR(C_PGMID, strSQL & " " & ex.Message, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 操作ログ (LOG_yyyyMM.log)。strMsg はプログラムIDから始まる。
    ''' </summary>
    Public Sub psbログ出力(ByVal strMsg As String)
        subログ書込("LOG", strMsg)
    End Sub

    ''' <summary>
    ''' エラーログ (ERR_yyyyMM.log)。mblnMsgBox禁止 でなければメッセージも表示する。
    ''' </summary>
    Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strMsg As String, ByVal objErr As Object)
        ' The line ends up as timestamp, program ID and message, separated by commas.
        subログ書込("ERR", strPGMID & "," & strMsg)
        If mblnMsgBox禁止 = False Then
            Try
                ' A failure to show the box is ignored.
                MessageBox.Show(strMsg, strPGMID, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' 更新失敗ＳＱＬのログ (ERR_yyyyMM.log)。メッセージは表示しない。
    ''' </summary>
    Public Sub psbログ出力ERR_LOG(ByVal strPGMID As String, ByVal strMsg As String, ByVal objErr As Object)
        subログ書込("ERR", strPGMID & "," & strMsg)
    End Sub

    ''' <summary>
    ''' シーケンスの次の値を取得する (毎回 NEXTVAL を発行する)。
    ''' </summary>
    Private Function fncGetNEXTVAL(ByVal strSEQ As String, ByRef intSEQ As Integer) As Boolean
        Dim strSQL As String = "SELECT " & strSEQ & ".NEXTVAL FROM DUAL"

        Try
            Dim cmd As New OracleCommand(strSQL, mcnnMate)
            ' The ByRef target changes only when the query succeeds; each call uses up one
            ' sequence value.
            intSEQ = CInt(cmd.ExecuteScalar())
            Return True
        Catch ex As Exception
            psbログ出力ERR(C_PGMID, strSQL & " " & ex.Message, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' ログファイル (XmlLOG_PATH、空ならEXEのフォルダ) へ "yyyy/MM/dd HH:mm:ss,内容" を1行追記する。
    ''' 例外は出さない。
    ''' </summary>
    Private Sub subログ書込(ByVal strKind As String, ByVal strLine As String)
        Try
            Dim strDir As String = Xml初期設定.XmlLOG_PATH
            ' An empty XmlLOG_PATH falls back to mstrPATH; the folder is created when absent.
            If String.IsNullOrEmpty(strDir) Then strDir = mstrPATH
            If Directory.Exists(strDir) = False Then Directory.CreateDirectory(strDir)

            ' One file per kind and month; the line timestamp uses InvariantCulture, and every
            ' error is swallowed, so logging never throws to the caller.
            File.AppendAllText(strDir & "\" & strKind & "_" & Now.ToString("yyyyMM") & ".log", _
                               Now.ToString("yyyy/MM/dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "," & strLine & vbCrLf, _
                               Encoding.GetEncoding("shift_jis"))
        Catch
        End Try
    End Sub
End Class
