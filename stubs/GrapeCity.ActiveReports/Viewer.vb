' Stand-in for GrapeCity ActiveReports (Viewer.Win.Viewer): a WinForms control with a toolbar
' strip and a scrolling area that paints the document's pages one below the other.
Option Strict Off
Option Explicit On

Namespace GrapeCity.ActiveReports.Viewer.Win

    Public Class Viewer
        Inherits UserControl

        Private Const mcintGap As Integer = 12     'ページ間の余白(ピクセル)

        Private mobjDocument As Global.GrapeCity.ActiveReports.Document.SectionDocument
        Private mobjReportViewer As ReportViewerSettings
        Private mobjTableOfContents As New TableOfContentsSettings
        Private mobjToolbar As ToolbarSettings
        Private WithEvents mpnlPages As PagePanel

        Public Sub New()
            mpnlPages = New PagePanel
            mpnlPages.Dock = DockStyle.Fill
            mpnlPages.BackColor = SystemColors.ControlDark
            ' The toolbar strip is left empty here, without the page, zoom and print buttons that
            ' the ActiveReports viewer shows.
            mobjToolbar = New ToolbarSettings(New ToolStrip)
            mobjToolbar.ToolStrip.Dock = DockStyle.Top
            Me.Controls.Add(mpnlPages)
            Me.Controls.Add(mobjToolbar.ToolStrip)
            mobjReportViewer = New ReportViewerSettings(Me)
        End Sub

        Public ReadOnly Property ReportViewer As ReportViewerSettings
            Get
                Return mobjReportViewer
            End Get
        End Property

        Public ReadOnly Property TableOfContents As TableOfContentsSettings
            Get
                Return mobjTableOfContents
            End Get
        End Property

        Public ReadOnly Property Toolbar As ToolbarSettings
            Get
                Return mobjToolbar
            End Get
        End Property

        Public Property Document As Global.GrapeCity.ActiveReports.Document.SectionDocument
            Get
                Return mobjDocument
            End Get
            Set(ByVal value As Global.GrapeCity.ActiveReports.Document.SectionDocument)
                mobjDocument = value
                Call subLayoutPages()
            End Set
        End Property

        ' 1インチあたりのピクセル数 (倍率込み)
        Private Function fncPixelsPerInch(ByVal g As Graphics) As Single
            Return g.DpiX * CSng(mobjReportViewer.Zoom)
        End Function

        ' スクロール範囲をページ数と倍率に合わせる
        Friend Sub subLayoutPages()
            Dim sngPpi As Single
            Dim intW As Integer = 0
            Dim intH As Integer = mcintGap
            Using g As Graphics = mpnlPages.CreateGraphics()
                sngPpi = fncPixelsPerInch(g)
            End Using
            If mobjDocument IsNot Nothing Then
                For Each objPage As Global.GrapeCity.ActiveReports.Document.Section.Page In mobjDocument.Pages
                    intW = Math.Max(intW, CInt(objPage.Width * sngPpi) + mcintGap * 2)
                    intH += CInt(objPage.Height * sngPpi) + mcintGap
                Next
            End If
            mpnlPages.AutoScrollMinSize = New Size(intW, intH)
            mpnlPages.AutoScrollPosition = New Point(0, 0)
            mpnlPages.Invalidate()
        End Sub

        Private Sub mpnlPages_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles mpnlPages.Paint
            Dim sngPpi As Single = fncPixelsPerInch(e.Graphics)
            Dim intTop As Integer = mcintGap + mpnlPages.AutoScrollPosition.Y
            Dim intLeft As Integer
            Dim rctPage As Rectangle
            If mobjDocument Is Nothing Then Exit Sub
            For Each objPage As Global.GrapeCity.ActiveReports.Document.Section.Page In mobjDocument.Pages
                intLeft = Math.Max(mcintGap, (mpnlPages.ClientSize.Width - CInt(objPage.Width * sngPpi)) \ 2) + mpnlPages.AutoScrollPosition.X
                rctPage = New Rectangle(intLeft, intTop, CInt(objPage.Width * sngPpi), CInt(objPage.Height * sngPpi))
                If rctPage.IntersectsWith(e.ClipRectangle) Then
                    e.Graphics.FillRectangle(Brushes.White, rctPage)
                    e.Graphics.DrawRectangle(Pens.Black, rctPage)
                    objPage.Draw(e.Graphics, rctPage.Left, rctPage.Top, sngPpi)
                End If
                intTop += rctPage.Height + mcintGap
            Next
        End Sub

        Private Sub mpnlPages_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles mpnlPages.Resize
            mpnlPages.Invalidate()
        End Sub

        ' ページ表示域 (ちらつき防止)
        Private Class PagePanel
            Inherits Panel
            Public Sub New()
                Me.AutoScroll = True
                Me.DoubleBuffered = True
            End Sub
        End Class

        Public Class ReportViewerSettings
            Private mobjOwner As Viewer
            Private mdblZoom As Double = 1.0

            Friend Sub New(ByVal objOwner As Viewer)
                mobjOwner = objOwner
            End Sub

            ' 表示倍率 (1 = 100%)
            Public Property Zoom As Double
                Get
                    Return mdblZoom
                End Get
                Set(ByVal value As Double)
                    mdblZoom = value
                    mobjOwner.subLayoutPages()
                End Set
            End Property

            ''' <summary>
            ''' CurrentPage, MultiplePageCols, MultiplePageRows and ViewType are only stored. Layout
            ''' and painting never read them, and every page is drawn in one scrolling column, so
            ''' setting them does not move or rearrange pages as it does in ActiveReports.
            ''' </summary>
            Public Property CurrentPage As Integer
            Public Property MultiplePageCols As Integer
            Public Property MultiplePageRows As Integer
            Public Property ViewType As Global.GrapeCity.Viewer.Common.Model.ViewType
        End Class

        Public Class TableOfContentsSettings
            ''' <summary>
            ''' Only stored: no table-of-contents pane is ever shown here.
            ''' </summary>
            Public Property Text As String = ""
            Public Property Width As Integer
        End Class

        Public Class ToolbarSettings
            Private mtlsToolStrip As ToolStrip

            Friend Sub New(ByVal tlsToolStrip As ToolStrip)
                mtlsToolStrip = tlsToolStrip
            End Sub

            Public ReadOnly Property ToolStrip As ToolStrip
                Get
                    Return mtlsToolStrip
                End Get
            End Property

            Public Property Font As Font
                Get
                    Return mtlsToolStrip.Font
                End Get
                Set(ByVal value As Font)
                    mtlsToolStrip.Font = value
                End Set
            End Property
        End Class
    End Class

End Namespace

Namespace GrapeCity.Viewer.Common.Model

    Public Enum ViewType
        Normal
    End Enum

End Namespace
