Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Document.Section

''' <summary>
''' F5「エラーデータ表示」の帳票。DataSource は mdtbErrdat.DefaultView (全列 String)。
''' </summary>
Public Class rptErrList
    Inherits GrapeCity.ActiveReports.SectionReport

    ''' <summary>
    ''' Builds the error-list report entirely in code. The constructor adds a page header and a
    ''' detail section, writes the title and creation time, and then lays out the columns through
    ''' subColumn. msngLeft is the running left edge shared by those calls, so the column order on
    ''' the page follows the call order.
    ''' </summary>
    Private ReadOnly PageHeader1 As New PageHeader
    Private ReadOnly Detail1 As New Detail
    Private msngLeft As Single = 0

    Public Sub New()
        Me.PageHeader1.Height = 0.7!
        Me.Detail1.Height = 0.18!
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.Detail1)

        With Me.PageHeader1.AddLabel("エラーデータ一覧", 0, 0, 5.0!)
            .Font = New Font("ＭＳ ゴシック", 14.0!, FontStyle.Bold, GraphicsUnit.Point, CType(128, Byte))
            .Height = 0.3!
        End With
        ' The time is fixed into the label text when the report object is constructed.
        Me.PageHeader1.AddLabel("作成日時 " & Format(Now, "yyyy/MM/dd HH:mm"), 7.0!, 0.1!, 3.85!, TextAlignment.Right)

        '区分、店番、汎用、JAN、数量、日付、商品名、仕入先(売上は部門等)、店舗名、エラー内容
        Call subColumn("区分", "KUBUN", 0.25!)
        Call subColumn("区分名", "KUBUN_NM", 0.75!)
        Call subColumn("店番", "TENBAN", 0.35!)
        Call subColumn("汎用", "HANYOU", 0.8!)
        Call subColumn("ＪＡＮ", "JAN", 0.85!)
        Call subColumn("商品名", "NM", 2.0!)
        Call subColumn("数量", "KOSUU", 0.55!, TextAlignment.Right)
        Call subColumn("日付", "YYMMDD", 0.55!)
        Call subColumn("仕入先等", "ETC", 0.6!)
        Call subColumn("店舗名", "TENPO_NAME", 1.3!)
        Call subColumn("エラー内容", "BIKOU", 2.25!)
    End Sub

    '見出しと明細の列を左から順に置く (位置・幅はインチ)
    Private Sub subColumn(ByVal strTitle As String, ByVal strField As String, ByVal sngWidth As Single,
                          Optional ByVal enmAlignment As TextAlignment = TextAlignment.Left, Optional ByVal strFormat As String = "")
        Me.PageHeader1.AddLabel(strTitle, msngLeft, 0.45!, sngWidth, enmAlignment)
        Me.Detail1.AddField(strField, msngLeft, 0, sngWidth, enmAlignment, strFormat)
        ' Example: 区分 starts at 0 with width 0.25, so 区分名 starts at 0.30 and the next column at
        ' 1.10.
        msngLeft += sngWidth + 0.05!
    End Sub
End Class
