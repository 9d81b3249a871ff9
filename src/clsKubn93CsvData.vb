' Writes one CSV row for a single product, combining its name and price with up to two of its
' sales from the database. The constructor stores the keys and then calls LoadFromDb, which builds
' a query with the keys inserted into the SQL text. Read runs that query on the connection held by
' the shared clsCommDB object and hands back a reader. LoadFromDb then copies the first row into
' the price and first-sale fields, and the second row into the second-sale fields. ToString then
' renders all nine values.
Imports System.Text


Public Class clsKubn93CsvData
    '発行日付
    Private _sysdate As Integer

    Private _tenpo As Integer

    'JANｺｰﾄﾞ
    Private _jan As Long

    '商品名
    Private _name As String

    '売価
    Private _ukin As Decimal

    '特売１開始
    Private _t1strdate As Integer

    '特売１終了
    Private _t1enddate As Integer

    '特売１売価
    Private _t1ukin As Decimal

    '特売２開始
    Private _t2strdate As Integer

    '特売２終了
    Private _t2enddate As Integer

    '特売２売価
    Private _t2ukin As Decimal


    ''' <summary>
    ''' Supplies the open connection used by Read and the error logger; the caller owns it.
    ''' </summary>
    Private _objCommDB As clsCommDB.mclsCommDB

    Public Sub New(sysdate As Integer, tenpo As Integer, jan As Long, objCommDB As clsCommDB.mclsCommDB)

        _objCommDB = objCommDB

        _sysdate = sysdate

        _tenpo = tenpo

        _jan = jan

        _name = String.Empty

        _ukin = 0

        _t1strdate = 0
        _t1enddate = 0
        _t1ukin = 0

        _t2strdate = 0
        _t2enddate = 0
        _t2ukin = 0

        ' Loads at construction. If the query finds no product, the fields keep the defaults
        ' above, so ToString still gives a row of empty name and zeros. A failed query throws.
        LoadFromDb()

    End Sub


    ''' <summary>
    ''' Returns True whenever the query ran, even if no row came back; a failed query throws from
    ''' Read instead.
    ''' </summary>
    Private Function LoadFromDb() As Boolean

        Dim blnRet As Boolean

        Dim sbSQL As New StringBuilder
        Dim drdMate As Oracle.DataAccess.Client.OracleDataReader

        ' Starts False, so the first row read fills name, price and sale 1, and any later row
        ' fills sale 2.
        Dim blnSecond As Boolean

        drdMate = Nothing

        sbSQL.Append(" SELECT ")

        sbSQL.Append("     JAN, ")
        sbSQL.Append("     NM, ")
        sbSQL.Append("     UKIN, ")
        sbSQL.Append("     STRDATE, ")
        sbSQL.Append("     ENDDATE, ")
        sbSQL.Append("     TUKIN ")

        sbSQL.Append(" FROM ")
        sbSQL.Append("     (SELECT ")
        sbSQL.Append("         NVL(S.CD, 0) AS JAN, ")
        sbSQL.Append("         NVL(S.NM, ' ') AS NM, ")
        ' Takes UKIN when URITAX is 0 and UKINS for any other value, so the price column depends
        ' on that flag.
        sbSQL.Append("         DECODE(S.URITAX, 0, NVL(S.UKIN, 0), NVL(S.UKINS, 0)) AS UKIN, ")
        ' 特売が存在しない場合に備えて
        sbSQL.Append("         NVL(T.STRDATE, 0) AS STRDATE, ")
        sbSQL.Append("         NVL(T.ENDDATE, 0) AS ENDDATE, ")
        sbSQL.Append("         NVL(T.UKIN, 0) AS TUKIN, ")
        '特売が複数存在する場合に備えて
        sbSQL.Append("         ROW_NUMBER() OVER (ORDER BY ENDDATE) RNO ")
        sbSQL.Append("     FROM ")
        sbSQL.Append("         SYOHN S  ")
        ' 特売は終了日が発行日付より大きい
        sbSQL.Append("         LEFT JOIN TOKBI T ON T.KAISYA=S.KAISYA AND T.TENPO=S.TENPO AND T.JAN=S.CD AND T.ENDDATE > {3} ")
        sbSQL.Append("     WHERE ")
        sbSQL.Append("         S.KAISYA={0} AND ")
        sbSQL.Append("         S.TENPO={1} AND ")
        sbSQL.Append("         S.CD={2} ")
        sbSQL.Append("          ")
        sbSQL.Append("     ) X ")
        sbSQL.Append(" WHERE ")
        sbSQL.Append("     X.RNO <= 2 ")


        ' Placeholders map in order: {0} company, {1} store, {2} JAN, {3} issue date, all inserted
        ' as literals into the SQL.
        blnRet = Me.Read(String.Format(sbSQL.ToString(), gintIni会社, _tenpo, _jan, _sysdate), drdMate)

        If blnRet Then

            While drdMate.Read()

                If blnSecond Then

                    Me._t2strdate = CType(drdMate("STRDATE"), Integer)

                    Me._t2enddate = CType(drdMate("ENDDATE"), Integer)

                    Me._t2ukin = CType(drdMate("TUKIN"), Decimal)

                Else

                    Me._name = drdMate("NM").ToString()

                    Me._ukin = CType(drdMate("UKIN"), Decimal)

                    Me._t1strdate = CType(drdMate("STRDATE"), Integer)

                    Me._t1enddate = CType(drdMate("ENDDATE"), Integer)

                    Me._t1ukin = CType(drdMate("TUKIN"), Decimal)

                    blnSecond = True

                End If

            End While

        End If

        If drdMate IsNot Nothing Then
            ' Runs only after the loop has finished reading; if Read throws, drdMate stays Nothing
            ' and nothing is left open here.
            drdMate.Close()
            drdMate.Dispose()
        End If

        Return blnRet

    End Function

    ''' <summary>
    ''' On failure the SQL is logged and the exception is thrown on to the caller.
    ''' </summary>
    Private Function Read(strSQL As String, ByRef drdMate As Oracle.DataAccess.Client.OracleDataReader) As Boolean

        Dim blnRet As Boolean

        Using cmdDB As New Oracle.DataAccess.Client.OracleCommand

            Try

                With cmdDB

                    .CommandText = strSQL

                    ' Reuses the caller's connection rather than opening one, so it must already
                    ' be open.
                    .Connection = _objCommDB.mcnnMate

                End With

                drdMate = cmdDB.ExecuteReader()

                blnRet = True

            Catch ex As Exception

                Call _objCommDB.psbログ出力ERR(gstrPGMID, strSQL, Nothing)

                blnRet = False

                Throw

            End Try


        End Using

        Return blnRet

    End Function


    Public Overrides Function ToString() As String
        Dim strFormat As String = "{0},{1},{2},{3},{4},{5},{6},{7},{8}"
        Dim strName As String = _name
        ' A name holding a comma or a double quote is quoted, its quotes doubled.
        If strName.IndexOfAny({","c, """"c}) >= 0 Then strName = """" & strName.Replace("""", """""") & """"
        ' Field order matches the header row that clsKubn93CsvFile writes. For example, a name a"b
        ' becomes "a""b", and a name x,y becomes "x,y".
        Return String.Format(strFormat, _jan, strName, _ukin, _t1strdate, _t1enddate, _t1ukin, _t2strdate, _t2enddate, _t2ukin)

    End Function

End Class
