' The side pane's panels, document and recent information, the share grid (share.xml) and
' cancelling a share; "add to Evdeza".
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml
Imports Microsoft.Office.Core
Imports Xunit
Imports Res = MyEvdezaPlugin.My.Resources.commonresource

Public Class PaneTests
    Inherits AddinTest

    Private Shared ReadOnly PanelNames As String() = {"Panellogininfo", "Panelbigrecent", "Panelworkbookinfo", "Panelrecentdoc", "Panelshareinfo", "Panel1"}

    ''' <summary>The pane's panels that are shown.</summary>
    Private Function PanelsShown(host As OfficeApplication) As String()
        Return PanelNames.Where(Function(n) FindControl(Of Panel)(SidePane(host), n).Visible).ToArray()
    End Function

    Private Function LabelText(host As OfficeApplication, label As String) As String
        Return FindControl(Of Label)(SidePane(host), label).Text
    End Function

    Private Function PaneGrid(host As OfficeApplication, name As String) As DataGridView
        Return FindControl(Of DataGridView)(SidePane(host), name)
    End Function

    ''' <summary>The share grid as "user permission" lines.</summary>
    Private Function Shares(host As OfficeApplication) As String()
        Return PaneGrid(host, "DataGridView1").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(1).Value) & " " & CStr(r.Cells(2).Value)).OrderBy(Function(s) s).ToArray()
    End Function

    Private Function ShareXml() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "zohooffice", TestUser, "share.xml")
    End Function

    ''' <summary>Opens a server document as the documents window does: its listing, then the host's routine with callingfrom "main".</summary>
    Private Sub OpenFromEvdeza(app As String, id As String, doctype As String, folder As String)
        Call New docstreewindow().filldocstree()
        majorfolderpath = folder & "\"
        If app = "excel" Then
            sheetroutine(id, doctype, "main")
        ElseIf app = "word" Then
            writerroutine(id, doctype, "main")
        Else
            showroutine(id, doctype, "main")
        End If
        Pump()
    End Sub

    ''' <summary>Activates the active document's window again, as switching back to it does.</summary>
    Private Sub Reactivate(host As OfficeApplication)
        Dim o As Object = host
        If TypeOf host Is Microsoft.Office.Interop.Excel.Application Then
            o.ActiveWorkbook.Activate()
        ElseIf TypeOf host Is Microsoft.Office.Interop.Word.Application Then
            o.ActiveDocument.Activate()
        Else
            o.ActivePresentation.Activate()
        End If
        Pump()
    End Sub

    ''' <summary>Stores a file as owner's document (sheet and writer names lose the extension) shared to each "user:permission"; returns its id.</summary>
    Private Function SeedDoc(owner As String, servicetype As String, file As String, ParamArray shares As String()) As String
        Dim seedfile = Path.Combine(RunFolder, "seed", file)
        Directory.CreateDirectory(Path.GetDirectoryName(seedfile))
        IO.File.WriteAllText(seedfile, owner & "'s " & file)
        Dim servername = If(servicetype = "upload", file, Path.GetFileNameWithoutExtension(file))
        Dim seed = {"--user", "bob:pw", "--doc", owner & ":folder:" & servicetype & ":" & seedfile}.Concat(shares.SelectMany(Function(u) {"--share", owner & ":" & servername & ":" & u}))
        Return SeedServer(seed.ToArray())(0).Split(" "c)(1)
    End Function

    Private Function ServerShares(id As String) As String
        Dim file = Directory.GetFiles(ServerData, "shares", SearchOption.AllDirectories).Single(Function(f) Path.GetFileName(Path.GetDirectoryName(f)) = id)
        Return IO.File.ReadAllText(file)
    End Function

    ' One own document per host, in the share-list reply of its service: sheet, writer, docs.
    <Theory>
    <InlineData("excel", "zohosheet", "Ledger.xlsx", "Own WorkBook")>
    <InlineData("word", "zw", "Memo.docx", "Own Document")>
    <InlineData("word", "upload", "Minutes.docx", "Own Document")>
    <InlineData("powerpoint", "upload", "Talk.pptx", Nothing)>
    Public Sub ThePaneFollowsSignInAndTheDocumentAndListsItsSharesUntilOneIsCancelled(app As String, servicetype As String, file As String, doctype As String)
        Dim id = SeedDoc(TestUser, servicetype, file, "bob:readonly", "dave:readwrite")
        Dim host = StartHost(app)
        Assert.Equal({"Panellogininfo"}, PanelsShown(host))

        SignIn(SidePane(host))
        Assert.Equal({"Panelbigrecent"}, PanelsShown(host))
        Assert.True(FindControl(Of Label)(SidePane(host), "Labellogout").Visible)
        ' The pane shows its content whole from its left edge, with nothing to scroll.
        Assert.Equal(SidePane(host).ClientRectangle, SidePane(host).DisplayRectangle)

        OpenFromEvdeza(app, id, "mydocs", "My Folders")
        Assert.Equal({"Panelworkbookinfo", "Panelrecentdoc", "Panelshareinfo", "Panel1"}, PanelsShown(host))
        Assert.Equal(file, LabelText(host, "Labelwbnamevalue"))
        Assert.Equal(TestUser, LabelText(host, "Labelauthorvalue"))
        If doctype IsNot Nothing Then Assert.Equal(doctype, LabelText(host, "Labeldoctypevalue"))
        ' The active document is in the recent list (its BlueViolet mark does not survive Mono's shared row style).
        Assert.Contains(file, PaneGrid(host, "DataGridView2").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(1).Value)))
        Assert.Equal({"bob ReadOnly", "dave ReadWrite"}, Shares(host))

        ' share.xml keeps the list and the next activation reads it from there, not from the server.
        Dim cache As New XmlDocument
        cache.Load(ShareXml())
        Dim entry = cache.SelectSingleNode("/sharexml/workbook[@bookid='" & id & "']")
        Assert.Equal({"bob", "dave"}, entry.ChildNodes.Cast(Of XmlNode)().Select(Function(n) n.InnerText).OrderBy(Function(s) s))
        entry.AppendChild(cache.CreateElement("readonly")).InnerText = "cachedonly"
        cache.Save(ShareXml())
        Reactivate(host)
        Assert.Equal({"bob ReadOnly", "cachedonly ReadOnly", "dave ReadWrite"}, Shares(host))

        ' The delete icon cancels bob's share on the server; the pane then asks the server again.
        Dim grid = PaneGrid(host, "DataGridView1")
        Dim bobrow = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(1).Value) = "bob")
        GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {New DataGridViewCellEventArgs(3, bobrow.Index)})
        Pump()
        Assert.DoesNotContain(vbTab & "bob" & vbTab, ServerShares(id))
        Assert.Equal({"dave ReadWrite"}, Shares(host))

        ' A refresh that cannot reach the server still hides the progress bar.
        IO.File.Delete(ShareXml())
        Dim servers = {gEvdezaSheetServerName, gEvdezaWriterServerName, gEvdezaDocServerName}
        gEvdezaSheetServerName = "http://127.0.0.1:9/" : gEvdezaWriterServerName = gEvdezaSheetServerName : gEvdezaDocServerName = gEvdezaSheetServerName
        Try
            Reactivate(host)
        Finally
            gEvdezaSheetServerName = servers(0) : gEvdezaWriterServerName = servers(1) : gEvdezaDocServerName = servers(2)
        End Try
        Assert.False(FindControl(Of ProgressBar)(SidePane(host), "ProgressBar1").Visible)
    End Sub

    ' Read-only permission applies to sheet and writer documents; PowerPoint has uploaded ones only.
    <Theory>
    <InlineData("excel", "zohosheet", "Figures.xlsx", "Shared to me")>
    <InlineData("word", "zw", "Draft.docx", "Shared to me")>
    <InlineData("powerpoint", "upload", "Pitch.pptx", Nothing)>
    Public Sub ADocumentSharedToTheUserShowsItsAuthorAndReadOnlyBlocksSave(app As String, servicetype As String, file As String, doctype As String)
        Dim id = SeedDoc("bob", servicetype, file, TestUser & ":readonly")
        Dim host = StartHost(app)
        SignIn(SidePane(host))

        OpenFromEvdeza(app, id, "sharedtomedocs", "Shared to me")

        Assert.Equal({"Panelworkbookinfo", "Panelrecentdoc"}, PanelsShown(host))
        Assert.Equal(file, LabelText(host, "Labelwbnamevalue"))
        Assert.Equal("bob", LabelText(host, "Labelauthorvalue"))
        If doctype IsNot Nothing Then
            Assert.Equal(doctype, LabelText(host, "Labeldoctypevalue"))
            Assert.False(RibbonButton(host, Res.ribbon_save).Enabled)
        End If
    End Sub

    ' Each shared workbook keeps its own author when the user switches back to it.
    <Fact>
    Public Sub ASharedWorkbookShowsItsOwnAuthorAfterAnotherAuthorsWorkbookOpened()
        SeedServer("--user", "carol:pw")
        Dim first = SeedDoc("bob", "zohosheet", "Costs.xlsx", TestUser & ":readonly")
        Dim second = SeedDoc("carol", "zohosheet", "Sales.xlsx", TestUser & ":readonly")
        Dim host = StartHost("excel")
        SignIn(SidePane(host))
        OpenFromEvdeza("excel", first, "sharedtomedocs", "Shared to me")
        OpenFromEvdeza("excel", second, "sharedtomedocs", "Shared to me")
        Assert.Equal("carol", LabelText(host, "Labelauthorvalue"))

        CType(host, Object).Workbooks("Costs.xlsx").Activate()
        Pump()
        Assert.Equal("Costs.xlsx", LabelText(host, "Labelwbnamevalue"))
        Assert.Equal("bob", LabelText(host, "Labelauthorvalue"))
    End Sub

    <Theory>
    <InlineData("excel")>
    <InlineData("word")>
    Public Sub AddToEvdezaOpensTheDocumentsWindowToSave(app As String)
        Dim host = StartHost(app)
        SignIn(SidePane(host))
        Dim seen As String = Nothing
        OnNextDialog(Sub(f)
                         seen = f.GetType().Name & " " & addingnew & " " & FindControl(Of Button)(f, "Button1").Text & " " & FindControl(Of TextBox)(f, "TextBox1").Visible
                         f.Close()
                     End Sub)

        ClickControl(FindControl(Of Label)(SidePane(host), "Labeladdzoho"))

        Assert.Equal("docstreewindow True Save True", seen)
    End Sub
End Class
