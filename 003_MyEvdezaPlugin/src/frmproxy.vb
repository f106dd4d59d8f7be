''' <summary>
''' Shows the proxy settings dialog with localized captions and fills its boxes from the global
''' proxy values. On OK it writes the edited values back into those same globals and closes the
''' dialog with DialogResult OK. The server and user name are trimmed, and the port text becomes a
''' number, before they are stored.
''' </summary>
Public Class frmproxy

    Private Sub frmproxy_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = My.Resources.commonresource.wordcustompane_proxysettings
        Labelproxy.Text = My.Resources.commonresource.frmproxy_proxy
        Labelserver.Text = My.Resources.commonresource.frmproxy_server
        Labelport.Text = My.Resources.commonresource.frmproxy_port
        Labelauth.Text = My.Resources.commonresource.wordcustompane_auth
        Labelusername.Text = My.Resources.commonresource.wordcustompane_username
        Labelpassword.Text = My.Resources.commonresource.wordcustompane_pass
        Buttonok.Text = My.Resources.commonresource.wordcustompane_ok
        Buttoncancel.Text = My.Resources.commonresource.wordcustompane_cancel
        TextBoxserver.Text = gzohoproxyserver
        ' A port of 0 leaves the port box untouched, so an unset port never shows as "0".
        If gzohoproxyport <> 0 Then
            TextBoxport.Text = CStr(gzohoproxyport)
        End If
        TextBoxusername.Text = gzohoproxyuser
        TextBoxpassword.Text = gzohoproxypass
    End Sub

    ''' <summary>
    ''' Sets the proxy values that loginaccounts reads for the next sign-in.
    ''' </summary>
    Private Sub Buttonok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Buttonok.Click
        gzohoproxyserver = Trim(TextBoxserver.Text)
        ' Val reads only the leading number and gives 0 for empty or non-numeric text. For
        ' example, "8080x" gives 8080 and "" gives 0, which the load step then shows as an empty
        ' box.
        gzohoproxyport = Val(TextBoxport.Text)
        gzohoproxyuser = Trim(TextBoxusername.Text)
        ' The password is stored exactly as typed, with any surrounding spaces, unlike the other
        ' three fields.
        gzohoproxypass = TextBoxpassword.Text
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
