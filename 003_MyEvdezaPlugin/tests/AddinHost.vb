' The shared fixture of the add-in's tests: on first use it gives this test run its own registry and AppData
' folder, starts stubs/EvdezaServer (mono, child process) on a free loopback port with a temp data folder and a
' user, registers the add-in as OfficeHost /regserver does and writes the four server settings for each
' application. StartHost then starts a stand-in application with the add-in loaded, as OfficeHost does; tests
' find the Evdeza ribbon tab, its buttons, the command bar and the side pane in that host, click controls
' and answer dialogs. Test classes inherit AddinTest, which sets this up and shuts the hosts down after each test.
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports ObroVik.Extensions
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module AddinHost
    Public Const ProgId As String = "MyEvdezaPlugin.AddinModule"
    Public ReadOnly TestUser As String = "evtest" & Process.GetCurrentProcess().Id
    Public Const TestPassword As String = "evtest-pass"
    ''' <summary>This run's temp folder: registry, appdata, data (the server's) below it.</summary>
    Public RunFolder As String
    Public ServerPort As Integer
    Private server As Process
    ''' <summary>What the server printed: seed lines, then one line per request ("GET path -> 200 ..."), and errors.</summary>
    Public ReadOnly ServerLog As New List(Of String)
    Private ReadOnly hosts As New Dictionary(Of OfficeApplication, AddinModule)

    Public ReadOnly Property ServerUrl As String
        Get
            Return "http://127.0.0.1:" & ServerPort & "/"
        End Get
    End Property

    Public ReadOnly Property ServerData As String
        Get
            Return Path.Combine(RunFolder, "data")
        End Get
    End Property

    ''' <summary>Once per run: own registry and AppData, the server, the add-in registered, the server settings written.</summary>
    Public Sub EnsureStarted()
        If RunFolder IsNot Nothing Then Return
        RunFolder = Path.Combine(Path.GetTempPath(), "evdeza-tests-" & Process.GetCurrentProcess().Id & "-" & Date.Now.Ticks)
        Directory.CreateDirectory(RunFolder)
        ' Mono keeps the registry in files (HKCU under ~/.mono/registry, HOME read at start-up, so no variable moves
        ' it now; HKCR and HKLM under /etc/mono/registry): both stores go to this run's folder.
        Dim store = GetType(Object).Assembly.GetType("Microsoft.Win32.KeyHandler")
        If store IsNot Nothing Then
            store.GetField("user_store", BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, Path.Combine(RunFolder, "registry"))
            store.GetField("machine_store", BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, Path.Combine(RunFolder, "registry"))
        End If
        ' %APPDATA% (Mono reads XDG_CONFIG_HOME each time); Documents\zohooffice\<user> is this run's by its user.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(RunFolder, "appdata"))
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        ServerPort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        OfficeHost.Program.RegisterAssembly(GetType(AddinModule).Assembly.Location)
        For Each app In {"word", "excel", "powerpoint"}
            For Each name In {"accountsurl", "docsserver", "sheetserver", "writerserver"}
                OfficeHost.Program.WriteSetting(app, ProgId, name, ServerUrl)
            Next
        Next
        ' After the registry's own exit handler (it writes what is still open), so the run folder goes last.
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub(s, e) StopRun()
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub(s, e) StopRun()
        StartServer()
    End Sub

    ''' <summary>Starts the server with the user and any seed options (see its header); returns its lines before "listening".</summary>
    Private Function StartServer(ParamArray seed As String()) As List(Of String)
        Dim exe = Path.Combine(Path.GetDirectoryName(GetType(AddinHost).Assembly.Location), "EvdezaServer.exe")
        Dim args = String.Join(" ", {"""" & exe & """", "--port", ServerPort.ToString(), "--data", """" & ServerData & """", "--user", TestUser & ":" & TestPassword}.Concat(seed.Select(Function(a) """" & a & """")))
        server = New Process With {.StartInfo = New ProcessStartInfo("mono", args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}}
        Dim lines As New List(Of String)
        Dim ready As New Threading.ManualResetEvent(False)
        Dim listening = False
        AddHandler server.OutputDataReceived, Sub(s, e)
                                                  If e.Data Is Nothing Then ready.Set() : Return
                                                  SyncLock ServerLog
                                                      ServerLog.Add(e.Data)
                                                  End SyncLock
                                                  If listening Then Return
                                                  listening = e.Data.StartsWith("EvdezaServer listening")
                                                  If listening Then ready.Set() Else lines.Add(e.Data)
                                              End Sub
        AddHandler server.ErrorDataReceived, Sub(s, e)
                                                 If e.Data Is Nothing Then Return
                                                 SyncLock ServerLog
                                                     ServerLog.Add(e.Data)
                                                 End SyncLock
                                             End Sub
        server.Start()
        server.BeginOutputReadLine()
        server.BeginErrorReadLine()
        ready.WaitOne(30000)
        If Not listening Then Throw New InvalidOperationException("EvdezaServer did not start: " & String.Join(" ", ServerLog))
        Return lines
    End Function

    ''' <summary>Seeds the server as its command line does (e.g. "--doc", TestUser &amp; ":folder:zw:file.docx"): restarts it on the same data and port; returns its "doc &lt;id&gt; &lt;name&gt;" lines.</summary>
    Public Function SeedServer(ParamArray seed As String()) As List(Of String)
        EnsureStarted()
        StopServer()
        Return StartServer(seed)
    End Function

    Private Sub StopServer()
        If server Is Nothing OrElse server.HasExited Then Return
        server.Kill()
        server.WaitForExit()
    End Sub

    Private Sub StopRun()
        StopServer()
        For Each folder In {Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "zohooffice", TestUser), RunFolder}
            Try
                Directory.Delete(folder, True)
            Catch
            End Try
        Next
    End Sub

    ''' <summary>Starts a stand-in application (word, excel, powerpoint) with the registered add-in loaded, as OfficeHost does.</summary>
    Public Function StartHost(app As String, Optional file As String = Nothing) As OfficeApplication
        EnsureStarted()
        Dim host = OfficeHost.Program.Start(app, file)
        hosts(host) = CType(ObroVik.MSO.OBDELIXAddinModule.CurrentInstance, AddinModule)
        Pump()
        Return host
    End Function

    ''' <summary>The add-in loaded into the host.</summary>
    Public Function Addin(host As OfficeApplication) As AddinModule
        Return hosts(host)
    End Function

    ''' <summary>Quits each started host as Office does; the next start is a new Office process, signed out and with no
    ''' listing fetched.</summary>
    Public Sub ShutdownHosts()
        For Each host In hosts.Keys.ToList()
            OfficeHost.Program.Shutdown(host)
            host.MainWindow.Dispose()
        Next
        hosts.Clear()
        gloginsuccess = False
        sidedocumentstring = ""
        Pump()
    End Sub

    ''' <summary>Lets the windows handle what is queued (timers, BeginInvoke, layout).</summary>
    Public Sub Pump()
        Application.DoEvents()
    End Sub

    ''' <summary>The Evdeza ribbon tab, selected (so its controls show their own visibility).</summary>
    Public Function EvdezaTab(host As OfficeApplication) As TabPage
        For Each page As TabPage In host.RibbonTabs.TabPages
            If page.Text = "Evdeza" Then
                host.RibbonTabs.SelectedTab = page
                Return page
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>The tab's groups (GroupBox, Text = caption), in order.</summary>
    Public Function RibbonGroups(host As OfficeApplication) As List(Of GroupBox)
        Return AllControls(EvdezaTab(host)).OfType(Of GroupBox)().ToList()
    End Function

    ''' <summary>The tab's buttons, in order.</summary>
    Public Function RibbonButtons(host As OfficeApplication) As List(Of Button)
        Return AllControls(EvdezaTab(host)).OfType(Of Button)().ToList()
    End Function

    Public Function RibbonButton(host As OfficeApplication, caption As String) As Button
        Return RibbonButtons(host).Single(Function(b) b.Text = caption)
    End Function

    ''' <summary>The add-in's command bar ("EvdezaCommandbar").</summary>
    Public Function EvdezaBar(host As OfficeApplication) As CommandBar
        Return host.CommandBars("EvdezaCommandbar")
    End Function

    Public Function BarButton(host As OfficeApplication, caption As String) As CommandBarButton
        Return EvdezaBar(host).Controls.Cast(Of CommandBarButton)().Single(Function(b) b.Caption = caption)
    End Function

    ''' <summary>The host's side pane (OBDELIXWordTaskPane1, OBDELIXExcelTaskPane2 or OBDELIXPowerPointTaskPane1), Nothing before it is made.</summary>
    Public Function SidePane(host As OfficeApplication) As OBDELIXForm
        Dim a = Addin(host)
        If TypeOf host Is Microsoft.Office.Interop.Word.Application Then Return a.ObdelixWordTaskPanesCollectionItem2.CurrentTaskPaneInstance
        If TypeOf host Is Microsoft.Office.Interop.Excel.Application Then Return a.ObdelixExcelTaskPanesCollectionItem3.TaskPaneInstance
        Return a.ObdelixPowerPointTaskPanesCollectionItem1.TaskPaneInstance
    End Function

    ''' <summary>A control by Name anywhere below root (e.g. FindControl(Of Panel)(SidePane(host), "Panellogininfo")).</summary>
    Public Function FindControl(Of T As Control)(root As Control, name As String) As T
        Return CType(root.Controls.Find(name, True).Single(), T)
    End Function

    Public Function AllControls(root As Control) As IEnumerable(Of Control)
        Return root.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>Signs in as the test user through the login panel of form (a side pane or the login dialog); the sign-in succeeds.</summary>
    Public Sub SignIn(form As Control)
        FindControl(Of TextBox)(form, "TextBoxusername").Text = TestUser
        FindControl(Of TextBox)(form, "TextBoxpassword").Text = TestPassword
        ClickControl(FindControl(Of Button)(form, "Buttonsignin"))
        Assert.True(gloginsuccess)
    End Sub

    ''' <summary>Clicks as a user does: a command-bar button (when enabled and visible), a button, or any other control (its Click).</summary>
    Public Sub ClickControl(control As Object)
        If TypeOf control Is CommandBarButton Then
            Dim b = CType(control, CommandBarButton)
            If b.Enabled AndAlso b.Visible Then b.Execute()
        ElseIf TypeOf control Is IButtonControl Then
            CType(control, IButtonControl).PerformClick()
        Else
            GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {EventArgs.Empty})
        End If
        Pump()
    End Sub

    ''' <summary>
    ''' Answers the next modal window (a dialog or message box) the code opens: handle gets the form and closes it
    ''' (e.g. f.Close(), or fills it and clicks its button). Call before the click that opens it.
    ''' </summary>
    Public Sub OnNextDialog(handle As Action(Of Form))
        Dim before = Application.OpenForms.Cast(Of Form)().ToList()
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub(s, e)
                                   Dim shown = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal AndAlso Not before.Contains(f))
                                   If shown Is Nothing Then Return
                                   timer.Dispose()
                                   handle(shown)
                               End Sub
        timer.Start()
    End Sub
End Module

''' <summary>Base of the add-in's test classes: the run is set up; after each test its hosts are shut down.</summary>
Public MustInherit Class AddinTest
    Implements IDisposable

    Protected Sub New()
        EnsureStarted()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ShutdownHosts()
    End Sub
End Class
