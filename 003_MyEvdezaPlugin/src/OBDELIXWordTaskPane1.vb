Public Class OBDELIXWordTaskPane1

    Private Sub Buttonsignin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Buttonsignin.Click
        signinroutine(TextBoxusername.Text, TextBoxpassword.Text, CheckBoxremember.Checked)
    End Sub

    Private Sub Labelproxysettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Labelproxysettings.Click
        Dim objproxy As New frmproxy
        objproxy.ShowDialog()
    End Sub

    Private Sub Labellogout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Labellogout.Click
        sidelogoutroutine()
    End Sub

End Class
