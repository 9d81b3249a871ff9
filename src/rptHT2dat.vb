Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Document.Section

''' <summary>
''' F9「受信データ表示」(ハンディーデータ、Mate2) の帳票。DataSource は gdtbHTdat.DefaultView。
''' </summary>
Public Class rptHT2dat
    Inherits GrapeCity.ActiveReports.SectionReport

    ''' <summary>
    ''' Builds the received handy-data report in code. The constructor adds a page header and a
    ''' detail section, writes the title and creation time, and then places each column through
    ''' subColumn. msngLeft carries the left edge from one call to the next, so the column order on
    ''' the page is the call order.
    ''' </summary>
    Private ReadOnly PageHeader1 As New PageHeader
    Private ReadOnly Detail1 As New Detail
    Private msngLeft As Single = 0

    Public Sub New()
        Me.PageHeader1.Height = 0.7!
        Me.Detail1.Height = 0.18!
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.Detail1)

        With Me.PageHeader1.AddLabel("ハンディー受信データ一覧", 0, 0, 5.0!)
            .Font = New Font("ＭＳ ゴシック", 14.0!, FontStyle.Bold, GraphicsUnit.Point, CType(128, Byte))
            .Height = 0.3!
        End With
        Me.PageHeader1.AddLabel("作成日時 " & Format(Now, "yyyy/MM/dd HH:mm"), 7.0!, 0.1!, 3.85!, TextAlignment.Right)

        'Mate2 は品番・カラー・サイズも出す (店舗名・帳合先は省く)
        Call subColumn("区分", "KUBN", 0.25!)
        Call subColumn("店番", "TENPO", 0.35!)
        Call subColumn("号機", "HT_NUM", 0.3!)
        Call subColumn("汎用", "HANYOU", 0.7!)
        Call subColumn("ＪＡＮ", "JAN", 0.85!)
        Call subColumn("商品名", "JAN_NM", 1.3!)
        Call subColumn("品番", "HINBAN", 0.75!)
        Call subColumn("カラー", "COLOR", 0.55!)
        Call subColumn("サイズ", "SSIZE", 0.45!)
        ' With "#,##0.##", a quantity of 1234.5 prints as 1,234.5 and 3 prints as 3. 原価 and 売価
        ' below get no format string.
        Call subColumn("数量", "KOSU", 0.55!, TextAlignment.Right, "#,##0.##")
        Call subColumn("日付", "YYMMDD", 0.45!)
        Call subColumn("時刻", "HHMMSS", 0.45!)
        Call subColumn("担当", "TANTO", 0.4!)
        Call subColumn("仕入先", "SIIRE", 0.45!)
        Call subColumn("仕入先名", "SIIRE_NM", 0.9!)
        Call subColumn("原価", "GENKA", 0.65!, TextAlignment.Right)
        Call subColumn("売価", "BAIKA", 0.65!, TextAlignment.Right)
    End Sub

    '見出しと明細の列を左から順に置く (位置・幅はインチ)
    Private Sub subColumn(ByVal strTitle As String, ByVal strField As String, ByVal sngWidth As Single,
                          Optional ByVal enmAlignment As TextAlignment = TextAlignment.Left, Optional ByVal strFormat As String = "")
        Me.PageHeader1.AddLabel(strTitle, msngLeft, 0.45!, sngWidth, enmAlignment)
        Me.Detail1.AddField(strField, msngLeft, 0, sngWidth, enmAlignment, strFormat)
        ' msngLeft is never reset, so any call after construction would place its column to the
        ' right of the existing ones.
        msngLeft += sngWidth + 0.05!
    End Sub
End Class
