''' <summary>
''' Shows a report already loaded into the ActiveReports viewer and lets the user close it or print
''' it. Closing is done with F1 or the toolbar button, and printing with F9 or the other button.
''' Printing goes through a print dialog bound to the viewer's document. A confirmed print gets a
''' sequence number from the shared database object, is logged, and closes the form with
''' DialogResult Yes. The file also holds ListView comparers that sort rows by the text of one
''' column.
''' </summary>
Public Class frmViewH0601MT
    Private WithEvents btn1 As ToolStripButton = New ToolStripButton("F1 終了")
    Private WithEvents btn2 As ToolStripButton = New ToolStripButton("F9 印刷")

    Private Sub frmVieWH0601MT_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub frmVieWH0601MT_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' Items.Add appends to the end of the viewer's existing toolbar, so the print button ends
        ' up just before the exit button.
        With Me.Viewer1.Toolbar.ToolStrip
            .Items.Add(Me.btn2)
            .Items.Add(Me.btn1)
        End With
        Me.Refresh()
    End Sub

    Private Sub frmVieWH0601MT_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F1 marks the result Cancel so the caller can tell an exit apart from a completed print,
        ' which returns Yes.
        If e.KeyCode = Keys.F1 Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        ElseIf e.KeyCode = Keys.F9 Then
            Call Me.subPRINT_Go()
        End If
    End Sub

    Public Sub New()
        Call Me.InitializeComponent()

        With Me
            .StartPosition = FormStartPosition.CenterScreen
            .Text = ""
            .ControlBox = False
            .MaximizeBox = False
            .MinimizeBox = False
            .FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            ' KeyPreview lets the form's KeyDown see F1 and F9 even while the viewer control has
            ' focus.
            .KeyPreview = True
        End With

        With Me.Viewer1
            .ReportViewer.Zoom = 0.9
        End With

        With Me
            .Width = 1021
            .Height = 747
        End With
    End Sub
    ''' <summary>
    ''' Cancelling the dialog leaves the form open with no print and no log entry.
    ''' </summary>
    Private Sub subPRINT_Go()

        Dim pr As New PrintDialog   'プリントダイアログを使用

        Call Me.Refresh()           'フォームの描画
        With pr
            .Document = Me.Viewer1.Document.Printer
            .AllowPrintToFile = False '印刷をファイルへのチェックを不可
            '現在のページがあるときは、「ページ指定」のボタンを使用可
            If Me.Viewer1.Document.Pages.Count > 1 Then
                .AllowSomePages = True '「選択したページ」ボタンを使用可
                '範囲の初期値をすべてに設定
                .PrinterSettings.PrintRange = Printing.PrintRange.SomePages
                .PrinterSettings.FromPage = 1
                .PrinterSettings.ToPage = Me.Viewer1.Document.Pages.Count
            End If
        End With

        'ダイアログの表示
        If Windows.Forms.DialogResult.OK = pr.ShowDialog() Then
            Me.Cursor = Cursors.WaitCursor

            Call Me.Refresh()   'フォームの描画
            ' The final False arguments keep ActiveReports from showing its own dialog, since the
            ' PrintDialog above already collected the settings.
            GrapeCity.ActiveReports.PrintExtension.Print(Me.Viewer1.Document, False, False, False)

            Me.Cursor = Cursors.Default
            pr = Nothing

            '帳票印刷文書管理番号管理テーブルより、帳票印刷文書管理番号を取得する
            Call gobjCommDB.pfcGetSysdate()
            ' The sequence must be fetched before logging because the log line reads it from
            ' mintPrintSEQ_999.
            Call gobjCommDB.pfcGetRrinrSEQ_999()

            ' The sequence is zero-padded to eight digits, so 42 is logged as 00000042.
            Call gobjCommDB.psbログ出力(gstrPGMID & ",ハンディー受信モニター" & " 印字 " & ",文書管理連番 :" & Format(gobjCommDB.mintPrintSEQ_999, "00000000") & ",担当者 : " & glngIni担当者.ToString)

            Me.DialogResult = System.Windows.Forms.DialogResult.Yes
            Me.Close()
        End If
        pr = Nothing
    End Sub

    Private Sub btn1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn1.Click
        Call Me.Close()
    End Sub

    Private Sub btn2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn2.Click
        Call Me.subPRINT_Go()
    End Sub
End Class


''' <summary>
''' Instances are meant to be assigned to a ListView's ListViewItemSorter, with the column index
''' chosen by the constructor.
''' </summary>
Public Class ListViewItemComparer
    Public Class Ascending
        Implements IComparer
        Private mintCol As Integer
        Public Sub New()
            mintCol = 0
        End Sub
        Public Sub New(ByVal intColumn As Integer)
            mintCol = intColumn
        End Sub
        Public Function Compare(ByVal x As Object, ByVal y As Object) _
                          As Integer Implements IComparer.Compare
            Try
                Return [String].Compare( _
                    DirectCast(x, ListViewItem).SubItems(mintCol).Text, _
                    DirectCast(y, ListViewItem).SubItems(mintCol).Text)
            Catch ex As Exception
                ' Anything that is not a ListViewItem, or lacks the column, is treated as equal,
                ' so sorting never throws.
                Return 0
            End Try
        End Function
    End Class

    Public Class Descending
        Implements IComparer
        Private mintCol As Integer
        Public Sub New()
            mintCol = 0
        End Sub
        Public Sub New(ByVal intColumn As Integer)
            mintCol = intColumn
        End Sub
        '大小が逆
        Public Function Compare(ByVal y As Object, ByVal x As Object) _
                          As Integer Implements IComparer.Compare
            Try
                Return [String].Compare( _
                    DirectCast(x, ListViewItem).SubItems(mintCol).Text, _
                    DirectCast(y, ListViewItem).SubItems(mintCol).Text)
            Catch ex As Exception
                Return 0
            End Try
        End Function
    End Class
End Class
