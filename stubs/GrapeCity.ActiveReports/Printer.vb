' Stand-in for GrapeCity ActiveReports (Printing.Printer and PrintExtension): the document's
' printer is a PrintDocument that prints the document's pages in the range of its PrinterSettings.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing

Namespace GrapeCity.ActiveReports.Printing

    ''' <summary>
    ''' Prints one page per PrintPage event, from the first page or FromPage up to the smaller of
    ''' the last page and ToPage. PrintExtension.Print returns False only when its dialog is not
    ''' closed with OK; otherwise it prints at once and returns True.
    ''' </summary>
    Public Class Printer
        Inherits PrintDocument

        Private Const mcintDpi As Integer = 200

        Private mobjDocument As Global.GrapeCity.ActiveReports.Document.SectionDocument
        Private mintPage As Integer
        Private mintLastPage As Integer

        Friend Sub New(ByVal objDocument As Global.GrapeCity.ActiveReports.Document.SectionDocument)
            mobjDocument = objDocument
        End Sub

        ' 横向き (Run の前に設定する)
        Public Property Landscape As Boolean

        Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
            Me.DefaultPageSettings.Landscape = Me.Landscape
            mintPage = 0
            mintLastPage = mobjDocument.Pages.Count - 1
            If Me.PrinterSettings.PrintRange = PrintRange.SomePages Then
                mintPage = Me.PrinterSettings.FromPage - 1
                mintLastPage = Math.Min(Me.PrinterSettings.ToPage, mobjDocument.Pages.Count) - 1
            End If
            MyBase.OnBeginPrint(e)
        End Sub

        Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
            Dim objPage As Global.GrapeCity.ActiveReports.Document.Section.Page
            MyBase.OnPrintPage(e)
            If mintPage > mintLastPage Then
                e.HasMorePages = False
                Exit Sub
            End If
            ' ページを 200dpi の画像に描いてから印刷面に貼る (Mono の libgdiplus は印刷面に直接描く
            ' 文字の幅が画面と合わないため)。印刷面はポイント単位 (1インチ = 72)
            objPage = mobjDocument.Pages(mintPage)
            Using bmpPage As New Bitmap(CInt(objPage.Width * mcintDpi), CInt(objPage.Height * mcintDpi))
                bmpPage.SetResolution(mcintDpi, mcintDpi)
                Using g As Graphics = Graphics.FromImage(bmpPage)
                    g.PageUnit = GraphicsUnit.Pixel
                    g.Clear(Color.White)
                    objPage.Draw(g, 0, 0, mcintDpi)
                End Using
                e.Graphics.PageUnit = GraphicsUnit.Point
                e.Graphics.DrawImage(bmpPage, New RectangleF(0, 0, objPage.Width * 72, objPage.Height * 72))
            End Using
            mintPage += 1
            e.HasMorePages = (mintPage <= mintLastPage)
        End Sub
    End Class

End Namespace

Namespace GrapeCity.ActiveReports

    Public NotInheritable Class PrintExtension
        Private Sub New()
        End Sub

        ' 印刷する (usePrintingThread は使わず、その場で印刷する)
        Public Shared Function Print(ByVal sectionDocument As Global.GrapeCity.ActiveReports.Document.SectionDocument,
                                     ByVal showPrintDialog As Boolean, ByVal showPrintProgressDialog As Boolean,
                                     ByVal usePrintingThread As Boolean) As Boolean
            If showPrintDialog Then
                Using dlgPrint As New PrintDialog
                    dlgPrint.Document = sectionDocument.Printer
                    If dlgPrint.ShowDialog() <> DialogResult.OK Then Return False
                End Using
            End If
            If Not showPrintProgressDialog Then
                sectionDocument.Printer.PrintController = New StandardPrintController
            End If
            sectionDocument.Printer.Print()
            Return True
        End Function
    End Class

End Namespace
