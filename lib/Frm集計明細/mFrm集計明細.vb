Imports Oracle.DataAccess.Client

' 在庫集計。gPara* で指定した数量を伝票テーブルから集計し gudtOutTable_1 に返す。
' gblnFrmDisp = False の時は画面を出さずに集計だけして DialogResult.OK を返す (True なら結果を一覧表示)。
'
' gPara基本 (キー条件。blnWhereFlag = True の条件で絞込み、intGroup <> 0 のキーごとに 1 行)
'   (1)  日付 lngFrom～lngTo : 伝票の S_DATE (棚卸は SDATE)
'   (3)  店舗 lngFrom～lngTo : TENPO (移動出の KUBN 1 行は出庫店 ATEN)      列 TENPO
'   (10) 商品 lngFrom～lngTo : JAN                                         列 JAN
' gPara取得 (集計する数量。列 KOSU_nn。伝票の KOSU をそのまま合計する: 返品・移動出はマイナスで入っている)
'   (1)  棚卸数   TNATZ : 店舗・商品ごとの最新の棚卸日 SDATE (gintTanaDate <> 0 ならその日) の数量。
'                         (1) を取得する時、(7)～(11) はその棚卸日より後 (S_DATE > 棚卸日) の伝票だけを数える。
'   (7)  仕入数   SITZM : KUBN 2,12 (返品) 以外
'   (8)  返品数   SITZM : KUBN 2,12 (数量はマイナス)
'   (9)  移動入数 IDOTZ : KUBN 1 (移動) の入庫店 TENPO と KUBN 12 (振替入)
'   (10) 移動出数 IDOTZ : KUBN 1 (移動) の出庫店 ATEN (数量 × -1) と KUBN 11 (振替出・廃棄。数量はマイナス)
'   (11) 売上数   URTZM
'   (41) 合計 TOT1_KOSU = Σ 取得した数量 × intTotal41
'   Get_ZKOSU は 1,7,8,9,10 を +1、11 を -1 にするので、TOT1_KOSU = 棚卸数 + 以後の仕入・返品・移動入出 - 売上 = 現在庫数。
' DELDATE <> 0 (エラー行) と棚卸の TNAERR <> 0 の行は数えない。バラ (BGYO <> 0) の行もその JAN の数量として数える。
' 会社 (KAISYA) では絞り込まない。
' gParaヒント(4) URTZM, (6) SITZM, (8) IDOTZ : それぞれの select の直後に付けるヒント。
' gintDataTableNo, gintBaraType, gintSyohnTenpoLock, gblnExistsSyohn, gPara明細 は値を保持するだけ。
Public Class mFrm集計明細
    Inherits Form

    ''' <summary>
    ''' Index 6 is shared by the purchase and return sub-selects, and index 8 by both transfer
    ''' sub-selects; the text is spliced into the SQL as it stands.
    ''' </summary>
    Public Structure Paraヒント
        Dim strHinto As String
    End Structure

    ''' <summary>
    ''' Only indexes 1, 3 and 10 are read; lngFrom and lngTo are inclusive bounds passed through
    ''' fncBind, and intGroup is looked at only for 3 and 10.
    ''' </summary>
    Public Structure Para基本
        Dim intGroup As Integer
        Dim lngFrom As Long
        Dim lngTo As Long
        Dim blnWhereFlag As Boolean
    End Structure

    ''' <summary>
    ''' Only indexes 1, 7 to 11 and 41 are read; a quantity's flag both adds its sub-select and lets
    ''' its column count in TOT1_KOSU, with intTotal41 as its multiplier (0 after subPara_new, so an
    ''' unset multiplier adds nothing).
    ''' </summary>
    Public Structure Para取得
        Dim blnGetFlag As Boolean
        Dim intTotal41 As Integer
    End Structure

    Public Structure Para明細
        Dim blnGetFlag As Boolean
    End Structure

    Public gcnnMate As OracleConnection
    Public gintDataTableNo As Integer
    Public gintBaraType As Integer
    Public gblnFrmDisp As Boolean
    Public gintTanaDate As Integer
    Public gintSyohnTenpoLock As Integer
    Public gblnExistsSyohn As Boolean
    Public gParaヒント() As Paraヒント
    Public gPara基本() As Para基本
    Public gPara取得() As Para取得
    Public gPara明細() As Para明細
    ''' <summary>
    ''' Replaced by a fresh table at the start of every aggregation, so a reference kept from an
    ''' earlier run does not see later results.
    ''' </summary>
    Public gudtOutTable_1 As New DataTable

    ''' <summary>
    ''' This order fixes the column order of the output table, the outer select and every
    ''' sub-select; union all pairs columns by position, so fncSQL loops over this same array to
    ''' list them identically.
    ''' </summary>
    Private ReadOnly mintKOSU() As Integer = {1, 7, 8, 9, 10, 11}     '集計する数量の番号
    ''' <summary>
    ''' Recreated for every aggregation so its parameter list starts empty and fncBind numbering
    ''' restarts at P1.
    ''' </summary>
    Private mcmd As OracleCommand
    Private mdgv As New DataGridView

    Public Sub New()
        mdgv.Dock = DockStyle.Fill
        mdgv.ReadOnly = True
        Me.Controls.Add(mdgv)
        Me.Size = New Size(800, 500)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "集計明細"
        subPara_new()
    End Sub

    'パラメータ初期化
    Public Sub subPara_new()
        ' ReDim without Preserve discards earlier values, so calling this after setting parameters
        ' resets every flag to False, every bound and multiplier to 0 and every hint to Nothing.
        gintDataTableNo = 1
        gintBaraType = 0
        gblnFrmDisp = False
        gintTanaDate = 0
        gintSyohnTenpoLock = 0
        gblnExistsSyohn = False
        ReDim gParaヒント(10)
        ReDim gPara基本(10)
        ReDim gPara取得(41)
        ReDim gPara明細(10)
    End Sub

    ''' <summary>
    ''' Shadows only hides Form.ShowDialog: a call through a variable typed as Form runs the base
    ''' method and skips the aggregation.
    ''' </summary>
    Public Shadows Function ShowDialog() As DialogResult
        If fnc集計() = False Then
            Return DialogResult.Abort
        End If
        If gblnFrmDisp = False Then
            Return DialogResult.OK
        End If
        mdgv.DataSource = gudtOutTable_1
        Return MyBase.ShowDialog()
    End Function

    '集計して gudtOutTable_1 を作る
    Private Function fnc集計() As Boolean
        ' The outer select sums each KOSU column over a union all of sub-selects; each sub-select
        ' puts its quantity in its own column and 0 in the others, so after grouping every column
        ' holds only its own quantity.
        Dim dtbOut As New DataTable
        Dim strSQL As String = ""
        Dim strGroup As String = ""
        Dim strSub As String = ""
        Dim odr As OracleDataReader = Nothing
        Dim dr As DataRow
        Dim decTotal As Decimal
        Dim intNo As Integer

        ' TENPO then JAN: the group by text, the table columns and the read loop all test the same
        ' intGroup values, so they stay in step.
        If gPara基本(3).intGroup <> 0 Then
            strGroup &= "TENPO,"
            dtbOut.Columns.Add("TENPO", GetType(Integer))
        End If
        If gPara基本(10).intGroup <> 0 Then
            strGroup &= "JAN,"
            dtbOut.Columns.Add("JAN", GetType(Long))
        End If
        ' All six KOSU columns are added whatever the flags; unrequested ones come back as 0.
        For Each intNo In mintKOSU
            dtbOut.Columns.Add(fncCol(intNo), GetType(Decimal))
        Next
        dtbOut.Columns.Add("TOT1_KOSU", GetType(Decimal))
        ' Published before the query runs, so an early return leaves a table with columns and no
        ' rows.
        gudtOutTable_1 = dtbOut

        mcmd = New OracleCommand()
        mcmd.Connection = gcnnMate

        strSQL = " select " & strGroup
        For Each intNo In mintKOSU
            ' Without grouping the query always returns one row, and NVL turns the null sums over
            ' no matching rows into 0.
            strSQL &= " NVL(sum(" & fncCol(intNo) & "), 0) as " & fncCol(intNo) & ","
        Next
        strSQL = strSQL.TrimEnd(","c) & " from ( "

        If gPara取得(1).blnGetFlag Then
            '棚卸数
            strSub &= fncSQL(1, "", "TNATZ", "TNATZ.TENPO", "TNATZ.KOSU", "TNATZ.SDATE", " NVL(TNATZ.DELDATE, 0) = 0 and NVL(TNATZ.TNAERR, 0) = 0 ")
        End If
        If gPara取得(7).blnGetFlag Then
            '仕入数
            strSub &= fncSQL(7, gParaヒント(6).strHinto, "SITZM", "SITZM.TENPO", "SITZM.KOSU", "SITZM.S_DATE", " NVL(SITZM.DELDATE, 0) = 0 and SITZM.KUBN not in (2, 12) ")
        End If
        If gPara取得(8).blnGetFlag Then
            '返品数
            strSub &= fncSQL(8, gParaヒント(6).strHinto, "SITZM", "SITZM.TENPO", "SITZM.KOSU", "SITZM.S_DATE", " NVL(SITZM.DELDATE, 0) = 0 and SITZM.KUBN in (2, 12) ")
        End If
        If gPara取得(9).blnGetFlag Then
            '移動入数
            strSub &= fncSQL(9, gParaヒント(8).strHinto, "IDOTZ", "IDOTZ.TENPO", "IDOTZ.KOSU", "IDOTZ.S_DATE", " NVL(IDOTZ.DELDATE, 0) = 0 and IDOTZ.KUBN in (1, 12) ")
        End If
        If gPara取得(10).blnGetFlag Then
            '移動出数
            strSub &= fncSQL(10, gParaヒント(8).strHinto, "IDOTZ", "IDOTZ.ATEN", "IDOTZ.KOSU * -1", "IDOTZ.S_DATE", " NVL(IDOTZ.DELDATE, 0) = 0 and IDOTZ.KUBN = 1 ")
            strSub &= fncSQL(10, gParaヒント(8).strHinto, "IDOTZ", "IDOTZ.TENPO", "IDOTZ.KOSU", "IDOTZ.S_DATE", " NVL(IDOTZ.DELDATE, 0) = 0 and IDOTZ.KUBN = 11 ")
        End If
        If gPara取得(11).blnGetFlag Then
            '売上数
            strSub &= fncSQL(11, gParaヒント(4).strHinto, "URTZM", "URTZM.TENPO", "URTZM.KOSU", "URTZM.S_DATE", " NVL(URTZM.DELDATE, 0) = 0 ")
        End If
        ' No quantity requested: nothing is queried and the empty table counts as success.
        If strSub = "" Then
            Return True
        End If

        ' Cuts the " union all " (11 characters) that fncSQL appended after the last piece.
        strSQL &= strSub.Substring(0, strSub.Length - " union all ".Length) & " ) X "
        If strGroup <> "" Then
            strSQL &= " group by " & strGroup.TrimEnd(","c)
            strSQL &= " order by " & strGroup.TrimEnd(","c)
        End If
        ' Placeholders :P1, :P2 and so on were numbered in the order fncBind was called, which is
        ' also their order in the text because each sub-select is built left to right (fncWhere
        ' before fncTanaDate), so they match even when the command binds by position.
        mcmd.CommandText = strSQL

        Try
            odr = mcmd.ExecuteReader()
            Do While odr.Read()
                dr = dtbOut.NewRow
                If gPara基本(3).intGroup <> 0 Then dr("TENPO") = CInt(odr("TENPO"))
                If gPara基本(10).intGroup <> 0 Then dr("JAN") = CLng(odr("JAN"))
                decTotal = 0
                For Each intNo In mintKOSU
                    dr(fncCol(intNo)) = CDec(odr(fncCol(intNo)))
                    If gPara取得(intNo).blnGetFlag Then
                        ' Example: 棚卸 10, 仕入 5 and 売上 3 with multipliers 1, 1 and -1 give 10 + 5 -
                        ' 3 = 12.
                        decTotal += CDec(odr(fncCol(intNo))) * gPara取得(intNo).intTotal41
                    End If
                Next
                ' Without flag 41, TOT1_KOSU is 0 even when multipliers are set.
                If gPara取得(41).blnGetFlag = False Then
                    decTotal = 0
                End If
                dr("TOT1_KOSU") = decTotal
                dtbOut.Rows.Add(dr)
            Loop
            odr.Close()
        Catch ex As Exception
            ' Rows read before the failure are dropped so the caller never sees a partial result;
            ' ShowDialog then returns Abort.
            dtbOut.Rows.Clear()
            Return False
        End Try

        Return True
    End Function

    '集計列名
    Private Function fncCol(ByVal intNo As Integer) As String
        ' Two-digit zero padding: 1 gives KOSU_01 and 11 gives KOSU_11.
        Return "KOSU_" & intNo.ToString("00")
    End Function

    ''' <summary>
    ''' 取得 intNo の数量を 1 つの select にする (後ろに " union all " を付けて返す)。
    ''' strTenpo : 店舗の列、strKosu : 数量の式、strDate : 日付の列、strCond : 有効行・区分の条件
    ''' </summary>
    Private Function fncSQL(ByVal intNo As Integer, ByVal strHint As String, ByVal strTable As String, ByVal strTenpo As String, ByVal strKosu As String, ByVal strDate As String, ByVal strCond As String) As String
        ' Example: for intNo 7 the select lists SITZM.TENPO as TENPO, SITZM.JAN as JAN, 0 as
        ' KOSU_01, SITZM.KOSU as KOSU_07, then 0 for KOSU_08 to KOSU_11.
        Dim strSQL As String
        Dim i As Integer

        strSQL = " select " & strHint & " " & strTenpo & " as TENPO, " & strTable & ".JAN as JAN"
        For Each i In mintKOSU
            If i = intNo Then
                strSQL &= ", " & strKosu & " as " & fncCol(i)
            Else
                strSQL &= ", 0 as " & fncCol(i)
            End If
        Next
        strSQL &= " from " & strTable
        strSQL &= " where " & strCond
        strSQL &= fncWhere(strTenpo, strTable & ".JAN", strDate)
        ' The stocktake piece keeps only rows on the base date; when 棚卸数 is requested, every other
        ' piece keeps only rows strictly after it, so movements on the stocktake day itself are
        ' left out. The base date is looked up with strTenpo, so for the ATEN piece it is the
        ' issuing store's stocktake.
        If intNo = 1 Then
            strSQL &= " and " & strDate & " = " & fncTanaDate(strTenpo, strTable & ".JAN")
        ElseIf gPara取得(1).blnGetFlag Then
            strSQL &= " and " & strDate & " > " & fncTanaDate(strTenpo, strTable & ".JAN")
        End If
        Return strSQL & " union all "
    End Function

    'キー条件 (blnWhereFlag = True のもの)
    Private Function fncWhere(ByVal strTenpo As String, ByVal strJan As String, ByVal strDate As String) As String
        Dim strSQL As String = ""

        ' The date range filters strDate, i.e. SDATE for stocktake rows and S_DATE for the rest;
        ' the store range filters strTenpo, i.e. ATEN for the issuing piece. Each condition binds
        ' two new parameters.
        If gPara基本(1).blnWhereFlag Then
            strSQL &= " and " & strDate & " between " & fncBind(gPara基本(1).lngFrom) & " and " & fncBind(gPara基本(1).lngTo)
        End If
        If gPara基本(3).blnWhereFlag Then
            strSQL &= " and " & strTenpo & " between " & fncBind(gPara基本(3).lngFrom) & " and " & fncBind(gPara基本(3).lngTo)
        End If
        If gPara基本(10).blnWhereFlag Then
            strSQL &= " and " & strJan & " between " & fncBind(gPara基本(10).lngFrom) & " and " & fncBind(gPara基本(10).lngTo)
        End If
        Return strSQL
    End Function

    '基準の棚卸日: gintTanaDate、0 なら店舗・商品の最新の棚卸日 (無ければ 0)
    Private Function fncTanaDate(ByVal strTenpo As String, ByVal strJan As String) As String
        Dim strSQL As String

        ' A fixed date applies to every store and item and is bound as a new parameter on each
        ' call.
        If gintTanaDate <> 0 Then
            Return fncBind(gintTanaDate)
        End If
        ' Otherwise a correlated subquery finds the latest valid stocktake for the row's own store
        ' and JAN; with none, NVL gives 0, so "> 0" keeps every movement with a positive date.
        strSQL = "NVL((select max(Z.SDATE) from TNATZ Z"
        strSQL &= " where Z.TENPO = " & strTenpo & " and Z.JAN = " & strJan & " and NVL(Z.DELDATE, 0) = 0 and NVL(Z.TNAERR, 0) = 0"
        ' With a date range set, only stocktakes inside it count, so the base date is the latest
        ' one within the range.
        If gPara基本(1).blnWhereFlag Then
            strSQL &= " and Z.SDATE between " & fncBind(gPara基本(1).lngFrom) & " and " & fncBind(gPara基本(1).lngTo)
        End If
        Return strSQL & "), 0)"
    End Function

    'バインド変数を出現順に追加して名前を返す
    Private Function fncBind(ByVal objValue As Object) As String
        ' Example: with two parameters already added the name is P3, and ":P3" is spliced into the
        ' SQL.
        Dim strName As String = "P" & (mcmd.Parameters.Count + 1).ToString

        mcmd.Parameters.Add(strName, objValue)
        Return ":" & strName
    End Function

End Class
