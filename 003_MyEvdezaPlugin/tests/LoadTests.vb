Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit
Imports Res = MyEvdezaPlugin.My.Resources.commonresource

''' <summary>
''' Start-up tests: each starts a host with no user signed in and checks what the add-in adds to the
''' host's ribbon, bar, pane and culture.
''' </summary>
Public Class LoadTests
    Inherits AddinTest

    <Theory>
    <InlineData("word")>
    <InlineData("excel")>
    <InlineData("powerpoint")>
    Public Sub TheAddinLoadsSignedOutIntoEachApplication(app As String)
        Dim host = StartHost(app)

        ' The expected arrays are compared in order, so the three ribbon groups must appear in
        ' exactly this order.
        Assert.Equal({Res.ribbon_document, Res.ribbon_save, Res.ribbon_credent}, RibbonGroups(host).Select(Function(g) g.Text))
        ' While signed out, Sign In must be the only ribbon button that is enabled.
        Assert.Equal({Res.ribbon_signin}, RibbonButtons(host).Where(Function(b) b.Enabled).Select(Function(b) b.Text))
        Assert.False(RibbonButton(host, Res.Wordcustompane_signout).Visible)
        ' The bar must hold exactly six controls, so adding or removing a control there changes
        ' this number.
        Assert.Equal(6, EvdezaBar(host).Controls.Count)

        Dim pane = SidePane(host)
        ' Assert.Same checks that the pane's parent is the very document area control, not just an
        ' equal one.
        Assert.Same(host.DocumentArea, pane.Parent)
        Assert.Equal(DockStyle.Left, pane.Dock)
        Assert.True(FindControl(Of Panel)(pane, "Panellogininfo").Visible)
    End Sub

    <Fact>
    Public Sub GermanInTheRegistrySelectsGermanCulture()
        Dim culture = Thread.CurrentThread.CurrentUICulture
        ' The Language value is written before StartHost so that the add-in reads it while it
        ' loads.
        OfficeHost.Program.WriteSetting("word", ProgId, "Language", "German")
        Try
            StartHost("word")
            ' Both the add-in's own cultureinfo string and the thread's UI culture must change to
            ' German.
            Assert.Equal("de-DE", cultureinfo)
            Assert.Equal("de-DE", Thread.CurrentThread.CurrentUICulture.Name)
        Finally
            ' The Finally block deletes the registry value and restores both thread cultures.
            ' Otherwise later tests would start in German.
            Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Word\Addins\" & ProgId, True).DeleteValue("Language")
            Thread.CurrentThread.CurrentCulture = culture
            Thread.CurrentThread.CurrentUICulture = culture
        End Try
    End Sub
End Class
