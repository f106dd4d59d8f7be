' Handles the add-in's ribbon and side-window commands for Word, Excel and PowerPoint: opening a
' local file, opening or saving through the docstreewindow folder dialog, signing in and out, and
' resolving conflicting versions. Every handler branches on the shared typeofobject string,
' compared case-insensitively against "Word", "Excel" or "Power", and attaches to the already
' running host through GetObject. The save-as paths act only while gEvdezaTicketId is non-empty,
' and they set the shared addingnew flag to True before showing docstreewindow, while the open
' path sets it to False. logoutroutine posts a logout request, then clears the ticket, the
' credential globals and the per-host registry values, and the sign-out button refreshes the
' host's side window afterwards.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System
Imports ObroVik.MSO
Imports ObroVik.XL
Imports ObroVik.WD
Imports ObroVik.PP
Imports System.Drawing
Imports System.Data
Imports System.Windows.Forms
Imports System.IO
Imports System.Diagnostics


Partial Public Class AddinModule
    Inherits ObroVik.MSO.OBDELIXAddinModule

    ''' <summary>
    ''' For opening the local file , it is used for both Word,Excel and Power point
    ''' Typeofobject is the global variable to find out which option invoked this method.
    ''' </summary>
    Private Sub ObdelixRibbonlocal_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles ObdelixRibbonlocal.OnClick

        Dim opFD As String
        Dim FILE_NAME As String
        Dim FILE_NAME_1 As String
        Dim filename2 As String

        Try


            ' StrComp with vbTextCompare ignores case, so "word" or "WORD" also match; a
            ' typeofobject value that matches none of the three branches makes the handler do
            ' nothing.
            If StrComp(typeofobject, "Word", vbTextCompare) = 0 Then
                Dim wapp As Word.Application
                ' GetObject with no path attaches to a running Word instance; if Word is not
                ' running it throws, and the Catch below logs the error.
                wapp = GetObject(, "Word.Application")

                OpenFileDialog1.Title = "Please Select a File"
                ' The dialog starts in the folder held in osxlsdocusername, which logoutroutine
                ' sets to an empty string after a logout.
                OpenFileDialog1.InitialDirectory = osxlsdocusername

                ' A filter string is a display label and a semicolon-separated pattern list joined
                ' by a pipe, so only .doc and .docx files are listed.
                FILE_NAME = "*Word Documents|*.doc;*.docx"
                OpenFileDialog1.Filter = (FILE_NAME)

                ' The DialogResult is not checked, so the File.Exists test below decides whether
                ' anything is opened, for example when the user cancels.
                OpenFileDialog1.ShowDialog()

                opFD = OpenFileDialog1.FileName

                If System.IO.File.Exists(opFD) Then
                    wapp.Documents.Open(opFD)

                End If

                ' It is set after ShowDialog, so it only affects later uses of the shared
                ' OpenFileDialog1.
                OpenFileDialog1.RestoreDirectory = False
            

                ' These lines run whether or not a file was opened; when no document is open
                ' ActiveDocument throws and the Catch logs it. Marking NormalTemplate as saved
                ' stops Word from prompting to save the normal template.
                wapp.ActiveDocument.Activate()
                wapp.Visible = True
                wapp.NormalTemplate.Saved = True

            ElseIf StrComp(typeofobject, "Excel", vbTextCompare) = 0 Then
                Dim xapp As Excel.Application
                xapp = GetObject(, "Excel.Application")

                OpenFileDialog1.Title = "Please Select a File"
                OpenFileDialog1.RestoreDirectory = False
                OpenFileDialog1.InitialDirectory = osxlsdocusername

                FILE_NAME_1 = "Excel Worksheets|*.xls;*.xlsx"
                OpenFileDialog1.Filter = (FILE_NAME_1)

                OpenFileDialog1.ShowDialog()

                filename2 = OpenFileDialog1.FileName

                If System.IO.File.Exists(Trim(filename2)) Then


                    xapp.Workbooks.Open((filename2))
                End If


            ElseIf StrComp(typeofobject, "Power", vbTextCompare) = 0 Then

                Dim pptapp As PowerPoint.Application
                pptapp = GetObject(, "PowerPoint.Application")

                OpenFileDialog1.Title = "Please Select a File"
                OpenFileDialog1.InitialDirectory = osxlsdocusername

                Dim ppt_file_name As String = "PowerPoint Presentations|*.ppt;*.pptx"
                OpenFileDialog1.Filter = ppt_file_name

                OpenFileDialog1.ShowDialog()
                Dim filenew As String
                filenew = OpenFileDialog1.FileName

                If System.IO.File.Exists(Trim(filenew)) Then
                    ' filepowerpointclose is called with the chosen path before the Open call,
                    ' which passes ReadOnly false, Untitled false and WithWindow true, so the
                    ' presentation opens editable, under its own name, in a visible window.
                    filepowerpointclose(filenew)
                    pptapp.Presentations.Open(filenew, Office.MsoTriState.msoFalse, Office.MsoTriState.msoFalse, Office.MsoTriState.msoTrue)
                End If


                OpenFileDialog1.RestoreDirectory = False

                    
            End If


        Catch ex As Exception
            ' Any failure, including GetObject finding no running host, is passed to logthemessage
            ' as two entries, message then stack trace, and the handler returns normally.
            logthemessage("Error occured while opening the local documents" & ex.Message)
            logthemessage("Error occured while opening the local documents" & ex.StackTrace)


        End Try
    End Sub
    ''' <summary>
    ''' Logging off from  Evdeza Accounts Login Page
    ''' </summary>
   Sub logoutroutine()

       Try
            Dim postdata As Byte()
            Dim regkey As RegistryKey
            Dim Url As String
            Dim request_login As System.Net.HttpWebRequest
            Dim newStream_locallogin As Stream
            Dim keyname As String
            Dim returndata As String
            Dim response_login As System.Net.HttpWebResponse

            Dim sr As System.IO.StreamReader

            ' The body is empty because the logout data travels in the query string, so the POST
            ' sends zero bytes and ContentLength is 0.
            postdata = System.Text.Encoding.UTF8.GetBytes("")

            ' Without a ticket no request is sent, but the credential clearing further down still
            ' runs when storecredentials is False.
            If gEvdezaTicketId <> "" Then
                'The URL for Signing off
                Url = gEvdezaAccountsUrl + "logout?FROM_AGENT=true&ticket=" + gEvdezaTicketId
                ' The URL is gEvdezaAccountsUrl followed by logout?FROM_AGENT=true&ticket= and the
                ' ticket as is; with a ticket ABC the query ends in ticket=ABC.
                request_login = DirectCast(System.Net.WebRequest.Create(Url), System.Net.HttpWebRequest)

                With request_login
                    ' With redirects not followed, a redirect reply is returned as the response
                    ' itself, and its body is what the non-empty check below tests.
                    .AllowAutoRedirect = False
                    .KeepAlive = False
                    .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"

                    .Accept = "*/*"

                    .Method = "POST"
                    ' The proxy is set only when proxypresent is True; otherwise the request keeps
                    ' the default proxy.
                    If proxypresent Then

                        .Proxy = cproxy

                    End If


                    .ContentType = "application/x-www-form-urlencoded"
                    .ContentLength = postdata.Length
                    .Headers.Add("Translate", "f")
                    .Headers.Add("Brief", "t")
                End With


                ' The Finally disposes the request stream even if Write throws, so the
                ' connection's stream is not left open on that path.
                newStream_locallogin = request_login.GetRequestStream()

                Try

                    newStream_locallogin.Write(postdata, 0, postdata.Length)
                    newStream_locallogin.Flush()
                    newStream_locallogin.Close()
                Finally
                    If Not newStream_locallogin Is Nothing Then newStream_locallogin.Dispose()
                End Try

                ' GetResponse throws a WebException for an error status such as 404 or 500, which
                ' skips all clearing below and lands in the Catch.
                response_login = request_login.GetResponse()
                sr = New System.IO.StreamReader(response_login.GetResponseStream())

                returndata = sr.ReadToEnd()
                response_login.Close()


                ' Only a non-empty reply counts as a completed logout; an empty body leaves the
                ' ticket, the login flag and the registry untouched.
                If returndata <> "" Then
                    gloginsuccess = False
                    getstatus("")
                    If StrComp(typeofobject, "Excel", vbTextCompare) = 0 Then
                        ' Each host keeps its own key under
                        ' HKEY_CURRENT_USER\Software\Microsoft\Office\<host>\Addins; OpenSubKey
                        ' with True opens it writable and returns Nothing if the key does not
                        ' exist.
                        keyname = "Software\Microsoft\Office\Excel\Addins\MyEvdezaPlugin.AddinModule"
                        regkey = Registry.CurrentUser.OpenSubKey(keyname, True)

                        ' The stored ticket is blanked before the side window is reloaded with an
                        ' empty argument.
                        Call registrymodule.create_regkey(regkey, "zohoticketid", "")
                        Call excelsidecontrolwindowload("")
                    ElseIf StrComp(typeofobject, "Word", vbTextCompare) = 0 Then
                        keyname = "Software\Microsoft\Office\Word\Addins\MyEvdezaPlugin.AddinModule"
                        regkey = Registry.CurrentUser.OpenSubKey(keyname, True)

                        Call registrymodule.create_regkey(regkey, "zohoticketid", "")
                        Call wordsidecontrolwindow("")
                    ElseIf StrComp(typeofobject, "Power", vbTextCompare) = 0 Then
                        keyname = "Software\Microsoft\Office\Powerpoint\Addins\MyEvdezaPlugin.AddinModule"
                        regkey = Registry.CurrentUser.OpenSubKey(keyname, True)

                        Call registrymodule.create_regkey(regkey, "zohoticketid", "")
                        Call powersidecontrolwindow("")

                    End If
                    ' regkey stays Nothing when typeofobject matches no host, hence the check
                    ' before Close.
                    If Not regkey Is Nothing Then regkey.Close()

                    ' These globals are cleared last, so if a registry or window call above
                    ' throws, the Catch still resets the ticket and credentials, though
                    ' osxlsdocusername then keeps its value.
                    gEvdezaTicketId = ""
                    gzohousername = ""
                    gzohopassword = ""
                    osxlsdocusername = ""

                End If

            End If

            ' When storecredentials is False, all seven stored values for the current host (user,
            ' password, ticket and the four proxy settings) are blanked, whether or not a ticket
            ' existed.
            If storecredentials = False Then

                If StrComp(typeofobject, "Excel", vbTextCompare) = 0 Then

                    regkey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Excel\Addins\MyEvdezaPlugin.AddinModule", True)

                    Call registrymodule.create_regkey(regkey, "zohousername", "")
                    Call registrymodule.create_regkey(regkey, "zohopassword", "")
                    Call registrymodule.create_regkey(regkey, "zohoticketid", "")
                    Call registrymodule.create_regkey(regkey, "zohoproxyuser", "")
                    Call registrymodule.create_regkey(regkey, "zohoproxypass", "")
                    Call registrymodule.create_regkey(regkey, "zohoproxyserver", "")
                    Call registrymodule.create_regkey(regkey, "zohoproxyport", "")

                ElseIf StrComp(typeofobject, "Word", vbTextCompare) = 0 Then

                    regkey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Word\Addins\MyEvdezaPlugin.AddinModule", True)

                    Call registrymodule.create_regkey(regkey, "zohousername", "")
                    Call registrymodule.create_regkey(regkey, "zohopassword", "")
                    Call registrymodule.create_regkey(regkey, "zohoticketid", "")
                    Call registrymodule.create_regkey(regkey, "zohoproxyuser", "")
                    Call registrymodule.create_regkey(regkey, "zohoproxypass", "")
                    Call registrymodule.create_regkey(regkey, "zohoproxyserver", "")

                    Call registrymodule.create_regkey(regkey, "zohoproxyport", "")

                ElseIf StrComp(typeofobject, "Power", vbTextCompare) = 0 Then

                    ' Registry key names are case-insensitive, so this and the Powerpoint spelling
                    ' used above open the same key.
                    regkey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\PowerPoint\Addins\MyEvdezaPlugin.AddinModule", True)

                    Call registrymodule.create_regkey(regkey, "zohousername", "")
                    Call registrymodule.create_regkey(regkey, "zohopassword", "")
                    Call registrymodule.create_regkey(regkey, "zohoticketid", "")
                    Call registrymodule.create_regkey(regkey, "zohoproxyuser", "")
                    Call registrymodule.create_regkey(regkey, "zohoproxypass", "")
                    Call registrymodule.create_regkey(regkey, "zohoproxyserver", "")
                    Call registrymodule.create_regkey(regkey, "zohoproxyport", "")

                End If
                If Not regkey Is Nothing Then regkey.Close()
 
            End If


        Catch ex As Exception

            ' Error details are shown only when gEvdezaLogLevel is exactly Info; the = comparison
            ' is case-sensitive, unlike the StrComp in signinButton_Click.
            If gEvdezaLogLevel = "Info" Then

                Call Showmsgwindow("Error Occured while Signing off from Evdeza Accounts" + ex.Message, 1)
                Call Showmsgwindow("Error Occured while Signing off from Evdeza Accounts" + ex.StackTrace, 1)

            End If
            ' Whatever failed, the session is treated as ended: ticket, user name, password and
            ' login flag are reset, while the registry values keep whatever state they reached.
            gzohousername = ""
            gzohopassword = ""
            gEvdezaTicketId = ""
            gloginsuccess = False


        End Try

    End Sub


    ''' <summary>
    ''' Shows docstreewindow as a modal save dialog for the active document, workbook or
    ''' presentation, but only while a ticket is held; with no ticket the click does nothing.
    ''' </summary>
    Friend Sub ObdelixRibbonsaveas_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles ObdelixRibbonsaveas.OnClick

        'Saving the file initiates from here
        Dim filename As String

        Dim ziptTree As docstreewindow

        Try
            ziptTree = New docstreewindow
            If StrComp(typeofobject, "Word", vbTextCompare) = 0 Then

                If gEvdezaTicketId <> "" Then
                    Dim wordapp As Word.Application
                    ' ProgIDs are matched without regard to case, so word.Application finds the
                    ' same running Word as Word.Application elsewhere.
                    wordapp = GetObject(, "word.Application")
                    ' Path is empty for a document never saved to disk, so the name box is
                    ' pre-filled only for saved documents and left blank for new ones.
                    filename = wordapp.ActiveDocument.Path
                    ziptTree.Button1.Text = "Save"
                    ' addingnew True marks the coming docstreewindow session as a save;
                    ' fromzohobutton_Click sets it False for opening.
                    addingnew = True

                    ziptTree.Button1.Enabled = True
                    ziptTree.Labeldest.Visible = True
                    ziptTree.labelfilename.Visible = True

                    ziptTree.TextBox1.Visible = True

                    If filename <> "" Then
                        ziptTree.TextBox1.Text = wordapp.ActiveDocument.Name

                    End If

                    ' ShowDialog blocks until the dialog closes, and its result is not read here.
                    ziptTree.ShowDialog()

                End If

            ElseIf StrComp(typeofobject, "Excel", vbTextCompare) = 0 Then
                If gEvdezaTicketId <> "" Then
                    Dim xapp As Excel.Application
                    xapp = GetObject(, "Excel.Application")
                    ' As in the Word branch, an unsaved workbook has an empty Path, so its name is
                    ' not pre-filled.
                    filename = xapp.ActiveWorkbook.Path
                    ziptTree.Button1.Text = "Save"
                    addingnew = True

                    ziptTree.Button1.Enabled = True
                    ziptTree.Labeldest.Visible = True
                    ziptTree.labelfilename.Visible = True

                    ziptTree.TextBox1.Visible = True

                    If filename <> "" Then
                        ziptTree.TextBox1.Text = xapp.ActiveWorkbook.Name

                    End If

                    ziptTree.ShowDialog()
                End If

            ElseIf StrComp(typeofobject, "Power", vbTextCompare) = 0 Then
                If gEvdezaTicketId <> "" Then
                    Dim pptapp As PowerPoint.Application
                    pptapp = GetObject(, "Powerpoint.Application")
                    ' As in the other branches, an unsaved presentation has an empty Path, so its
                    ' name is not pre-filled.
                    filename = pptapp.ActivePresentation.Path
                    ziptTree.Button1.Text = "Save"
                    addingnew = True

                    ziptTree.Button1.Enabled = True
                    ziptTree.Labeldest.Visible = True
                    ziptTree.labelfilename.Visible = True

                    ziptTree.TextBox1.Visible = True

                    If filename <> "" Then
                        ziptTree.TextBox1.Text = pptapp.ActivePresentation.Name

                    End If

                    ziptTree.ShowDialog()
                End If

            End If

        Catch ex As Exception

            ' Errors from any host branch, such as no running host or no active document, are
            ' logged with the Error-saveas prefix.
            logthemessage("Error-saveas:" + ex.Message)
            logthemessage("Error-saveas:" + ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' All sign-in work is in sideloginroutine; an exception from it is shown only when
    ''' gEvdezaLogLevel equals Info ignoring case, otherwise nothing is shown or logged.
    ''' </summary>
    Private Sub signinButton_Click(ByVal sender As System.Object) Handles signinButton.Click

        'signing in initiates from here for both excel and word sidecontrolwindow
        Try


            sideloginroutine()

        Catch ex As Exception

            If StrComp(gEvdezaLogLevel, "Info", vbTextCompare) = 0 Then

                Call Showmsgwindow("Error Occured while Sign in to Evdeza" + ex.Message, logger.WarningMessage)
                Call Showmsgwindow("Error Occured while Sign in to Evdeza" + ex.StackTrace, logger.WarningMessage)

            End If

        End Try
    End Sub
    ''' <summary>
    ''' logoutroutine catches its own exceptions, so this refresh always runs; after a successful
    ''' logout the side window is reloaded a second time, and after a skipped or failed one this is
    ''' the only reload.
    ''' </summary>
    Private Sub signoutbutton_Click(ByVal sender As System.Object) Handles signoutbutton.Click

        'signing out of Evdeza accounts initiates from here from aside control window
        logoutroutine()

        If StrComp(typeofobject, "Excel", vbTextCompare) = 0 Then
            excelsidecontrolwindowload("")
        ElseIf StrComp(typeofobject, "Word", vbTextCompare) = 0 Then
            wordsidecontrolwindow("")
        ElseIf StrComp(typeofobject, "Power", vbTextCompare) = 0 Then
            powersidecontrolwindow("")
        End If

    End Sub

    Private Sub savebutton_Click(ByVal sender As System.Object) Handles savebutton.Click

        'For saving  the already existing file in Evdeza docs this part is covered
        'separate code is written for word,excel and power point presentation
        'All are using the same save button in the aside control window

        Try


            ' Dispatches to the host's save routine; errors from any of them are logged with the
            ' Saveexcelworkbook prefix, Word and PowerPoint included.
            If StrComp(typeofobject, "Excel", vbTextCompare) = 0 Then
                saveexcelroutine()

                'Saving for Word

            ElseIf StrComp(typeofobject, "Word", vbTextCompare) = 0 Then
                saveroutine()
                'Saving for powerpoint presentation
            ElseIf StrComp(typeofobject, "Power", vbTextCompare) = 0 Then
                savepresentation()

            End If

        Catch ex As Exception
            logthemessage("Saveexcelworkbook:" + ex.StackTrace)
            logthemessage("Saveexcelworkbook:" + ex.Message)

        End Try

    End Sub
    Private Sub saveasbutton_Click(ByVal sender As System.Object) Handles saveasbutton.Click

        'This routine displays the Evdeza tree for navigating the folders in Evdeza docs for 
        'for first time saving of the files.
        Dim filename As String
        Dim ziptTree As docstreewindow

        Try
            ' These are the same steps as ObdelixRibbonsaveas_OnClick, so changes here should be made
            ' in both places.
            ziptTree = New docstreewindow
            If StrComp(typeofobject, "Word", vbTextCompare) = 0 Then

                ' With no ticket nothing is shown, so the button does nothing while signed out.
                If gEvdezaTicketId <> "" Then
                    Dim wordapp As Word.Application
                    wordapp = GetObject(, "word.Application")
                    filename = wordapp.ActiveDocument.Path
                    ziptTree.Button1.Text = "Save"
                    addingnew = True

                    ziptTree.Button1.Enabled = True
                    ziptTree.Labeldest.Visible = True
                    ziptTree.labelfilename.Visible = True

                    ziptTree.TextBox1.Visible = True

                    ' The name box is pre-filled only when the active document has been saved to
                    ' disk before.
                    If filename <> "" Then
                        ziptTree.TextBox1.Text = wordapp.ActiveDocument.Name

                    End If

                    ziptTree.ShowDialog()

                End If

            ElseIf StrComp(typeofobject, "Excel", vbTextCompare) = 0 Then
                If gEvdezaTicketId <> "" Then
                    Dim xapp As Excel.Application
                    xapp = GetObject(, "Excel.Application")
                    filename = xapp.ActiveWorkbook.Path
                    ziptTree.Button1.Text = "Save"
                    addingnew = True

                    ziptTree.Button1.Enabled = True
                    ziptTree.Labeldest.Visible = True
                    ziptTree.labelfilename.Visible = True

                    ziptTree.TextBox1.Visible = True

                    If filename <> "" Then
                        ziptTree.TextBox1.Text = xapp.ActiveWorkbook.Name

                    End If

                    ziptTree.ShowDialog()
                End If

            ElseIf StrComp(typeofobject, "Power", vbTextCompare) = 0 Then
                If gEvdezaTicketId <> "" Then
                    Dim pptapp As PowerPoint.Application
                    pptapp = GetObject(, "Powerpoint.Application")
                    filename = pptapp.ActivePresentation.Path
                    ziptTree.Button1.Text = "Save"
                    addingnew = True

                    ziptTree.Button1.Enabled = True
                    ziptTree.Labeldest.Visible = True
                    ziptTree.labelfilename.Visible = True

                    ziptTree.TextBox1.Visible = True

                    If filename <> "" Then
                        ziptTree.TextBox1.Text = pptapp.ActivePresentation.Name

                    End If

                    ziptTree.ShowDialog()
                End If

            End If

        Catch ex As Exception

            logthemessage("Error-saveas:" + ex.Message)
            logthemessage("Error-saveas:" + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    '''Loading the Evdeza tree like treeview to enable the folder navigation
    ''' </summary>
    Private Sub fromzohobutton_Click(ByVal sender As System.Object) Handles fromzohobutton.Click

        'For opening a file with evdeza docs this part comes initialy from here
        Dim ziptTree As docstreewindow

        ' Unlike the save paths there is no ticket check; addingnew False puts the shared flag in
        ' open mode before the modal dialog is shown.
        ziptTree = New docstreewindow

        addingnew = False
        ziptTree.ShowDialog()

    End Sub
    ''' <summary>
    ''' For opening the local file , it is used for both Word,Excel and PowerPoint
    ''' Typeofobject is the global variable to find out which option invoked this method.
    ''' </summary>
    Private Sub fromlocalbutton_Click(ByVal sender As System.Object) Handles fromlocalbutton.Click

        ' These are the same steps as ObdelixRibbonlocal_OnClick, so changes here should be made in
        ' both places.
        Dim opFD As String
        Dim FILE_NAME As String
        Dim FILE_NAME_1 As String
        Dim filename2 As String

        Try


            ' Same host dispatch as the ribbon handler: the three branches use their own file
            ' filters.
            If StrComp(typeofobject, "Word", vbTextCompare) = 0 Then
                Dim wapp As Word.Application
                wapp = GetObject(, "Word.Application")

                OpenFileDialog1.Title = "Please Select a File"
                OpenFileDialog1.InitialDirectory = osxlsdocusername

                FILE_NAME = "*Word Documents|*.doc;*.docx"
                OpenFileDialog1.Filter = (FILE_NAME)

                OpenFileDialog1.ShowDialog()

                opFD = OpenFileDialog1.FileName

                If System.IO.File.Exists(opFD) Then
                    wapp.Documents.Open(opFD)

                End If

                OpenFileDialog1.RestoreDirectory = False


                ' As in the ribbon handler, these run even when no file was opened; with no open
                ' document ActiveDocument throws and the Catch logs it.
                wapp.ActiveDocument.Activate()
                wapp.Visible = True
                wapp.NormalTemplate.Saved = True

            ElseIf StrComp(typeofobject, "Excel", vbTextCompare) = 0 Then
                Dim xapp As Excel.Application
                xapp = GetObject(, "Excel.Application")

                OpenFileDialog1.Title = "Please Select a File"
                OpenFileDialog1.RestoreDirectory = False
                OpenFileDialog1.InitialDirectory = osxlsdocusername

                FILE_NAME_1 = "Excel Worksheets|*.xls;*.xlsx"
                OpenFileDialog1.Filter = (FILE_NAME_1)

                OpenFileDialog1.ShowDialog()

                filename2 = OpenFileDialog1.FileName

                If System.IO.File.Exists(Trim(filename2)) Then


                    xapp.Workbooks.Open((filename2))
                End If


            ElseIf StrComp(typeofobject, "Power", vbTextCompare) = 0 Then

                Dim pptapp As PowerPoint.Application
                pptapp = GetObject(, "PowerPoint.Application")

                OpenFileDialog1.Title = "Please Select a File"
                OpenFileDialog1.InitialDirectory = osxlsdocusername

                Dim ppt_file_name As String = "PowerPoint Presentations|*.ppt;*.pptx"
                OpenFileDialog1.Filter = ppt_file_name

                OpenFileDialog1.ShowDialog()
                Dim filenew As String
                filenew = OpenFileDialog1.FileName

                ' The existence check trims the name, while the Open call below receives it as the
                ' dialog returned it.
                If System.IO.File.Exists(Trim(filenew)) Then
                    filepowerpointclose(filenew)
                    pptapp.Presentations.Open(filenew, Office.MsoTriState.msoFalse, Office.MsoTriState.msoFalse, Office.MsoTriState.msoTrue)
                End If


                OpenFileDialog1.RestoreDirectory = False
            End If


        Catch ex As Exception
            logthemessage("Error occured while opening the local documents" & ex.Message)
            logthemessage("Error occured while opening the local documents" & ex.StackTrace)


        End Try
    End Sub
    ''' <summary>
    ''' Handles only Excel and Word; for PowerPoint or any other typeofobject value the click does
    ''' nothing.
    ''' </summary>
    Private Sub ObdelixRibbonconflictbutton_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles ObdelixRibbonconflictbutton.OnClick

        'for identifying and solving the conflict versions,this part comes into function
        Dim xapp As Excel.Application
        Dim wordapp As Word.Application
        Dim filename As String
        Try


            If StrComp(typeofobject, "Excel", vbTextCompare) = 0 Then

                xapp = GetObject(, "Excel.Application")


                ' The full path is Path, a backslash and Name; Path C:\Docs with Name a.xlsx gives
                ' C:\Docs\a.xlsx, and an unsaved workbook with an empty Path gives a leading
                ' backslash before its name.
                filename = xapp.ActiveWorkbook.Path + "\" + xapp.ActiveWorkbook.Name

                ' removelatestversionnode runs first with the name and full path, then the same
                ' save routine the side window's save button uses.
                Call removelatestversionnode(xapp.ActiveWorkbook.Name, filename)

                Call saveexcelroutine()

            ElseIf StrComp(typeofobject, "Word", vbTextCompare) = 0 Then

                wordapp = GetObject(, "Word.Application")
                filename = wordapp.ActiveDocument.Path + "\" + wordapp.ActiveDocument.Name
                ' Same order as the Excel branch: the version node is handled first, then
                ' saveroutine saves the document.
                Call removelatestversionnode(wordapp.ActiveDocument.Name, filename)

                 Call saveroutine()
            End If

        Catch ex As Exception

            ' Errors from either branch are logged with the Saveexcelworkbook prefix, stack trace
            ' first, then message.
            logthemessage("Saveexcelworkbook:" + ex.StackTrace)
            logthemessage("Saveexcelworkbook:" + ex.Message)

        End Try
    End Sub
End Class
