Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Document.Section

''' <summary>
''' F9「受信データ表示」(売上データ) の帳票。売上ファイル (Data_Bak\\U～.dat) を自分で読む。
''' </summary>
Public Class rptURIdat
    Inherits GrapeCity.ActiveReports.SectionReport

    ''' <summary>
    ''' Builds the sales received-data list and fills it itself. The constructor lays out fourteen
    ''' columns through subColumn, then reads the given file with fncReadUriFile and uses the
    ''' resulting DataTable as the data source. fncReadUriFile keeps only lines of the expected
    ''' Shift_JIS byte length and a known kind code, and cuts fixed-position fields from them. It
    ''' also names each row's kind in KUBN_NM. The field names passed to subColumn match that
    ''' table's column names.
    ''' </summary>
    Private ReadOnly PageHeader1 As New PageHeader
    Private ReadOnly Detail1 As New Detail
    Private msngLeft As Single = 0

    Public Sub New(ByVal strFile As String)
        Me.PageHeader1.Height = 0.7!
        Me.Detail1.Height = 0.18!
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.Detail1)

        With Me.PageHeader1.AddLabel("売上受信データ一覧", 0, 0, 5.0!)
            .Font = New Font("ＭＳ ゴシック", 14.0!, FontStyle.Bold, GraphicsUnit.Point, CType(128, Byte))
            .Height = 0.3!
        End With
        ' The time is read once, when the report object is built, not when it is printed.
        Me.PageHeader1.AddLabel("作成日時 " & Format(Now, "yyyy/MM/dd HH:mm"), 7.0!, 0.1!, 3.85!, TextAlignment.Right)

        '区分、店番、レジ、伝票、行、日付、時刻、担当、JAN、部門、数量、金額、値引
        Call subColumn("区分", "KUBN", 0.25!)
        Call subColumn("内容", "KUBN_NM", 0.7!)
        Call subColumn("店番", "TENPO", 0.35!)
        Call subColumn("レジ", "REGNO", 0.3!)
        Call subColumn("伝票", "DENP", 0.35!)
        Call subColumn("行", "GYO", 0.35!)
        Call subColumn("日付", "DDATE", 0.45!)
        Call subColumn("時刻", "UTIME", 0.45!)
        Call subColumn("担当", "TANTO", 0.5!)
        Call subColumn("ＪＡＮ", "JAN", 0.85!)
        Call subColumn("部門", "BUMON", 0.35!)
        Call subColumn("数量", "KOSU", 0.5!, TextAlignment.Right, "#,##0.##")
        Call subColumn("金額", "KINGAKU", 0.75!, TextAlignment.Right, "#,##0")
        Call subColumn("値引", "NEBIKI", 0.65!, TextAlignment.Right, "#,##0")

        '売上ファイルを読んで明細にする
        Me.DataSource = fncReadUriFile(strFile)
    End Sub

    ' Uri.dat を読む (受信時の読込み mod売上HT.Syori_UriageHT と同じ規則: Shift_JIS で 113 + gintOfsetTanto
    ' バイトの行だけ、60 明細、61 合計・小計、71 売掛入金、72/73 レジ入金。他の区分の行は出さない)
    Private Function fncReadUriFile(ByVal strFile As String) As DataTable
        Dim dtbUri As New DataTable
        ' 担当 is 5 + intO characters long, and every field after it on the line moves right by
        ' intO.
        Dim intO As Integer = gintOfsetTanto
        Dim strLine As String
        Dim objRow As DataRow

        With dtbUri.Columns
            .Add("KUBN")
            .Add("KUBN_NM")
            .Add("TENPO")
            .Add("REGNO")
            .Add("DENP")
            .Add("GYO")
            .Add("DDATE")
            .Add("UTIME")
            .Add("TANTO")
            .Add("JAN")
            .Add("BUMON")
            ' Columns added without a type hold strings. These three are Decimal, so they hold
            ' numbers rather than the file's digit text. They stay DBNull in rows whose kind does
            ' not set them.
            .Add("KOSU", GetType(Decimal))
            .Add("KINGAKU", GetType(Decimal))
            .Add("NEBIKI", GetType(Decimal))
        End With

        ' Using closes the file even when a conversion throws partway through.
        Using sr As New System.IO.StreamReader(strFile, System.Text.Encoding.Default)
            Do While sr.Peek() <> -1
                strLine = sr.ReadLine
                ' Length is counted in Shift_JIS bytes, not characters. A blank or truncated line
                ' fails this test and is skipped without notice.
                If System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strLine) <> C_URI_KETA + intO Then Continue Do

                objRow = dtbUri.NewRow
                objRow("KUBN") = strLine.Substring(0, 2)
                objRow("TENPO") = strLine.Substring(2, 4)
                objRow("REGNO") = strLine.Substring(6, 3)
                objRow("DENP") = strLine.Substring(9, 4)
                objRow("GYO") = strLine.Substring(13, 4)
                ' With intO = 0, TANTO covers characters 72–76 and NEBIKI starts at 78. With intO
                ' = 2, TANTO covers 72–78 and NEBIKI starts at 80.
                objRow("TANTO") = strLine.Substring(72, 5 + intO)
                ' Any other kind reaches Case Else. Its Continue Do skips Rows.Add, so the row
                ' built above is dropped.
                Select Case strLine.Substring(0, 2)
                    Case C_URIAGE_MEISAI
                        objRow("KUBN_NM") = "明細"
                        objRow("JAN") = strLine.Substring(17, 13)
                        objRow("BUMON") = strLine.Substring(46, 4)
                        objRow("KOSU") = CDec(strLine.Substring(50, 5))
                        objRow("KINGAKU") = CDec(strLine.Substring(55, 9))
                        objRow("NEBIKI") = CDec(strLine.Substring(78 + intO, 9))
                        objRow("DDATE") = strLine.Substring(66, 6)
                        ' In 明細 rows the time lies after 担当, so its offset moves with intO. The
                        ' date at 66 does not move.
                        objRow("UTIME") = strLine.Substring(87 + intO, 6)
                    Case C_URIAGE_GOUKEI
                        ' A 1 in this flag marks a grand total. Otherwise a nonzero discount makes
                        ' the row a subtotal with discount: a flag of 0 and a discount that
                        ' converts to 150 give 小計値引, and a discount of 0 gives 小計.
                        If strLine.Substring(103 + intO, 1) = "1" Then
                            objRow("KUBN_NM") = "合計"
                        ElseIf CDec(strLine.Substring(78 + intO, 9)) <> 0 Then
                            objRow("KUBN_NM") = "小計値引"
                        Else
                            objRow("KUBN_NM") = "小計"
                        End If
                        ' Totals take the amount from 42, not from 55 as in 明細 rows, and leave
                        ' JAN, 部門 and 数量 empty.
                        objRow("KINGAKU") = CDec(strLine.Substring(42, 9))
                        objRow("NEBIKI") = CDec(strLine.Substring(78 + intO, 9))
                        objRow("DDATE") = strLine.Substring(60, 6)
                        objRow("UTIME") = strLine.Substring(66, 6)
                    Case "71", "72", "73"
                        objRow("KUBN_NM") = If(strLine.Substring(0, 2) = "71", "売掛入金", "レジ入金")
                        ' Deposit rows set only 内容, the amount at 33, the date and the time. Their
                        ' discount stays DBNull.
                        objRow("KINGAKU") = CDec(strLine.Substring(33, 9))
                        objRow("DDATE") = strLine.Substring(60, 6)
                        objRow("UTIME") = strLine.Substring(66, 6)
                    Case Else
                        Continue Do
                End Select
                ' Rows keep file order. Nothing is sorted or totalled here.
                dtbUri.Rows.Add(objRow)
            Loop
        End Using

        ' An empty file, or one with no matching lines, gives a table with columns but no rows.
        Return dtbUri
    End Function

    '見出しと明細の列を左から順に置く (位置・幅はインチ)
    Private Sub subColumn(ByVal strTitle As String, ByVal strField As String, ByVal sngWidth As Single,
                          Optional ByVal enmAlignment As TextAlignment = TextAlignment.Left, Optional ByVal strFormat As String = "")
        Me.PageHeader1.AddLabel(strTitle, msngLeft, 0.45!, sngWidth, enmAlignment)
        Me.Detail1.AddField(strField, msngLeft, 0, sngWidth, enmAlignment, strFormat)
        msngLeft += sngWidth + 0.05!
    End Sub
End Class
