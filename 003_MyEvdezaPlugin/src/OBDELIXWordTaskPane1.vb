Public Class OBDELIXWordTaskPane1

    Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        sharegriddeleteclick(DataGridView1, e, "Word")
    End Sub

    Private Sub Labeladdzoho_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Labeladdzoho.Click
        addtoevdezaclick("Word")
    End Sub

End Class
