Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

''' <summary>
''' KMFの読込Class。発注者客コード(CCD)から客コード(CD)を求める。
''' </summary>
Public Class mclsKMF

    '#構造体[内容]の定義
    Public Structure Data
        Dim mlngCD As Long              ' 客コード
    End Structure

    ''##管理用変数=================================================
    Public C_PGMID As String = "clsKMF"
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB

    Public mintKaisya As Integer
    ''' <summary>
    ''' Only element 0 is used, and it is reset on each call so a miss leaves CD at 0.
    ''' </summary>
    Public mudtKMF() As Data

    ''#########################################
    ''## コンストラクタ
    ''#########################################
    Public Sub New()
        ReDim mudtKMF(0)
    End Sub

    ''#########################################
    ''## 概略   : 発注者客コードで読込
    ''## 機能   : mintKaisyaとCCDで検索し、mudtKMF(0)へセットする(複数はCDの小さい方)
    ''#########################################
    Public Function fncGetByCCD(ByVal lngCCD As Long) As Boolean
        Dim strSQL As String
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim blnRtn As Boolean = False

        ReDim mudtKMF(0)

        ' Sorted by CD and only the first row is read, so the smallest code wins. For example, a
        ' CCD shared by CD 120 and CD 45 yields 45.
        strSQL = "select CD from KMF where KAISYA = :KAISYA and CCD = :CCD order by CD"
        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                .Parameters.Add("KAISYA", mintKaisya)
                .Parameters.Add("CCD", lngCCD)
            End With
            drdMate = objCmd.ExecuteReader
            If drdMate.Read Then
                ' A null CD makes CLng throw. The catch below logs it and returns False.
                mudtKMF(0).mlngCD = CLng(drdMate("CD"))
                blnRtn = True
            End If
            drdMate.Close()
        Catch ex As Exception
            ' The False returned matches the not-found case, and only the SQL is logged.
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            blnRtn = False
        Finally
            objCmd.Dispose()
        End Try

        Return blnRtn
    End Function

End Class
