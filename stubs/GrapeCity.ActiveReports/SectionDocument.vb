' Stand-in for GrapeCity ActiveReports (SectionDocument): the pages a report's Run produced,
' each a list of positioned text items, and the printer that prints them.
Option Strict Off
Option Explicit On

Namespace GrapeCity.ActiveReports.Document

    ''' <summary>
    ''' Holds the pages as a plain list, plus one Printer made in the constructor. Each Page is a
    ''' list of text items placed in inches. Page.Draw scales inches and point sizes by a
    ''' units-per-inch factor, so 14 pt at 200 units per inch becomes a font of 14 × 200 / 72 ≈ 38.9
    ''' units.
    ''' </summary>
    Public Class SectionDocument
        Private mlstPages As New List(Of Section.Page)
        Private mobjPrinter As Global.GrapeCity.ActiveReports.Printing.Printer

        Public Sub New()
            mobjPrinter = New Global.GrapeCity.ActiveReports.Printing.Printer(Me)
        End Sub

        Public ReadOnly Property Pages As List(Of Section.Page)
            Get
                Return mlstPages
            End Get
        End Property

        Public ReadOnly Property Printer As Global.GrapeCity.ActiveReports.Printing.Printer
            Get
                Return mobjPrinter
            End Get
        End Property
    End Class

End Namespace

Namespace GrapeCity.ActiveReports.Document.Section

    Public Enum TextAlignment
        Left
        Center
        Right
    End Enum

    ' 1ページ (大きさはインチ)
    Public Class Page
        ' 画面と印刷の文字は、どのフォント名でも日本語ゴシック (IPAゴシック、Debian: fonts-ipafont-gothic) で描く
        Private Shared ReadOnly mfmlGothic As New FontFamily("IPAGothic")

        Private mlstItems As New List(Of PageItem)

        Public Sub New(ByVal sngWidth As Single, ByVal sngHeight As Single)
            Me.Width = sngWidth
            Me.Height = sngHeight
        End Sub

        Public ReadOnly Property Width As Single
        Public ReadOnly Property Height As Single

        Public ReadOnly Property Items As List(Of PageItem)
            Get
                Return mlstItems
            End Get
        End Property

        ' Graphics の (sngX, sngY) を左上に描く (画面と印刷で共用)。sngUnitsPerInch は Graphics の
        ' 1インチあたりの単位数 (文字の大きさも同じ単位で指定する)
        Public Sub Draw(ByVal g As Graphics, ByVal sngX As Single, ByVal sngY As Single, ByVal sngUnitsPerInch As Single)
            For Each objItem As PageItem In mlstItems
                Using objFont As New Font(mfmlGothic, objItem.Font.SizeInPoints * sngUnitsPerInch / 72.0!, objItem.Font.Style, GraphicsUnit.World)
                    ' 余白なしで1行に描き、枠からはみ出す分は切る
                    Using objFormat As New StringFormat(StringFormat.GenericTypographic)
                        objFormat.FormatFlags = StringFormatFlags.NoWrap
                        Select Case objItem.Alignment
                            Case TextAlignment.Right
                                objFormat.Alignment = StringAlignment.Far
                            Case TextAlignment.Center
                                objFormat.Alignment = StringAlignment.Center
                            Case Else
                                objFormat.Alignment = StringAlignment.Near
                        End Select
                        g.DrawString(objItem.Text, objFont, Brushes.Black,
                                     New RectangleF(sngX + objItem.Left * sngUnitsPerInch, sngY + objItem.Top * sngUnitsPerInch,
                                                    objItem.Width * sngUnitsPerInch, objItem.Height * sngUnitsPerInch), objFormat)
                    End Using
                End Using
            Next
        End Sub
    End Class

    ' ページ上の文字 (位置・大きさはインチ)
    Public Class PageItem
        Public Sub New(ByVal sngLeft As Single, ByVal sngTop As Single, ByVal sngWidth As Single, ByVal sngHeight As Single,
                       ByVal strText As String, ByVal objFont As Font, ByVal enmAlignment As TextAlignment)
            Me.Left = sngLeft
            Me.Top = sngTop
            Me.Width = sngWidth
            Me.Height = sngHeight
            Me.Text = strText
            Me.Font = objFont
            Me.Alignment = enmAlignment
        End Sub

        Public ReadOnly Property Left As Single
        Public ReadOnly Property Top As Single
        Public ReadOnly Property Width As Single
        Public ReadOnly Property Height As Single
        Public ReadOnly Property Text As String
        Public ReadOnly Property Font As Font
        Public ReadOnly Property Alignment As TextAlignment
    End Class

End Namespace
