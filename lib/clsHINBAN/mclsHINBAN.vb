Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

''' <summary>
''' メーカー品番マスタ(HINBAN)の存在チェックClass。
''' </summary>
Public Class mclsHINBAN

    ''##管理用変数=================================================
    Public C_PGMID As String = "clsHINBAN"
    ''' <summary>
    ''' Must be set to an open connection before Fnc品番_Check. mobjcommDB only logs failures.
    ''' </summary>
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB

    ' キーと名称
    Public mintKAISYA As Integer
    Public mintMAKER As Integer
    Public mstrHINBAN As String = ""
    Public mstrHINBAN_NM As String = ""

    ''#########################################
    ''## コンストラクタ
    ''#########################################
    Public Sub New()
    End Sub

    ''#########################################
    ''## 概略   : 品番チェック
    ''## 機能   : mintKAISYA,mintMAKER,mstrHINBANで検索し名称をmstrHINBAN_NMへ
    ''#########################################
    Public Function Fnc品番_Check() As Boolean
        Dim strSQL As String
        Dim objCmd As New OracleCommand
        Dim drdMate As OracleDataReader
        Dim blnRtn As Boolean = False

        ' Cleared first so a miss or an error never leaves the name from an earlier lookup.
        mstrHINBAN_NM = ""

        strSQL = "select NM from HINBAN where KAISYA = :KAISYA and MAKER = :MAKER and HINBAN = :HINBAN"
        Try
            With objCmd
                .CommandText = strSQL
                .Connection = mcnnMate
                ' Parameters bind by position, so the Add order must match the placeholders
                ' KAISYA, MAKER, HINBAN.
                .Parameters.Add("KAISYA", mintKAISYA)
                .Parameters.Add("MAKER", mintMAKER)
                .Parameters.Add("HINBAN", mstrHINBAN)
            End With
            drdMate = objCmd.ExecuteReader
            ' Only the first row is read. A null NM becomes "" through ToString but still returns
            ' True.
            If drdMate.Read Then
                mstrHINBAN_NM = drdMate("NM").ToString
                blnRtn = True
            End If
            drdMate.Close()
        Catch ex As Exception
            ' Only the SQL is logged, without the exception message. The False returned is the
            ' same as for a miss, so callers cannot tell the two apart.
            Call mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            blnRtn = False
        Finally
            objCmd.Dispose()
        End Try

        Return blnRtn
    End Function

End Class
