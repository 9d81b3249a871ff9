Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

''' <summary>
''' 部門マスタ(BUMON)。キーは 会社(KAISYA)・コード(CD)、名称は NM。
''' </summary>
Public Class mclsBUMON

    ''#構造体[内容]の定義
    Public Structure Data
        Public mintKAISYA As Integer        ' 会社
        Public mintCD As Integer            ' 部門コード
        Public mintURITAX As Integer        ' 売上税区分
        Public mintSIRTAX As Integer        ' 仕入税区分
        Public mintIKUBN As Integer         ' 委託区分
        Public mintTAXNO As Integer         ' 消費税コード(TAXMF)
        Public mintGRUP As Integer          ' グループ(分類)
        Public mintSIZEKUBN As Integer      ' サイズ区分(サイズ名称のその他名称 大分類)
        Public mdecGENKARITU As Decimal     ' 原価率(%)
        Public mdecBUDUMIP As Decimal       ' 歩積率(%)
        Public mdecBUDUMIKIN As Decimal     ' 歩積金額(１個当り)
    End Structure

    ''##管理用変数=================================================
    Private Const C_PGMID As String = "clsBUMON"
    ''' <summary>
    ''' Must be assigned and open before any method is called; nothing here opens or closes it.
    ''' </summary>
    Public mcnnMate As OracleConnection
    ''' <summary>
    ''' Read only inside the Catch blocks, to log the failing SQL text.
    ''' </summary>
    Public mobjcommDB As clsCommDB.mclsCommDB

    ''class モジュールレベル変数＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝
    Public mudtBUMON() As Data

    ''名称チェック用
    Public mintKaisya As Integer
    ''' <summary>
    ''' Inputs for fncBumon_Check; mintKaisya alone also selects the rows for
    ''' fncSQL_DataTable_Index_Get.
    ''' </summary>
    Public mintCd As Integer
    Public mstrBumon_Name As String = ""

    Public Sub New()
        ' A single element: index 0 is both the key input and the result of fnc部門_get.
        mudtBUMON = New Data(0) {}
    End Sub

    ''#########################################
    ''## 概略   : 部門の読込
    ''## 機能   : mudtBUMON(0) の KAISYA・CD の行を mudtBUMON(0) に読む。あればTrue
    ''#########################################
    Public Function fnc部門_get() As Boolean
        ' The caller puts KAISYA and CD into mudtBUMON(0) first; on a hit every field is
        ' overwritten, while on a miss the element is left as it was and False is returned.
        Dim strSQL As String = ""
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim blnRet As Boolean = False

        strSQL &= " select KAISYA, CD"
        ' nvl turns null columns into 0, so the CInt and CDec conversions below never meet DBNull.
        strSQL &= " ,nvl(URITAX   ,0) as URITAX"
        strSQL &= " ,nvl(SIRTAX   ,0) as SIRTAX"
        strSQL &= " ,nvl(IKUBN    ,0) as IKUBN"
        strSQL &= " ,nvl(TAXNO    ,0) as TAXNO"
        strSQL &= " ,nvl(GRUP     ,0) as GRUP"
        strSQL &= " ,nvl(SIZEKUBN ,0) as SIZEKUBN"
        strSQL &= " ,nvl(GENKARITU,0) as GENKARITU"
        strSQL &= " ,nvl(BUDUMIP  ,0) as BUDUMIP"
        strSQL &= " ,nvl(BUDUMIKIN,0) as BUDUMIKIN"
        strSQL &= " from BUMON"
        strSQL &= " where KAISYA = :KAISYA"
        ' Parameter names match the placeholders and are added in the same order, so binding works
        ' by name or by position.
        strSQL &= "   and CD = :CD"

        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                .Parameters.Add("KAISYA", mudtBUMON(0).mintKAISYA)
                .Parameters.Add("CD", mudtBUMON(0).mintCD)
            End With
            drdMate = objCmd.ExecuteReader
            ' Only the first row is read.
            If drdMate.Read Then
                With mudtBUMON(0)
                    .mintKAISYA = CInt(drdMate("KAISYA"))
                    .mintCD = CInt(drdMate("CD"))
                    .mintURITAX = CInt(drdMate("URITAX"))
                    .mintSIRTAX = CInt(drdMate("SIRTAX"))
                    .mintIKUBN = CInt(drdMate("IKUBN"))
                    .mintTAXNO = CInt(drdMate("TAXNO"))
                    .mintGRUP = CInt(drdMate("GRUP"))
                    .mintSIZEKUBN = CInt(drdMate("SIZEKUBN"))
                    .mdecGENKARITU = CDec(drdMate("GENKARITU"))
                    .mdecBUDUMIP = CDec(drdMate("BUDUMIP"))
                    .mdecBUDUMIKIN = CDec(drdMate("BUDUMIKIN"))
                End With
                blnRet = True
            End If
            drdMate.Close()
        Catch ex As Exception
            ' Only the SQL text is logged, not the exception message; a message box follows unless
            ' mblnMsgBox禁止 is set.
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            blnRet = False
        Finally
            objCmd.Dispose()
        End Try

        Return blnRet

    End Function

    ''#########################################
    ''## 概略   : 名称チェック
    ''## 機能   : mintKaisya・mintCd の名称を mstrBumon_Name に入れる。無い時は "" で False
    ''#########################################
    Public Function fncBumon_Check() As Boolean
        Dim strSQL As String = ""
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim blnRet As Boolean = False

        ' Cleared first, so every False return leaves an empty name.
        mstrBumon_Name = ""

        strSQL &= " select NM"
        strSQL &= " from BUMON"
        strSQL &= " where KAISYA = :KAISYA"
        strSQL &= "   and CD = :CD"

        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                .Parameters.Add("KAISYA", mintKaisya)
                .Parameters.Add("CD", mintCd)
            End With
            drdMate = objCmd.ExecuteReader
            If drdMate.Read Then
                ' A null NM becomes "" through DBNull.ToString while the method still returns
                ' True.
                mstrBumon_Name = drdMate("NM").ToString
                blnRet = True
            End If
            drdMate.Close()
        Catch ex As Exception
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            blnRet = False
        Finally
            objCmd.Dispose()
        End Try

        Return blnRet

    End Function

    ''#########################################
    ''## 概略   : インデックス表の作成
    ''## 機能   : 呼出し側の表(CD Integer 主キー, NM)を空にして、mintKaisya の全行を入れる
    ''#########################################
    Public Function fncSQL_DataTable_Index_Get(ByVal dtb As DataTable) As Boolean
        ' The table must already have CD and NM columns; it is emptied before the query, so a
        ' failure can leave it empty or partly filled.
        Dim strSQL As String = ""
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim drw As DataRow
        Dim blnRet As Boolean = False

        strSQL &= " select CD, NM"
        strSQL &= " from BUMON"
        strSQL &= " where KAISYA = :KAISYA"
        strSQL &= " order by CD"

        ' Outside the Try, so the table is cleared even when the query then fails.
        dtb.Rows.Clear()
        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                .Parameters.Add("KAISYA", mintKaisya)
            End With
            drdMate = objCmd.ExecuteReader
            Do While drdMate.Read
                drw = dtb.NewRow
                drw("CD") = CInt(drdMate("CD"))
                drw("NM") = drdMate("NM").ToString
                dtb.Rows.Add(drw)
            Loop
            drdMate.Close()
            ' True also when the company has no departments, leaving an empty table.
            blnRet = True
        Catch ex As Exception
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            blnRet = False
        Finally
            objCmd.Dispose()
        End Try

        Return blnRet

    End Function

End Class
