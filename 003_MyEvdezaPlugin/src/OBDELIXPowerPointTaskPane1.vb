Public Class OBDELIXPowerPointTaskPane1

    Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        sharegriddeleteclick(DataGridView1, e, "Power")
    End Sub

End Class
