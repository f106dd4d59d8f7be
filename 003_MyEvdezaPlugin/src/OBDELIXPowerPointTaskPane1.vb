Public Class OBDELIXPowerPointTaskPane1

    ''' <summary>
    ''' The login panel's Sign In; the add-in's pane variable is this pane, which loginaccounts and
    ''' the refresh drive.
    ''' </summary>
    Private Sub Buttonsignin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Buttonsignin.Click
        powercustompanewindow = Me
        signinroutine(TextBoxusername.Text, TextBoxpassword.Text, CheckBoxremember.Checked)
    End Sub

    Private Sub OBDELIXPowerPointTaskPane1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If gloginsuccess Then
            powercustompanewindow = Me
            sidepaneloaded()
        End If
    End Sub

    Private Sub Labelproxysettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Labelproxysettings.Click
        Dim objproxy As New frmproxy
        objproxy.ShowDialog()
    End Sub

    Private Sub Labellogout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Labellogout.Click
        powercustompanewindow = Me
        sidelogoutroutine()
    End Sub

    ''' <summary>
    ''' A click on a row of the recent lists opens that document (docid = column 2, servicetype =
    ''' column 3).
    ''' </summary>
    Private Sub recentgrid_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView2.CellClick, DataGridView3.CellClick
        If e.RowIndex >= 0 Then
            Dim recentrow As System.Windows.Forms.DataGridViewRow = CType(sender, System.Windows.Forms.DataGridView).Rows(e.RowIndex)
            openlinepresent(CStr(recentrow.Cells(2).Value), CStr(recentrow.Cells(3).Value))
        End If
    End Sub

    Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        sharegriddeleteclick(DataGridView1, e)
    End Sub

End Class
