' Stand-in for GrapeCity ActiveReports (Export.Pdf.Section.PdfExport): writes the document's
' pages to a PDF file with PDFsharp. Every font is drawn with the Japanese gothic font of the
' machine (Debian: fonts-ipafont-gothic).
Option Strict Off
Option Explicit On

Imports PdfSharp.Drawing
Imports PdfSharp.Fonts

Namespace GrapeCity.ActiveReports.Export.Pdf.Section

    ''' <summary>
    ''' Renders each page as a PDF page of the same size with PDFsharp. Each item is drawn as black
    ''' text clipped to its box, aligned top-left, top-center or top-right. Unlike ActiveReports, it
    ''' never reproduces item colors.
    ''' </summary>
    Public Class PdfExport
        Inherits System.ComponentModel.Component

        Shared Sub New()
            GlobalFontSettings.FontResolver = New JapaneseFontResolver
        End Sub

        Public Property Pagination As Boolean

        Public Sub Export(ByVal document As Global.GrapeCity.ActiveReports.Document.SectionDocument, ByVal filePath As String)
            Using objPdf As New PdfSharp.Pdf.PdfDocument
                For Each objPage As Global.GrapeCity.ActiveReports.Document.Section.Page In document.Pages
                    Dim objPdfPage As PdfSharp.Pdf.PdfPage = objPdf.AddPage()
                    objPdfPage.Width = XUnit.FromInch(objPage.Width)
                    objPdfPage.Height = XUnit.FromInch(objPage.Height)
                    Using g As XGraphics = XGraphics.FromPdfPage(objPdfPage)
                        For Each objItem As Global.GrapeCity.ActiveReports.Document.Section.PageItem In objPage.Items
                            Dim rctItem As New XRect(objItem.Left * 72, objItem.Top * 72, objItem.Width * 72, objItem.Height * 72)
                            Dim objFormat As XStringFormat = XStringFormats.TopLeft
                            Select Case objItem.Alignment
                                Case Global.GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
                                    objFormat = XStringFormats.TopRight
                                Case Global.GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                                    objFormat = XStringFormats.TopCenter
                            End Select
                            ' 枠からはみ出す文字は切る (画面・印刷と同じ)
                            Dim objState As XGraphicsState = g.Save()
                            g.IntersectClip(rctItem)
                            g.DrawString(objItem.Text, New XFont(objItem.Font.Name, objItem.Font.SizeInPoints, CType(objItem.Font.Style, XFontStyleEx)),
                                         XBrushes.Black, rctItem, objFormat)
                            g.Restore(objState)
                        Next
                    End Using
                Next
                objPdf.Save(filePath)
            End Using
        End Sub

        ' どのフォント名も日本語ゴシック (IPAゴシック) で描く
        Private Class JapaneseFontResolver
            Implements IFontResolver

            Private Const mcstrFontFile As String = "/usr/share/fonts/truetype/fonts-japanese-gothic.ttf"

            Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
                Return New FontResolverInfo("JapaneseGothic", isBold, isItalic)
            End Function

            Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
                Return System.IO.File.ReadAllBytes(mcstrFontFile)
            End Function
        End Class
    End Class

End Namespace
