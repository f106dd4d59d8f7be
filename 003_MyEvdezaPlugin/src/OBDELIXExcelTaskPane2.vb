Public Class OBDELIXExcelTaskPane2

    ''' <summary>
    ''' The login panel's Sign In; the add-in's pane variable is this pane, which loginaccounts and
    ''' the refresh drive.
    ''' </summary>
    Private Sub Buttonsignin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Buttonsignin.Click
        custompanewindow = Me
        signinroutine(TextBoxusername.Text, TextBoxpassword.Text, CheckBoxremember.Checked)
    End Sub

    Private Sub OBDELIXExcelTaskPane2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If gloginsuccess Then
            custompanewindow = Me
            sidepaneloaded()
        End If
    End Sub

    Private Sub Labelproxysettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Labelproxysettings.Click
        Dim objproxy As New frmproxy
        objproxy.ShowDialog()
    End Sub

    Private Sub Labellogout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Labellogout.Click
        custompanewindow = Me
        sidelogoutroutine()
    End Sub

End Class
