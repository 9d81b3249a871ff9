' cntHaedPanel.cntHeadPanel: 画面上部のヘッダーパネル。
' mcntHP_NAME(0) タイトル、(1) プログラムID、(2) バージョン、(3)/(4) 店舗、(5)/(6) 端末、(7)/(8) 担当者。
Public Class cntHeadPanel
    Inherits UserControl

    Public mcntHP_NAME() As String

    ''' <summary>
    ''' One label per slot of mcntHP_NAME, matched by index.
    ''' </summary>
    Private mlblNAME(8) As Label

    Public Sub New()
        Dim i As Integer

        Me.Size = New Size(1020, 100)
        Me.BorderStyle = BorderStyle.FixedSingle

        For i = 0 To 8
            mlblNAME(i) = New Label
            mlblNAME(i).AutoSize = True
            Me.Controls.Add(mlblNAME(i))
        Next

        'タイトル (左に大きく)
        mlblNAME(0).Font = New Font(Me.Font.FontFamily, 20, FontStyle.Bold)
        mlblNAME(0).Location = New Point(12, 30)
        'プログラムID、バージョン
        mlblNAME(1).Location = New Point(560, 15)
        mlblNAME(2).Location = New Point(710, 15)
        '店舗・端末・担当者 (見出し、値)
        For i = 3 To 8
            mlblNAME(i).Font = New Font(Me.Font.FontFamily, 11)
            ' Headings and values alternate: (i - 3) \ 2 picks the pair, 150 px apart, and an odd
            ' offset puts the value 75 px right of its heading. Example: i = 6 gives 560 + 150 +
            ' 75 = 785.
            mlblNAME(i).Location = New Point(560 + ((i - 3) \ 2) * 150 + ((i - 3) Mod 2) * 75, 55)
        Next

        mcntHP_Init()
    End Sub

    ''' <summary>
    ''' 表示名称 (9個) と表示をクリアする。
    ''' </summary>
    Public Sub mcntHP_Init()
        Dim i As Integer

        ' ReDim gives a new nine-element array, so an array a caller stored earlier is replaced.
        ReDim mcntHP_NAME(8)
        For i = 0 To 8
            mcntHP_NAME(i) = ""
            mlblNAME(i).Text = ""
        Next
    End Sub

    ''' <summary>
    ''' mcntHP_NAME の内容を表示する。
    ''' </summary>
    Public Sub mcntHP_Disp()
        Dim i As Integer

        For i = 0 To 8
            ' Expects at least nine entries in mcntHP_NAME.
            mlblNAME(i).Text = mcntHP_NAME(i)
        Next
    End Sub
End Class
