Namespace WebUpdateB
'サイレントモードで更新ファイルがあることを知らせる
Public Class frmUpdateAlert

    ''' <summary>
    ''' Each button only sets pb_bAutoUpdate and closes, and acting on the choice is left to the
    ''' code that showed this form.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        pb_bAutoUpdate = True
        Me.Close()
    End Sub

    Private Sub btnLater_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLater.Click
        pb_bAutoUpdate = False
        Me.Close()
    End Sub

    Private Sub chkNoAlert_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNoAlert.CheckedChanged
        ' Follows every change, so the flag holds the box's final state when the form closes.
        pb_bNoAlert = chkNoAlert.Checked
    End Sub
End Class
End Namespace
