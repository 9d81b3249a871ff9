' Stand-in for GrapeCity ActiveReports (SectionReport): a plain replacement, not the real
' reporting engine. Run lays the report's sections out row by row into Document.Pages.
Option Strict Off
Option Explicit On

Namespace GrapeCity.ActiveReports

    Public Class SectionReport
        '用紙 A4 (インチ)、余白
        Private Const mcsngPaperShort As Single = 8.27!
        Private Const mcsngPaperLong As Single = 11.69!
        Private Const mcsngMargin As Single = 0.4!

        Private mobjDocument As New Global.GrapeCity.ActiveReports.Document.SectionDocument
        Private mlstSections As New List(Of Global.GrapeCity.ActiveReports.SectionReportModel.Section)

        ' DataView または DataTable
        Public Property DataSource As Object

        Public ReadOnly Property Document As Global.GrapeCity.ActiveReports.Document.SectionDocument
            Get
                Return mobjDocument
            End Get
        End Property

        ' PageHeader / Detail / PageFooter を Add する
        Public ReadOnly Property Sections As List(Of Global.GrapeCity.ActiveReports.SectionReportModel.Section)
            Get
                Return mlstSections
            End Get
        End Property

        ''' <summary>
        ''' Runs without raising report events such as ReportStart, FetchData or Format, which
        ''' ActiveReports raises while it runs a report.
        ''' </summary>
        Public Sub Run()
            '帳票作成: ページヘッダー、明細(1行ごと)、ページフッターをページに配置する
            Dim lstRows As New List(Of DataRowView)
            Dim objHeader As SectionReportModel.Section = Nothing
            Dim objDetail As SectionReportModel.Section = Nothing
            Dim objFooter As SectionReportModel.Section = Nothing
            Dim sngPageW As Single
            Dim sngPageH As Single
            Dim sngY As Single
            Dim sngBottom As Single
            Dim objPage As Global.GrapeCity.ActiveReports.Document.Section.Page = Nothing
            Dim objLastRow As DataRowView = Nothing
            Dim intPageRows As Integer = 0

            ' Only the last PageHeader, Detail and PageFooter in the list are used. Report and
            ' group headers and footers, which ActiveReports prints, are never laid out here.
            For Each objSection As SectionReportModel.Section In mlstSections
                If TypeOf objSection Is SectionReportModel.PageHeader Then objHeader = objSection
                If TypeOf objSection Is SectionReportModel.Detail Then objDetail = objSection
                If TypeOf objSection Is SectionReportModel.PageFooter Then objFooter = objSection
            Next

            ' DataTable は DefaultView で並べる
            Dim dtvData As DataView = Nothing
            If TypeOf Me.DataSource Is DataView Then
                dtvData = CType(Me.DataSource, DataView)
            ElseIf TypeOf Me.DataSource Is DataTable Then
                dtvData = CType(Me.DataSource, DataTable).DefaultView
            End If
            If dtvData IsNot Nothing Then
                For Each drvRow As DataRowView In dtvData
                    lstRows.Add(drvRow)
                Next
            End If

            If mobjDocument.Printer.Landscape Then
                sngPageW = mcsngPaperLong
                sngPageH = mcsngPaperShort
            Else
                sngPageW = mcsngPaperShort
                sngPageH = mcsngPaperLong
            End If
            sngBottom = sngPageH - mcsngMargin
            If objFooter IsNot Nothing Then sngBottom -= objFooter.Height

            mobjDocument.Pages.Clear()

            For intRow As Integer = 0 To lstRows.Count
                ' 最終行の後は何も置かない (0件でもヘッダーだけのページを作る)
                If intRow = lstRows.Count AndAlso objPage IsNot Nothing Then Exit For

                If objPage IsNot Nothing AndAlso objDetail IsNot Nothing AndAlso intPageRows > 0 _
                   AndAlso sngY + objDetail.Height > sngBottom Then
                    ' 改ページ
                    If objFooter IsNot Nothing Then objFooter.subPutItems(objPage, mcsngMargin, sngBottom, objLastRow)
                    objPage = Nothing
                End If

                If objPage Is Nothing Then
                    objPage = New Global.GrapeCity.ActiveReports.Document.Section.Page(sngPageW, sngPageH)
                    mobjDocument.Pages.Add(objPage)
                    intPageRows = 0
                    sngY = mcsngMargin
                    If objHeader IsNot Nothing Then
                        objHeader.subPutItems(objPage, mcsngMargin, sngY, If(intRow < lstRows.Count, lstRows(intRow), Nothing))
                        sngY += objHeader.Height
                    End If
                End If

                If intRow < lstRows.Count AndAlso objDetail IsNot Nothing Then
                    objDetail.subPutItems(objPage, mcsngMargin, sngY, lstRows(intRow))
                    sngY += objDetail.Height
                    intPageRows += 1
                    objLastRow = lstRows(intRow)
                End If
            Next

            If objFooter IsNot Nothing Then objFooter.subPutItems(objPage, mcsngMargin, sngBottom, objLastRow)
        End Sub
    End Class

End Namespace
