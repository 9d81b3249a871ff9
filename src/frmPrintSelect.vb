''' <summary>
''' A choice dialog: it stores the user's selection in two public fields and closes, so the caller
''' reads them afterwards. Closing through btn01 (or F1) leaves gstrMonitorType as Nothing. Buttons
''' 05–08 (or F5–F8) set it to "" or a four-letter suffix picked by radio buttons, and store the
''' pressed button's name in gstrBtnName. GroupBox1 is enabled only while rdoDataBaseData is
''' checked.
''' </summary>
Public Class frmPrintSelect

    Public gstrMonitorType As String = Nothing
    Public gstrBtnName As String = Nothing

    Private Sub frmPrintSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Reset on each load so a choice from an earlier showing of the same instance is not
        ' reported.
        gstrMonitorType = Nothing

    End Sub

    Private Sub frmPrintSelect_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' A function key acts only when its button is visible and enabled, so the keyboard can't
        ' trigger a hidden or disabled button; other keys do nothing.
        Select Case e.KeyCode
            Case Keys.F1           '処理終了
                If btn01.Visible = True And btn01.Enabled = True Then
                    btn01_Click(sender, e)
                End If
            Case Keys.F2
            Case Keys.F3
            Case Keys.F4
            Case Keys.F5
                If btn05.Visible = True And btn05.Enabled = True Then
                    ' The button itself is passed as sender so that btn5678_Click records its
                    ' name.
                    btn5678_Click(btn05, e)
                End If
            Case Keys.F6
                If btn06.Visible = True And btn06.Enabled = True Then
                    btn5678_Click(btn06, e)
                End If
            Case Keys.F7
                If btn07.Visible = True And btn07.Enabled = True Then
                    btn5678_Click(btn07, e)
                End If
            Case Keys.F8
                If btn08.Visible = True And btn08.Enabled = True Then
                    btn5678_Click(btn08, e)
                End If
            Case Keys.F9
            Case Keys.F10
            Case Keys.F11
            Case Keys.F12

        End Select


    End Sub
    Private Sub btn01_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn01.Click
        gstrMonitorType = Nothing
        Me.Close()

    End Sub

    Private Sub btn5678_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn05.Click, btn06.Click, btn07.Click, btn08.Click
        ' Starting from "" rather than Nothing marks that an output button was pressed. It stays
        ' "" for file data or when no suffix radio is checked. Example: with rdoDataBaseData and
        ' rdoIdo checked, F6 gives "_IDOT" and the Name of btn06.
        gstrMonitorType = ""
        If rdoDataBaseData.Checked = True Then
            If rdoSiire.Checked = True Then
                gstrMonitorType = "_SITZ"
            ElseIf rdoIdo.Checked = True Then
                gstrMonitorType = "_IDOT"
            ElseIf rdoFurikae.Checked = True Then
                gstrMonitorType = "_FURI"
            ElseIf rdoTana.Checked = True Then
                gstrMonitorType = "_TANA"
            End If
        End If
        gstrBtnName = CType(sender, Control).Name
        Me.Close()

    End Sub

    Private Sub rdoFileData_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoFileData.CheckedChanged, rdoDataBaseData.CheckedChanged

        ' Both radios share this handler, so the group follows rdoDataBaseData whichever one
        ' fires.
        GroupBox1.Enabled = rdoDataBaseData.Checked

    End Sub

End Class
