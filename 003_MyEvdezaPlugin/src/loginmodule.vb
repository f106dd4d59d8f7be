Module loginmodule

    ''' <summary>
    ''' Sign-in from the ribbon, the command bar and the WindowActivate handlers. The credentials
    ''' that loginaccounts stored in the current host's key are tried first; without them, or when
    ''' they fail, the login dialog asks for them.
    ''' </summary>
    Public Sub sideloginroutine()
        Dim sPath As String = hostregpath()
        Dim storedname As String = get_regkey(sPath, "zohousername")
        Dim storedpass As String = get_regkey(sPath, "zohopassword")
        sidepaneinstance()
        If storedname <> "" And storedpass <> "" Then
            decryptname = encryclass.Decrypt(storedname, "USER_PASSPHRASE", "USER_SALT", "SHA1", 3, "<init-vector-16>", 256)
            decryptpass = encryclass.Decrypt(storedpass, "PASS_PASSPHRASE", "PASS_SALT", "SHA1", 3, "<init-vector-16>", 256)
            decryptproxyuser = ""
            decryptproxypass = ""
            If get_regkey(sPath, "zohoproxyuser") <> "" Then
                decryptproxyuser = encryclass.Decrypt(get_regkey(sPath, "zohoproxyuser"), "USER_PASSPHRASE", "USER_SALT", "SHA1", 3, "<init-vector-16>", 256)
            End If
            If get_regkey(sPath, "zohoproxypass") <> "" Then
                decryptproxypass = encryclass.Decrypt(get_regkey(sPath, "zohoproxypass"), "PASS_PASSPHRASE", "PASS_SALT", "SHA1", 3, "<init-vector-16>", 256)
            End If
            gzohoproxyuser = decryptproxyuser
            gzohoproxypass = decryptproxypass
            gzohoproxyserver = get_regkey(sPath, "zohoproxyserver")
            gzohoproxyport = Val(get_regkey(sPath, "zohoproxyport"))
            ' Stored credentials outlive a sign-out only when they were to be remembered.
            If signinroutine(decryptname, decryptpass, True) Then
                Exit Sub
            End If
        End If
        Dim objlogin As New login
        objlogin.ShowDialog()
    End Sub

    ''' <summary>
    ''' Signs in with the given credentials for the pane's login panel and the login dialog:
    ''' bIntializeRegistry, loginaccounts and DoUserConfiguration, then the ribbon, command bar
    ''' and side pane. An empty user name or password sends nothing.
    ''' </summary>
    Public Function signinroutine(ByVal username As String, ByVal password As String, ByVal remember As Boolean) As Boolean
        If Trim(username) = "" Or password = "" Then
            Showmsgwindow(My.Resources.commonresource.commonmsg_mandatory, 2)
            Return False
        End If
        storecredentials = remember
        bIntializeRegistry()
        sidepaneinstance()
        If Not loginaccounts(Trim(username), password) Then
            ' loginaccounts itself reports only a failed request, not a refused login.
            Showmsgwindow(My.Resources.commonresource.commonmsg_signinerr, 2)
            Return False
        End If
        DoUserConfiguration(gzohousername)
        sidestatusroutine()
        Return True
    End Function

    ''' <summary>
    ''' Sign-out from a pane's Labellogout, as the ribbon's and command bar's Sign Out do.
    ''' </summary>
    Public Sub sidelogoutroutine()
        Dim objaddin As AddinModule = ObroVik.MSO.OBDELIXAddinModule.CurrentInstance
        objaddin.logoutroutine()
        sidecontrolroutine(objaddin)
    End Sub

    ''' <summary>
    ''' After a sign-in: shows the host's pane as WindowActivate does for a signed-in user, then
    ''' getstatus and the side-pane refresh.
    ''' </summary>
    Public Sub sidestatusroutine()
        Dim objaddin As AddinModule = ObroVik.MSO.OBDELIXAddinModule.CurrentInstance
        sidepaneinstance()
        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 And Not custompanewindow Is Nothing Then
            custompanewindow.Visible = True
            custompanewindow.Activate()
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 And Not wordcustompanewindow Is Nothing Then
            wordcustompanewindow.Visible = True
            wordcustompanewindow.Activate()
        ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 And Not powercustompanewindow Is Nothing Then
            powercustompanewindow.Visible = True
            powercustompanewindow.Activate()
            powercustompanewindow.Size = New System.Drawing.Size(288, 574)
        End If
        objaddin.getstatus("")
        sidecontrolroutine(objaddin)
    End Sub

    Private Sub sidecontrolroutine(ByVal objaddin As AddinModule)
        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
            objaddin.excelsidecontrolwindowload("")
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
            objaddin.wordsidecontrolwindow("")
        ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
            objaddin.powersidecontrolwindow("")
        End If
    End Sub

    ''' <summary>
    ''' Takes the host's pane instance, when there is one, as the WindowActivate handlers do;
    ''' loginaccounts and the refreshers drive it.
    ''' </summary>
    Private Sub sidepaneinstance()
        Dim objaddin As AddinModule = ObroVik.MSO.OBDELIXAddinModule.CurrentInstance
        If objaddin Is Nothing Then
            Exit Sub
        End If
        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 And Not objaddin.ObdelixExcelTaskPanesCollectionItem3.TaskPaneInstance Is Nothing Then
            custompanewindow = objaddin.ObdelixExcelTaskPanesCollectionItem3.TaskPaneInstance
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 And Not objaddin.ObdelixWordTaskPanesCollectionItem2.CurrentTaskPaneInstance Is Nothing Then
            wordcustompanewindow = objaddin.ObdelixWordTaskPanesCollectionItem2.CurrentTaskPaneInstance
        ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 And Not objaddin.ObdelixPowerPointTaskPanesCollectionItem1.TaskPaneInstance Is Nothing Then
            powercustompanewindow = objaddin.ObdelixPowerPointTaskPanesCollectionItem1.TaskPaneInstance
        End If
    End Sub

    Private Function hostregpath() As String
        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
            Return "Software\Microsoft\Office\Excel\Addins\MyEvdezaPlugin.AddinModule"
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
            Return "Software\Microsoft\Office\Word\Addins\MyEvdezaPlugin.AddinModule"
        End If
        Return "Software\Microsoft\Office\Powerpoint\Addins\MyEvdezaPlugin.AddinModule"
    End Function

End Module
