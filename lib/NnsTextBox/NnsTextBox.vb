Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' 入力用テキストボックス。
''' NnsMode = DATE_MODE のとき、Text を yyyy/MM/dd に保つ: 有効な日付を yyyyMMdd や yyyy/M/d で
''' 入力してフォーカスを離れると yyyy/MM/dd に直し、日付として正しくなければ (NnsExitCheck = True の時)
''' NnsMsg をメッセージボックスで表示してフォーカスを留める。空欄はそのまま通す。
''' 他の Nns* プロパティは値を保持するだけ。
''' </summary>
Public Class NnsTextBox
    Inherits TextBox

    Public Enum CHAR_MODE
        FULL_HANKAKU = 0        '全角・半角
    End Enum

    Public Enum USE_MODE
        TEXT_MODE = 0           '文字
        DATE_MODE = 1           '日付 (yyyy/MM/dd)
    End Enum

    ''' <summary>
    ''' Either pattern is accepted: eight digits without separators, or slash-separated with one- or
    ''' two-digit month and day; the rewritten yyyy/MM/dd text parses again under the second
    ''' pattern, so leaving the box repeatedly keeps it unchanged.
    ''' </summary>
    Private Shared ReadOnly mstrDateFormat() As String = {"yyyyMMdd", "yyyy/M/d"}

    Public Property NnsCharMode As CHAR_MODE = CHAR_MODE.FULL_HANKAKU
    Public Property NnsDecimal As Integer = 0
    Public Property NnsDefault As String = ""
    Public Property NnsErrValue As Boolean = False
    Public Property NnsExitCheck As Boolean = True
    Public Property NnsFormat As String = ""
    Public Property NnsMaxByte As Integer = 32767
    Public Property NnsMaxValue As Decimal = 0
    Public Property NnsMinValue As Decimal = 0
    Public Property NnsMode As USE_MODE = USE_MODE.TEXT_MODE
    Public Property NnsMsg As String = ""
    Public Property NnsNextFocus As Boolean = True
    Public Property NnsOnlyChar As String = ""
    Public Property NnsSelAll As Boolean = True
    Public Property Nnsﾏｲﾅｽ As Boolean = False

    ''' <summary>
    ''' Runs when focus leaves and CausesValidation is set; setting e.Cancel keeps focus here.
    ''' InvariantCulture makes parsing and output use the Gregorian calendar whatever the user's
    ''' locale.
    ''' </summary>
    Protected Overrides Sub OnValidating(ByVal e As CancelEventArgs)
        Dim dteWork As Date

        If NnsMode = USE_MODE.DATE_MODE And NnsExitCheck = True And Trim(Me.Text) <> "" Then
            If Date.TryParseExact(Trim(Me.Text), mstrDateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dteWork) Then
                Me.Text = dteWork.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture)
            Else
                MessageBox.Show(NnsMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.SelectAll()
                e.Cancel = True
            End If
        End If
        ' Validating handlers run after the check, so they see the rewritten Text and any Cancel
        ' already set.
        MyBase.OnValidating(e)
    End Sub

End Class
