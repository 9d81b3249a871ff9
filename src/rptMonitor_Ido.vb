Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Document.Section

''' <summary>
''' 「本部へ書込み後の内容」移動の帳票。DataSource は gdtbMonitor (MakeMonitorIdoSQL)。
''' </summary>
Public Class rptMonitor_Ido
    Inherits GrapeCity.ActiveReports.SectionReport

    ''' <summary>
    ''' Builds the list of written 移動 records in code. The constructor sizes the page header and the
    ''' detail row, adds a title and the received-date label, then lays out one column per subColumn
    ''' call, each header label above its detail field. Columns appear left to right in call order.
    ''' The data source is not set in this class.
    ''' </summary>
    Private ReadOnly PageHeader1 As New PageHeader
    Private ReadOnly Detail1 As New Detail
    Private msngLeft As Single = 0

    Public Sub New(ByVal strTitleDate As String)
        Me.PageHeader1.Height = 0.7!
        Me.Detail1.Height = 0.18!
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.Detail1)

        With Me.PageHeader1.AddLabel("移動 書込みデータ一覧", 0, 0, 5.0!)
            .Font = New Font("ＭＳ ゴシック", 14.0!, FontStyle.Bold, GraphicsUnit.Point, CType(128, Byte))
            .Height = 0.3!
        End With
        ' strTitleDate is printed as given after the label text. If it is Nothing, VB's & treats
        ' it as empty.
        Me.PageHeader1.AddLabel("受信日時 " & strTitleDate, 7.0!, 0.1!, 3.85!, TextAlignment.Right)

        '移動 (IDOTZ) の内容
        Call subColumn("店番", "TENPO", 0.35!)
        Call subColumn("相手店", "ATEN", 0.45!)
        Call subColumn("部門", "BUMON", 0.35!)
        Call subColumn("相手部門", "ABUMON", 0.55!)
        Call subColumn("伝票日付", "DDATE", 0.6!)
        Call subColumn("伝票", "DENP", 0.5!)
        Call subColumn("行", "GYO", 0.25!, TextAlignment.Right)
        Call subColumn("ＪＡＮ", "JAN", 0.85!)
        Call subColumn("商品名", "JAN_NM", 1.4!)
        Call subColumn("数量", "KOSU", 0.55!, TextAlignment.Right, "#,##0.##")
        Call subColumn("原単価", "DKIN", 0.65!, TextAlignment.Right, "#,##0.##")
        Call subColumn("売単価", "UKIN", 0.6!, TextAlignment.Right, "#,##0")
        Call subColumn("原価金額", "DKEI", 0.75!, TextAlignment.Right, "#,##0")
        Call subColumn("売価金額", "UKEI", 0.75!, TextAlignment.Right, "#,##0")
        Call subColumn("摘要", "MEMO", 0.8!)
        Call subColumn("処理日", "S_DATE", 0.6!)
    End Sub

    '見出しと明細の列を左から順に置く (位置・幅はインチ)
    Private Sub subColumn(ByVal strTitle As String, ByVal strField As String, ByVal sngWidth As Single,
                          Optional ByVal enmAlignment As TextAlignment = TextAlignment.Left, Optional ByVal strFormat As String = "")
        Me.PageHeader1.AddLabel(strTitle, msngLeft, 0.45!, sngWidth, enmAlignment)
        Me.Detail1.AddField(strField, msngLeft, 0, sngWidth, enmAlignment, strFormat)
        ' Each column takes its width plus a 0.05 in gap. So 店番 starts at 0 and 相手店 at 0.40, and
        ' the sixteenth column, 処理日, ends at 10.75 in, just inside the date label's right edge at
        ' 10.85 in.
        msngLeft += sngWidth + 0.05!
    End Sub
End Class
