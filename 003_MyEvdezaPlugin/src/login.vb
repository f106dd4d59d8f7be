''' <summary>
''' Sign-in dialog that hands the name, password and remember choice to signinroutine, and closes
''' with OK only on success.
''' </summary>
Public Class login

    Private Sub Buttonsignin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Buttonsignin.Click
        If signinroutine(TextBoxusername.Text, TextBoxpassword.Text, CheckBoxremember.Checked) Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

End Class
