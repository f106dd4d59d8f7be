Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports Microsoft.Office.Core
Imports Xunit
Imports Res = MyEvdezaPlugin.My.Resources.commonresource

''' <summary>
''' Tests for Save, Save As and version conflicts. Each test seeds server documents, starts a host
''' with a user signed in, and then checks the server's version files and the add-in's map XML.
''' </summary>
Public Class SaveTests
    Inherits AddinTest

    ''' <summary>
    ''' Ext maps a host name to its document extension. MapFile maps it to the name of that host's
    ''' map file under oslogusername.
    ''' </summary>
    Private Shared ReadOnly Ext As New Dictionary(Of String, String) From {{"word", ".docx"}, {"excel", ".xlsx"}, {"powerpoint", ".pptx"}}
    Private Shared ReadOnly MapFile As New Dictionary(Of String, String) From {{"word", "mapzohoword.xml"}, {"excel", "mapzohoexcel.xml"}, {"powerpoint", "mapzohopresent.xml"}}

    ''' <summary>Seeds an uploaded document holding text into folder (and the further seed options); returns its id.</summary>
    Private Function Seed(name As String, text As String, Optional folder As String = "folder", Optional more As String() = Nothing) As String
        Dim file = Path.Combine(RunFolder, name)
        IO.File.WriteAllText(file, text)
        ' The upload options come first, and any extra seed options are appended after them.
        Dim lines = SeedServer({"--doc", TestUser & ":" & folder & ":upload:" & file}.Concat(If(more, {})).ToArray())
        ' The document's id is the second space-separated word of the output line ending in " " &
        ' name. Single throws if no line or several lines match, so every name seeded in one call
        ' must be distinct.
        Return lines.Single(Function(l) l.EndsWith(" " & name)).Split(" "c)(1)
    End Function

    Private Function ServerDoc(id As String) As String
        ' Each server document is a directory named by its id somewhere under the user's data,
        ' holding version files such as "1.0" and "1.1". Single fails if the id is missing or
        ' appears twice.
        Return Directory.GetDirectories(Path.Combine(ServerData, TestUser), id, SearchOption.AllDirectories).Single()
    End Function

    Private Function MapEntry(app As String, id As String) As XmlElement
        Dim map As New XmlDocument
        ' The map file is reloaded on every call, so it always reflects what the add-in last
        ' wrote.
        map.Load(oslogusername & MapFile(app))
        ' Any of the three id attributes is matched, so one query works for every host's map.
        Return map.DocumentElement.SelectSingleNode("*[@workbookid='" & id & "' or @documentid='" & id & "' or @presentid='" & id & "']")
    End Function

    ''' <summary>Starts the host and signs in through the pane; the login dialog a host shows when it activates
    ''' before its pane exists is closed.</summary>
    Private Function StartSignedIn(app As String) As OfficeApplication
        ' The timer runs on the UI thread every 50 ms while StartHost pumps messages. It closes
        ' the first modal login dialog and then stops, so the host's start-up is not left waiting
        ' on that dialog.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub(s, e)
                                   Dim dialog = Application.OpenForms.OfType(Of login)().FirstOrDefault(Function(f) f.Modal)
                                   If dialog Is Nothing Then Return
                                   timer.Stop()
                                   dialog.Close()
                               End Sub
        timer.Start()
        Dim host = StartHost(app)
        ' The timer is disposed right after start-up so that it cannot close a later login dialog
        ' that a test opens on purpose.
        timer.Dispose()
        SignIn(SidePane(host))
        Return host
    End Function

    ''' <summary>Opens the server document through the ribbon's From Evdeza tree.</summary>
    Private Sub OpenFromEvdeza(host As OfficeApplication, id As String)
        ' The handler must be registered before the click, because the tree window opens modally
        ' inside the click and only returns once its button is pressed.
        OnNextDialog(Sub(f)
                         Dim tree = FindControl(Of TreeView)(f, "TreeView1")
                         ' Tree nodes are named by document or folder id, which is why FindNode
                         ' looks them up by id.
                         tree.SelectedNode = FindNode(tree.Nodes, id)
                         ClickControl(FindControl(Of Button)(f, "Button1"))
                     End Sub)
        ClickControl(RibbonButton(host, Res.ribbon_frmdocs))
    End Sub

    ''' <summary>The tree node named name (TreeNodeCollection.Find finds nothing under Mono).</summary>
    Private Function FindNode(nodes As TreeNodeCollection, name As String) As TreeNode
        For Each node As TreeNode In nodes
            ' The search is depth first: a node is checked before its children, and the first
            ' match in that order wins. Nothing is returned when no node matches.
            Dim found = If(node.Name = name, node, FindNode(node.Nodes, name))
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>Types into the active document: its view is the frontmost text box of the document area.</summary>
    Private Sub Edit(host As OfficeApplication, text As String)
        ' First throws if the document area holds no TextBox, for example when no document is
        ' open.
        host.DocumentArea.Controls.OfType(Of TextBox)().First().Text = text
    End Sub

    Private Function ActiveName(host As Object) As String
        ' These calls are late bound through host As Object, so the same code reaches each host's
        ' own document property.
        If TypeOf host Is Microsoft.Office.Interop.Word.Application Then Return host.ActiveDocument.FullName
        If TypeOf host Is Microsoft.Office.Interop.Excel.Application Then Return host.ActiveWorkbook.FullName
        Return host.ActivePresentation.FullName
    End Function

    ''' <summary>Answers the next dialog by clicking its button named button; returns what was shown.</summary>
    Private Function Answer(button As String) As Func(Of Form)
        Dim shown As Form = Nothing
        OnNextDialog(Sub(f)
                         shown = f
                         ClickControl(FindControl(Of Control)(f, button))
                     End Sub)
        ' The returned function reads shown later, because the form is only known once the dialog
        ' has opened. Calling it before the dialog appears gives Nothing.
        Return Function() shown
    End Function

    <Theory>
    <InlineData("word")>
    <InlineData("excel")>
    <InlineData("powerpoint")>
    Public Sub SaveUploadsTheChangedDocumentAsANewVersion(app As String)
        Dim id = Seed("Saved" & app & Ext(app), "first")
        Dim host = StartSignedIn(app)
        OpenFromEvdeza(host, id)
        ' Opening the document records the server's version, 1.0, in the map.
        Assert.Equal("1.0", MapEntry(app, id)("docversion").InnerText)
        Edit(host, "second")

        ClickControl(RibbonButton(host, Res.ribbon_save))

        ' The edit is uploaded as the next version, 1.1, and the map follows it.
        Assert.Equal("second", File.ReadAllText(Path.Combine(ServerDoc(id), "1.1")))
        Assert.Equal("1.1", MapEntry(app, id)("docversion").InnerText)
    End Sub

    <Theory>
    <InlineData("word")>
    <InlineData("excel")>
    <InlineData("powerpoint")>
    Public Sub SaveAsUploadsANewDocumentIntoTheChosenFolderAndMapsIt(app As String)
        Dim folder = "F" & app
        ' Seeding another document into the folder creates that folder on the server, so the Save
        ' As tree can show and select it.
        Seed("Other" & app & Ext(app), "other", folder)
        Dim host = StartSignedIn(app)
        Edit(host, "new text")
        OnNextDialog(Sub(f)
                         Dim tree = FindControl(Of TreeView)(f, "TreeView1")
                         tree.SelectedNode = FindNode(tree.Nodes, folder)
                         FindControl(Of TextBox)(f, "TextBox1").Text = "Report" & app
                         ClickControl(FindControl(Of Button)(f, "Button1"))
                     End Sub)

        ClickControl(RibbonButton(host, Res.ribbon_saveas))

        Dim name = "Report" & app & Ext(app)
        ' The new document is found by the "name" file inside its directory, under the chosen
        ' folder. Single fails unless exactly one document has that name.
        Dim doc = Directory.GetDirectories(Path.Combine(ServerData, TestUser, "folder", folder)).Single(Function(d) File.ReadAllText(Path.Combine(d, "name")) = name)
        Assert.Equal("new text", File.ReadAllText(Path.Combine(doc, "1.0")))
        ' The saved file is also kept locally under "My Folders" plus the folder name. GetFullPath
        ' makes both sides comparable whatever the separators are.
        Dim local = osxlsdocusername & "My Folders\" & folder & "\" & name
        Assert.Equal("new text", File.ReadAllText(local))
        Assert.Equal(Path.GetFullPath(local), Path.GetFullPath(ActiveName(host)))
        ' A document's directory name is its id, so this looks up the map entry the Save As
        ' created.
        Dim entry = MapEntry(app, Path.GetFileName(doc))
        Assert.Equal("1.0", entry("docversion").InnerText)
        Assert.Equal(Path.GetFullPath(local), Path.GetFullPath(entry.GetAttribute("Location")))
    End Sub

    <Theory>
    <InlineData("word", "Buttonoverwrite")>
    <InlineData("word", "Buttonmerge")>
    <InlineData("excel", "Buttonoverwrite")>
    <InlineData("powerpoint", "Buttonmerge")>
    Public Sub ASaveOverANewerServerVersionAsksToOverwriteOrMerge(app As String, choice As String)
        ' The choice and the host are part of the name, so each case seeds its own document and
        ' its own "~" copy.
        Dim name = "Conflict" & choice & app & Ext(app)
        Dim id = Seed(name, "server 1.0")
        Dim host = StartSignedIn(app)
        OpenFromEvdeza(host, id)
        Dim local = Path.GetFullPath(ActiveName(host))
        ' Writing 1.1 straight into the server directory makes the server newer than the 1.0 held
        ' in the map, which is what the save then has to detect.
        File.WriteAllText(Path.Combine(ServerDoc(id), "1.1"), "server 1.1")
        Edit(host, "local edit")
        ' The answer is registered before the save, because the conflict dialog opens modally
        ' during the click.
        Dim shown = Answer(choice)

        ClickControl(RibbonButton(host, Res.ribbon_save))

        Assert.IsType(Of sharedocumentconflict)(shown())
        ' The merge copy sits beside the local file, named with a "~" prefix.
        Dim copy = Path.Combine(Path.GetDirectoryName(local), "~" & name)
        If choice = "Buttonoverwrite" Then
            ' Overwrite uploads the local edit as 1.2 on top of the newer 1.1, and no copy is
            ' made.
            Assert.Equal("local edit", File.ReadAllText(Path.Combine(ServerDoc(id), "1.2")))
            Assert.Equal("1.2", MapEntry(app, id)("docversion").InnerText)
            Assert.False(File.Exists(copy))
        Else
            ' Merge uploads nothing and leaves the map at 1.0. It downloads 1.1 into the "~" copy
            ' and makes that copy the active document.
            Assert.False(File.Exists(Path.Combine(ServerDoc(id), "1.2")))
            Assert.Equal("1.0", MapEntry(app, id)("docversion").InnerText)
            Assert.Equal("server 1.1", File.ReadAllText(copy))
            Assert.Equal(copy, Path.GetFullPath(ActiveName(host)))
            ' Saving the original again finds the "~" copy: the copy goes and the original is uploaded.
            CallByName(host, If(app = "word", "Documents", "Presentations"), CallType.Get)(name).Activate()
            ClickControl(RibbonButton(host, Res.ribbon_save))
            Assert.False(File.Exists(copy))
            Assert.Equal("local edit", File.ReadAllText(Path.Combine(ServerDoc(id), "1.2")))
        End If
    End Sub

    <Fact>
    Public Sub ResolvingTheWordMergeCopyUploadsItAndLeavesTheOwnDocumentUnshared()
        Dim seeded = Path.Combine(RunFolder, "Merged.txt")
        File.WriteAllText(seeded, "server 1.0")
        ' This document is seeded with service type zw, not upload. Its id is the second word of
        ' the first output line.
        Dim id = SeedServer("--doc", TestUser & ":folder:zw:" & seeded)(0).Split(" "c)(1)
        Dim host = StartSignedIn("word")
        OpenFromEvdeza(host, id)
        File.WriteAllText(Path.Combine(ServerDoc(id), "1.1"), "server 1.1")
        Edit(host, "local edit")
        Answer("Buttonmerge")
        ClickControl(RibbonButton(host, Res.ribbon_save))
        Edit(host, "merged")

        ' The conflict button is found by its literal caption, not by a resource string.
        ClickControl(RibbonButton(host, "Resolve Conflict"))

        Assert.Equal("merged", File.ReadAllText(Path.Combine(ServerDoc(id), "1.2")))
        ' After the merge is resolved, the document's map entry records it as not shared.
        Assert.Equal("False", MapEntry("word", id)("sharedtype").InnerText)
    End Sub

    <Fact>
    Public Sub TheConflictButtonDropsTheNewerVersionMarkAndSaves()
        Dim id = Seed("Marked.xlsx", "first")
        Dim host = StartSignedIn("excel")
        OpenFromEvdeza(host, id)
        ' addlatestdocversion adds the latetsversion mark to the map entry, which is then checked
        ' under that exact name.
        addlatestdocversion(id, "1.1")
        Assert.NotNull(MapEntry("excel", id)("latetsversion"))
        Edit(host, "second")

        ClickControl(RibbonButton(host, "Resolve Conflict"))

        Assert.Null(MapEntry("excel", id)("latetsversion"))
        ' The Resolve Conflict button removes the mark and uploads the edit as 1.1.
        Assert.Equal("second", File.ReadAllText(Path.Combine(ServerDoc(id), "1.1")))
    End Sub

    <Theory>
    <InlineData("--readonly", "The File is shared to you as Readonly. You cannot save the document.")>
    <InlineData("--checkout", "The Document is Checked Out by bob. You cannot save the document.")>
    Public Sub AReadOnlyOrCheckedOutAnswerShowsItsMessageAndChangesNothing(flag As String, message As String)
        ' For "--checkout" this gives "Lockedcheckout.pptx", and for "--readonly" it gives
        ' "Lockedreadonly.pptx".
        Dim name = "Locked" & flag.Trim("-"c) & ".pptx"
        ' The extra seed option is the flag followed by "user:name". Checkout also appends ":bob",
        ' which names bob as the holder in the expected message.
        Dim id = Seed(name, "first", more:={flag, TestUser & ":" & name & If(flag = "--checkout", ":bob", "")})
        Dim host = StartSignedIn("powerpoint")
        OpenFromEvdeza(host, id)
        Edit(host, "second")
        Dim text As String = Nothing
        OnNextDialog(Sub(f)
                         text = FindControl(Of Label)(f, "Label1").Text
                         f.Close()
                     End Sub)

        ClickControl(RibbonButton(host, Res.ribbon_save))

        Assert.Equal(message, text)
        ' Only the seeded 1.0 file may remain, so a refused save must not upload anything.
        Assert.Equal({"1.0"}, Directory.GetFiles(ServerDoc(id), "1.*").Select(Function(f) Path.GetFileName(f)))
        Assert.Equal("1.0", MapEntry("powerpoint", id)("docversion").InnerText)
    End Sub

    <Theory>
    <InlineData("word")>
    <InlineData("excel")>
    <InlineData("powerpoint")>
    Public Sub SaveOfAnUnsavedDocumentOpensTheSaveAsTree(app As String)
        Dim host = StartSignedIn(app)
        Dim savemode As Boolean
        OnNextDialog(Sub(f)
                         ' The cast throws if the first dialog is not the documents tree window.
                         Dim tree = CType(f, docstreewindow)
                         ' All four must hold: the button is enabled, the name box and destination
                         ' label are visible, and addingnew is set. Together they show the tree
                         ' opened in save mode.
                         savemode = tree.Button1.Enabled AndAlso tree.TextBox1.Visible AndAlso tree.Labeldest.Visible AndAlso addingnew
                         f.Close()
                     End Sub)

        ClickControl(RibbonButton(host, Res.ribbon_save))

        Assert.True(savemode)
    End Sub
End Class
