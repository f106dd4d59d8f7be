Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Win32
Imports Xunit
Imports Res = MyEvdezaPlugin.My.Resources.commonresource

''' <summary>
''' Sign-in and sign-out tests. They use the pane, the ribbon, the bar and the login dialog, and
''' check the registry values, tickets and global state that each leaves behind.
''' </summary>
Public Class SignInTests
    Inherits AddinTest
    Implements IDisposable

    ''' <summary>The other tests start signed out: no credentials stay remembered.</summary>
    Public Shadows Sub Dispose() Implements IDisposable.Dispose
        ' The base disposal runs first. Then the remembered user name and password are cleared in
        ' every host's add-in key.
        MyBase.Dispose()
        For Each app In {"word", "excel", "powerpoint"}
            AddinKey(app).SetValue("zohousername", "")
            AddinKey(app).SetValue("zohopassword", "")
        Next
    End Sub

    Private Shared Function AddinKey(app As String) As RegistryKey
        ' AppKeyName turns the host name into its registry key name. The key is opened writable,
        ' so SetValue can change it.
        Return Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\" & OfficeHost.Program.AppKeyName(app) & "\Addins\" & ProgId, True)
    End Function

    ''' <summary>Starts the application with no remembered credentials, so it starts signed out.</summary>
    Private Shared Function StartSignedOut(app As String) As OfficeApplication
        AddinKey(app).SetValue("zohousername", "")
        AddinKey(app).SetValue("zohopassword", "")
        Return StartHost(app)
    End Function

    Private Shared Function DecryptName(value As Object) As String
        ' These are the settings for the user name. The password uses another passphrase and salt,
        ' as the decryption further down shows.
        Return encryclass.Decrypt(CStr(value), "USER_PASSPHRASE", "USER_SALT", "SHA1", 3, "<init-vector-16>", 256)
    End Function

    Private Shared Function TicketFile(ticket As String) As String
        ' The server keeps one file per ticket under ".tickets", and the file holds the user's
        ' name.
        Return Path.Combine(ServerData, ".tickets", ticket)
    End Function

    ''' <summary>
    ''' Runs action while answering the modal forms it opens: each showmsg is recorded and closed; the first other
    ''' form goes to answer (e.g. the login dialog, filled and signed in), any later one is closed. Returns the messages.
    ''' </summary>
    Private Shared Function Answering(action As Action, Optional answer As Action(Of Form) = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Dim answered As New List(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub(s, e)
                                   ' A form stays in OpenForms until it is gone, so answered keeps
                                   ' each form from being handled twice on later ticks.
                                   For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso Not answered.Contains(x)).ToList()
                                       answered.Add(f)
                                       If TypeOf f Is showmsg Then
                                           ' The message text is recorded before the form is
                                           ' closed, because that is what the test compares.
                                           messages.Add(CType(f, showmsg).Label1.Text)
                                           f.Close()
                                       ElseIf answer IsNot Nothing Then
                                           Dim a = answer
                                           ' answer is cleared before it is called, because it may
                                           ' pump messages (signing in runs Answering again), and
                                           ' a nested tick must not call it a second time.
                                           answer = Nothing
                                           a(f)
                                       Else
                                           f.Close()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            ' The timer is disposed even when action throws, so it never touches forms opened
            ' after this call.
            timer.Dispose()
        End Try
        Return messages
    End Function

    ''' <summary>Fills the login fields of a pane or the login dialog and clicks its Sign In.</summary>
    Private Shared Function SignIn(form As Control, user As String, password As String, remember As Boolean) As List(Of String)
        FindControl(Of TextBox)(form, "TextBoxusername").Text = user
        FindControl(Of TextBox)(form, "TextBoxpassword").Text = password
        FindControl(Of CheckBox)(form, "CheckBoxremember").Checked = remember
        ' The click's messages are returned, so an empty list means the sign-in showed no message
        ' at all.
        Return Answering(Sub() ClickControl(FindControl(Of Button)(form, "Buttonsignin")))
    End Function

    Private Shared Sub AssertSignedIn(host As OfficeApplication)
        Assert.True(gloginsuccess)
        Assert.False(RibbonButton(host, Res.ribbon_signin).Visible)
        For Each caption In {Res.Wordcustompane_signout, Res.ribbon_frmdocs, Res.ribbon_local, Res.ribbon_save, Res.ribbon_saveas}
            Assert.True(RibbonButton(host, caption).Visible AndAlso RibbonButton(host, caption).Enabled, caption)
        Next
        Assert.False(BarButton(host, Res.ribbon_signin).Visible)
        Assert.True(BarButton(host, Res.Wordcustompane_signout).Visible AndAlso BarButton(host, Res.Wordcustompane_signout).Enabled)
        ' The ticket file must hold this user's name, which proves the server issued the ticket.
        Assert.Equal(TestUser, File.ReadAllText(TicketFile(gEvdezaTicketId)))
    End Sub

    Private Shared Sub AssertSignedOut(host As OfficeApplication)
        Assert.False(gloginsuccess)
        ' Signed out means the ticket id is Nothing or empty.
        Assert.True(String.IsNullOrEmpty(gEvdezaTicketId))
        Assert.True(RibbonButton(host, Res.ribbon_signin).Visible AndAlso RibbonButton(host, Res.ribbon_signin).Enabled)
        Assert.False(RibbonButton(host, Res.Wordcustompane_signout).Visible)
        Assert.False(RibbonButton(host, Res.ribbon_frmdocs).Enabled)
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub SignInFromTheWordPaneThenSignOutThroughItsLogoutLabel(remember As Boolean)
        Dim host = StartSignedOut("word")
        Dim pane = SidePane(host)

        ' A successful sign-in shows no message.
        Assert.Empty(SignIn(pane, TestUser, TestPassword, remember))

        AssertSignedIn(host)
        Dim ticket = gEvdezaTicketId
        Dim key = AddinKey("word")
        Assert.Equal(TestUser, DecryptName(key.GetValue("zohousername")))
        ' The password is stored with its own passphrase and salt, apart from the user name's.
        Assert.Equal(TestPassword, encryclass.Decrypt(CStr(key.GetValue("zohopassword")), "PASS_PASSPHRASE", "PASS_SALT", "SHA1", 3, "<init-vector-16>", 256))
        ' The ticket is stored unencrypted, equal to gEvdezaTicketId.
        Assert.Equal(ticket, key.GetValue("zohoticketid"))
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\zohooffice\" & TestUser & "\", osxlsdocusername)
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\zohooffice\" & TestUser & "\", oslogusername)
        Assert.True(Directory.Exists(osxlsdocusername))
        ' Signing in writes a log whose text starts with a dashed line.
        Assert.StartsWith("-----", File.ReadAllText(oslogusername & "zohowriter.log"))
        Assert.False(FindControl(Of Panel)(pane, "Panellogininfo").Visible)
        Assert.True(FindControl(Of Label)(pane, "Labellogout").Visible)

        ' Answering closes any modal form that the sign-out shows.
        Answering(Sub() ClickControl(FindControl(Of Label)(pane, "Labellogout")))

        AssertSignedOut(host)
        ' Signing out removes the ticket on the server.
        Assert.False(File.Exists(TicketFile(ticket)))
        ' Opened again: under Mono a handle held across the sign-out no longer reads the key once the add-in closes its own.
        key = AddinKey("word")
        Assert.Equal("", key.GetValue("zohoticketid"))
        ' With remember set, the user name stays encrypted and is decrypted to compare. Without
        ' it, the raw value is compared with "".
        Assert.Equal(If(remember, TestUser, ""), If(remember, DecryptName(key.GetValue("zohousername")), key.GetValue("zohousername")))
        Assert.Equal(remember, CStr(key.GetValue("zohopassword")) <> "")
        Assert.True(FindControl(Of Panel)(pane, "Panellogininfo").Visible)
    End Sub

    <Fact>
    Public Sub AWrongPasswordShowsTheSignInErrorAndStaysSignedOut()
        Dim host = StartSignedOut("word")
        ' The ticket is cleared first, so a value left by earlier tests cannot make the later ""
        ' check pass.
        AddinKey("word").SetValue("zohoticketid", "")
        ' The tickets are counted before the attempt, to prove that a wrong password creates none.
        Dim tickets = Directory.GetFiles(Path.Combine(ServerData, ".tickets")).Length

        Assert.Equal({Res.commonmsg_signinerr}, SignIn(SidePane(host), TestUser, "wrong", True))

        AssertSignedOut(host)
        Assert.Equal("", gzohousername)
        Assert.Equal("", AddinKey("word").GetValue("zohoticketid"))
        Assert.Equal(tickets, Directory.GetFiles(Path.Combine(ServerData, ".tickets")).Length)
        Assert.True(FindControl(Of Panel)(SidePane(host), "Panellogininfo").Visible)
    End Sub

    <Fact>
    Public Sub TheProxySettingsLabelSetsTheProxyValues()
        Dim host = StartSignedOut("word")
        Try
            Answering(Sub() ClickControl(FindControl(Of Label)(SidePane(host), "Labelproxysettings")),
                      Sub(f)
                          FindControl(Of TextBox)(f, "TextBoxserver").Text = "proxy.example"
                          FindControl(Of TextBox)(f, "TextBoxport").Text = "3128"
                          FindControl(Of TextBox)(f, "TextBoxusername").Text = "proxyuser"
                          FindControl(Of TextBox)(f, "TextBoxpassword").Text = "proxypass"
                          ClickControl(FindControl(Of Button)(f, "Buttonok"))
                      End Sub)

            ' Each field of the proxy dialog lands in its own global, and the port is stored as a
            ' number.
            Assert.Equal({"proxy.example", "proxyuser", "proxypass"}, {gzohoproxyserver, gzohoproxyuser, gzohoproxypass})
            Assert.Equal(3128, gzohoproxyport)
        Finally
            ' The Finally block resets the proxy globals so that later tests connect without a
            ' proxy.
            gzohoproxyuser = ""
            gzohoproxypass = ""
            gzohoproxyserver = ""
            gzohoproxyport = 0
        End Try
    End Sub

    <Theory>
    <InlineData("", "x")>
    <InlineData("x", "")>
    Public Sub AnEmptyUserNameOrPasswordShowsMandatoryAndSendsNothing(user As String, password As String)
        ' Port 0 gives a free port. The accounts URL points at this listener, so Pending stays
        ' False unless something tries to connect.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        OfficeHost.Program.WriteSetting("word", ProgId, "accountsurl", "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/")
        Try
            Dim host = StartSignedOut("word")

            Assert.Equal({Res.commonmsg_mandatory}, SignIn(SidePane(host), user, password, False))

            Assert.False(probe.Pending())
            AssertSignedOut(host)
        Finally
            ' The real accounts URL is put back even if the test fails.
            OfficeHost.Program.WriteSetting("word", ProgId, "accountsurl", ServerUrl)
            probe.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub WordQuitSignsOut()
        Dim host = StartSignedOut("word")
        SignIn(SidePane(host), TestUser, TestPassword, False)
        Dim ticket = gEvdezaTicketId
        Assert.True(File.Exists(TicketFile(ticket)))

        ' Quitting must remove the ticket on the server as well as the local one.
        ShutdownHosts()

        Assert.False(File.Exists(TicketFile(ticket)))
        Assert.Equal("", gEvdezaTicketId)
        ' Remember was off, so quitting also clears the stored user name.
        Assert.Equal("", AddinKey("word").GetValue("zohousername"))
    End Sub

    <Fact>
    Public Sub TheExcelCommandBarShowsThePaneLoginOrSignsInWithTheRememberedCredentials()
        Dim host = StartSignedOut("excel")
        Dim pane = SidePane(host)

        ' With nothing remembered, the bar button only shows the pane's login panel and shows no
        ' message.
        Assert.Empty(Answering(Sub() ClickControl(BarButton(host, Res.ribbon_signin))))
        Assert.False(gloginsuccess)
        Assert.True(FindControl(Of Panel)(pane, "Panellogininfo").Visible)

        ' Remembered as loginaccounts stores them.
        AddinKey("excel").SetValue("zohousername", encryclass.Encrypt(TestUser, "USER_PASSPHRASE", "USER_SALT", "SHA1", 3, "<init-vector-16>", 256))
        AddinKey("excel").SetValue("zohopassword", encryclass.Encrypt(TestPassword, "PASS_PASSPHRASE", "PASS_SALT", "SHA1", 3, "<init-vector-16>", 256))
        Assert.Empty(Answering(Sub() ClickControl(BarButton(host, Res.ribbon_signin))))
        AssertSignedIn(host)
        Assert.False(FindControl(Of Panel)(pane, "Panellogininfo").Visible)
        Dim ticket = gEvdezaTicketId

        ' Closing Excel disposes the events component, whose Disposed signs out; the remembered credentials stay.
        ShutdownHosts()
        Assert.False(File.Exists(TicketFile(ticket)))
        Assert.Equal("", gEvdezaTicketId)
        Assert.Equal(TestUser, DecryptName(AddinKey("excel").GetValue("zohousername")))

        ' The next start signs in with them, and the pane made after the first activation shows it.
        host = StartHost("excel")
        AssertSignedIn(host)
        Assert.False(FindControl(Of Panel)(SidePane(host), "Panellogininfo").Visible)
        Assert.True(FindControl(Of Label)(SidePane(host), "Labellogout").Visible)
    End Sub

    <Fact>
    Public Sub PowerPointSignInShowsThePaneLoginOrWithoutAPaneTheLoginDialog()
        Dim host = StartSignedOut("powerpoint")
        ' With a pane, Sign In shows its login panel.
        Assert.Empty(Answering(Sub() ClickControl(RibbonButton(host, Res.ribbon_signin))))
        Assert.True(FindControl(Of Panel)(SidePane(host), "Panellogininfo").Visible)
        ' No pane: the item makes none, and the add-in has never held one.
        Addin(host).ObdelixPowerPointTaskPanesCollectionItem1.Enabled = False
        powercustompanewindow = Nothing
        Dim shown As Form = Nothing

        Assert.Empty(Answering(Sub() ClickControl(RibbonButton(host, Res.ribbon_signin)), Sub(f)
                                                                                              shown = f
                                                                                              ' The dialog is filled and signed in from inside the
                                                                                              ' outer Answering. The nested call's timer handles
                                                                                              ' its own messages.
                                                                                              SignIn(f, TestUser, TestPassword, False)
                                                                                          End Sub))

        Assert.IsType(Of login)(shown)
        AssertSignedIn(host)
        ' With no pane, the SidePane helper returns Nothing.
        Assert.Null(SidePane(host))
    End Sub
End Class
