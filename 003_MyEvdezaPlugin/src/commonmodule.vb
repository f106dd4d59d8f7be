Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Reflection
Imports System.Web.HttpUtility
Imports Microsoft.Win32
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic
Imports System.Security
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports System.Xml
Imports System.Web
Imports System.IO.StringReader
Imports System.Collections.Specialized
Imports Jayrock
Imports Jayrock.Json

''' <summary>
''' Shared state and helpers for an Office add-in that runs in Excel, Word or PowerPoint. The field
''' typeofobject (Excel, Word or Power) chooses which task pane, per-user XML file and registry key
''' each routine uses. loginaccounts keeps the returned ticket and proxy, and later document
''' requests use both. Per-user folders named after gzohousername hold map files that link server
''' ids to local files, and recent lists, kept to six entries, that fill the pane grids. Map
''' routines reload the shared xmldom from file before editing it, so oslogusername must be set
''' first.
''' </summary>
Module commonmodule
    Public m_arrItemToolTips As String()
    Dim RequestDetails As String
    Dim ErrorCode As String
    Dim ErrorMsg As String
    Dim listdocvalue As String
    Public cultureinfo As String
    ''' <summary>
    ''' Shared counter for every For i loop in this module that does not declare its own. A loop
    ''' body must not call another routine that also loops on this variable, or the outer loop's
    ''' position changes under it.
    ''' </summary>
    Private i As Integer
    ''' <summary>
    ''' Set by loginaccounts before the request and cleared when sign-in fails. Every per-user
    ''' folder path uses its trimmed value as the folder name, so it must be set before the path
    ''' helpers run.
    ''' </summary>
    Public gzohousername As String
    ''' <summary>
    ''' Plain-text password kept after sign-in; the map routines encrypt it again into each entry's
    ''' password child.
    ''' </summary>
    Public gzohopassword As String
    ''' <summary>
    ''' Proxy user and password. loginaccounts builds a proxy only when both are non-empty, and
    ''' encrypts each one separately for the registry.
    ''' </summary>
    Public gzohoproxyuser As String
    Public gzohoproxypass As String
    Public gzohoproxyserver As String
    ''' <summary>
    ''' Read by checkworkbooklocalexist after the local-version dialog closes. 1 means download, 0
    ''' means no download, and any other value, including the preset 3, also means download.
    ''' </summary>
    Public filestatus As Integer
    Public gzohoproxyport As Integer
    ''' <summary>
    ''' Server base addresses that bIntializeRegistry loads, with a built-in default for each blank
    ''' registry value. Request code appends relative paths such as login? or api/private/...
    ''' directly, so each value needs a trailing slash.
    ''' </summary>
    Public gEvdezaSheetServerName As String
    Public gEvdezaAccountsUrl As String
    ''' <summary>
    ''' Compared with Info, ignoring case, to decide whether errors also appear in message windows
    ''' with their stack traces; bIntializeRegistry defaults it to Error.
    ''' </summary>
    Public gEvdezaLogLevel As String
    Public gEvdezaWriterServerName As String
    Public gEvdezaDocServerName As String
    Public listdocid, listupdatelock, listcreatetime, listupdatetime, listextension, listdocurl, listversion As String
    Public tempfilepath, listsharedocvalue, listsharedocid, listshareduser, listsharecreatetime, listshareauthor As String
    Public gzoholanguage As String
    Public listshareupdatetime, listshareextension, listsharedocurl, listshareversion, shareddocvalue As String
    ''' <summary>
    ''' Selects which host application the shared routines act for. The code tests for Excel, Word
    ''' and Power, mostly ignoring case but with exact case in some routines, and a value matching
    ''' none of them runs none of those routines' host branches.
    ''' </summary>
    Public typeofobject As String
    ''' <summary>
    ''' Holds the raw response of the folder listing request. Once it is non-empty the
    ''' recent-document routines skip that request, so it works as a once-per-session cache.
    ''' </summary>
    Public sidedocumentstring, documentstring As String
    ''' <summary>
    ''' oslogusername and sgetlogfile1 hold the per-user AppData folder with a trailing backslash,
    ''' and osxlsdocusername and sgetuser1 hold the Documents one. Most file names in this module
    ''' are appended straight to oslogusername.
    ''' </summary>
    Public tempconflictdocusername, tempconflictxlsusername, oslogusername, osxlsdocusername, sgetlogfile1, sgetuser1, sgetlogfile11 As String
    ''' <summary>
    ''' One shared encryption helper. Each Encrypt call here passes one of two fixed parameter sets,
    ''' one for names and one for passwords.
    ''' </summary>
    Public encryclass As New Encryption()
    Public encryptname, encryptpass, decryptname, decryptpass, encryptproxyuser, encryptproxypass, decryptproxyuser, decryptproxypass As String
    Public wordextn, excelextn, powerextn As String
    Public objwordversion, objexcelversion, objpresentationversion As System.Version
    Public majorfolderpath As String
    ''' <summary>
    ''' Ticket returned by the accounts server on sign-in. Every later document request passes it in
    ''' the query string, and it is cleared whenever sign-in fails.
    ''' </summary>
    Public gEvdezaTicketId As String
    ''' <summary>
    ''' Module-wide XML document and cursors shared by the map-file routines. Each routine reloads
    ''' xmldom from its file before editing, so nothing relies on contents left by an earlier call.
    ''' </summary>
    Public xmlelem As XmlElement
    Public xmldom As XmlDocument = New XmlDocument
    Public xmlnode, Oldxmlnode As XmlNode
    ''' <summary>
    ''' storecredentials controls whether bIntializeRegistry writes the server settings back to the
    ''' registry.
    ''' </summary>
    Public conflictvalue, storecredentials, storeproxycredentials, sharedoc As Boolean
    Public gloginsuccess As Boolean
    Public addingnew As Boolean
    Public commontypeofversion As String
    ''' <summary>
    ''' Task panes for the three hosts. The progress code touches only the one that matches
    ''' typeofobject, so that pane must exist before sign-in runs.
    ''' </summary>
    Public custompanewindow As OBDELIXExcelTaskPane2
    Public wordcustompanewindow As OBDELIXWordTaskPane1
    Public powercustompanewindow As OBDELIXPowerPointTaskPane1
    Public servicename As String
    Public typeofoperation As String
    Public oExcelAppObj, oWordAppObj As Object
    ''' <summary>
    ''' Share flags written into map entries as the text True or False through CStr.
    ''' </summary>
    Public documentsharetype, workbooksharetype, presentationsharetype As Boolean
    Public documentpermission, workbookpermission, presentationpermission As Boolean
    ''' <summary>
    ''' Proxy built by loginaccounts. proxypresent tells every later request in this module whether
    ''' to attach cproxy.
    ''' </summary>
    Public cproxy As WebProxy
    Public cred As NetworkCredential
    Public proxypresent As Boolean
    Public conflictbookid, conflictbookname As String
    Public conflictdocid, conflictdocname As String
    Public conflictbookbool, conflictdocbool As Boolean
    Public documentonceagainoverwrite, workbookonceagainoverwrite As Boolean
    ''' <summary>
    ''' When one of these is non-empty, the next map entry written for that host stores the
    ''' createtimeid argument under EncryptedAuthID instead of its usual element. The writer then
    ''' clears the flag, so it affects one write only.
    ''' </summary>
    Public DocEncryptAuthID, ExcelEncryptAuthID, PresentEncryptAuthID As String
    ''' <summary>
    ''' gzohologfolder holds the full log file path, not a folder; logthemessage appends to it.
    ''' </summary>
    Public gzohologfolder, gzohoxlsfolder As String
    Public addtozohoclickbool As Boolean = False
    Public autorefresh As Boolean = True
    ''' <summary>
    ''' Sent as the apikey query parameter on the sheet and writer cancel-sharing requests.
    ''' </summary>
    Public APIKEY As String = "YOUR_API_KEY"
    ''' <summary>
    ''' Certificate callback that bIntializeRegistry installs. It accepts a server certificate only
    ''' when the TLS handshake reported no policy errors at all.
    ''' </summary>
    Public Function ValidateCertificate(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function
    Public Const EXCEL_REG_PATH As String = "Software\evdeza\evdeza sheet Excel Plugin\reg"
    Public Const WRITER_REG_PATH As String = "Software\evdeza\evdeza writer Word Plugin\reg"
    Public Const ZOHOACCOUNTS_REG_PATH As String = "Software\evdeza\accounts\reg"
    Public Const EXCELLANGINSTALLPATH As String = "Software\Zenvatix\Evdeza Plug-in for Microsoft Office"

    Public Sub maindocpagecalling()

    End Sub
    ''' <summary>
    ''' Shows the local-version dialog modally and returns only when it closes.
    ''' checkworkbooklocalexist reads filestatus after this call, so any value the dialog leaves
    ''' there is what the caller sees.
    ''' </summary>
    Public Sub frmlocalversion()
        Dim objlocalversion As New frmlocalversion
        Call objlocalversion.ShowDialog()
    End Sub
    ''' <summary>
    ''' Signs in by posting a form to the accounts login endpoint and parsing the name=value reply.
    ''' On success it saves the ticket and encrypted credentials to the registry. It returns True
    ''' only when the reply has RESULT equal to TRUE (any case) and a non-empty TICKET. Every other
    ''' reply falls through to the default False, and any exception clears the stored credentials
    ''' and ticket.
    ''' </summary>
    Public Function loginaccounts(ByVal username As String, ByVal password As String) As Boolean
        Try
            Dim accountsresponse As HttpWebResponse
            Dim strresponse As String
            ' Username and password are URL-encoded so that characters such as & or = inside them
            ' cannot split the form or add fields. The two fixed fields come first.
            Dim string_to_send As String = "servicename=EvdezaPC&FROM_AGENT=true"
            string_to_send += "&LOGIN_ID=" & System.Web.HttpUtility.UrlEncode(username)
            string_to_send += "&PASSWORD=" & System.Web.HttpUtility.UrlEncode(password)
            ' The byte array is built once so ContentLength can be set to its exact UTF-8 length.
            ' A password containing é, for example, adds two bytes, not one.
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(string_to_send)
            ' The progress bar on the active host's pane moves through fixed steps (0, 10, 20, 30,
            ' 40, 60, 80, 100) as the request advances, and the same three-way check on
            ' typeofobject repeats at each step.
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                custompanewindow.ProgressBar1.Visible = True
                custompanewindow.ProgressBar1.Minimum = 0
                custompanewindow.ProgressBar1.Maximum = 100
                custompanewindow.ProgressBar1.Value = 0
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                wordcustompanewindow.ProgressBar1.Visible = True
                wordcustompanewindow.ProgressBar1.Minimum = 0
                wordcustompanewindow.ProgressBar1.Maximum = 100
                wordcustompanewindow.ProgressBar1.Value = 0
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                powercustompanewindow.ProgressBar1.Visible = True
                powercustompanewindow.ProgressBar1.Minimum = 0
                powercustompanewindow.ProgressBar1.Maximum = 100
                powercustompanewindow.ProgressBar1.Value = 0
            End If
            ' Stored before the request so the registry and map code can read them; the failure
            ' paths below blank them again.
            gzohousername = username
            gzohopassword = password
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                custompanewindow.ProgressBar1.Value = 10
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                wordcustompanewindow.ProgressBar1.Value = 10
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                powercustompanewindow.ProgressBar1.Value = 10
            End If
            ' A proxy is used only when both proxy user and password are set. With either one
            ' blank, proxypresent stays False and every request in this module goes direct, even
            ' when a proxy server and port are configured.
            If (Not gzohoproxyuser = "") And (Not gzohoproxypass = "") Then
                cproxy = New WebProxy(gzohoproxyserver, gzohoproxyport)
                cred = New NetworkCredential()
                cred.UserName = gzohoproxyuser
                cred.Password = gzohoproxypass
                cproxy.Credentials = cred
                proxypresent = True
            Else
                proxypresent = False
            End If
            ' gEvdezaAccountsUrl must end with a slash, because login? is appended without one.
            Dim accountsrequest As HttpWebRequest = DirectCast(HttpWebRequest.Create(gEvdezaAccountsUrl & "login?"), HttpWebRequest)
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                custompanewindow.ProgressBar1.Value = 20
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                wordcustompanewindow.ProgressBar1.Value = 20
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                powercustompanewindow.ProgressBar1.Value = 20
            End If
            With accountsrequest
                ' Redirects are not followed and the connection is not kept alive. The same header
                ' set is repeated on every request in this module.
                .AllowAutoRedirect = False
                .KeepAlive = False
                .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                .Accept = "*/*"
                .Method = "POST"
                If proxypresent = True Then
                    .Proxy = cproxy
                End If
                .ContentType = "application/x-www-form-urlencoded"
                ' ContentLength must be set before GetRequestStream is called, and exactly
                ' bytes.Length bytes are written afterwards.
                .ContentLength = bytes.Length
                .Headers.Add("Translate", "f")
                .Headers.Add("Brief", "t")
            End With
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                custompanewindow.ProgressBar1.Value = 30
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                wordcustompanewindow.ProgressBar1.Value = 30
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                powercustompanewindow.ProgressBar1.Value = 30
            End If
            ' The Using block disposes the request stream when it ends, including when Write
            ' throws.
            Using requeststream As Stream = accountsrequest.GetRequestStream
                requeststream.Write(bytes, 0, bytes.Length)
                requeststream.Flush()
                requeststream.Close()
            End Using
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                custompanewindow.ProgressBar1.Value = 40
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                wordcustompanewindow.ProgressBar1.Value = 40
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                powercustompanewindow.ProgressBar1.Value = 40
            End If
            ' GetResponse throws a WebException for error status codes, which sends control to the
            ' Catch block and the failure path.
            accountsresponse = DirectCast(accountsrequest.GetResponse(), HttpWebResponse)
            Dim sr As StreamReader = New StreamReader(accountsresponse.GetResponseStream)
            strresponse = sr.ReadToEnd()
            accountsresponse.Close()
            ' Parses the reply as lines of NAME=VALUE pairs and skips lines that start with #.
            Dim ResponceParams As New NameValueCollection()
            Dim strReader As New System.IO.StringReader(strresponse)
            While True
                Dim strLine As String = strReader.ReadLine()
                If strLine Is Nothing Then
                    Exit While
                End If
                If strLine.StartsWith("#") Then
                    Continue While
                End If
                Dim splitByDelimArray As String() = strLine.Split(Environment.NewLine)
                ' Splits on every =, so the line TICKET=abc gives TICKET and abc, and a value
                ' holding another = keeps only the text before it. A blank line, or any
                ' non-comment line without =, has no second part, throws, and ends in the Catch
                ' failure path.
                Dim sNameValuePairArray As String() = strLine.Split(New Char() {"="c})
                ResponceParams.Add(sNameValuePairArray(0), sNameValuePairArray(1))
            End While
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                custompanewindow.ProgressBar1.Value = 60
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                wordcustompanewindow.ProgressBar1.Value = 60
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                powercustompanewindow.ProgressBar1.Value = 60
            End If
            ' A reply containing this text (any case) clears the credentials and ticket and hides
            ' the bar, but does not return. The RESULT check below still runs, and when it fails
            ' the result stays False.
            If InStr(strresponse, "Username and Password do not match", CompareMethod.Text) <> 0 Then
                gzohousername = ""
                gzohopassword = ""
                loginaccounts = False
                gEvdezaTicketId = ""
                If StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                    wordcustompanewindow.ProgressBar1.Visible = False
                ElseIf StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                    custompanewindow.ProgressBar1.Visible = False
                ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                    powercustompanewindow.ProgressBar1.Visible = False
                End If
            End If
            ' Both conditions are evaluated because And does not short-circuit. A missing key
            ' reads as Nothing, which StrComp and <> treat as an empty string, so an absent RESULT
            ' or TICKET counts as failure.
            If StrComp(ResponceParams.Get("RESULT"), "TRUE", CompareMethod.Text) = 0 And ResponceParams.Get("TICKET") <> "" Then
                gEvdezaTicketId = ResponceParams.Get("TICKET")
                gloginsuccess = True
                loginaccounts = True
                If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                    custompanewindow.ProgressBar1.Value = 80
                ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                    wordcustompanewindow.ProgressBar1.Value = 80
                ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                    powercustompanewindow.ProgressBar1.Value = 80
                End If
                ' Username and password are encrypted with separate parameter sets, and the proxy
                ' user and password reuse those same two sets respectively.
                encryptname = encryclass.Encrypt(gzohousername, "USER_PASSPHRASE", "USER_SALT", "SHA1", 3, "<init-vector-16>", 256)
                encryptpass = encryclass.Encrypt(gzohopassword, "PASS_PASSPHRASE", "PASS_SALT", "SHA1", 3, "<init-vector-16>", 256)
                ' When a proxy field is blank, its encrypted copy is not updated. The registry
                ' below then receives whatever that field held from an earlier sign-in in this
                ' session, or Nothing.
                If gzohoproxyuser <> "" Then
                    encryptproxyuser = encryclass.Encrypt(gzohoproxyuser, "USER_PASSPHRASE", "USER_SALT", "SHA1", 3, "<init-vector-16>", 256)
                End If
                If gzohoproxypass <> "" Then
                    encryptproxypass = encryclass.Encrypt(gzohoproxypass, "PASS_PASSPHRASE", "PASS_SALT", "SHA1", 3, "<init-vector-16>", 256)
                End If
                '************writing proxy details in registry**********
                If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                    ' The current host's add-in key receives the credentials, ticket, proxy, log
                    ' level and language. The other two hosts' keys receive only the language, so
                    ' one sign-in keeps the language in step across Excel, Word and PowerPoint.
                    Dim writerreg As RegistryKey
                    writerreg = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Excel\Addins\MyEvdezaPlugin.AddinModule", True)
                    create_regkey(writerreg, "zohousername", encryptname)
                    create_regkey(writerreg, "zohopassword", encryptpass)
                    create_regkey(writerreg, "zohoticketid", gEvdezaTicketId)
                    create_regkey(writerreg, "zohoproxyuser", encryptproxyuser)
                    create_regkey(writerreg, "zohoproxypass", encryptproxypass)
                    create_regkey(writerreg, "zohoproxyserver", gzohoproxyserver)
                    create_regkey(writerreg, "zohoproxyport", CStr(gzohoproxyport))
                    create_regkey(writerreg, "loglevel", gEvdezaLogLevel)
                    create_regkey(writerreg, "Language", gzoholanguage)
                    writerreg = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Word\Addins\MyEvdezaPlugin.AddinModule", True)
                    create_regkey(writerreg, "Language", gzoholanguage)
                    writerreg = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Powerpoint\Addins\MyEvdezaPlugin.AddinModule", True)
                    create_regkey(writerreg, "Language", gzoholanguage)
                ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                    ' Same writes as the Excel branch, with Word's key as the full target and the
                    ' Excel and PowerPoint keys receiving only the language.
                    Dim writerreg As RegistryKey
                    writerreg = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Word\Addins\MyEvdezaPlugin.AddinModule", True)
                    create_regkey(writerreg, "zohousername", encryptname)
                    create_regkey(writerreg, "zohopassword", encryptpass)
                    create_regkey(writerreg, "zohoticketid", gEvdezaTicketId)
                    create_regkey(writerreg, "zohoproxyuser", encryptproxyuser)
                    create_regkey(writerreg, "zohoproxypass", encryptproxypass)
                    create_regkey(writerreg, "zohoproxyserver", gzohoproxyserver)
                    create_regkey(writerreg, "zohoproxyport", CStr(gzohoproxyport))
                    create_regkey(writerreg, "loglevel", gEvdezaLogLevel)
                    create_regkey(writerreg, "Language", gzoholanguage)
                    writerreg = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Excel\Addins\MyEvdezaPlugin.AddinModule", True)
                    create_regkey(writerreg, "Language", gzoholanguage)
                    writerreg = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Powerpoint\Addins\MyEvdezaPlugin.AddinModule", True)
                    create_regkey(writerreg, "Language", gzoholanguage)
                ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                    ' Same pattern, with PowerPoint's key as the full target.
                    Dim writerreg As RegistryKey
                    writerreg = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Powerpoint\Addins\MyEvdezaPlugin.AddinModule", True)
                    create_regkey(writerreg, "zohousername", encryptname)
                    create_regkey(writerreg, "zohopassword", encryptpass)
                    create_regkey(writerreg, "zohoticketid", gEvdezaTicketId)
                    create_regkey(writerreg, "zohoproxyuser", encryptproxyuser)
                    create_regkey(writerreg, "zohoproxypass", encryptproxypass)
                    create_regkey(writerreg, "zohoproxyserver", gzohoproxyserver)
                    create_regkey(writerreg, "zohoproxyport", CStr(gzohoproxyport))
                    create_regkey(writerreg, "loglevel", gEvdezaLogLevel)
                    create_regkey(writerreg, "Language", gzoholanguage)
                    writerreg = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Excel\Addins\MyEvdezaPlugin.AddinModule", True)
                    create_regkey(writerreg, "Language", gzoholanguage)
                    writerreg = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Word\Addins\MyEvdezaPlugin.AddinModule", True)
                    create_regkey(writerreg, "Language", gzoholanguage)
                End If
                ' The bar is filled and hidden before the early exit; the result was already set
                ' to True above.
                If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                    custompanewindow.ProgressBar1.Value = 100
                    custompanewindow.ProgressBar1.Visible = False
                ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                    wordcustompanewindow.ProgressBar1.Value = 100
                    wordcustompanewindow.ProgressBar1.Visible = False
                ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                    powercustompanewindow.ProgressBar1.Value = 100
                    powercustompanewindow.ProgressBar1.Visible = False
                End If
                ' Leaves with True. The only other exits are falling off the end (False) and the
                ' Catch block (False).
                Exit Function
            End If
        Catch ex As Exception
            ' Any failure in building, sending or parsing lands here. The bar is hidden, a sign-in
            ' error is shown, and at Info log level two more windows show the message and the
            ' stack trace.
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                custompanewindow.ProgressBar1.Visible = False
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                wordcustompanewindow.ProgressBar1.Visible = False
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                powercustompanewindow.ProgressBar1.Visible = False
            End If
            Showmsgwindow(My.Resources.commonresource.commonmsg_signinerr, logger.WarningMessage)
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow("Error:" & ex.Message, logger.WarningMessage)
                Showmsgwindow("Error:" & ex.StackTrace, logger.WarningMessage)
            End If
            ' Clearing these means later requests carry an empty ticket, and a failed sign-in
            ' leaves no partial credentials behind.
            gzohousername = ""
            gzohopassword = ""
            gEvdezaTicketId = ""
            gloginsuccess = False
            loginaccounts = False
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Decides whether a document must be downloaded. When the host's map file lists the id, it
    ''' shows the local-version dialog and turns filestatus into download or nodownload. With no map
    ''' file, no matching entry, or a dialog that leaves filestatus at 3, the answer is download.
    ''' </summary>
    Public Function checkworkbooklocalexist(ByVal workbookid As String) As String
        Try
            ' The result is assigned download before anything that can throw, so the function
            ' still returns download when the Catch block runs.
            tempfilepath = ""
            checkworkbooklocalexist = "download"
            ' Preset to a value that is neither 0 nor 1, so a missing entry or an untouched status
            ' falls to the default download branch.
            filestatus = 3
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                tempfilepath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                ' Builds the Excel map file path in the per-user AppData folder. Trim on the
                ' literals changes nothing; only the username is actually trimmed.
                tempfilepath = tempfilepath & Trim("\zohooffice") & Trim("\") & Trim(gzohousername) & Trim("\mapzohoexcel.xml")
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                tempfilepath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                tempfilepath = tempfilepath & Trim("\zohooffice") & Trim("\") & Trim(gzohousername) & Trim("\mapzohoword.xml")
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                tempfilepath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                tempfilepath = tempfilepath & Trim("\zohooffice") & Trim("\") & Trim(gzohousername) & Trim("\mapzohopresent.xml")
            End If
            ' Loads into the shared xmldom, replacing whatever it held.
            If File.Exists(Trim(tempfilepath)) Then
                xmldom.Load(tempfilepath)
                xmlelem = xmldom.DocumentElement
                For i = 0 To xmlelem.ChildNodes.Count - 1
                    ' Matches on each entry's first attribute, which the append routines set to
                    ' the id (workbookid, documentid or presentid) before Location, and ignores
                    ' case. An entry with no attributes throws and ends in the Catch block.
                    If StrComp(xmlelem.ChildNodes.Item(i).Attributes(0).InnerText, workbookid, CompareMethod.Text) = 0 Then
                        ' Only the first matching entry opens the dialog.
                        Call frmlocalversion()
                        Exit For
                    End If
                Next i
            End If
            ' Example: a dialog that sets filestatus to 0 gives nodownload; 1 or the preset 3
            ' gives download.
            If filestatus = 1 Then
                checkworkbooklocalexist = "download"
            ElseIf filestatus = 0 Then
                checkworkbooklocalexist = "nodownload"
            Else
                checkworkbooklocalexist = "download"
            End If
            Return checkworkbooklocalexist
        Catch ex As Exception
            Showmsgwindow(String.Format(My.Resources.commonresource.commonmsg_documentdownloaderr, My.Resources.commonresource.commonmsg_workbook), logger.WarningMessage)
            logthemessage("Problem downloading" & vbCrLf & "workbook from Evdeza-:" & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Adds or replaces the host's map entry for docid. It calls appendmapxml when the file is
    ''' missing or has no entry for the id, and replacemapxml otherwise. Errors from either call are
    ''' logged here rather than raised; this matters for replacemapxml, which has no handler of its
    ''' own.
    ''' </summary>
    Public Sub updatexlsmapxml(ByVal docid As String, ByVal filename As String, ByVal pathname As String, ByVal updatetimeid As String, ByVal createtimeid As String, ByVal updatelockid As String, ByVal extnid As String, ByVal docversion As String, ByVal permission As String, ByVal authorname As String, ByVal shareddocvalue As String)
        Try
            Dim fname, sAttrValue, strdocname As String
            ' Excel entries are looked up both by the workbookid attribute and by an id attribute,
            ' and either match counts as existing. For Word and PowerPoint this routine sets only
            ' strdocname.
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                ' docid sits inside single quotes in the XPath, so it must not contain an
                ' apostrophe. An id with one makes an invalid expression, which throws and is
                ' logged by the Catch block.
                strdocname = "workbook[@workbookid='" & docid & "']"
                sAttrValue = "workbook[@id='" & docid & "']"
                fname = "mapzohoexcel.xml"
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                strdocname = "document[@documentid='" & docid & "']"
                fname = "mapzohoword.xml"
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                strdocname = "presentation[@presentid='" & docid & "']"
                fname = "mapzohopresent.xml"
            End If
            ' oslogusername must already hold the per-user folder with its trailing backslash, set
            ' by oslogusernamepath or sGetLogFile.
            If File.Exists(oslogusername & fname) Then
                xmldom.Load(oslogusername & fname)
                xmlelem = xmldom.DocumentElement
                xmlnode = xmlelem.SelectSingleNode(strdocname)
                Oldxmlnode = xmlelem.SelectSingleNode(sAttrValue)
                ' Appends only when neither lookup found a node; otherwise replacemapxml rebuilds
                ' the existing entry.
                If xmlnode Is Nothing And Oldxmlnode Is Nothing Then
                    Call appendmapxml(docid, filename, pathname, updatetimeid, createtimeid, updatelockid, extnid, docversion, permission, authorname, shareddocvalue)
                Else
                    Call replacemapxml(docid, filename, pathname, updatetimeid, createtimeid, updatelockid, extnid, docversion, permission, authorname, shareddocvalue)
                End If
            Else
                Call appendmapxml(docid, filename, pathname, updatetimeid, createtimeid, updatelockid, extnid, docversion, permission, authorname, shareddocvalue)
            End If
        Catch ex As Exception
            logthemessage("Updatexml-xls-Error:" & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Appends a new map entry for docid to the host's map file, creating the file with an empty
    ''' mapxml root when it is missing. Each entry gets the id and Location attributes, then child
    ''' elements in a fixed order ending with a timestamp and the re-encrypted password. The file is
    ''' saved once the entry is complete, and errors are logged, not raised.
    ''' </summary>
    Public Sub appendmapxml(ByVal docid As String, ByVal filename As String, ByVal pathname As String, ByVal updatetimeid As String, ByVal createtimeid As String, ByVal updatelockid As String, ByVal extnid As String, ByVal docversion As String, ByVal permission As String, ByVal authorname As String, ByVal shareddocvalue As String)
        Try
            Dim doc_id As String
            If extnid = "" Then
                extnid = "xls"
            End If
            ' StrComp without a compare argument compares binary, so only the exact spellings
            ' Excel, Word and Power select a branch here.
            If StrComp(typeofobject, "Excel") = 0 Then
                doc_id = "workbook[@workbookid='" & docid & "']"
                Dim fname As String = "mapzohoexcel.xml"
                ' A missing file is first written with an empty root, so the Load below always has
                ' something to read.
                If Not File.Exists(oslogusername & fname) Then
                    xmldom.LoadXml("<mapxml></mapxml>")
                    xmldom.Save(oslogusername & fname)
                End If
                xmldom.Load(oslogusername & fname)
                xmlelem = xmldom.DocumentElement
                Dim newnode As XmlElement = xmldom.CreateElement("workbook")
                ' workbookid is set first so that it becomes Attributes(0), which
                ' checkworkbooklocalexist reads.
                newnode.SetAttribute("workbookid", docid)
                newnode.SetAttribute("Location", pathname)
                ' The node is attached before its children are added. AddChild appends to this
                ' live node, so the saved file contains all of them.
                xmlnode = xmlelem.AppendChild(newnode)
                AddChild(xmldom, newnode, "book_id", docid)
                AddChild(xmldom, newnode, "book_name", filename)
                AddChild(xmldom, newnode, "servicetype", updatelockid)
                ' With the one-shot flag set, createtimeid is saved as EncryptedAuthID; otherwise
                ' it is saved as created_time. The flag is cleared straight after, whichever
                ' branch ran.
                If ExcelEncryptAuthID <> "" Then
                    AddChild(xmldom, newnode, "EncryptedAuthID", createtimeid)
                Else
                    AddChild(xmldom, newnode, "created_time", createtimeid)
                End If
                ExcelEncryptAuthID = ""
                AddChild(xmldom, newnode, "modified_time", updatetimeid)
                ' Stored as the text True or False; subroutineforwordcustompane later compares
                ' this text to choose the pane layout.
                AddChild(xmldom, newnode, "sharedtype", CStr(workbooksharetype))
                AddChild(xmldom, newnode, "permission", permission)
                AddChild(xmldom, newnode, "docversion", docversion)
                ' Optional children are left out entirely when their value is empty, so code that
                ' reads entries must allow for their absence.
                If authorname <> "" Then
                    AddChild(xmldom, newnode, "authorName", authorname)
                End If
                If shareddocvalue <> "" Then
                    AddChild(xmldom, newnode, "shareddocvalue", shareddocvalue)
                End If
                ' This assignment changes only the ByVal parameter, which hides the module field
                ' of the same name; the module field keeps its value.
                shareddocvalue = ""
                ' Local time as weekday, month name, two-digit day and year, followed by a slash
                ' and a 12-hour hh:mm:ss with no AM/PM marker.
                AddChild(xmldom, newnode, "localtime", Format(Now(), "dddd, MMMM dd, yyyy") & Format(Now(), "/hh:mm:ss"))
                ' The password is encrypted again for every entry, and the result is also left in
                ' the module-wide encryptpass.
                encryptpass = encryclass.Encrypt(gzohopassword, "PASS_PASSPHRASE", "PASS_SALT", "SHA1", 3, "<init-vector-16>", 256)
                AddChild(xmldom, newnode, "password", encryptpass)
                xmldom.Save(oslogusername & fname)
            ElseIf StrComp(typeofobject, "Word") = 0 Then
                doc_id = "document[@documentid='" & docid & "']"
                Dim fname As String = "mapzohoword.xml"
                If Not File.Exists(oslogusername & fname) Then
                    xmldom.LoadXml("<mapxml></mapxml>")
                    xmldom.Save(oslogusername & fname)
                End If
                xmldom.Load(oslogusername & fname)
                xmlelem = xmldom.DocumentElement
                Dim newnode As XmlElement = xmldom.CreateElement("document")
                newnode.SetAttribute("documentid", docid)
                newnode.SetAttribute("Location", pathname)
                xmlnode = xmlelem.AppendChild(newnode)
                AddChild(xmldom, newnode, "document_id", docid)
                AddChild(xmldom, newnode, "document_name", filename)
                AddChild(xmldom, newnode, "servicetype", updatelockid)
                If DocEncryptAuthID <> "" Then
                    AddChild(xmldom, newnode, "EncryptedAuthID", createtimeid)
                Else
                    AddChild(xmldom, newnode, "created_time", createtimeid)
                End If
                DocEncryptAuthID = ""
                AddChild(xmldom, newnode, "modified_time", updatetimeid)
                AddChild(xmldom, newnode, "sharedtype", CStr(documentsharetype))
                AddChild(xmldom, newnode, "docversion", docversion)
                AddChild(xmldom, newnode, "permission", permission)
                If authorname <> "" Then
                    AddChild(xmldom, newnode, "authorName", authorname)
                End If
                If shareddocvalue <> "" Then
                    AddChild(xmldom, newnode, "shareddocvalue", shareddocvalue)
                End If
                shareddocvalue = ""
                AddChild(xmldom, newnode, "localtime", Format(Now(), "dddd, MMMM dd, yyyy") & Format(Now(), "/hh:mm:ss"))
                encryptpass = encryclass.Encrypt(gzohopassword, "PASS_PASSPHRASE", "PASS_SALT", "SHA1", 3, "<init-vector-16>", 256)
                AddChild(xmldom, newnode, "password", encryptpass)
                xmldom.Save(oslogusername & fname)
            ElseIf StrComp(typeofobject, "Power") = 0 Then
                doc_id = "presentation[@presentid='" & docid & "']"
                Dim fname As String = "mapzohopresent.xml"
                If Not File.Exists(oslogusername & fname) Then
                    xmldom.LoadXml("<mapxml></mapxml>")
                    xmldom.Save(oslogusername & fname)
                End If
                xmldom.Load(oslogusername & fname)
                xmlelem = xmldom.DocumentElement
                Dim newnode As XmlElement = xmldom.CreateElement("presentation")
                newnode.SetAttribute("presentid", docid)
                newnode.SetAttribute("Location", pathname)
                xmlnode = xmlelem.AppendChild(newnode)
                AddChild(xmldom, newnode, "present_id", docid)
                AddChild(xmldom, newnode, "present_name", filename)
                AddChild(xmldom, newnode, "servicetype", updatelockid)
                If PresentEncryptAuthID <> "" Then
                    AddChild(xmldom, newnode, "EncryptedAuthID", createtimeid)
                Else
                    AddChild(xmldom, newnode, "created_time", createtimeid)
                End If
                PresentEncryptAuthID = ""
                AddChild(xmldom, newnode, "modified_time", updatetimeid)
                AddChild(xmldom, newnode, "sharedtype", CStr(presentationsharetype))
                AddChild(xmldom, newnode, "docversion", docversion)
                AddChild(xmldom, newnode, "permission", permission)
                If authorname <> "" Then
                    AddChild(xmldom, newnode, "authorName", authorname)
                End If
                If shareddocvalue <> "" Then
                    AddChild(xmldom, newnode, "shareddocvalue", shareddocvalue)
                End If
                shareddocvalue = ""
                AddChild(xmldom, newnode, "localtime", Format(Now(), "dddd, MMMM dd, yyyy") & Format(Now(), "/hh:mm:ss"))
                encryptpass = encryclass.Encrypt(gzohopassword, "PASS_PASSPHRASE", "PASS_SALT", "SHA1", 3, "<init-vector-16>", 256)
                AddChild(xmldom, newnode, "password", encryptpass)
                xmldom.Save(oslogusername & fname)
            End If
        Catch ex As Exception
            logthemessage("Append-xml:" & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a new map entry from scratch and swaps it in for the old one, found by its id
    ''' attribute or the alternate id form. It has no error handler, so its exceptions go to the
    ''' caller, and both update routines catch them. When the map file does not exist, nothing is
    ''' written.
    ''' </summary>
    Public Sub replacemapxml(ByVal docid As String, ByVal filename As String, ByVal pathname As String, ByVal updatetimeid As String, ByVal createtimeid As String, ByVal updatelockid As String, ByVal extnid As String, ByVal docversion As String, ByVal permission As String, ByVal authorname As String, ByVal shareddocvalue As String)
        Dim doc_id As String
        Dim ExtValue As String
        Dim ExtNode As XmlNode
        If extnid = "" Then
            extnid = "xls"
        End If
        ' The Excel check ignores case, while the Word and PowerPoint branches below compare
        ' binary.
        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
            doc_id = "workbook[@workbookid='" & docid & "']"
            ExtValue = "workbook[@id='" & docid & "']"
            Dim fname As String = "mapzohoexcel.xml"
            If File.Exists(oslogusername & fname) Then
                xmldom.Load(oslogusername & fname)
                xmlelem = xmldom.DocumentElement
                ' The Excel replacement is built fully detached and only swapped in at the end. If
                ' neither the workbookid lookup nor the id lookup matched, it is never attached,
                ' and the save rewrites the file unchanged.
                Dim newnode As XmlElement = xmldom.CreateElement("workbook")
                Dim Oldnode As XmlNode = xmlelem.SelectSingleNode(doc_id)
                Dim Oldnode1 As XmlNode = xmlelem.SelectSingleNode(ExtValue)
                newnode.SetAttribute("workbookid", docid)
                newnode.SetAttribute("Location", pathname)
                ' Children and their order match appendmapxml's Excel entry, so a replaced entry
                ' reads the same as a new one.
                AddChild(xmldom, newnode, "book_id", docid)
                AddChild(xmldom, newnode, "book_name", filename)
                AddChild(xmldom, newnode, "servicetype", updatelockid)
                If ExcelEncryptAuthID <> "" Then
                    AddChild(xmldom, newnode, "EncryptedAuthID", createtimeid)
                Else
                    AddChild(xmldom, newnode, "created_time", createtimeid)
                End If
                ExcelEncryptAuthID = ""
                AddChild(xmldom, newnode, "modified_time", updatetimeid)
                AddChild(xmldom, newnode, "sharedtype", CStr(workbooksharetype))
                AddChild(xmldom, newnode, "permission", permission)
                AddChild(xmldom, newnode, "docversion", docversion)
                If authorname <> "" Then
                    AddChild(xmldom, newnode, "authorName", authorname)
                End If
                If shareddocvalue <> "" Then
                    AddChild(xmldom, newnode, "shareddocvalue", shareddocvalue)
                End If
                shareddocvalue = ""
                AddChild(xmldom, newnode, "localtime", Format(Now(), "dddd, MMMM dd, yyyy") & Format(Now(), "/hh:mm:ss"))
                encryptpass = encryclass.Encrypt(gzohopassword, "PASS_PASSPHRASE", "PASS_SALT", "SHA1", 3, "<init-vector-16>", 256)
                AddChild(xmldom, newnode, "password", encryptpass)
                ' The workbookid form wins when both forms exist, and only one old node is
                ' replaced.
                If Not Oldnode Is Nothing Then
                    ExtNode = xmlelem.ReplaceChild(newnode, Oldnode)
                ElseIf Not Oldnode1 Is Nothing Then
                    ExtNode = xmlelem.ReplaceChild(newnode, Oldnode1)
                End If
                xmldom.Save(oslogusername & fname)
            End If
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Binary) = 0 Then
            doc_id = "document[@documentid='" & docid & "']"
            ExtValue = "document[@id='" & docid & "']"
            Dim fname As String = "mapzohoword.xml"
            If File.Exists(oslogusername & fname) Then
                xmldom.Load(oslogusername & fname)
                xmlelem = xmldom.DocumentElement
                Dim newnode As XmlElement = xmldom.CreateElement("document")
                Dim Oldnode As XmlNode = xmlelem.SelectSingleNode(doc_id)
                Dim Oldnode1 As XmlNode = xmlelem.SelectSingleNode(ExtValue)
                newnode.SetAttribute("documentid", docid)
                newnode.SetAttribute("Location", pathname)
                If Not Oldnode Is Nothing Then
                    ExtNode = xmlelem.ReplaceChild(newnode, Oldnode)
                ElseIf Not Oldnode1 Is Nothing Then
                    ExtNode = xmlelem.ReplaceChild(newnode, Oldnode1)
                End If
                AddChild(xmldom, newnode, "document_id", docid)
                AddChild(xmldom, newnode, "document_name", filename)
                AddChild(xmldom, newnode, "servicetype", updatelockid)
                If DocEncryptAuthID <> "" Then
                    AddChild(xmldom, newnode, "EncryptedAuthID", createtimeid)
                Else
                    ' A replaced Word entry stores createtimeid as version and updatetimeid as
                    ' location, and adds a fixed extension of doc. Code reading Word entries
                    ' therefore sees different element names depending on whether this routine or
                    ' appendmapxml wrote them.
                    AddChild(xmldom, newnode, "version", createtimeid)
                End If
                DocEncryptAuthID = ""
                AddChild(xmldom, newnode, "location", updatetimeid)
                AddChild(xmldom, newnode, "sharedtype", CStr(documentsharetype))
                AddChild(xmldom, newnode, "extension", "doc")
                AddChild(xmldom, newnode, "docversion", docversion)
                AddChild(xmldom, newnode, "permission", permission)
                If authorname <> "" Then
                    AddChild(xmldom, newnode, "authorName", authorname)
                End If
                If shareddocvalue <> "" Then
                    AddChild(xmldom, newnode, "shareddocvalue", shareddocvalue)
                End If
                shareddocvalue = ""
                AddChild(xmldom, newnode, "localtime", Format(Now(), "dddd, MMMM dd, yyyy") & Format(Now(), "/hh:mm:ss"))
                encryptpass = encryclass.Encrypt(gzohopassword, "PASS_PASSPHRASE", "PASS_SALT", "SHA1", 3, "<init-vector-16>", 256)
                AddChild(xmldom, newnode, "password", encryptpass)
                xmldom.Save(oslogusername & fname)
            End If
        ElseIf StrComp(typeofobject, "Power", CompareMethod.Binary) = 0 Then
            doc_id = "presentation[@presentid='" & docid & "']"
            ' For presentations, the alternate lookup uses the present element name with an id
            ' attribute.
            ExtValue = "present[@id='" & docid & "']"
            Dim fname As String = "mapzohopresent.xml"
            If File.Exists(oslogusername & fname) Then
                xmldom.Load(oslogusername & fname)
                xmlelem = xmldom.DocumentElement
                Dim newnode As XmlElement = xmldom.CreateElement("presentation")
                Dim Oldnode As XmlNode = xmlelem.SelectSingleNode(doc_id)
                Dim Oldnode1 As XmlNode = xmlelem.SelectSingleNode(ExtValue)
                newnode.SetAttribute("presentid", docid)
                newnode.SetAttribute("Location", pathname)
                If Not Oldnode Is Nothing Then
                    ExtNode = xmlelem.ReplaceChild(newnode, Oldnode)
                ElseIf Not Oldnode1 Is Nothing Then
                    ExtNode = xmlelem.ReplaceChild(newnode, Oldnode1)
                End If
                AddChild(xmldom, newnode, "present_id", docid)
                AddChild(xmldom, newnode, "present_name", filename)
                AddChild(xmldom, newnode, "servicetype", updatelockid)
                If PresentEncryptAuthID <> "" Then
                    AddChild(xmldom, newnode, "EncryptedAuthID", createtimeid)
                Else
                    ' Same naming as the Word branch: version, location and a fixed doc extension.
                    AddChild(xmldom, newnode, "version", createtimeid)
                End If
                PresentEncryptAuthID = ""
                AddChild(xmldom, newnode, "location", updatetimeid)
                AddChild(xmldom, newnode, "sharedtype", CStr(presentationsharetype))
                AddChild(xmldom, newnode, "extension", "doc")
                AddChild(xmldom, newnode, "docversion", docversion)
                AddChild(xmldom, newnode, "permission", permission)
                If authorname <> "" Then
                    AddChild(xmldom, newnode, "authorName", authorname)
                End If
                If shareddocvalue <> "" Then
                    AddChild(xmldom, newnode, "shareddocvalue", shareddocvalue)
                End If
                shareddocvalue = ""
                AddChild(xmldom, newnode, "localtime", Format(Now(), "dddd, MMMM dd, yyyy") & Format(Now(), "/hh:mm:ss"))
                encryptpass = encryclass.Encrypt(gzohopassword, "PASS_PASSPHRASE", "PASS_SALT", "SHA1", 3, "<init-vector-16>", 256)
                AddChild(xmldom, newnode, "password", encryptpass)
                xmldom.Save(oslogusername & fname)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same add-or-replace dispatch as updatexlsmapxml, but every host type gets both lookup forms,
    ''' and the host name must match with exact case. Errors from either map routine are logged
    ''' here.
    ''' </summary>
    Public Sub updatedocmapxml(ByVal docid As String, ByVal filename As String, ByVal pathname As String, ByVal updatetimeid As String, ByVal createtimeid As String, ByVal updatelockid As String, ByVal extnid As String, ByVal docversion As String, ByVal permission As String, ByVal authorname As String, ByVal shareddocvalue As String)
        Try
            Dim fname, sAttrValue, strdocname As String
            If StrComp(typeofobject, "Excel", CompareMethod.Binary) = 0 Then
                strdocname = "workbook[@workbookid='" & docid & "']"
                sAttrValue = "workbook[@id='" & docid & "']"
                fname = "mapzohoexcel.xml"
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Binary) = 0 Then
                strdocname = "document[@documentid='" & docid & "']"
                sAttrValue = "document[@id='" & docid & "']"
                fname = "mapzohoword.xml"
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Binary) = 0 Then
                strdocname = "presentation[@presentid='" & docid & "']"
                ' PowerPoint's second lookup here uses a presentid element with an id attribute.
                sAttrValue = "presentid[@id='" & docid & "']"
                fname = "mapzohopresent.xml"
            End If
            If File.Exists(oslogusername & fname) Then
                xmldom.Load(oslogusername & fname)
                xmlelem = xmldom.DocumentElement
                xmlnode = xmlelem.SelectSingleNode(strdocname)
                Oldxmlnode = xmlelem.SelectSingleNode(sAttrValue)
                If xmlnode Is Nothing And Oldxmlnode Is Nothing Then
                    Call appendmapxml(docid, filename, pathname, updatetimeid, createtimeid, updatelockid, extnid, docversion, permission, authorname, shareddocvalue)
                Else
                    Call replacemapxml(docid, filename, pathname, updatetimeid, createtimeid, updatelockid, extnid, docversion, permission, authorname, shareddocvalue)
                End If
            Else
                Call appendmapxml(docid, filename, pathname, updatetimeid, createtimeid, updatelockid, extnid, docversion, permission, authorname, shareddocvalue)
            End If
        Catch ex As Exception
            logthemessage("Updatexml-doc-Error:" & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Creates an element named sNodeName from the given document, appends it to xmlParentNode and
    ''' sets its text. Setting InnerText after appending still stores the text, with XML special
    ''' characters escaped on save. The ByRef arguments are never reassigned.
    ''' </summary>
    Public Sub AddChild(ByRef xmlDoc As XmlDocument, ByRef xmlParentNode As XmlElement, ByVal sNodeName As String, ByVal sValue As String)
        Dim nodname As XmlNode
        Dim xmlChildNode As XmlElement = xmlDoc.CreateElement(sNodeName)
        nodname = xmlParentNode.AppendChild(xmlChildNode)
        xmlChildNode.InnerText = sValue
    End Sub
    ''' <summary>
    ''' Sets osxlsdocusername to the per-user Documents folder with a trailing backslash. All three
    ''' host branches build the same path, and an unknown host type leaves the field unchanged.
    ''' Nothing is created on disk.
    ''' </summary>
    Public Sub osxlsusernamepath()
        Dim doc As String
        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
            doc = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            osxlsdocusername = doc & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\")
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
            doc = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            osxlsdocusername = doc & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\")
        ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
            doc = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            osxlsdocusername = doc & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\")
        End If
    End Sub
    ''' <summary>
    ''' Sets oslogusername and sgetlogfile1 to the per-user AppData folder with a trailing
    ''' backslash, and matches host names with exact case only. The folder itself is created by
    ''' sGetLogFile, not here.
    ''' </summary>
    Public Sub oslogusernamepath()
        Dim doc As String
        If StrComp(typeofobject, "Excel", CompareMethod.Binary) = 0 Then
            doc = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            oslogusername = doc & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\")
            sgetlogfile1 = Trim(doc) & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\")
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Binary) = 0 Then
            doc = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            oslogusername = doc & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\")
            sgetlogfile1 = Trim(doc) & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\")
        ElseIf StrComp(typeofobject, "Power", CompareMethod.Binary) = 0 Then
            doc = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            oslogusername = doc & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\")
            sgetlogfile1 = Trim(doc) & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\")
        End If
    End Sub
    ''' <summary>
    ''' Only forwards to bIntializeLogFile, so typeofobject and gzohousername must be set first.
    ''' UserId is passed to helpers that build their paths from gzohousername instead.
    ''' </summary>
    Public Sub DoUserConfiguration(ByVal UserId As String)
        'Checks the User Config Setting. Called when the add in has started.
        'This also checks for existance of UserDirectoy etc.
        bIntializeLogFile(UserId)
    End Sub
    ''' <summary>
    ''' Creates the per-user Documents and AppData folders through sGetEvdezaUserFldr and
    ''' sGetLogFile, then starts a fresh log for the host. The first write overwrites the file, and
    ''' the next two append a header naming the user and the time. Host names must match with exact
    ''' case; any other value does nothing.
    ''' </summary>
    Public Sub bIntializeLogFile(ByVal zohoemailid As String)
        Try
            If StrComp(typeofobject, "Excel", CompareMethod.Binary) = 0 Then
                sgetlogfile11 = sGetEvdezaUserFldr(zohoemailid, "zohosheet")
                gzohologfolder = sGetLogFile(zohoemailid, "zohosheet")

                ' An empty path means sGetLogFile failed, so the header is skipped. The
                ' logthemessage call that follows then writes to an empty path and throws into the
                ' Catch block.
                If gzohologfolder <> "" Then
                    ' Append False truncates the previous session's log, so each start keeps only
                    ' its own run.
                    My.Computer.FileSystem.WriteAllText(gzohologfolder, "-------------------------------------------------------------------------------------", False)
                    My.Computer.FileSystem.WriteAllText(gzohologfolder, vbCrLf & "Evdeza Sheet Excel Addin Log" & " - " & gzohousername & " - " & "Time:" & Now, True)
                    My.Computer.FileSystem.WriteAllText(gzohologfolder, vbCrLf & "-------------------------------------------------------------------------------------", True)
                End If
                logthemessage(vbCrLf & "Log File Initialised Sucessfully")
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Binary) = 0 Then

                sgetlogfile11 = sGetEvdezaUserFldr(zohoemailid, "zohowriter")
                gzohologfolder = sGetLogFile(zohoemailid, "zohowriter")

                If gzohologfolder <> "" Then
                    My.Computer.FileSystem.WriteAllText(gzohologfolder, "-------------------------------------------------------------------------------------", False)
                    My.Computer.FileSystem.WriteAllText(gzohologfolder, vbCrLf & "Evdeza Writer Word Addin Log" & " - " & gzohousername & " - " & "Time:" & Now, True)
                    My.Computer.FileSystem.WriteAllText(gzohologfolder, vbCrLf & "-------------------------------------------------------------------------------------", True)
                End If
                logthemessage(vbCrLf & "Log File Initialised Sucessfully")
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Binary) = 0 Then

                sgetlogfile11 = sGetEvdezaUserFldr(zohoemailid, "zohoshow")
                gzohologfolder = sGetLogFile(zohoemailid, "zohoshow")

                If gzohologfolder <> "" Then
                    My.Computer.FileSystem.WriteAllText(gzohologfolder, "-------------------------------------------------------------------------------------", False)
                    My.Computer.FileSystem.WriteAllText(gzohologfolder, vbCrLf & "Evdeza Presentation Addin Log" & " - " & gzohousername & " - " & "Time:" & Now, True)
                    My.Computer.FileSystem.WriteAllText(gzohologfolder, vbCrLf & "-------------------------------------------------------------------------------------", True)
                End If
                logthemessage(vbCrLf & "Log File Initialised Sucessfully")
            End If
        Catch ex As Exception
            ' At Info log level the user also sees a window; at every level the failure is written
            ' to the log.
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow("Error occured while intializing the setup ", logger.WarningMessage)
            End If
            logthemessage("Error occured while intializing the setup:" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Ensures the per-user Documents folder exists and returns it with one trailing backslash,
    ''' also storing it in osxlsdocusername and sgetuser1. The folder name comes from gzohousername,
    ''' and neither argument is used. Any I/O failure returns an empty string.
    ''' </summary>
    Public Function sGetEvdezaUserFldr(ByVal zohoemailid As String, ByVal apptype As String) As String
        Dim strFolder, doc As String
        Try
            doc = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            If Not Directory.Exists(Trim(doc) & Trim("\zohooffice\")) Then
                Directory.CreateDirectory(Trim(doc) & Trim("\zohooffice\"))
            End If

            ' The existence check leaves out the trailing backslash that the create call adds;
            ' both name the same folder.
            If Not Directory.Exists(Trim(doc) & Trim("\zohooffice\") & Trim(gzohousername)) Then
                Directory.CreateDirectory(Trim(doc) & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\"))
            End If
            osxlsdocusername = Trim(doc) & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\")
            strFolder = Trim(doc) & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\")
            sgetuser1 = Trim(doc) & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\")


            ' Collapses doubled backslashes in the returned copy only. With an empty username the
            ' path would end in a doubled backslash and comes back with a single one, while the
            ' two module fields keep the doubled form.
            strFolder = Replace(strFolder, "\\", "\")
            Return strFolder

        Catch ex As Exception
            strFolder = ""
            Return strFolder
        End Try
    End Function
    ''' <summary>
    ''' Ensures the per-user AppData folder exists, stores it in oslogusername and sgetlogfile1, and
    ''' returns the host's log file path inside it. An unrecognised host type returns just the
    ''' folder, and any failure returns an empty string. Neither argument is used.
    ''' </summary>
    Public Function sGetLogFile(ByVal zohoemailid As String, ByVal apptype As String) As String
        Dim doc, strFolder As String
        Try
            doc = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            If Not Directory.Exists(Trim(doc) & Trim("\zohooffice\")) Then
                Directory.CreateDirectory(Trim(doc) & Trim("\zohooffice\"))
            End If
            If Not Directory.Exists(Trim(doc) & Trim("\zohooffice\") & Trim(gzohousername)) Then
                Directory.CreateDirectory(Trim(doc) & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\"))
            End If
            ' This assignment, or oslogusernamepath, must run before the map and list routines,
            ' which append file names straight to oslogusername.
            oslogusername = Trim(doc) & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\")
            strFolder = Trim(doc) & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\")
            sgetlogfile1 = Trim(doc) & Trim("\zohooffice\") & Trim(gzohousername) & Trim("\")
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                strFolder = strFolder & "zohosheet.log"
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                strFolder = strFolder & "zohowriter.log"
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                strFolder = strFolder & "zohopresentation.log"
            End If

            Return strFolder

        Catch ex As Exception
            strFolder = ""
            Return strFolder
        End Try
    End Function
    ''' <summary>
    ''' Saves the active workbook of the running Excel instance under newlocation, with doubled
    ''' backslashes collapsed, so the open workbook now refers to the new file. It returns True or
    ''' throws; there is no handler.
    ''' </summary>
    Public Function MoveBookToUserFolder(ByVal newlocation As String) As Boolean
        Dim newfilepath As String = newlocation

        ' GetObject with an empty path attaches to the Excel instance already running and throws
        ' if there is none.
        Dim ox As Excel.Application = GetObject(, "Excel.Application")

        newlocation = Replace(newlocation, "\\", "\")

        ' Only the collapsed path is used; newfilepath keeps the argument as passed.
        ox.ActiveWorkbook.SaveAs(newlocation)

        Return True

    End Function
    Public Function getNewFileLocation(ByVal FilePath As String, ByVal SNo As Integer) As String
        '****************In the below if condition we recursively check 
        'if the filename already exist and we again find new file name 
        'until we get unique name 
        '*******************
        If File.Exists(FilePath) Then
            ' Example with SNo 1 and an existing C:\a\book.xls: the last dot is at position 10, so
            ' Left gives C:\a\book. and sExt is .xls. Removing .xls and appending the trimmed
            ' Str(1) gives C:\a\book1.xls. If that also exists, the next call gives
            ' C:\a\book12.xls, because the number is appended to the previous name.
            Dim iPos As String = InStrRev(FilePath, ".")
            Dim sExt As String = "." & Replace(FilePath, Left(FilePath, iPos), "")
            Dim NewFileName As String = Replace(FilePath, sExt, "")
            NewFileName = NewFileName & Trim(Str(SNo)) & sExt

            ' Recursion continues with the next number until a name is not found on disk.
            Return getNewFileLocation(NewFileName, SNo + 1)
        Else
            Return FilePath
        End If
    End Function
    ''' <summary>
    ''' For the current host, looks for an open file whose folder plus name equals wbname or its
    ''' older-extension form. If it finds one, it closes it, deletes that file from disk and returns
    ''' True. An exact Excel match is saved before closing; the .xls variant and all Word and
    ''' PowerPoint matches are closed without an explicit save. Failures are logged.
    ''' </summary>
    Public Function WorkbookIsOpen(ByVal wbname As String, ByVal pathname As String) As Boolean
        Try
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                Dim bkTmp As Excel.Workbook
                Dim sTmp As String
                ' Attaches to the running Excel instance; with none running this throws, and the
                ' function returns False.
                Dim oXls As Excel.Application = GetObject(, "Excel.Application")
                WorkbookIsOpen = False
                If oXls.Workbooks.Count > 0 Then
                    For Each bkTmp In oXls.Workbooks
                        sTmp = pathname & bkTmp.Name
                        If sTmp = wbname Then
                            ' Closing comes before File.Delete so the workbook no longer holds the
                            ' file.
                            bkTmp.Save()
                            bkTmp.Close()
                            File.Delete(sTmp)
                            WorkbookIsOpen = True
                            Exit For
                        ElseIf sTmp = Replace(wbname, ".xlsx", ".xls") Then
                            bkTmp.Close()
                            File.Delete(sTmp)
                            WorkbookIsOpen = True
                            Exit For
                        End If
                    Next
                End If
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                Dim bkTmp As Word.Document
                Dim oXls As Word.Application = GetObject(, "Word.Application")
                Dim sTmp As String
                WorkbookIsOpen = False
                If oXls.Documents.Count > 0 Then
                    For Each bkTmp In oXls.Documents
                        sTmp = pathname & bkTmp.Name
                        ' Or evaluates both sides. A .docx name is compared as given and again
                        ' with .docx replaced by .doc.
                        If sTmp = wbname Or sTmp = wbname.Replace(".docx", ".doc") Then
                            WorkbookIsOpen = True
                            bkTmp.Close()
                            File.Delete(sTmp)
                            Exit For
                        End If
                    Next
                End If
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                Dim bkTmp As PowerPoint.Presentation
                ' The PowerPoint branch follows the Word pattern, with .pptx and .ppt.
                Dim oXls As PowerPoint.Application = GetObject(, "PowerPoint.Application")
                Dim sTmp As String
                WorkbookIsOpen = False
                If oXls.Presentations.Count > 0 Then
                    For Each bkTmp In oXls.Presentations
                        sTmp = pathname & bkTmp.Name
                        If sTmp = wbname Or sTmp = wbname.Replace(".pptx", ".ppt") Then
                            WorkbookIsOpen = True
                            bkTmp.Close()
                            File.Delete(sTmp)
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Both the stack trace and the message are appended to the log. The result is False
            ' unless it had already been set to True before the failure.
            logthemessage("Error while checking a workbook open in excel" & ex.StackTrace)
            logthemessage("Error while checking a workbook open in excel" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Loads server addresses and the log level from the host's add-in registry key and fills
    ''' blanks with built-in defaults. When storecredentials is True, it writes the resolved values
    ''' back to the same key. It also installs ValidateCertificate as the process-wide certificate
    ''' callback. No path assigns the Boolean result, so it returns False; its effect lies in the
    ''' globals it sets.
    ''' </summary>
    Public Function bIntializeRegistry() As Boolean
        Dim sPath As String
        Dim key As RegistryKey
        Try
            ' ServicePointManager applies this callback to every HTTPS request in the process, not
            ' only to this module's requests.
            System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateCertificate
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                sPath = "Software\Microsoft\Office\Excel\Addins\MyEvdezaPlugin.AddinModule"
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                sPath = "Software\Microsoft\Office\Word\Addins\MyEvdezaPlugin.AddinModule"
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                sPath = "Software\Microsoft\Office\Powerpoint\Addins\MyEvdezaPlugin.AddinModule"
            End If
            ' Each value that comes back empty is replaced by a default below, and the log level
            ' falls back to Error.
            gEvdezaSheetServerName = get_regkey(sPath, "sheetserver")
            gEvdezaWriterServerName = get_regkey(sPath, "writerserver")
            gEvdezaDocServerName = get_regkey(sPath, "docsserver")
            gEvdezaAccountsUrl = get_regkey(sPath, "accountsurl")
            gEvdezaLogLevel = get_regkey(sPath, "loglevel")
            If gEvdezaSheetServerName = "" Then
                gEvdezaSheetServerName = "https://sheet.evdeza.com/"
            End If
            If gEvdezaWriterServerName = "" Then
                gEvdezaWriterServerName = "https://exportwriter.evdeza.com/"
            End If
            If gEvdezaDocServerName = "" Then
                gEvdezaDocServerName = "https://apidocs.evdeza.com/"
            End If
            If gEvdezaAccountsUrl = "" Then
                gEvdezaAccountsUrl = "https://accounts.evdeza.com/"
            End If
            If gEvdezaLogLevel = "" Then
                gEvdezaLogLevel = "Error"
            End If
            ' Write-back happens only when storecredentials is True and targets the key the values
            ' were read from, so after one run the defaults become stored values.
            If (StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 And storecredentials = True) Then
                sPath = "Software\Microsoft\Office\Excel\Addins\MyEvdezaPlugin.AddinModule"
                key = Registry.CurrentUser.OpenSubKey(sPath, True)
                create_regkey(key, "sheetserver", gEvdezaSheetServerName)
                create_regkey(key, "writerserver", gEvdezaWriterServerName)
                create_regkey(key, "docsserver", gEvdezaDocServerName)
                create_regkey(key, "accountsurl", gEvdezaAccountsUrl)
                create_regkey(key, "loglevel", gEvdezaLogLevel)
            ElseIf (StrComp(typeofobject, "Word", CompareMethod.Text) = 0 And storecredentials = True) Then
                sPath = "Software\Microsoft\Office\Word\Addins\MyEvdezaPlugin.AddinModule"
                key = Registry.CurrentUser.OpenSubKey(sPath, True)
                create_regkey(key, "sheetserver", gEvdezaSheetServerName)
                create_regkey(key, "writerserver", gEvdezaWriterServerName)
                create_regkey(key, "docsserver", gEvdezaDocServerName)
                create_regkey(key, "accountsurl", gEvdezaAccountsUrl)
                create_regkey(key, "loglevel", gEvdezaLogLevel)
            ElseIf (StrComp(typeofobject, "Power", CompareMethod.Text) = 0 And storecredentials = True) Then
                sPath = "Software\Microsoft\Office\Powerpoint\Addins\MyEvdezaPlugin.AddinModule"
                key = Registry.CurrentUser.OpenSubKey(sPath, True)
                create_regkey(key, "sheetserver", gEvdezaSheetServerName)
                create_regkey(key, "writerserver", gEvdezaWriterServerName)
                create_regkey(key, "docsserver", gEvdezaDocServerName)
                create_regkey(key, "accountsurl", gEvdezaAccountsUrl)
                create_regkey(key, "loglevel", gEvdezaLogLevel)
            End If
        Catch ex As Exception
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow("Error occurred while registering the values:", logger.WarningMessage)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Appends the text to the log file exactly as given, with no line break added, so callers that
    ''' want separate lines prefix vbCrLf. gzohologfolder must already hold a path, or WriteAllText
    ''' throws to the caller.
    ''' </summary>
    Public Sub logthemessage(ByVal logmessage As String)
        My.Computer.FileSystem.WriteAllText(gzohologfolder, logmessage, True)
    End Sub
    ''' <summary>
    ''' Shows a modal message window. The text goes into both the label and the text box, and the
    ''' log level decides which one is visible: the text box at Info, the label otherwise.
    ''' </summary>
    Public Sub Showmsgwindow(ByVal SMsg As String, ByVal img As Integer)
        Dim objform As New showmsg
        objform.Label1.Text = SMsg
        objform.TextBox1.Text = SMsg
        If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
            objform.TextBox1.Visible = True
            objform.Label1.Visible = False
        Else
            objform.TextBox1.Visible = False
            objform.Label1.Visible = True
        End If
        ' img 1 selects the info background and logger.WarningMessage the warning one. Any other
        ' value leaves the form's own background.
        If img = 1 Then
            objform.BackgroundImage = My.Resources.msg_component_info
        ElseIf img = logger.WarningMessage Then
            objform.BackgroundImage = My.Resources.msg_component_warn
        End If
        ' ShowDialog blocks the caller until the user closes the window, so error paths that show
        ' several windows show them one after another.
        objform.ShowDialog()
    End Sub
    ''' <summary>
    ''' Refreshes the Word task pane for the active document. It sets typeofobject to Word and looks
    ''' the document up by name in the Word map file. When the entry has a sharedtype of True or
    ''' False, it records that in workbooksharetype and has a new AddinModule refresh the status and
    ''' the side window. Any other case shows the add-only layout.
    ''' </summary>
    Public Sub subroutineforwordcustompane()
        Try
            Dim objaddincls As AddinModule
            ' Changes the module-wide host type, which every later shared routine reads.
            typeofobject = "Word"
            objaddincls = New AddinModule
            Dim strAttrValue As String
            Dim ox As Word.Application = GetObject(, "Word.Application")
            ' An unsaved document has an empty Path, so it goes straight to the add-only layout.
            If StrComp(ox.ActiveDocument.Path, "") <> 0 Then
                If File.Exists(oslogusername & "mapzohoword.xml") Then
                    xmldom.Load(Trim(oslogusername & "mapzohoword.xml"))
                    xmlelem = xmldom.DocumentElement
                    ' in Filename Comparision, remove spaces from the filename
                    For i As Integer = 0 To xmlelem.ChildNodes.Count - 1
                        ' Matches by file name only, ignoring case. If several entries match, the
                        ' last one's sharedtype is used because the loop does not stop. An entry
                        ' with no document_name child throws and ends in the Catch block.
                        If StrComp(ox.ActiveDocument.Name, Trim(xmlelem.ChildNodes.Item(i).SelectSingleNode("document_name").InnerText), CompareMethod.Text) = 0 Then
                            If xmlelem.ChildNodes.Item(i).SelectSingleNode("sharedtype") Is Nothing Then
                            Else
                                strAttrValue = xmlelem.ChildNodes.Item(i).SelectSingleNode("sharedtype").InnerText
                            End If
                        End If
                    Next
                    ' strAttrValue stays Nothing when no entry matched. StrComp treats that as
                    ' empty, so neither True nor False matches, and the else branch shows the
                    ' add-only layout.
                    If StrComp(strAttrValue, "True", CompareMethod.Text) = 0 Then
                        workbooksharetype = True
                        objaddincls.getstatus("")
                        wordcustompanewindow.DataGridView1.Rows.Clear()
                        wordcustompanewindow.Labelwbnamevalue.Text = ""
                        wordcustompanewindow.Labelauthorvalue.Text = ""
                        objaddincls.wordsidecontrolwindow("")
                    ElseIf StrComp(strAttrValue, "False", CompareMethod.Text) = 0 Then
                        workbooksharetype = False
                        objaddincls.getstatus("")
                        wordcustompanewindow.DataGridView1.Rows.Clear()
                        wordcustompanewindow.Labelwbnamevalue.Text = ""
                        wordcustompanewindow.Labelauthorvalue.Text = ""
                        objaddincls.wordsidecontrolwindow("")
                    Else
                        wordcustompanewindow.labelwbookinfo.Visible = False
                        wordcustompanewindow.Labelwbname.Visible = False
                        wordcustompanewindow.Labelauthor.Visible = False
                        wordcustompanewindow.Labelwbnamevalue.Visible = False
                        wordcustompanewindow.Labelauthorvalue.Visible = False
                        wordcustompanewindow.Labelinviteusertop.Visible = False
                        wordcustompanewindow.Labelshareinfo.Visible = False
                        wordcustompanewindow.DataGridView1.Visible = False
                        wordcustompanewindow.Panel1.Visible = False
                        wordcustompanewindow.Labeladdzoho.Visible = True
                    End If
                Else
                    wordcustompanewindow.labelwbookinfo.Visible = False
                    wordcustompanewindow.Labelwbname.Visible = False
                    wordcustompanewindow.Labelauthor.Visible = False
                    wordcustompanewindow.Labelwbnamevalue.Visible = False
                    wordcustompanewindow.Labelauthorvalue.Visible = False
                    wordcustompanewindow.Labelinviteusertop.Visible = False
                    wordcustompanewindow.Labelshareinfo.Visible = False
                    wordcustompanewindow.DataGridView1.Visible = False
                    wordcustompanewindow.Panel1.Visible = False
                    wordcustompanewindow.Labeladdzoho.Visible = True
                End If
            Else
                wordcustompanewindow.labelwbookinfo.Visible = False
                wordcustompanewindow.Labelwbname.Visible = False
                wordcustompanewindow.Labelauthor.Visible = False
                wordcustompanewindow.Labelwbnamevalue.Visible = False
                wordcustompanewindow.Labelauthorvalue.Visible = False
                wordcustompanewindow.Labelinviteusertop.Visible = False
                wordcustompanewindow.Labelshareinfo.Visible = False
                wordcustompanewindow.DataGridView1.Visible = False
                wordcustompanewindow.Panel1.Visible = False

                wordcustompanewindow.Labeladdzoho.Visible = True
            End If

        Catch ex As Exception
            ' Failures, including having no active document, are only logged.
            logthemessage("Word-Window Active:" & ex.Message)
            logthemessage("Word-Window Active:" & ex.StackTrace)
        End Try

    End Sub
    ''' <summary>
    ''' Fills the Word pane's recent-document grids from doclist.xml. With an empty docid it shows
    ''' the cached list, falling back to recentdocworddocument when the cache is empty. With a docid
    ''' it first has recentdocworddocument record that document, then rereads the cache and adds its
    ''' entries. The active document's row is drawn in BlueViolet.
    ''' </summary>
    Public Sub recentworddocroutine(ByVal docid As String, ByVal docname As String, ByVal docpath As String, ByVal sertype As String)
        Try
            Dim doclistdom As New XmlDocument
            Dim Flg_flag As Boolean = False
            Dim root As XmlElement
            wordcustompanewindow.ListBox1.Items.Clear()
            Dim xlsextn, wordextn As String
            wordcustompanewindow.ListBox2.Items.Clear()
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                custompanewindow.ListBox1.Items.Clear()
                xlsextn = ".xls"
                wordextn = ".xlsx"
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                wordcustompanewindow.ListBox1.Items.Clear()
                xlsextn = ".doc"
                wordextn = ".docx"
            End If
            ' Needs a running Word instance with an open document; without one this throws, and
            ' the Catch block handles it.
            Dim ox As Word.Application = GetObject(, "Word.Application")
            Dim word_varwordbookpath As String = ox.ActiveDocument.Path & "\" & ox.ActiveDocument.Name
            ' The joined path always contains at least a backslash, so it is never empty, and both
            ' grids are always cleared here.
            If Not word_varwordbookpath = "" Then
                wordcustompanewindow.DataGridView3.Rows.Clear()
                wordcustompanewindow.DataGridView2.Rows.Clear()
            End If
            ' An empty docid means display only; a non-empty one means a document was just opened
            ' and must be recorded.
            If docid = "" Then
                ' A missing cache file is created with an empty doclistxml root before loading.
                If Not File.Exists(oslogusername & "doclist.xml") Then
                    doclistdom.LoadXml("<doclistxml></doclistxml>")
                    doclistdom.Save(oslogusername & "doclist.xml")
                End If
                doclistdom.Load(oslogusername & "doclist.xml")
                root = doclistdom.DocumentElement
                If root.ChildNodes.Count > 0 Then
                    wordcustompanewindow.DataGridView2.Rows.Clear()
                    wordcustompanewindow.DataGridView3.Rows.Clear()
                    Dim listdocid As String
                    Dim listdocname As String
                    Dim listservicetype As String
                    For i = 0 To root.ChildNodes.Count - 1
                        ' Each cached entry must have documentid, documentname and servicetype
                        ' children; a missing one throws, and the Catch block reports it.
                        listdocid = root.ChildNodes.Item(i).SelectNodes("documentid").Item(0).InnerText
                        listdocname = root.ChildNodes.Item(i).SelectNodes("documentname").Item(0).InnerText
                        listservicetype = root.ChildNodes.Item(i).SelectNodes("servicetype").Item(0).InnerText
                        If StrComp(ox.ActiveDocument.Name, listdocname, CompareMethod.Text) = 0 Then
                            ' Rows copy the template style when they are added. Setting BlueViolet
                            ' just before this row and Black straight after therefore colours only
                            ' the active document's row: with a.docx and b.docx cached and a.docx
                            ' active, only the a.docx rows turn BlueViolet.
                            wordcustompanewindow.DataGridView2.RowTemplate.DefaultCellStyle.ForeColor = Color.BlueViolet
                            wordcustompanewindow.DataGridView3.RowTemplate.DefaultCellStyle.ForeColor = Color.BlueViolet
                            wordcustompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.dociconpencil, listdocname, listdocid, listservicetype)
                            wordcustompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.dociconpencil, listdocname, listdocid, listservicetype)
                            wordcustompanewindow.DataGridView2.RowTemplate.DefaultCellStyle.ForeColor = Color.Black
                            wordcustompanewindow.DataGridView3.RowTemplate.DefaultCellStyle.ForeColor = Color.Black
                        Else
                            wordcustompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.dociconpencil, listdocname, listdocid, listservicetype)
                            wordcustompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.dociconpencil, listdocname, listdocid, listservicetype)
                        End If
                    Next
                    Flg_flag = True
                Else
                    ' With an empty cache, the server-backed routine fills both grids and seeds
                    ' doclist.xml.
                    recentdocworddocument(docid, docname, docpath, sertype)
                End If
                ' DataGridView3 is made visible only when it reports at least five rows. With
                ' fewer, the routine returns and leaves its visibility unchanged.
                If wordcustompanewindow.DataGridView3.Rows.Count < 5 Then
                    Exit Sub
                Else
                    wordcustompanewindow.DataGridView3.Visible = True
                End If
            Else
                ' recentdocworddocument moves this docid to the end of doclist.xml or adds it
                ' there, trims the list to six and adds rows itself. The loop below then adds the
                ' cached entries again.
                Call recentdocworddocument(docid, docname, docpath, sertype)
                If Not File.Exists(oslogusername & "doclist.xml") Then
                    doclistdom.LoadXml("<doclistxml></doclistxml>")
                    doclistdom.Save(oslogusername & "doclist.xml")
                End If
                doclistdom.Load(oslogusername & "doclist.xml")
                root = doclistdom.DocumentElement
                If root.ChildNodes.Count > 0 Then
                    Dim listdocid As String
                    Dim listdocname As String
                    Dim listservicetype As String
                    For i = 0 To root.ChildNodes.Count - 1
                        listdocid = root.ChildNodes.Item(i).SelectNodes("documentid").Item(0).InnerText
                        listdocname = root.ChildNodes.Item(i).SelectNodes("documentname").Item(0).InnerText
                        listservicetype = root.ChildNodes.Item(i).SelectNodes("servicetype").Item(0).InnerText
                        If StrComp(ox.ActiveDocument.Name, listdocname, CompareMethod.Text) = 0 Then
                            wordcustompanewindow.DataGridView2.RowTemplate.DefaultCellStyle.ForeColor = Color.BlueViolet
                            wordcustompanewindow.DataGridView3.RowTemplate.DefaultCellStyle.ForeColor = Color.BlueViolet
                            wordcustompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.dociconpencil, listdocname, listdocid, listservicetype)
                            wordcustompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.dociconpencil, listdocname, listdocid, listservicetype)
                            wordcustompanewindow.DataGridView2.RowTemplate.DefaultCellStyle.ForeColor = Color.Black
                            wordcustompanewindow.DataGridView3.RowTemplate.DefaultCellStyle.ForeColor = Color.Black
                        Else
                            wordcustompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.dociconpencil, listdocname, listdocid, listservicetype)
                            wordcustompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.dociconpencil, listdocname, listdocid, listservicetype)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow("Error occured while retrieving recent files", logger.WarningMessage)
                Showmsgwindow("Error occured while retrieving recent files" & ex.Message, logger.WarningMessage)
                Showmsgwindow("Error occured while retrieving recent files" & ex.StackTrace, logger.WarningMessage)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Excel counterpart of recentworddocroutine. It works on wblist.xml, the Excel pane's grids
    ''' and recentdocsexceldocument, and draws the active workbook's row in BlueViolet.
    ''' </summary>
    Public Sub recentexceldocroutine(ByVal docid As String, ByVal docname As String, ByVal docpath As String, ByVal sertype As String)
        Try
            Dim wblistdom As New XmlDocument
            Dim Flg_flag As Boolean = False
            Dim root As XmlElement
            custompanewindow.ListBox1.Items.Clear()
            Dim xlsextn, wordextn As String
            custompanewindow.ListBox2.Items.Clear()
            ' Both grids are cleared before anything else, whatever the docid.
            custompanewindow.DataGridView3.Rows.Clear()
            custompanewindow.DataGridView2.Rows.Clear()
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                custompanewindow.ListBox1.Items.Clear()
                xlsextn = ".xls"
                wordextn = ".xlsx"
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                wordcustompanewindow.ListBox1.Items.Clear()
                xlsextn = ".doc"
                wordextn = ".docx"
            End If
            ' Needs a running Excel instance with an active workbook; otherwise the Catch block
            ' handles the failure.
            Dim ox As Excel.Application = GetObject(, "Excel.Application")
            Dim excel_varworkbookpath As String = ox.ActiveWorkbook.Path & "\" & ox.ActiveWorkbook.Name
            ' Same split on docid as the Word routine: display only, or record and then display.
            If docid = "" Then
                If Not File.Exists(oslogusername & "wblist.xml") Then
                    wblistdom.LoadXml("<wblistxml></wblistxml>")
                    wblistdom.Save(oslogusername & "wblist.xml")
                End If
                wblistdom.Load(oslogusername & "wblist.xml")
                root = wblistdom.DocumentElement
                If root.ChildNodes.Count > 0 Then
                    custompanewindow.DataGridView2.Rows.Clear()
                    custompanewindow.DataGridView3.Rows.Clear()
                    Dim listdocid As String
                    Dim listdocname As String
                    Dim listservicetype As String
                    For i = 0 To root.ChildNodes.Count - 1
                        listdocid = root.ChildNodes.Item(i).SelectNodes("documentid").Item(0).InnerText
                        listdocname = root.ChildNodes.Item(i).SelectNodes("documentname").Item(0).InnerText
                        listservicetype = root.ChildNodes.Item(i).SelectNodes("servicetype").Item(0).InnerText
                        ' The active workbook is compared with cached names by file name only,
                        ' ignoring case.
                        If StrComp(ox.ActiveWorkbook.Name, listdocname, CompareMethod.Text) = 0 Then
                            custompanewindow.DataGridView2.RowTemplate.DefaultCellStyle.ForeColor = Color.BlueViolet
                            custompanewindow.DataGridView3.RowTemplate.DefaultCellStyle.ForeColor = Color.BlueViolet
                            custompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.exceliconsheet, listdocname, listdocid, listservicetype)
                            custompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.exceliconsheet, listdocname, listdocid, listservicetype)
                            custompanewindow.DataGridView2.RowTemplate.DefaultCellStyle.ForeColor = Color.Black
                            custompanewindow.DataGridView3.RowTemplate.DefaultCellStyle.ForeColor = Color.Black
                        Else
                            custompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.exceliconsheet, listdocname, listdocid, listservicetype)
                            custompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.exceliconsheet, listdocname, listdocid, listservicetype)
                        End If
                    Next
                    Flg_flag = True
                Else
                    recentdocsexceldocument(docid, docname, docpath, sertype)
                End If
                ' Same visibility rule: DataGridView3 is shown only with five or more rows.
                If custompanewindow.DataGridView3.Rows.Count < 5 Then
                    Exit Sub
                Else
                    custompanewindow.DataGridView3.Visible = True
                End If
            Else
                ' Records the workbook at the end of wblist.xml and fills the grids; the cached
                ' list is then added again below.
                Call recentdocsexceldocument(docid, docname, docpath, sertype)
                If Not File.Exists(oslogusername & "wblist.xml") Then
                    wblistdom.LoadXml("<wblistxml></wblistxml>")
                    wblistdom.Save(oslogusername & "wblist.xml")
                End If
                wblistdom.Load(oslogusername & "wblist.xml")
                root = wblistdom.DocumentElement
                If root.ChildNodes.Count > 0 Then
                    Dim listdocid As String
                    Dim listdocname As String
                    Dim listservicetype As String
                    For i = 0 To root.ChildNodes.Count - 1
                        listdocid = root.ChildNodes.Item(i).SelectNodes("documentid").Item(0).InnerText
                        listdocname = root.ChildNodes.Item(i).SelectNodes("documentname").Item(0).InnerText
                        listservicetype = root.ChildNodes.Item(i).SelectNodes("servicetype").Item(0).InnerText
                        If StrComp(ox.ActiveWorkbook.Name, listdocname, CompareMethod.Text) = 0 Then
                            custompanewindow.DataGridView2.RowTemplate.DefaultCellStyle.ForeColor = Color.BlueViolet
                            custompanewindow.DataGridView3.RowTemplate.DefaultCellStyle.ForeColor = Color.BlueViolet
                            custompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.exceliconsheet, listdocname, listdocid, listservicetype)
                            custompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.exceliconsheet, listdocname, listdocid, listservicetype)
                            custompanewindow.DataGridView2.RowTemplate.DefaultCellStyle.ForeColor = Color.Black
                            custompanewindow.DataGridView3.RowTemplate.DefaultCellStyle.ForeColor = Color.Black
                        Else
                            custompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.exceliconsheet, listdocname, listdocid, listservicetype)
                            custompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.exceliconsheet, listdocname, listdocid, listservicetype)
                        End If

                    Next
                End If
            End If

        Catch ex As Exception

            ' At Info log level, windows report the failure; at any other level nothing is shown.
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow("Error occured while retrieving recent files", logger.WarningMessage)
                Showmsgwindow("recentexceldocroutine:" & ex.StackTrace, logger.WarningMessage)
                Showmsgwindow("recentexceldocroutine:" & ex.StackTrace, logger.WarningMessage)
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Maintains the Excel recent list in wblist.xml and fills the Excel pane grids from it. With
    ''' an empty docid it either seeds an empty cache from the server's folder listing or shows the
    ''' existing cache. With a docid it moves that entry to the end, or adds it, and keeps at most
    ''' six. The first listing response is kept in sidedocumentstring. It has no declared return
    ''' type, never assigns one, and returns Nothing.
    ''' </summary>
    Public Function recentdocsexceldocument(ByVal docid As String, ByVal docname As String, ByVal docpath As String, ByVal sertype As String)
        Try
            Dim doc, requeststring As String
            Dim bytes As Byte()
            Dim docrequest As HttpWebRequest
            Dim getresponse As HttpWebResponse
            Dim rxml As XmlElement
            Dim rxml1 As XmlElement
            Dim getstreamReader As StreamReader
            Dim getstreamresponse As Stream
            Dim getrequeststream As Stream
            Dim getresourceelem, getresourceelem1 As XmlElement
            Dim scrDoc As XmlDocument
            Dim nodname As XmlNode
            Dim docdom As New XmlDocument
            Dim documentroot As XmlElement
            If docid = "" Then
                ' The state of sidedocumentstring decides whether a listing may still be
                ' requested; once it is set, this path only displays the cache.
                If sidedocumentstring = "" Then
                    If Not File.Exists(oslogusername & "wblist.xml") Then
                        docdom.LoadXml("<wblistxml></wblistxml>")
                        docdom.Save(oslogusername & "wblist.xml")
                    End If
                    docdom.Load(oslogusername & "wblist.xml")
                    documentroot = docdom.DocumentElement
                    ' Saving right after loading rewrites the file in XmlDocument's own formatting
                    ' without changing its content.
                    docdom.Save(oslogusername & "wblist.xml")
                    ' Only an empty cache causes the server listing to be parsed into cache
                    ' entries.
                    If documentroot.ChildNodes.Count < 1 Then
                        requeststring = "folderid=folder"
                        bytes = Encoding.UTF8.GetBytes(requeststring)
                        ' The listing request posts folderid=folder to the docs server with the
                        ' sign-in ticket in the query string, so loginaccounts must have succeeded
                        ' first. Proxy settings come from the last sign-in.
                        docrequest = DirectCast(WebRequest.Create(gEvdezaDocServerName & "api/private/xml/list/docsforfolder?ticket=" & gEvdezaTicketId), HttpWebRequest)
                        With docrequest
                            .AllowAutoRedirect = False
                            .KeepAlive = False
                            .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                            .Accept = "*/*"
                            .Method = "POST"
                            If proxypresent = True Then
                                .Proxy = cproxy
                            End If
                            .ContentType = "application/x-www-form-urlencoded"
                            .ContentLength = bytes.Length
                            .Headers.Add("Translate", "f")
                            .Headers.Add("Brief", "t")
                        End With
                        Using requeststream As Stream = docrequest.GetRequestStream
                            requeststream.Write(bytes, 0, bytes.Length)
                            requeststream.Flush()
                            requeststream.Close()
                        End Using
                        getresponse = DirectCast(docrequest.GetResponse(), HttpWebResponse)
                        getstreamresponse = getresponse.GetResponseStream
                        getstreamReader = New StreamReader(getstreamresponse)
                        doc = getstreamReader.ReadToEnd()
                        getresponse.Close()
                        ' The raw response is cached module-wide before it is parsed, so it stays
                        ' set even if parsing fails.
                        sidedocumentstring = doc
                        ' Replaces the shared xmldom with a new document holding the listing. The
                        ' map routines reload their files before use, so they are unaffected.
                        xmldom = New XmlDocument
                        xmldom.LoadXml(doc)
                        rxml = xmldom.DocumentElement
                        docdom.Load(oslogusername & "wblist.xml")
                        documentroot = docdom.DocumentElement
                        custompanewindow.DataGridView2.Rows.Clear()
                        custompanewindow.DataGridView3.Rows.Clear()
                        ' Entries come from the first child of the root's first child, filtered to
                        ' documents whose serviceType is the sheet type or upload. The For bound
                        ' is evaluated once, and SelectNodes runs again on each pass to fetch item
                        ' i.
                        For i = 0 To rxml.FirstChild.ChildNodes(0).SelectNodes("document[serviceType='zohosheet' or serviceType='upload']").Count - 1
                            rxml1 = rxml.FirstChild.ChildNodes(0).SelectNodes("document[serviceType='zohosheet' or serviceType='upload']").Item(i)
                            ' Keeps uploads only when the name ends in .xls or .xlsx with exact
                            ' case, and keeps every sheet-type document. An upload named
                            ' report.XLSX is skipped; report.xlsx is kept.
                            If (rxml1.SelectSingleNode("documentName").InnerText.EndsWith(".xls") Or rxml1.SelectSingleNode("documentName").InnerText.EndsWith(".xlsx") Or rxml1.SelectSingleNode("serviceType").InnerText = "zohosheet") Then
                                custompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.exceliconsheet, rxml1.SelectSingleNode("documentName").InnerText, rxml1.SelectSingleNode("documentId").InnerText, rxml1.SelectSingleNode("serviceType").InnerText)
                                custompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.exceliconsheet, rxml1.SelectSingleNode("documentName").InnerText, rxml1.SelectSingleNode("documentId").InnerText, rxml1.SelectSingleNode("serviceType").InnerText)
                                getresourceelem = docdom.CreateElement("document")
                                nodname = documentroot.AppendChild(getresourceelem)
                                AddChild(docdom, getresourceelem, "documentid", rxml1.SelectSingleNode("documentId").InnerText)
                                AddChild(docdom, getresourceelem, "documentname", rxml1.SelectSingleNode("documentName").InnerText)
                                AddChild(docdom, getresourceelem, "servicetype", rxml1.SelectSingleNode("serviceType").InnerText)
                                ' The cache is saved after each entry is added.
                                docdom.Save(oslogusername & "wblist.xml")
                            End If
                            ' Stops once DataGridView3 reports more than five rows, which limits
                            ' how many entries are seeded.
                            If custompanewindow.DataGridView3.Rows.Count > 5 Then
                                Exit For
                            End If
                        Next
                    Else
                        ' The cache already has entries: they are shown as they are, and the raw
                        ' listing is fetched only if none was cached this session.
                        If Not File.Exists(oslogusername & "wblist.xml") Then
                            docdom.LoadXml("<wblistxml></wblistxml>")
                            docdom.Save(oslogusername & "wblist.xml")
                        End If
                        docdom.Load(oslogusername & "wblist.xml")
                        documentroot = docdom.DocumentElement
                        docdom.Save(oslogusername & "wblist.xml")
                        custompanewindow.DataGridView3.Rows.Clear()
                        custompanewindow.DataGridView2.Rows.Clear()
                        For i = 0 To documentroot.ChildNodes.Count - 1
                            custompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.exceliconsheet, documentroot.ChildNodes.Item(i).SelectSingleNode("documentname").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("documentid").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText)
                            custompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.exceliconsheet, documentroot.ChildNodes.Item(i).SelectSingleNode("documentname").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("documentid").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText)
                        Next
                        ' In this path the response is stored but not parsed, and the cache is not
                        ' refreshed from it.
                        If sidedocumentstring = "" Then
                            requeststring = "folderid=folder"
                            bytes = Encoding.UTF8.GetBytes(requeststring)
                            docrequest = DirectCast(WebRequest.Create(gEvdezaDocServerName & "api/private/xml/list/docsforfolder?ticket=" & gEvdezaTicketId), HttpWebRequest)
                            With docrequest
                                .AllowAutoRedirect = False
                                .KeepAlive = False
                                .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                                .Accept = "*/*"
                                .Method = "POST"
                                If proxypresent = True Then
                                    .Proxy = cproxy
                                End If
                                .ContentType = "application/x-www-form-urlencoded"
                                .ContentLength = bytes.Length
                                .Headers.Add("Translate", "f")
                                .Headers.Add("Brief", "t")
                            End With
                            Using requeststream As Stream = docrequest.GetRequestStream
                                requeststream.Write(bytes, 0, bytes.Length)
                                requeststream.Flush()
                                requeststream.Close()
                            End Using
                            getresponse = DirectCast(docrequest.GetResponse(), HttpWebResponse)
                            getstreamresponse = getresponse.GetResponseStream
                            getstreamReader = New StreamReader(getstreamresponse)
                            doc = getstreamReader.ReadToEnd()
                            getresponse.Close()
                            sidedocumentstring = doc
                        End If
                    End If

                Else
                    ' Listing already cached: only the stored entries are displayed.
                    If Not File.Exists(oslogusername & "wblist.xml") Then
                        docdom.LoadXml("<wblistxml></wblistxml>")
                        docdom.Save(oslogusername & "wblist.xml")
                    End If
                    docdom.Load(oslogusername & "wblist.xml")
                    documentroot = docdom.DocumentElement
                    docdom.Save(oslogusername & "wblist.xml")
                    custompanewindow.DataGridView3.Rows.Clear()
                    custompanewindow.DataGridView2.Rows.Clear()
                    For i = 0 To documentroot.ChildNodes.Count - 1
                        custompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.exceliconsheet, documentroot.ChildNodes.Item(i).SelectSingleNode("documentname").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("documentid").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText)
                        custompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.exceliconsheet, documentroot.ChildNodes.Item(i).SelectSingleNode("documentname").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("documentid").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText)
                    Next
                    If sidedocumentstring = "" Then
                        requeststring = "folderid=folder"
                        bytes = Encoding.UTF8.GetBytes(requeststring)
                        docrequest = DirectCast(WebRequest.Create(gEvdezaDocServerName & "api/private/xml/list/docsforfolder?ticket=" & gEvdezaTicketId), HttpWebRequest)
                        With docrequest
                            .AllowAutoRedirect = False
                            .KeepAlive = False
                            .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                            .Accept = "*/*"
                            .Method = "POST"
                            If proxypresent = True Then
                                .Proxy = cproxy
                            End If
                            .ContentType = "application/x-www-form-urlencoded"
                            .ContentLength = bytes.Length
                            .Headers.Add("Translate", "f")
                            .Headers.Add("Brief", "t")
                        End With
                        Using requeststream As Stream = docrequest.GetRequestStream
                            requeststream.Write(bytes, 0, bytes.Length)
                            requeststream.Flush()
                            requeststream.Close()
                        End Using
                        getresponse = DirectCast(docrequest.GetResponse(), HttpWebResponse)
                        getstreamresponse = getresponse.GetResponseStream
                        getstreamReader = New StreamReader(getstreamresponse)
                        doc = getstreamReader.ReadToEnd()
                        getresponse.Close()
                        sidedocumentstring = doc
                    End If
                End If
            Else
                ' Recording a document still fetches the listing once per session if it has not
                ' been fetched yet.
                If sidedocumentstring = "" Then
                    requeststring = "folderid=folder"
                    bytes = Encoding.UTF8.GetBytes(requeststring)
                    docrequest = DirectCast(WebRequest.Create(gEvdezaDocServerName & "api/private/xml/list/docsforfolder?ticket=" & gEvdezaTicketId), HttpWebRequest)
                    With docrequest
                        .AllowAutoRedirect = False
                        .KeepAlive = False
                        .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                        .Accept = "*/*"
                        .Method = "POST"
                        If proxypresent = True Then
                            .Proxy = cproxy
                        End If
                        .ContentType = "application/x-www-form-urlencoded"
                        .ContentLength = bytes.Length
                        .Headers.Add("Translate", "f")
                        .Headers.Add("Brief", "t")
                    End With
                    Using requeststream As Stream = docrequest.GetRequestStream
                        requeststream.Write(bytes, 0, bytes.Length)
                        requeststream.Flush()
                        requeststream.Close()
                    End Using
                    getresponse = DirectCast(docrequest.GetResponse(), HttpWebResponse)
                    getstreamresponse = getresponse.GetResponseStream
                    getstreamReader = New StreamReader(getstreamresponse)
                    doc = getstreamReader.ReadToEnd()
                    getresponse.Close()
                    sidedocumentstring = doc
                End If
                ' A newly created cache uses the in-memory document directly; otherwise the file
                ' is loaded.
                If Not File.Exists(oslogusername & "wblist.xml") Then
                    docdom.LoadXml("<wblistxml></wblistxml>")
                    docdom.Save(oslogusername & "wblist.xml")
                    documentroot = docdom.DocumentElement
                Else
                    docdom.Load(oslogusername & "wblist.xml")
                    documentroot = docdom.DocumentElement
                End If
                ' An existing entry for docid is removed and appended again at the end. The list
                ' thus runs from oldest to most recent use and holds each id once. docid is quoted
                ' in the XPath, so it must not contain an apostrophe.
                If Not documentroot.SelectSingleNode("document[documentid='" & docid & "']") Is Nothing Then
                    Dim childnode As XmlNode = documentroot.SelectSingleNode("document[documentid='" & docid & "']")
                    documentroot.RemoveChild(childnode)
                    docdom.Save(oslogusername & "wblist.xml")
                    getresourceelem = docdom.CreateElement("document")
                    documentroot.AppendChild(getresourceelem)
                    ' Entries added here also carry a path child, which server-seeded entries do
                    ' not have.
                    AddChild(docdom, getresourceelem, "documentid", docid)
                    AddChild(docdom, getresourceelem, "documentname", docname)
                    AddChild(docdom, getresourceelem, "path", docpath)
                    AddChild(docdom, getresourceelem, "servicetype", sertype)
                    docdom.Save(oslogusername & "wblist.xml")
                Else
                    getresourceelem = docdom.CreateElement("document")
                    documentroot.AppendChild(getresourceelem)
                    AddChild(docdom, getresourceelem, "documentid", docid)
                    AddChild(docdom, getresourceelem, "documentname", docname)
                    AddChild(docdom, getresourceelem, "path", docpath)
                    AddChild(docdom, getresourceelem, "servicetype", sertype)
                    docdom.Save(oslogusername & "wblist.xml")
                    ' Keeps at most six entries by dropping the oldest, and the loop bound is read
                    ' once. With six entries before the append there are seven, the loop runs i =
                    ' 0 to 6, and at i = 6 the first child is removed, leaving six. With five
                    ' before, the loop ends at i = 5, and all six stay.
                    For i = 0 To documentroot.ChildNodes.Count - 1
                        If i = 6 Then
                            Dim childnode As XmlNode = documentroot.ChildNodes.Item(0)
                            documentroot.RemoveChild(childnode)
                            docdom.Save(oslogusername & "wblist.xml")
                        End If
                    Next
                End If
                ' Adds every cached entry to both grids without clearing them first, so callers
                ' must clear the grids when they want a fresh list.
                For i = 0 To documentroot.ChildNodes.Count - 1
                    custompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.exceliconsheet, documentroot.ChildNodes.Item(i).SelectSingleNode("documentname").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("documentid").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText)
                    custompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.exceliconsheet, documentroot.ChildNodes.Item(i).SelectSingleNode("documentname").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("documentid").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText)
                Next
            End If
        Catch ex As Exception
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow("recentdocsexceldocument:" & ex.StackTrace, logger.WarningMessage)
                Showmsgwindow("recentdocsexceldocument:" & ex.StackTrace, logger.WarningMessage)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Word counterpart of recentdocsexceldocument, using doclist.xml, the Word pane grids and
    ''' documents whose serviceType is zw or upload. It has no error handler, so failures reach the
    ''' caller: recentworddocroutine catches them, openlinedocument does not. It returns Nothing.
    ''' </summary>
    Public Function recentdocworddocument(ByVal docid As String, ByVal docname As String, ByVal docpath As String, ByVal sertype As String)
        Dim doc, requeststring As String
        Dim bytes As Byte()
        Dim docrequest As HttpWebRequest
        Dim getresponse As HttpWebResponse
        Dim rxml As XmlElement
        Dim rxml1 As XmlElement
        Dim getstreamReader As StreamReader
        Dim getstreamresponse As Stream
        Dim getrequeststream As Stream
        Dim getresourceelem, getresourceelem1 As XmlElement
        Dim scrDoc As XmlDocument
        Dim nodname As XmlNode
        Dim docdom As New XmlDocument
        Dim documentroot As XmlElement
        If docid = "" Then
            If Not File.Exists(oslogusername & "doclist.xml") Then
                docdom.LoadXml("<doclistxml></doclistxml>")
                docdom.Save(oslogusername & "doclist.xml")
            End If
            docdom.Load(oslogusername & "doclist.xml")
            documentroot = docdom.DocumentElement
            docdom.Save(oslogusername & "doclist.xml")
            If documentroot.ChildNodes.Count < 1 Then
                requeststring = "folderid=folder"
                bytes = Encoding.UTF8.GetBytes(requeststring)
                docrequest = DirectCast(WebRequest.Create(gEvdezaDocServerName & "api/private/xml/list/docsforfolder?ticket=" & gEvdezaTicketId), HttpWebRequest)
                With docrequest
                    .AllowAutoRedirect = False
                    .KeepAlive = False
                    .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                    .Accept = "*/*"
                    .Method = "POST"
                    If proxypresent = True Then
                        .Proxy = cproxy
                    End If
                    .ContentType = "application/x-www-form-urlencoded"
                    .ContentLength = bytes.Length
                    .Headers.Add("Translate", "f")
                    .Headers.Add("Brief", "t")
                End With
                Using requeststream As Stream = docrequest.GetRequestStream
                    requeststream.Write(bytes, 0, bytes.Length)
                    requeststream.Flush()
                    requeststream.Close()
                End Using
                getresponse = DirectCast(docrequest.GetResponse(), HttpWebResponse)
                getstreamresponse = getresponse.GetResponseStream
                getstreamReader = New StreamReader(getstreamresponse)
                doc = getstreamReader.ReadToEnd()
                getresponse.Close()
                sidedocumentstring = doc
                ' Replaces the shared xmldom, as the Excel routine does.
                xmldom = New XmlDocument
                xmldom.LoadXml(doc)
                rxml = xmldom.DocumentElement
                docdom.Load(oslogusername & "doclist.xml")
                documentroot = docdom.DocumentElement
                wordcustompanewindow.DataGridView2.Rows.Clear()
                wordcustompanewindow.DataGridView3.Rows.Clear()
                ' The filter keeps zw documents and uploads. The check below keeps uploads only
                ' when the name ends in .doc or .docx with exact case.
                For i = 0 To rxml.FirstChild.ChildNodes(0).SelectNodes("document[serviceType='zw' or serviceType='upload']").Count - 1
                    rxml1 = rxml.FirstChild.ChildNodes(0).SelectNodes("document[serviceType='zw' or serviceType='upload']").Item(i)
                    If (rxml1.SelectSingleNode("documentName").InnerText.EndsWith(".doc") Or rxml1.SelectSingleNode("documentName").InnerText.EndsWith(".docx") Or rxml1.SelectSingleNode("serviceType").InnerText = "zw") Then
                        wordcustompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.dociconpencil1, rxml1.SelectSingleNode("documentName").InnerText, rxml1.SelectSingleNode("documentId").InnerText, rxml1.SelectSingleNode("serviceType").InnerText)
                        wordcustompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.dociconpencil1, rxml1.SelectSingleNode("documentName").InnerText, rxml1.SelectSingleNode("documentId").InnerText, rxml1.SelectSingleNode("serviceType").InnerText)
                        getresourceelem = docdom.CreateElement("document")
                        nodname = documentroot.AppendChild(getresourceelem)
                        AddChild(docdom, getresourceelem, "documentid", rxml1.SelectSingleNode("documentId").InnerText)
                        AddChild(docdom, getresourceelem, "documentname", rxml1.SelectSingleNode("documentName").InnerText)
                        AddChild(docdom, getresourceelem, "servicetype", rxml1.SelectSingleNode("serviceType").InnerText)
                        docdom.Save(oslogusername & "doclist.xml")
                    End If
                    ' Seeding stops once DataGridView3 reports more than five rows.
                    If wordcustompanewindow.DataGridView3.Rows.Count > 5 Then
                        Exit For
                    End If
                Next
            Else
                If Not File.Exists(oslogusername & "doclist.xml") Then
                    docdom.LoadXml("<doclistxml></doclistxml>")
                    docdom.Save(oslogusername & "doclist.xml")
                End If
                docdom.Load(oslogusername & "doclist.xml")
                documentroot = docdom.DocumentElement
                docdom.Save(oslogusername & "doclist.xml")
                wordcustompanewindow.DataGridView3.Rows.Clear()
                wordcustompanewindow.DataGridView2.Rows.Clear()
                For i = 0 To documentroot.ChildNodes.Count - 1
                    wordcustompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.dociconpencil1, documentroot.ChildNodes.Item(i).SelectSingleNode("documentname").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("documentid").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText)
                    wordcustompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.dociconpencil1, documentroot.ChildNodes.Item(i).SelectSingleNode("documentname").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("documentid").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText)
                Next
                If sidedocumentstring = "" Then
                    requeststring = "folderid=folder"
                    bytes = Encoding.UTF8.GetBytes(requeststring)
                    docrequest = DirectCast(WebRequest.Create(gEvdezaDocServerName & "api/private/xml/list/docsforfolder?ticket=" & gEvdezaTicketId), HttpWebRequest)
                    With docrequest
                        .AllowAutoRedirect = False
                        .KeepAlive = False
                        .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                        .Accept = "*/*"
                        .Method = "POST"
                        If proxypresent = True Then
                            .Proxy = cproxy
                        End If
                        .ContentType = "application/x-www-form-urlencoded"
                        .ContentLength = bytes.Length
                        .Headers.Add("Translate", "f")
                        .Headers.Add("Brief", "t")
                    End With
                    Using requeststream As Stream = docrequest.GetRequestStream
                        requeststream.Write(bytes, 0, bytes.Length)
                        requeststream.Flush()
                        requeststream.Close()
                    End Using
                    getresponse = DirectCast(docrequest.GetResponse(), HttpWebResponse)
                    getstreamresponse = getresponse.GetResponseStream
                    getstreamReader = New StreamReader(getstreamresponse)
                    doc = getstreamReader.ReadToEnd()
                    getresponse.Close()
                    sidedocumentstring = doc
                End If
            End If

        Else
            ' Recording a document fetches the listing first only if no response is cached yet.
            If sidedocumentstring = "" Then
                requeststring = "folderid=folder"
                bytes = Encoding.UTF8.GetBytes(requeststring)
                docrequest = DirectCast(WebRequest.Create(gEvdezaDocServerName & "api/private/xml/list/docsforfolder?ticket=" & gEvdezaTicketId), HttpWebRequest)
                With docrequest
                    .AllowAutoRedirect = False
                    .KeepAlive = False
                    .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                    .Accept = "*/*"
                    .Method = "POST"
                    If proxypresent = True Then
                        .Proxy = cproxy
                    End If
                    .ContentType = "application/x-www-form-urlencoded"
                    .ContentLength = bytes.Length
                    .Headers.Add("Translate", "f")
                    .Headers.Add("Brief", "t")
                End With
                Using requeststream As Stream = docrequest.GetRequestStream
                    requeststream.Write(bytes, 0, bytes.Length)
                    requeststream.Flush()
                    requeststream.Close()
                End Using
                getresponse = DirectCast(docrequest.GetResponse(), HttpWebResponse)
                getstreamresponse = getresponse.GetResponseStream
                getstreamReader = New StreamReader(getstreamresponse)
                doc = getstreamReader.ReadToEnd()
                getresponse.Close()
                sidedocumentstring = doc
            End If
            If Not File.Exists(oslogusername & "doclist.xml") Then
                docdom.LoadXml("<doclistxml></doclistxml>")
                docdom.Save(oslogusername & "doclist.xml")
                documentroot = docdom.DocumentElement
            Else
                docdom.Load(oslogusername & "doclist.xml")
                documentroot = docdom.DocumentElement
            End If
            ' A known id is moved to the end and a new one is appended; docid must not contain an
            ' apostrophe.
            If Not documentroot.SelectSingleNode("document[documentid='" & docid & "']") Is Nothing Then
                Dim childnode As XmlNode = documentroot.SelectSingleNode("document[documentid='" & docid & "']")
                documentroot.RemoveChild(childnode)
                docdom.Save(oslogusername & "doclist.xml")
                getresourceelem = docdom.CreateElement("document")
                documentroot.AppendChild(getresourceelem)
                AddChild(docdom, getresourceelem, "documentid", docid)
                AddChild(docdom, getresourceelem, "documentname", docname)
                AddChild(docdom, getresourceelem, "path", docpath)
                AddChild(docdom, getresourceelem, "servicetype", sertype)
                docdom.Save(oslogusername & "doclist.xml")
            Else
                getresourceelem = docdom.CreateElement("document")
                documentroot.AppendChild(getresourceelem)
                AddChild(docdom, getresourceelem, "documentid", docid)
                AddChild(docdom, getresourceelem, "documentname", docname)
                AddChild(docdom, getresourceelem, "path", docpath)
                AddChild(docdom, getresourceelem, "servicetype", sertype)
                docdom.Save(oslogusername & "doclist.xml")
                ' Same six-entry trim as the Excel list: a seventh entry causes the first to be
                ' removed.
                For i = 0 To documentroot.ChildNodes.Count - 1
                    If i = 6 Then
                        Dim childnode As XmlNode = documentroot.ChildNodes.Item(0)
                        documentroot.RemoveChild(childnode)
                        docdom.Save(oslogusername & "doclist.xml")
                    End If
                Next
            End If
            ' Rows are appended to the grids without clearing them.
            For i = 0 To documentroot.ChildNodes.Count - 1
                wordcustompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.dociconpencil1, documentroot.ChildNodes.Item(i).SelectSingleNode("documentname").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("documentid").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText)
                wordcustompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.dociconpencil1, documentroot.ChildNodes.Item(i).SelectSingleNode("documentname").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("documentid").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText)

            Next
        End If
    End Function
    ''' <summary>
    ''' Sets majorfolderpath to My Folders\, refreshes the Excel recent list in display-only mode,
    ''' then passes the id and service type to sheetroutine with side as the third argument.
    ''' </summary>
    Public Sub openlineworkbook(ByVal wbid As String, ByVal sertype As String)
        majorfolderpath = "My Folders\"
        Call recentdocsexceldocument("", "", "", "")
        Call sheetroutine(wbid, sertype, "side")
    End Sub
    ''' <summary>
    ''' Word variant: display-only recent list refresh, then writerroutine.
    ''' </summary>
    Public Sub openlinedocument(ByVal wbid As String, ByVal sertype As String)
        majorfolderpath = "My Folders\"
        Call recentdocworddocument("", "", "", "")
        Call writerroutine(wbid, sertype, "side")
    End Sub
    ''' <summary>
    ''' PowerPoint variant: recentpresentslidedocument, then showroutine.
    ''' </summary>
    Public Sub openlinepresent(ByVal wbid As String, ByVal sertype As String)
        majorfolderpath = "My Folders\"
        Call recentpresentslidedocument("", "", "", "")
        Call showroutine(wbid, sertype, "side")
    End Sub
    ''' <summary>
    ''' Asks the server to stop sharing docid with one user, choosing the endpoint by service type:
    ''' upload goes to the docs server, the sheet type to the sheet server and zw to the writer
    ''' server. True only means the request was sent and a success status came back; the reply body
    ''' is read but not examined. Any failure, including an unknown service type, logs the stack
    ''' trace and returns False.
    ''' </summary>
    Public Function cancelsharingdocs(ByVal docid As String, ByVal emailid As String, ByVal servicetype As String) As Boolean
        Try
            Dim getresponse As HttpWebResponse
            Dim ErrorText, requeststring As String
            Dim bytes As Byte()
            Dim getrequest As HttpWebRequest
            Dim getstreamresponse As Stream
            Dim getstreamReader As StreamReader
            Dim getrequeststream As Stream
            ' A display value such as A (b) is reduced to the text between the first ( and the ).
            ' The split on ( gives b) as the second part, and dropping ) leaves b.
            If emailid.Contains("(") Then
                Dim words As String()
                words = Split(emailid, "(")
                Dim find As String = words(1).Replace(")", "")
                emailid = find
            End If
            ' The service type is compared ignoring case. Values go into the form without
            ' URL-encoding, so they must not contain & or =.
            If StrComp(servicetype, "upload", CompareMethod.Text) = 0 Then
                ' The docs endpoint takes emailids and documentid in the body. The sheet and
                ' writer endpoints take emailid in the body, the document id in the URL path, and
                ' apikey and ticket in the query.
                requeststring = "emailids=" & emailid & "&documentid=" & docid
                bytes = Encoding.UTF8.GetBytes(requeststring)
                getrequest = DirectCast(WebRequest.Create(gEvdezaDocServerName & "api/private/json/cancelsharing?ticket=" & gEvdezaTicketId), HttpWebRequest)
            ElseIf StrComp(servicetype, "zohosheet", CompareMethod.Text) = 0 Then
                requeststring = "emailid=" & emailid
                bytes = Encoding.UTF8.GetBytes(requeststring)
                getrequest = DirectCast(WebRequest.Create(gEvdezaSheetServerName & "api/private/xml/cancelSharing/" & docid & "?apikey=" & APIKEY & "&ticket=" & gEvdezaTicketId), HttpWebRequest)
            ElseIf StrComp(servicetype, "zw", CompareMethod.Text) = 0 Then
                requeststring = "emailid=" & emailid
                bytes = Encoding.UTF8.GetBytes(requeststring)
                getrequest = DirectCast(WebRequest.Create(gEvdezaWriterServerName & "api/private/xml/cancelsharing/" & docid & "?apikey=" & APIKEY & "&ticket=" & gEvdezaTicketId), HttpWebRequest)
            End If
            ' With an unrecognised service type, getrequest is Nothing here, so the With block
            ' throws and the Catch block returns False.
            With getrequest
                .AllowAutoRedirect = False
                .KeepAlive = False
                .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                .Accept = "*/*"
                .Method = "POST"
                If proxypresent = True Then
                    .Proxy = cproxy
                End If

                .ContentType = "application/x-www-form-urlencoded"
                .ContentLength = bytes.Length
                .Headers.Add("Translate", "f")
                .Headers.Add("Brief", "t")
            End With
            Using requeststream As Stream = getrequest.GetRequestStream
                requeststream.Write(bytes, 0, bytes.Length)
                requeststream.Flush()
                requeststream.Close()
            End Using
            ' GetResponse throws for error status codes, so reaching the next lines means the
            ' server answered with a success status.
            getresponse = DirectCast(getrequest.GetResponse(), HttpWebResponse)
            getstreamresponse = getresponse.GetResponseStream
            getstreamReader = New StreamReader(getstreamresponse)
            ErrorText = getstreamReader.ReadToEnd()
            getresponse.Close()
            cancelsharingdocs = True
        Catch ex As Exception
            cancelsharingdocs = False
            logthemessage("Error occured while cancel sharing:" & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Writes a description to the log for a known numeric error code passed as a string, followed
    ''' by a separator line and the raw code. Codes not listed log nothing, and a code with
    ''' surrounding spaces does not match any case.
    ''' </summary>
    Public Sub handlingerrmsginwriter(ByVal errmsg As String)
        Try
            Dim s As String = errmsg
            Select Case s
                Case "2400"
                    logthemessage("Problem while parsing the request")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "1401"
                    logthemessage("Problem while authenticating the associated ticket")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)
                Case "3401"
                    logthemessage("Permission Denied. You are not authorized to perform this operation")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)
                Case "2402"
                    logthemessage("cUnsupportedOp")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "1405"
                    logthemessage("Specified method name is wrong")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)
                Case "1416"
                    logthemessage("Request range not satisfied")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)
                Case "2821"
                    logthemessage("The http request payload is empty")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "1832"
                    logthemessage("Missing argument ")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "2832"
                    logthemessage("WrongValue ")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "1833"
                    logthemessage("WrongType ")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "2834"
                    logthemessage("WrongBase64 ")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "1806"
                    logthemessage("NoDocuments ")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "1804"
                    logthemessage("NoSuchDocument ")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "1805"
                    logthemessage("UnApprovedDoc")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "1807"
                    logthemessage("TrashedDocument ")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "1404"
                    logthemessage("VersionErr ")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "2853"
                    logthemessage("SharedBook")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "2854"
                    logthemessage("ConcurrentAcessErr")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "2855"
                    logthemessage("NeedsMerge")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "1810"
                    logthemessage("AlreadyTagged")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "2856"
                    logthemessage("RestoreActiveDocumentErr")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "2857"
                    logthemessage("PublicActiveDocumentErr")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "1890"
                    logthemessage("WrongAPIKey ")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "1808"
                    logthemessage("VerifiedDoc")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "1900"
                    logthemessage("PublishDenied")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "1902"
                    logthemessage("invalidUserName")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)

                Case "1904"
                    logthemessage("RemoveSharingDenied")
                    logthemessage("The Errormsginsheet----------------------")
                    logthemessage("The Errormsginsheet---" & errmsg)
            End Select
        Catch ex As Exception
            ' A failure while logging is written again only at Info log level.
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                logthemessage("Err-exception:" & ex.Message)
                logthemessage("Err-exception:" & ex.StackTrace)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Logs the raw code with a fixed prefix and has no table of descriptions. A failure shows
    ''' windows at Info level.
    ''' </summary>
    Public Sub handlingerrmsginsheet(ByVal errmsg As String)
        Try
            logthemessage("The Errormsginsheet---" & errmsg)
        Catch ex As Exception
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow("Error-exception:" & ex.Message, 1)
                Showmsgwindow("Error-exception:" & ex.StackTrace, 1)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Removes the first share.xml entry whose bookid attribute matches wbid, ignoring case, then
    ''' saves at once and returns. A missing file is first created empty, and with no match the file
    ''' is left as it was. An entry without a bookid attribute throws to the caller, because there
    ''' is no handler.
    ''' </summary>
    Public Sub removesharexmldetails(ByVal wbid As String)
        Dim sharedocdom As XmlDocument = New XmlDocument
        If Not File.Exists(oslogusername & "share.xml") Then
            sharedocdom.LoadXml("<sharexml></sharexml>")
            sharedocdom.Save(oslogusername & "share.xml")
        End If
        ' Loaded into a local document, so the shared xmldom is untouched.
        sharedocdom.Load(oslogusername & "share.xml")
        Dim shareroot As XmlElement = sharedocdom.DocumentElement
        For i = 0 To shareroot.ChildNodes.Count - 1
            If StrComp(shareroot.ChildNodes.Item(i).Attributes("bookid").InnerText, wbid, CompareMethod.Text) = 0 Then
                Dim nodename As XmlNode = shareroot.ChildNodes.Item(i)
                shareroot.RemoveChild(nodename)
                sharedocdom.Save(oslogusername & "share.xml")
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' For Excel only, finds map entries whose book_name and Location match the given name and
    ''' folder, ignoring case, with stored values trimmed. It compares the server's latest version
    ''' with the local one, and when they differ numerically it records the latest version on the
    ''' entry. Other host types do nothing, and there is no error handler.
    ''' </summary>
    Public Sub checkfileversion(ByVal filename As String, ByVal filepath As String)
        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
            If Not File.Exists(oslogusername & "mapzohoexcel.xml") Then
                xmldom.LoadXml("<mapxml></mapxml>")
                xmldom.Save(oslogusername & "mapzohoexcel.xml")
            End If
            xmldom.Load(Trim(oslogusername & "mapzohoexcel.xml"))
            xmlelem = xmldom.DocumentElement
            ' in Filename Comparision, remove spaces from the filename
            For i = 0 To xmlelem.ChildNodes.Count - 1
                ' Name and folder must both match. An entry missing book_name or the Location
                ' attribute throws to the caller.
                If StrComp(filename, Trim(xmlelem.ChildNodes.Item(i).SelectSingleNode("book_name").InnerText), CompareMethod.Text) = 0 And StrComp(filepath, Trim(xmlelem.ChildNodes.Item(i).Attributes("Location").InnerText), CompareMethod.Text) = 0 Then
                    Dim docid As String = xmlelem.ChildNodes.Item(i).SelectSingleNode("book_id").InnerText
                    Dim latestversion As String = getupdatelatestversion(docid, "")
                    ' Double quotes are stripped from the server value before the comparison, so a
                    ' quoted 3 reads as 3.
                    latestversion = Replace(latestversion, """", "")
                    Dim sheetversion As String = getlocalversion(docid)
                    ' AndAlso skips CDbl when either value is empty; otherwise both must parse as
                    ' numbers or CDbl throws. Example: 2.0 and 2 compare equal and nothing is
                    ' recorded; 3 and 2 record 3.
                    If Not latestversion = "" AndAlso Not sheetversion = "" AndAlso Not CDbl(latestversion) = CDbl(sheetversion) Then
                        Dim filepathname As String = sheetversion
                        ' addlatestdocversion reloads the shared xmldom and resets xmlelem, so
                        ' later passes of this loop read the freshly saved file.
                        Call addlatestdocversion(docid, latestversion)
                    Else
                        Dim filepathname As String = sheetversion
                    End If
                End If
            Next i
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
        End If
    End Sub
    ''' <summary>
    ''' Appends a latetsversion child holding latestversion to the Excel map entry for docid, then
    ''' saves. Each call adds another child instead of replacing one. removelatestversionnode finds
    ''' these children by the same element name, so the spelling must stay identical in both
    ''' routines. A missing map file is created empty.
    ''' </summary>
    Public Sub addlatestdocversion(ByVal docid As String, ByVal latestversion As String)
        Try
            Dim strdocname, fname As String
            If StrComp(typeofobject, "Excel", CompareMethod.Binary) = 0 Then
                strdocname = "workbook[@workbookid='" & docid & "']"
                fname = "mapzohoexcel.xml"
                If Not File.Exists(oslogusername & fname) Then
                    xmldom.LoadXml("<mapxml></mapxml>")
                    xmldom.Save(oslogusername & fname)
                End If
                xmldom.Load(oslogusername & fname)
                xmlelem = xmldom.DocumentElement
                If Not xmlelem.SelectSingleNode(strdocname) Is Nothing Then
                    ' The first matching entry receives the child; the cast is needed because
                    ' AddChild takes an XmlElement.
                    Dim root As XmlElement = CType(xmlelem.SelectNodes(strdocname).Item(0), XmlElement)
                    AddChild(xmldom, root, "latetsversion", latestversion)
                End If
                xmldom.Save(oslogusername & fname)
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Binary) = 0 Then
                strdocname = "document[@documentid='" & docid & "']"
                fname = "mapzohoword.xml"
                If Not File.Exists(oslogusername & fname) Then
                    xmldom.LoadXml("<mapxml></mapxml>")
                    xmldom.Save(oslogusername & fname)
                End If
                xmldom.Load(oslogusername & fname)
                xmlelem = xmldom.DocumentElement
                If Not xmlelem.SelectSingleNode(strdocname) Is Nothing Then
                    Dim root As XmlNode = xmlelem.SelectNodes(strdocname).Item(0)
                End If
            End If
        Catch ex As Exception
            logthemessage("addlatestdocversion:" & ex.Message)
            logthemessage("addlatestdocversion:" & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' For Excel, removes one latetsversion child from each map entry matching the file name and
    ''' folder, then saves the file whether or not anything changed. Other host types do nothing.
    ''' </summary>
    Public Sub removelatestversionnode(ByVal filename As String, ByVal pathname As String)
        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
            If Not File.Exists(oslogusername & "mapzohoexcel.xml") Then
                xmldom.LoadXml("<mapxml></mapxml>")
                xmldom.Save(oslogusername & "mapzohoexcel.xml")
            End If
            xmldom.Load(Trim(oslogusername & "mapzohoexcel.xml"))
            xmlelem = xmldom.DocumentElement
            ' in Filename Comparision, remove spaces from the filename
            For i = 0 To xmlelem.ChildNodes.Count - 1
                If StrComp(filename, Trim(xmlelem.ChildNodes.Item(i).SelectSingleNode("book_name").InnerText), CompareMethod.Text) = 0 And StrComp(pathname, Trim(xmlelem.ChildNodes.Item(i).Attributes("Location").InnerText), CompareMethod.Text) = 0 Then
                    Dim docid As String = xmlelem.ChildNodes.Item(i).SelectSingleNode("book_id").InnerText
                    ' SelectSingleNode finds only the first such child, so an entry that received
                    ' several keeps the rest.
                    If Not xmlelem.ChildNodes.Item(i).SelectSingleNode("latetsversion") Is Nothing Then
                        Dim root As XmlNode = xmlelem.ChildNodes.Item(i).SelectSingleNode("latetsversion")
                        xmlelem.ChildNodes.Item(i).RemoveChild(root)
                    End If
                End If
            Next i
            xmldom.Save(oslogusername & "mapzohoexcel.xml")
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
        End If
    End Sub
    ''' <summary>
    ''' Replaces the docversion child of the host's map entry for docid with latestversion. The new
    ''' child goes to the end of the entry, after localtime and password, not back into its old
    ''' position. An entry without docversion is left alone, and the file is saved either way.
    ''' </summary>
    Public Sub modifylatestdocversion(ByVal docid As String, ByVal latestversion As String)
        Try
            Dim strdocname, fname As String
            If StrComp(typeofobject, "Excel", CompareMethod.Binary) = 0 Then
                strdocname = "workbook[@workbookid='" & docid & "']"
                fname = "mapzohoexcel.xml"
                If Not File.Exists(oslogusername & fname) Then
                    xmldom.LoadXml("<mapxml></mapxml>")
                    xmldom.Save(oslogusername & fname)
                End If
                xmldom.Load(oslogusername & fname)
                xmlelem = xmldom.DocumentElement
                If Not xmlelem.SelectSingleNode(strdocname) Is Nothing Then
                    Dim root As XmlElement = CType(xmlelem.SelectNodes(strdocname).Item(0), XmlElement)
                    If Not root.SelectSingleNode("docversion") Is Nothing Then
                        Dim nd As XmlNode = root.SelectSingleNode("docversion")
                        root.RemoveChild(nd)
                        AddChild(xmldom, root, "docversion", latestversion)
                    End If
                End If
                xmldom.Save(oslogusername & fname)
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Binary) = 0 Then
                strdocname = "document[@documentid='" & docid & "']"
                fname = "mapzohoword.xml"
                If Not File.Exists(oslogusername & fname) Then
                    xmldom.LoadXml("<mapxml></mapxml>")
                    xmldom.Save(oslogusername & fname)
                End If
                xmldom.Load(oslogusername & fname)
                xmlelem = xmldom.DocumentElement
                If Not xmlelem.SelectSingleNode(strdocname) Is Nothing Then
                    Dim root As XmlElement = CType(xmlelem.SelectNodes(strdocname).Item(0), XmlElement)
                    If Not root.SelectSingleNode("docversion") Is Nothing Then
                        Dim nd As XmlNode = root.SelectSingleNode("docversion")
                        root.RemoveChild(nd)
                        AddChild(xmldom, root, "docversion", latestversion)
                    End If
                End If
                xmldom.Save(oslogusername & fname)
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Binary) = 0 Then
                strdocname = "presentation[@presentid='" & docid & "']"
                fname = "mapzohopresent.xml"
                If Not File.Exists(oslogusername & fname) Then
                    xmldom.LoadXml("<mapxml></mapxml>")
                    xmldom.Save(oslogusername & fname)
                End If
                xmldom.Load(oslogusername & fname)
                xmlelem = xmldom.DocumentElement
                If Not xmlelem.SelectSingleNode(strdocname) Is Nothing Then
                    Dim root As XmlElement = CType(xmlelem.SelectNodes(strdocname).Item(0), XmlElement)
                    If Not root.SelectSingleNode("docversion") Is Nothing Then
                        Dim nd As XmlNode = root.SelectSingleNode("docversion")
                        root.RemoveChild(nd)
                        AddChild(xmldom, root, "docversion", latestversion)
                    End If
                End If
                xmldom.Save(oslogusername & fname)
            End If
        Catch ex As Exception
            logthemessage("Append-xml:" & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' PowerPoint counterpart of the recent-list routines. It shows presentlist.xml in the
    ''' PowerPoint pane grids with the active presentation's row in BlueViolet. An empty cache falls
    ''' back to recentpresentslidedocument, and a docid is first recorded through it.
    ''' </summary>
    Public Sub recentpresentdocroutine(ByVal docid As String, ByVal docname As String, ByVal docpath As String, ByVal sertype As String)
        Try
            Dim presentlistdom As New XmlDocument
            Dim Flg_flag As Boolean = False
            Dim root As XmlElement
            Dim pptextn, wordextn As String
            If StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                pptextn = ".ppt"
                wordextn = ".pptx"
            End If
            ' Needs a running PowerPoint instance with an active presentation; otherwise the Catch
            ' block takes over.
            Dim ox As PowerPoint.Application = GetObject(, "Powerpoint.Application")
            Dim ppt_varworkbookpath As String = ox.ActivePresentation.Path & "\" & ox.ActivePresentation.Name
            If Not ppt_varworkbookpath = "" Then
                powercustompanewindow.DataGridView3.Rows.Clear()
                powercustompanewindow.DataGridView2.Rows.Clear()
            End If
            If docid = "" Then
                If Not File.Exists(oslogusername & "presentlist.xml") Then
                    presentlistdom.LoadXml("<presentlist></presentlist>")
                    presentlistdom.Save(oslogusername & "presentlist.xml")
                End If
                presentlistdom.Load(oslogusername & "presentlist.xml")
                root = presentlistdom.DocumentElement
                ' The grids are cleared again before loading, so only the cached entries added
                ' below remain.
                powercustompanewindow.DataGridView3.Rows.Clear()
                powercustompanewindow.DataGridView2.Rows.Clear()
                If root.ChildNodes.Count > 0 Then
                    powercustompanewindow.DataGridView2.Rows.Clear()
                    powercustompanewindow.DataGridView3.Rows.Clear()
                    Dim listdocid As String
                    Dim listdocname As String
                    Dim listservicetype As String
                    For i = 0 To root.ChildNodes.Count - 1
                        listdocid = root.ChildNodes.Item(i).SelectNodes("documentid").Item(0).InnerText
                        listdocname = root.ChildNodes.Item(i).SelectNodes("documentname").Item(0).InnerText
                        listservicetype = root.ChildNodes.Item(i).SelectNodes("servicetype").Item(0).InnerText
                        If StrComp(ox.ActivePresentation.Name, listdocname, CompareMethod.Text) = 0 Then
                            powercustompanewindow.DataGridView2.RowTemplate.DefaultCellStyle.ForeColor = Color.BlueViolet
                            powercustompanewindow.DataGridView3.RowTemplate.DefaultCellStyle.ForeColor = Color.BlueViolet
                            powercustompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.icon_ppt, listdocname, listdocid, listservicetype)
                            powercustompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.icon_ppt, listdocname, listdocid, listservicetype)
                            powercustompanewindow.DataGridView2.RowTemplate.DefaultCellStyle.ForeColor = Color.Black
                            powercustompanewindow.DataGridView3.RowTemplate.DefaultCellStyle.ForeColor = Color.Black
                        Else
                            powercustompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.icon_ppt, listdocname, listdocid, listservicetype)
                            powercustompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.icon_ppt, listdocname, listdocid, listservicetype)
                        End If
                    Next
                    Flg_flag = True
                Else
                    Call recentpresentslidedocument(docid, docname, docpath, sertype)
                End If
                ' DataGridView3 is shown only with five or more rows.
                If powercustompanewindow.DataGridView3.Rows.Count < 5 Then
                    Exit Sub
                Else
                    powercustompanewindow.DataGridView3.Visible = True
                End If
            Else
                Call recentpresentslidedocument(docid, docname, docpath, sertype)
                If Not File.Exists(oslogusername & "presentlist.xml") Then
                    presentlistdom.LoadXml("<presentlist></presentlist>")
                    presentlistdom.Save(oslogusername & "presentlist.xml")
                End If
                presentlistdom.Load(oslogusername & "presentlist.xml")
                root = presentlistdom.DocumentElement
                ' The record path clears the grids that recentpresentslidedocument has just
                ' filled, so only the reloaded cache is shown.
                powercustompanewindow.DataGridView3.Rows.Clear()
                powercustompanewindow.DataGridView2.Rows.Clear()
                If root.ChildNodes.Count > 0 Then
                    Dim listdocid As String
                    Dim listdocname As String
                    Dim listservicetype As String
                    For i = 0 To root.ChildNodes.Count - 1
                        listdocid = root.ChildNodes.Item(i).SelectNodes("documentid").Item(0).InnerText
                        listdocname = root.ChildNodes.Item(i).SelectNodes("documentname").Item(0).InnerText
                        listservicetype = root.ChildNodes.Item(i).SelectNodes("servicetype").Item(0).InnerText
                        If StrComp(ox.ActivePresentation.Name, listdocname, CompareMethod.Text) = 0 Then
                            powercustompanewindow.DataGridView2.RowTemplate.DefaultCellStyle.ForeColor = Color.BlueViolet
                            powercustompanewindow.DataGridView3.RowTemplate.DefaultCellStyle.ForeColor = Color.BlueViolet
                            powercustompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.icon_ppt, listdocname, listdocid, listservicetype)
                            powercustompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.icon_ppt, listdocname, listdocid, listservicetype)
                            powercustompanewindow.DataGridView2.RowTemplate.DefaultCellStyle.ForeColor = Color.Black
                            powercustompanewindow.DataGridView3.RowTemplate.DefaultCellStyle.ForeColor = Color.Black
                        Else
                            powercustompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.icon_ppt, listdocname, listdocid, listservicetype)
                            powercustompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.icon_ppt, listdocname, listdocid, listservicetype)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow(" Presentation-Error occured while retrieving recent files", logger.WarningMessage)
                Showmsgwindow(" Presentation-Error occured while retrieving recent files" & ex.Message, logger.WarningMessage)
                Showmsgwindow(" Presentation-Error occured while retrieving recent files" & ex.StackTrace, logger.WarningMessage)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Maintains presentlist.xml in the same way as the Excel and Word list routines, with the same
    ''' session cache of the listing and the same six-entry trim when recording. Failures always
    ''' show two warning windows, whatever the log level.
    ''' </summary>
    Public Sub recentpresentslidedocument(ByVal docid As String, ByVal docname As String, ByVal docpath As String, ByVal sertype As String)
        Try
            Dim doc, requeststring As String
            Dim bytes As Byte()
            Dim docrequest As HttpWebRequest
            Dim getresponse As HttpWebResponse
            Dim rxml As XmlElement
            Dim rxml1 As XmlElement
            Dim getstreamReader As StreamReader
            Dim getstreamresponse As Stream
            Dim getrequeststream As Stream
            Dim getresourceelem, getresourceelem1 As XmlElement
            Dim scrDoc As XmlDocument
            Dim nodname As XmlNode
            Dim docdom As New XmlDocument
            Dim documentroot As XmlElement
            If docid = "" Then
                If Not File.Exists(oslogusername & "presentlist.xml") Then
                    docdom.LoadXml("<presentlist></presentlist>")
                    docdom.Save(oslogusername & "presentlist.xml")
                End If
                docdom.Load(oslogusername & "presentlist.xml")
                documentroot = docdom.DocumentElement
                docdom.Save(oslogusername & "presentlist.xml")
                If documentroot.ChildNodes.Count < 1 Then
                    requeststring = "folderid=folder"
                    bytes = Encoding.UTF8.GetBytes(requeststring)
                    docrequest = DirectCast(WebRequest.Create(gEvdezaDocServerName & "api/private/xml/list/docsforfolder?ticket=" & gEvdezaTicketId), HttpWebRequest)
                    With docrequest
                        .AllowAutoRedirect = False
                        .KeepAlive = False
                        .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                        .Accept = "*/*"
                        .Method = "POST"
                        If proxypresent = True Then
                            .Proxy = cproxy
                        End If
                        .ContentType = "application/x-www-form-urlencoded"
                        .ContentLength = bytes.Length
                        .Headers.Add("Translate", "f")
                        .Headers.Add("Brief", "t")
                    End With
                    Using requeststream As Stream = docrequest.GetRequestStream
                        requeststream.Write(bytes, 0, bytes.Length)
                        requeststream.Flush()
                        requeststream.Close()
                    End Using
                    getresponse = DirectCast(docrequest.GetResponse(), HttpWebResponse)
                    getstreamresponse = getresponse.GetResponseStream
                    getstreamReader = New StreamReader(getstreamresponse)
                    doc = getstreamReader.ReadToEnd()
                    getresponse.Close()
                    sidedocumentstring = doc
                    xmldom = New XmlDocument
                    xmldom.LoadXml(doc)
                    rxml = xmldom.DocumentElement
                    docdom.Load(oslogusername & "presentlist.xml")
                    documentroot = docdom.DocumentElement
                    powercustompanewindow.DataGridView2.Rows.Clear()
                    powercustompanewindow.DataGridView3.Rows.Clear()
                    ' Only uploads are considered for presentations.
                    For i = 0 To rxml.FirstChild.ChildNodes(0).SelectNodes("document[serviceType='upload']").Count - 1
                        rxml1 = rxml.FirstChild.ChildNodes(0).SelectNodes("document[serviceType='upload']").Item(i)
                        ' Kept when the name ends in .ppt or .pptx, with exact case.
                        If (rxml1.SelectSingleNode("documentName").InnerText.EndsWith(".ppt") Or rxml1.SelectSingleNode("documentName").InnerText.EndsWith(".pptx")) Then
                            powercustompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.icon_ppt, rxml1.SelectSingleNode("documentName").InnerText, rxml1.SelectSingleNode("documentId").InnerText, rxml1.SelectSingleNode("serviceType").InnerText)
                            powercustompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.icon_ppt, rxml1.SelectSingleNode("documentName").InnerText, rxml1.SelectSingleNode("documentId").InnerText, rxml1.SelectSingleNode("serviceType").InnerText)
                            getresourceelem = docdom.CreateElement("document")
                            nodname = documentroot.AppendChild(getresourceelem)
                            AddChild(docdom, getresourceelem, "documentid", rxml1.SelectSingleNode("documentId").InnerText)
                            AddChild(docdom, getresourceelem, "documentname", rxml1.SelectSingleNode("documentName").InnerText)
                            AddChild(docdom, getresourceelem, "servicetype", rxml1.SelectSingleNode("serviceType").InnerText)
                            docdom.Save(oslogusername & "presentlist.xml")
                        End If
                        ' Seeding stops once DataGridView3 reports more than five rows.
                        If powercustompanewindow.DataGridView3.Rows.Count > 5 Then
                            Exit For
                        End If
                    Next
                Else
                    If Not File.Exists(oslogusername & "presentlist.xml") Then
                        docdom.LoadXml("<presentlist></presentlist>")
                        docdom.Save(oslogusername & "presentlist.xml")
                    End If
                    docdom.Load(oslogusername & "presentlist.xml")
                    documentroot = docdom.DocumentElement
                    docdom.Save(oslogusername & "presentlist.xml")
                    powercustompanewindow.DataGridView3.Rows.Clear()
                    powercustompanewindow.DataGridView2.Rows.Clear()
                    For i = 0 To documentroot.ChildNodes.Count - 1
                        powercustompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.icon_ppt, documentroot.ChildNodes.Item(i).SelectSingleNode("documentname").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("documentid").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText)
                        powercustompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.icon_ppt, documentroot.ChildNodes.Item(i).SelectSingleNode("documentname").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("documentid").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText)
                    Next
                    If sidedocumentstring = "" Then
                        requeststring = "folderid=folder"
                        bytes = Encoding.UTF8.GetBytes(requeststring)
                        docrequest = DirectCast(WebRequest.Create(gEvdezaDocServerName & "api/private/xml/list/docsforfolder?ticket=" & gEvdezaTicketId), HttpWebRequest)
                        With docrequest
                            .AllowAutoRedirect = False
                            .KeepAlive = False
                            .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                            .Accept = "*/*"
                            .Method = "POST"
                            If proxypresent = True Then
                                .Proxy = cproxy
                            End If
                            .ContentType = "application/x-www-form-urlencoded"
                            .ContentLength = bytes.Length
                            .Headers.Add("Translate", "f")
                            .Headers.Add("Brief", "t")
                        End With
                        Using requeststream As Stream = docrequest.GetRequestStream
                            requeststream.Write(bytes, 0, bytes.Length)
                            requeststream.Flush()
                            requeststream.Close()
                        End Using
                        getresponse = DirectCast(docrequest.GetResponse(), HttpWebResponse)
                        getstreamresponse = getresponse.GetResponseStream
                        getstreamReader = New StreamReader(getstreamresponse)
                        doc = getstreamReader.ReadToEnd()
                        getresponse.Close()
                        sidedocumentstring = doc
                    End If
                End If
            Else
                If sidedocumentstring = "" Then
                    requeststring = "folderid=folder"
                    bytes = Encoding.UTF8.GetBytes(requeststring)
                    docrequest = DirectCast(WebRequest.Create(gEvdezaDocServerName & "api/private/xml/list/docsforfolder?ticket=" & gEvdezaTicketId), HttpWebRequest)
                    With docrequest
                        .AllowAutoRedirect = False
                        .KeepAlive = False
                        .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                        .Accept = "*/*"
                        .Method = "POST"
                        If proxypresent = True Then
                            .Proxy = cproxy
                        End If
                        .ContentType = "application/x-www-form-urlencoded"
                        .ContentLength = bytes.Length
                        .Headers.Add("Translate", "f")
                        .Headers.Add("Brief", "t")
                    End With
                    Using requeststream As Stream = docrequest.GetRequestStream
                        requeststream.Write(bytes, 0, bytes.Length)
                        requeststream.Flush()
                        requeststream.Close()
                    End Using
                    getresponse = DirectCast(docrequest.GetResponse(), HttpWebResponse)
                    getstreamresponse = getresponse.GetResponseStream
                    getstreamReader = New StreamReader(getstreamresponse)
                    doc = getstreamReader.ReadToEnd()
                    getresponse.Close()
                    sidedocumentstring = doc
                End If
                If Not File.Exists(oslogusername & "presentlist.xml") Then
                    docdom.LoadXml("<presentlist></presentlist>")
                    docdom.Save(oslogusername & "presentlist.xml")
                    documentroot = docdom.DocumentElement
                Else
                    docdom.Load(oslogusername & "presentlist.xml")
                    documentroot = docdom.DocumentElement
                End If
                ' A known id is moved to the end; a new id is appended and the list is trimmed to
                ' six.
                If Not documentroot.SelectSingleNode("document[documentid='" & docid & "']") Is Nothing Then
                    Dim childnode As XmlNode = documentroot.SelectSingleNode("document[documentid='" & docid & "']")
                    documentroot.RemoveChild(childnode)
                    docdom.Save(oslogusername & "presentlist.xml")
                    getresourceelem = docdom.CreateElement("document")
                    documentroot.AppendChild(getresourceelem)
                    AddChild(docdom, getresourceelem, "documentid", docid)
                    AddChild(docdom, getresourceelem, "documentname", docname)
                    AddChild(docdom, getresourceelem, "path", docpath)
                    AddChild(docdom, getresourceelem, "servicetype", sertype)
                    docdom.Save(oslogusername & "presentlist.xml")
                Else
                    getresourceelem = docdom.CreateElement("document")
                    documentroot.AppendChild(getresourceelem)
                    AddChild(docdom, getresourceelem, "documentid", docid)
                    AddChild(docdom, getresourceelem, "documentname", docname)
                    AddChild(docdom, getresourceelem, "path", docpath)
                    AddChild(docdom, getresourceelem, "servicetype", sertype)
                    docdom.Save(oslogusername & "presentlist.xml")
                    For i = 0 To documentroot.ChildNodes.Count - 1
                        If i = 6 Then
                            Dim childnode As XmlNode = documentroot.ChildNodes.Item(0)
                            documentroot.RemoveChild(childnode)
                            docdom.Save(oslogusername & "presentlist.xml")
                        End If
                    Next
                End If
                For i = 0 To documentroot.ChildNodes.Count - 1
                    powercustompanewindow.DataGridView3.Rows.Add(My.Resources.zohoplugin.icon_ppt, documentroot.ChildNodes.Item(i).SelectSingleNode("documentname").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("documentid").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText)
                    powercustompanewindow.DataGridView2.Rows.Add(My.Resources.zohoplugin.icon_ppt, documentroot.ChildNodes.Item(i).SelectSingleNode("documentname").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("documentid").InnerText, documentroot.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText)
                Next
            End If
        Catch ex As Exception
            Showmsgwindow("Err:" & ex.Message, logger.WarningMessage)
            Showmsgwindow("Err:" & ex.StackTrace, logger.WarningMessage)
        End Try
    End Sub
End Module
