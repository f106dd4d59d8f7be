Module loginmodule

    ''' <summary>
    ''' Sign-in from the ribbon, the command bar and the WindowActivate handlers. The credentials
    ''' that loginaccounts stored in the current host's key are tried first. Without them the side
    ''' pane's login panel asks for them: the pane is shown now, or by its manager when the window
    ''' activates. Only a host that makes no pane (its item disabled) gets the login dialog.
    ''' </summary>
    Public Sub sideloginroutine()
        Dim sPath As String = hostregpath()
        Dim storedname As String = get_regkey(sPath, "zohousername")
        Dim storedpass As String = get_regkey(sPath, "zohopassword")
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
        Dim objaddin As AddinModule = ObroVik.MSO.OBDELIXAddinModule.CurrentInstance
        Dim objpane As Object = sidepaneinstance()
        If Not objpane Is Nothing Then
            objpane.Visible = True
            objpane.Activate()
            sidecontrolroutine(objaddin)
        ElseIf Not panesenabled(objaddin) Then
            Dim objlogin As New login
            objlogin.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Signs in with the given credentials for the pane's login panel and the login dialog:
    ''' bIntializeRegistry, loginaccounts and DoUserConfiguration, then the ribbon, command bar
    ''' and side pane. An empty user name or password sends nothing.
    ''' </summary>
    Public Function signinroutine(ByVal username As String, ByVal password As String, ByVal remember As Boolean) As Boolean
        If Trim(username) = "" Or password = "" Then
            Showmsgwindow(My.Resources.commonresource.commonmsg_mandatory, logger.WarningMessage)
            Return False
        End If
        storecredentials = remember
        bIntializeRegistry()
        sidepaneinstance()
        If Not loginaccounts(Trim(username), password) Then
            ' loginaccounts itself reports only a failed request, not a refused login.
            Showmsgwindow(My.Resources.commonresource.commonmsg_signinerr, logger.WarningMessage)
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
        Dim objpane As Object = sidepaneinstance()
        If Not objpane Is Nothing Then
            objpane.Visible = True
            objpane.Activate()
            If StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                objpane.Size = New System.Drawing.Size(288, 574)
            End If
        End If
        objaddin.getstatus("")
        sidecontrolroutine(objaddin)
    End Sub

    ''' <summary>
    ''' A pane that its manager makes after a sign-in (at the first WindowActivate the add-in's
    ''' handler runs before the pane exists) shows the signed-in panels.
    ''' </summary>
    Public Sub sidepaneloaded()
        If gloginsuccess Then
            sidecontrolroutine(ObroVik.MSO.OBDELIXAddinModule.CurrentInstance)
        End If
    End Sub

    Public Sub sidecontrolroutine(ByVal objaddin As AddinModule)
        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
            objaddin.excelsidecontrolwindowload("")
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
            objaddin.wordsidecontrolwindow("")
        ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
            objaddin.powersidecontrolwindow("")
        End If
    End Sub

    ''' <summary>
    ''' Takes the host's pane instance, when there is one, as the WindowActivate handlers do, and
    ''' returns it. loginaccounts and the refreshers drive the pane; when the host has none yet,
    ''' they get one that is not shown.
    ''' </summary>
    Private Function sidepaneinstance() As Object
        Dim objaddin As AddinModule = ObroVik.MSO.OBDELIXAddinModule.CurrentInstance
        Dim objpane As Object = Nothing
        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
            objpane = objaddin.ObdelixExcelTaskPanesCollectionItem3.TaskPaneInstance
            If Not objpane Is Nothing Then
                custompanewindow = objpane
            ElseIf custompanewindow Is Nothing Then
                custompanewindow = New OBDELIXExcelTaskPane2
            End If
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
            objpane = objaddin.ObdelixWordTaskPanesCollectionItem2.CurrentTaskPaneInstance
            If Not objpane Is Nothing Then
                wordcustompanewindow = objpane
            ElseIf wordcustompanewindow Is Nothing Then
                wordcustompanewindow = New OBDELIXWordTaskPane1
            End If
        ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
            objpane = objaddin.ObdelixPowerPointTaskPanesCollectionItem1.TaskPaneInstance
            If Not objpane Is Nothing Then
                powercustompanewindow = objpane
            ElseIf powercustompanewindow Is Nothing Then
                powercustompanewindow = New OBDELIXPowerPointTaskPane1
            End If
        End If
        Return objpane
    End Function

    Private Function panesenabled(ByVal objaddin As AddinModule) As Boolean
        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
            Return objaddin.ObdelixExcelTaskPanesCollectionItem3.Enabled
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
            Return objaddin.ObdelixWordTaskPanesCollectionItem2.Enabled
        End If
        Return objaddin.ObdelixPowerPointTaskPanesCollectionItem1.Enabled
    End Function

    Private Function hostregpath() As String
        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
            Return "Software\Microsoft\Office\Excel\Addins\MyEvdezaPlugin.AddinModule"
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
            Return "Software\Microsoft\Office\Word\Addins\MyEvdezaPlugin.AddinModule"
        End If
        Return "Software\Microsoft\Office\Powerpoint\Addins\MyEvdezaPlugin.AddinModule"
    End Function

End Module
