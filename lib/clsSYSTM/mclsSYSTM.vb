Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

''' <summary>
''' システム環境マスタ(SYSTM)。会社ごとに１行で、mudtSYSTM(0) の KAISYA で読み込む。
''' </summary>
Public Class mclsSYSTM

    ''#構造体[内容]の定義
    Public Structure Data
        ''' <summary>
        ''' Input key for fncシステム_get; when a row is found it is overwritten with the KAISYA read
        ''' back, which equals the bound key.
        ''' </summary>
        Public mintKAISYA As Integer        ' 会社
        Public mintHASU As Integer          ' 端数処理
        Public mintTADENGYO As Integer      ' 棚卸伝票の最大行数
        Public mintIDDENGYO As Integer      ' 移動伝票の最大行数
        Public mintSIDENGYO As Integer      ' 仕入伝票の最大行数
    End Structure

    ''##管理用変数=================================================
    Private Const C_PGMID As String = "clsSYSTM"
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB

    ''class モジュールレベル変数＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝
    Public mudtSYSTM() As Data

    Public Sub New()
        ' Makes sure mudtSYSTM(0) exists before callers set mintKAISYA on it.
        subシステム_Clear_All()
    End Sub

    ''#########################################
    ''## 概略   : 行0だけの空の配列を作る
    ''#########################################
    Public Sub subシステム_Clear_All()
        ' Replaces the array with a fresh one-element array, so every field of element 0 goes back
        ' to 0, the key included; set mintKAISYA again after calling this.
        mudtSYSTM = New Data(0) {}
    End Sub

    ''#########################################
    ''## 概略   : システム環境の読込
    ''## 機能   : mudtSYSTM(0).mintKAISYA の行を mudtSYSTM(0) に読む。あればTrue
    ''#########################################
    Public Function fncシステム_get() As Boolean
        Dim strSQL As String = ""
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim blnRet As Boolean = False

        strSQL &= " select KAISYA"
        ' Each value column is wrapped in nvl so NULL arrives as 0 and the CInt calls below never
        ' see DBNull; KAISYA needs no nvl because it matches the bound key.
        strSQL &= " ,nvl(HASU    ,0) as HASU"
        strSQL &= " ,nvl(TADENGYO,0) as TADENGYO"
        strSQL &= " ,nvl(IDDENGYO,0) as IDDENGYO"
        strSQL &= " ,nvl(SIDENGYO,0) as SIDENGYO"
        strSQL &= " from SYSTM"
        strSQL &= " where KAISYA = :KAISYA"

        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                .Parameters.Add("KAISYA", mudtSYSTM(0).mintKAISYA)
            End With
            drdMate = objCmd.ExecuteReader
            ' When no row matches, element 0 is not touched and keeps whatever it held before;
            ' only the False result tells the caller. Only the first row is read.
            If drdMate.Read Then
                With mudtSYSTM(0)
                    .mintKAISYA = CInt(drdMate("KAISYA"))
                    .mintHASU = CInt(drdMate("HASU"))
                    .mintTADENGYO = CInt(drdMate("TADENGYO"))
                    .mintIDDENGYO = CInt(drdMate("IDDENGYO"))
                    .mintSIDENGYO = CInt(drdMate("SIDENGYO"))
                End With
                blnRet = True
            End If
            drdMate.Close()
        Catch ex As Exception
            ' Errors are logged with the SQL text and reported as False; if a conversion fails
            ' partway, element 0 may be partly filled.
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            blnRet = False
        Finally
            objCmd.Dispose()
        End Try

        Return blnRet

    End Function

End Class
