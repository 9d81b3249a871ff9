''' <summary>
''' パスワード入力画面。OK で入力値を数値として mintPassWord に返す。
''' キャンセル、または数字以外の入力のときは -1 (どのパスワードとも一致しない値)。
''' </summary>
Public Class mFrmPassWord

    Public mintPassWord As Integer = -1     '入力されたパスワード

    ''' <summary>
    ''' Cleared on each load so a form shown again does not return the previous entry.
    ''' </summary>
    Private Sub mFrmPassWord_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mintPassWord = -1
        txtPassWord.Text = ""
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim intWork As Integer

        ' NumberStyles.None takes digits only, after Trim: "-5", "1,000" or a value over
        ' Integer.MaxValue fails and gives -1.
        If Integer.TryParse(Trim(txtPassWord.Text), Globalization.NumberStyles.None, Nothing, intWork) Then
            mintPassWord = intWork
        Else
            mintPassWord = -1
        End If
        ' A non-numeric entry still returns OK; the -1 marks it.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        mintPassWord = -1
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
