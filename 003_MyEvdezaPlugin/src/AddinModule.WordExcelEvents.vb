' Connects the add-in's Excel and Word window events and ribbon buttons to a task pane that shows
' a document's sharing status, and uploads a workbook and records the server's reply. When a
' window is activated, the handlers set typeofobject to the active host and pick a file extension
' from the host version. They then look up the active file in a per-user XML mapping file, decide
' whether it is shared, owned or unmapped, and switch the pane's panels to match. State is shared
' through module-level fields: gloginsuccess gates what the pane shows, typeofobject steers the
' save and sign-out buttons, and xmldom/xmlelem are reused by the mapping lookups and the
' save-info routines. addexcelworkbook posts the active workbook as multipart form data and passes
' the reply to createsaveinfo, which writes the mapping through updatexlsmapxml. Quitting Word
' logs out and clears the session ticket, and the sign-out button logs out and reloads the pane.
Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Imports ObroVik.MSO
Imports Microsoft.Office.Core
Imports Microsoft.Vbe.Interop
Imports ObroVik.XL
Imports ObroVik.WD
Imports ObroVik.PP
Imports Microsoft.Office.Interop

Partial Public Class AddinModule
    Inherits ObroVik.MSO.OBDELIXAddinModule

#Region " Component Designer generated code "

#End Region

    ''' <summary>
    ''' Runs when an Excel window gains focus, so the pane follows the workbook now in front. It
    ''' reads the running Excel instance and uses the login flag and the mapping file to choose
    ''' which of the pane's panels to show. It passes the author found in the mapping to the pane
    ''' loader. Any exception ends the handler and is reported only when the log level is "Info".
    ''' </summary>
    Private Sub obdelixExcelEvents_WindowActivate(ByVal sender As Object, ByVal hostObj As Object, ByVal Window As Object) Handles obdelixExcelEvents.WindowActivate
        Try


                ' The save and sign-out ribbon handlers branch on typeofobject, and it is set
                ' first so that it holds even if a later step throws.
                typeofobject = "Excel"
                ' workbookpermission is set to True on every activation, before any check on login
                ' or mapping.
                workbookpermission = True
                Dim objexcelgetobject As Excel.Application
                Dim bookname As String
                Dim bookpath As String
                Dim sharedtype As String
                Dim resetroutine As String
                Dim authorname As String
                ' GetObject with no path attaches to a running Excel instance instead of starting
                ' a new one.
                objexcelgetobject = GetObject(, "Excel.Application")
                ' The pane is shown and brought forward only for a signed-in user. If there is no
                ' pane instance, custompanewindow keeps whatever value it held before, and every
                ' later panel change goes through that field.
                If Not (ObdelixExcelTaskPanesCollectionItem3.TaskPaneInstance Is Nothing) Then
                    custompanewindow = ObdelixExcelTaskPanesCollectionItem3.TaskPaneInstance
                    If gloginsuccess Then
                        custompanewindow.Visible = True
                        custompanewindow.Activate()
                    Else
                        custompanewindow.Visible = False
                    End If
                End If
                ' The version string parses into major and minor parts. For example, "14.0" gives
                ' Major 14 and the ".xlsx" extension, while "11.0" gives 11 and ".xls".
                objexcelversion = New Version(objexcelgetobject.Version)
                If objexcelversion.Major >= 12 Then
                    excelextn = ".xlsx"
                Else
                    excelextn = ".xls"
                End If
                ' An empty Path means the workbook has never been saved to disk, so the mapping
                ' lookup is skipped and the user sees either the recent-documents view or the
                ' login view.
                If Not objexcelgetobject.ActiveWorkbook.Path = "" Then
                    bookpath = objexcelgetobject.ActiveWorkbook.Path & "\" & objexcelgetobject.ActiveWorkbook.Name
                    ' The mapping file name is made by appending to oslogusername, so that value
                    ' must already end in a folder separator for the file to be found there.
                    If File.Exists(oslogusername & "mapzohoexcel.xml") Then
                        xmldom.Load(Trim(oslogusername & "mapzohoexcel.xml"))
                        xmlelem = xmldom.DocumentElement
                        ' Each entry is tested against both rules and the loop never exits early.
                        ' When several entries match, the last one read sets sharedtype,
                        ' authorname and resetroutine.
                        For i = 0 To xmlelem.ChildNodes.Count - 1
                            ' First rule: the entry's book_name and its Location attribute must
                            ' equal the workbook's name and full path, ignoring case. Only then
                            ' are the sharing flag and the author taken from that entry.
                            If StrComp(objexcelgetobject.ActiveWorkbook.Name, Trim(xmlelem.ChildNodes(i).SelectSingleNode("book_name").InnerText), CompareMethod.Text) = 0 And StrComp(bookpath, Trim(xmlelem.ChildNodes(i).Attributes("Location").InnerText), CompareMethod.Text) = 0 Then
                                If Not xmlelem.ChildNodes(i).SelectSingleNode("sharedtype") Is Nothing Then
                                    sharedtype = xmlelem.ChildNodes(i).SelectSingleNode("sharedtype").InnerText
                                End If
                                If Not xmlelem.ChildNodes(i).SelectSingleNode("authorName") Is Nothing Then
                                    authorname = xmlelem.ChildNodes(i).SelectSingleNode("authorName").InnerText
                                End If
                            End If
                            If Not xmlelem.ChildNodes(i).SelectSingleNode("book_name") Is Nothing Then
                                ' Second rule: the stored book_name plus ".xls" equals the
                                ' workbook name. For example, "Budget" matches "Budget.xls"
                                ' but not "Budget.xlsx".
                                ' Only a matching entry gives authorname.
                                If StrComp(objexcelgetobject.ActiveWorkbook.Name, Trim(xmlelem.ChildNodes(i).SelectSingleNode("book_name").InnerText & ".xls"), CompareMethod.Text) = 0 Then
                                    resetroutine = xmlelem.ChildNodes(i).SelectSingleNode("book_name").InnerText
                                    If Not xmlelem.ChildNodes(i).SelectSingleNode("authorName") Is Nothing Then
                                        authorname = xmlelem.ChildNodes(i).SelectSingleNode("authorName").InnerText
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' The branches are tried in order: a stored flag of "True", then "False", then
                    ' a match by the second rule, then a signed-in user with an unmapped workbook.
                    ' StrComp treats an unset sharedtype as an empty string, so a workbook that no
                    ' entry matched under the first rule takes neither of the first two branches.
                    If StrComp(sharedtype, "True", CompareMethod.Text) = 0 And gloginsuccess Then
                        workbooksharetype = True
                        ' Only the shared case passes the stored author through; every other case
                        ' passes an empty string.
                        excelsidecontrolwindowload(authorname)
                        getstatus(authorname)
                    ElseIf (StrComp(sharedtype, "False", CompareMethod.Text) = 0) And gloginsuccess Then
                        workbooksharetype = False
                        excelsidecontrolwindowload("")
                        getstatus("")
                    ElseIf ((StrComp(objexcelgetobject.ActiveWorkbook.Name, Trim(resetroutine & ".xls"), CompareMethod.Text) = 0) And gloginsuccess) Then
                        workbooksharetype = False
                        excelsidecontrolwindowload("")
                        getstatus("")
                        ' These label writes come after the load and status calls, so they are the
                        ' values the pane holds when the handler ends: the stored book_name, the
                        ' global user name as author, and the own-workbook type.
                        custompanewindow.Labelwbnamevalue.Text = ""
                        custompanewindow.Labelwbnamevalue.Text = resetroutine
                        custompanewindow.Labelauthorvalue.Text = gzohousername
                        custompanewindow.Labeldoctypevalue.Text = "Own WorkBook"
                        custompanewindow.Labeldoctypevalue.Visible = True
                    ElseIf gloginsuccess Then
                        ' A signed-in user with a saved but unmapped workbook sees only the large
                        ' recent-documents panel.
                        custompanewindow.Panelworkbookinfo.Visible = False
                        custompanewindow.Panelrecentdoc.Visible = False
                        custompanewindow.Panelshareinfo.Visible = False
                        custompanewindow.Panelbigrecent.Visible = True
                        custompanewindow.Panellogininfo.Visible = False
                        custompanewindow.Panel1.Visible = False
                        getstatus("")

                    Else
                        ' Saved workbook but no signed-in user: only the login panel stays
                        ' visible.
                        custompanewindow.Panelworkbookinfo.Visible = False
                        custompanewindow.Panelrecentdoc.Visible = False
                        custompanewindow.Panelshareinfo.Visible = False
                        custompanewindow.Panelbigrecent.Visible = False
                        custompanewindow.Panellogininfo.Visible = True
                        custompanewindow.Panel1.Visible = False
                    End If
                Else
                    If gloginsuccess Then
                        ' Unsaved workbook with a signed-in user: the recent list is rebuilt with
                        ' empty arguments before the panels switch to the large recent view.
                        recentexceldocroutine("", "", "", "")
                        custompanewindow.Panellogininfo.Visible = False
                        custompanewindow.Panelshareinfo.Visible = False
                        custompanewindow.Panelworkbookinfo.Visible = False
                        custompanewindow.Panelrecentdoc.Visible = False
                        custompanewindow.Panelbigrecent.Visible = True
                        custompanewindow.Panel1.Visible = False
                        getstatus("")

                    Else
                        ' If there is no pane instance there are no panels to change, so the login
                        ' routine runs instead.
                        If Not (ObdelixExcelTaskPanesCollectionItem3.TaskPaneInstance Is Nothing) Then
                            custompanewindow.Panelworkbookinfo.Visible = False
                            custompanewindow.Panelrecentdoc.Visible = False
                            custompanewindow.Panelshareinfo.Visible = False
                            custompanewindow.Panelbigrecent.Visible = False
                            custompanewindow.Panellogininfo.Visible = True
                            custompanewindow.Panel1.Visible = False
                        Else
                            sideloginroutine()
                        End If
                    End If
                End If

        Catch ex As Exception
            ' Errors are shown, first the message and then the stack trace, only when the log
            ' level equals "Info" ignoring case. At any other level they are dropped.
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow("Excel-Window Active:" + ex.Message, logger.WarningMessage)
                Showmsgwindow("Excel-Window Active:" + ex.StackTrace, logger.WarningMessage)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The session ticket is cleared on both paths, so a logout that throws still leaves no ticket
    ''' set.
    ''' </summary>
    Private Sub obdelixWordEvents_Quit(ByVal sender As Object, ByVal e As System.EventArgs) Handles obdelixWordEvents.Quit
        Try
            logoutroutine()
            gEvdezaTicketId = ""
        Catch ex As Exception
            gEvdezaTicketId = ""
        End Try

    End Sub

    ''' <summary>
    ''' At Word startup the pane is hidden until a window activation decides what to show. Errors
    ''' here are ignored.
    ''' </summary>
    Private Sub obdelixWordEvents_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles obdelixWordEvents.Startup
        Try
            typeofobject = "Word"
            If Not (ObdelixWordTaskPanesCollectionItem2.CurrentTaskPaneInstance Is Nothing) Then
                wordcustompanewindow = ObdelixWordTaskPanesCollectionItem2.CurrentTaskPaneInstance
                wordcustompanewindow.Visible = False
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Word version of the Excel handler, with three differences: the sign-in flag is part of the
    ''' saved-path test, the second mapping rule uses document_name_url, and an unmapped document
    ''' also shows the logout label and hides the proxy settings.
    ''' </summary>
    Private Sub obdelixWordEvents_WindowActivate(ByVal sender As Object, ByVal hostObj As Object, ByVal Window As Object) Handles obdelixWordEvents.WindowActivate
        Try


                typeofobject = "Word"
                documentpermission = True
                Dim objwordgetobject As Word.Application
                Dim bookpath As String
                Dim bookname As String
                Dim sharedtype As String
                Dim resetroutine As String
                Dim authorname As String
                objwordgetobject = GetObject(, "Word.Application")
                objwordversion = New Version(objwordgetobject.Version)
                ' A Major version of 12 or later selects ".docx"; any older version selects
                ' ".doc".
                If objwordversion.Major >= 12 Then
                    wordextn = ".docx"
                Else
                    wordextn = ".doc"
                End If
                ' This is built before the saved-path check, so for an unsaved document it is a
                ' backslash followed by the name. It is only compared inside the saved branch.
                bookpath = objwordgetobject.ActiveDocument.Path & "\" & objwordgetobject.ActiveDocument.Name


                If Not (ObdelixWordTaskPanesCollectionItem2.CurrentTaskPaneInstance Is Nothing) Then
                    wordcustompanewindow = ObdelixWordTaskPanesCollectionItem2.CurrentTaskPaneInstance
                    If gloginsuccess Then
                        wordcustompanewindow.Visible = True
                        wordcustompanewindow.Activate()
                    Else
                        wordcustompanewindow.Visible = False
                    End If

                End If
                ' Because gloginsuccess is part of this test, a signed-out user with a saved
                ' document goes to the outer Else and sees the login panel, not the mapping
                ' result.
                If Not objwordgetobject.ActiveDocument.Path = "" And gloginsuccess Then
                    If File.Exists(oslogusername & "mapzohoword.xml") Then
                        xmldom.Load(Trim(oslogusername & "mapzohoword.xml"))
                        xmlelem = xmldom.DocumentElement
                        For i = 0 To xmlelem.ChildNodes.Count - 1
                            ' First rule, as in Excel: document_name and the Location attribute
                            ' must match the document's name and full path, ignoring case.
                            If StrComp(objwordgetobject.ActiveDocument.Name, Trim(xmlelem.ChildNodes(i).SelectSingleNode("document_name").InnerText), CompareMethod.Text) = 0 And StrComp(bookpath, Trim(xmlelem.ChildNodes(i).Attributes("Location").InnerText), CompareMethod.Text) = 0 Then

                                If Not xmlelem.ChildNodes(i).SelectSingleNode("sharedtype") Is Nothing Then
                                    sharedtype = xmlelem.ChildNodes(i).SelectSingleNode("sharedtype").InnerText
                                End If
                                If Not xmlelem.ChildNodes(i).SelectSingleNode("authorName") Is Nothing Then
                                    authorname = xmlelem.ChildNodes(i).SelectSingleNode("authorName").InnerText
                                End If
                            End If
                            If Not xmlelem.ChildNodes(i).SelectSingleNode("document_name_url") Is Nothing Then
                                ' The stored document_name_url plus ".doc" must equal the
                                ' document name, ignoring case.
                                ' Only a matching entry gives authorname.
                                If StrComp(objwordgetobject.ActiveDocument.Name, Trim(xmlelem.ChildNodes(i).SelectSingleNode("document_name_url").InnerText & ".doc"), CompareMethod.Text) = 0 Then
                                    resetroutine = xmlelem.ChildNodes(i).SelectSingleNode("document_name_url").InnerText
                                    If Not xmlelem.ChildNodes(i).SelectSingleNode("authorName") Is Nothing Then
                                        authorname = xmlelem.ChildNodes(i).SelectSingleNode("authorName").InnerText
                                    End If
                                End If
                            End If
                        Next

                    End If
                    ' Each of the first three branches clears the grid and the name and author
                    ' labels before reloading the pane, so values from the previously active
                    ' document are not left behind.
                    If StrComp(sharedtype, "True", CompareMethod.Text) = 0 And gloginsuccess Then
                        workbooksharetype = True
                        wordcustompanewindow.DataGridView1.Rows.Clear()
                        wordcustompanewindow.Labelwbnamevalue.Text = ""
                        wordcustompanewindow.Labelauthorvalue.Text = ""
                        wordsidecontrolwindow(authorname)
                        getstatus(authorname)
                    ElseIf StrComp(sharedtype, "False", CompareMethod.Text) = 0 And gloginsuccess Then
                        workbooksharetype = False
                        wordcustompanewindow.DataGridView1.Rows.Clear()
                        wordcustompanewindow.Labelwbnamevalue.Text = ""
                        wordcustompanewindow.Labelauthorvalue.Text = ""
                        wordsidecontrolwindow("")
                        getstatus("")
                    ElseIf (StrComp(objwordgetobject.ActiveDocument.Name, Trim(resetroutine & ".doc"), CompareMethod.Text) = 0) And gloginsuccess Then
                        workbooksharetype = False
                        wordcustompanewindow.DataGridView1.Rows.Clear()
                        wordcustompanewindow.Labelwbnamevalue.Text = ""
                        wordcustompanewindow.Labelauthorvalue.Text = ""
                        wordsidecontrolwindow("")
                        getstatus("")
                        ' As in Excel, these writes follow the reload and status calls, so they
                        ' are what the pane shows afterward.
                        wordcustompanewindow.Labelwbnamevalue.Text = ""
                        wordcustompanewindow.Labelwbnamevalue.Text = resetroutine
                        wordcustompanewindow.Labelauthorvalue.Text = gzohousername
                        wordcustompanewindow.Labeldoctypevalue.Text = "Own document"
                        wordcustompanewindow.Labeldoctypevalue.Visible = True
                    Else
                        ' Signed in but no mapping match: the recent list is rebuilt, and the
                        ' logout label's tooltip shows the global user name.
                        recentworddocroutine("", "", "", "")
                        wordcustompanewindow.Panellogininfo.Visible = False
                        wordcustompanewindow.Panelshareinfo.Visible = False
                        wordcustompanewindow.Panelworkbookinfo.Visible = False
                        wordcustompanewindow.Panelrecentdoc.Visible = False
                        wordcustompanewindow.Panelbigrecent.Visible = True
                        wordcustompanewindow.Panel1.Visible = False
                        wordcustompanewindow.Labellogout.Visible = True
                        wordcustompanewindow.ToolTip1.SetToolTip(wordcustompanewindow.Labellogout, gzohousername)
                        wordcustompanewindow.Labelproxysettings.Visible = False
                        getstatus("")
                    End If
                Else
                    If gloginsuccess Then
                        recentworddocroutine("", "", "", "")
                        wordcustompanewindow.Panellogininfo.Visible = False
                        wordcustompanewindow.Panelshareinfo.Visible = False
                        wordcustompanewindow.Panelworkbookinfo.Visible = False
                        wordcustompanewindow.Panelrecentdoc.Visible = False
                        wordcustompanewindow.Panelbigrecent.Visible = True
                        wordcustompanewindow.Panel1.Visible = False
                    Else
                        ' The pane reference is fetched again here, then set up for login with
                        ' proxy settings shown and logout hidden.
                        If Not (ObdelixWordTaskPanesCollectionItem2.CurrentTaskPaneInstance Is Nothing) Then
                            wordcustompanewindow = ObdelixWordTaskPanesCollectionItem2.CurrentTaskPaneInstance
                            wordcustompanewindow.Panelworkbookinfo.Visible = False
                            wordcustompanewindow.Panelrecentdoc.Visible = False
                            wordcustompanewindow.Panelshareinfo.Visible = False
                            wordcustompanewindow.Panellogininfo.Visible = True
                            wordcustompanewindow.Panelbigrecent.Visible = False
                            wordcustompanewindow.Panel1.Visible = False
                            wordcustompanewindow.Labellogout.Visible = False
                            wordcustompanewindow.Labelproxysettings.Visible = True
                        Else
                            ' If there is no pane instance, the handler falls back to the login
                            ' routine.
                            sideloginroutine()
                        End If
                    End If
                End If

        Catch ex As Exception
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow("Word-window active:" + ex.Message, logger.WarningMessage)
                Showmsgwindow("Word-window active:" + ex.StackTrace, logger.WarningMessage)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' addingnew is cleared before the document tree dialog opens. ShowDialog blocks until the user
    ''' closes the dialog.
    ''' </summary>
    Private Sub ObdelixRibbonopen_OnClick(ByVal sender As Object, ByVal control As ObroVik.MSO.IRibbonControl, ByVal pressed As Boolean) Handles ObdelixRibbonopen.OnClick
        Dim docfrm As New docstreewindow
        addingnew = False
        docfrm.ShowDialog()
    End Sub
    ''' <summary>
    ''' Dispatches on typeofobject, which the window handlers set, ignoring case; "Power" selects
    ''' the presentation save. A value that matches none of the three does nothing. Errors from
    ''' every host are logged under the same "Saveexcelworkbook" prefix.
    ''' </summary>
    Private Sub ObdelixRibbonsave_OnClick(ByVal sender As Object, ByVal control As ObroVik.MSO.IRibbonControl, ByVal pressed As Boolean) Handles ObdelixRibbonsave.OnClick
        Try
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                saveexcelroutine()
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                saveroutine()
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                savepresentation()
            End If
        Catch ex As Exception
            logthemessage("Saveexcelworkbook:" & ex.StackTrace)
            logthemessage("Saveexcelworkbook:" & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Assigns value to target and returns it. This lets the upload loop read a chunk and test its
    ''' size in a single While condition.
    ''' </summary>
    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function
    ''' <summary>
    ''' Loads the server's XML reply into the shared xmldom and records it in the mapping for the
    ''' current host. The host check here is case-sensitive, so typeofobject must be exactly "Excel"
    ''' or "Word"; any other value leaves the mapping unchanged. Excel replies are read under
    ''' response/result and Word replies under methodResponse/save. A missing node makes InnerText
    ''' throw, and the exception reaches the caller because there is no Try here.
    ''' </summary>
    Public Sub updatesaveinfo(ByVal responsestring As String, ByVal bookname As String, ByVal pathname As String, ByVal createdtime As String, ByVal servicetype As String, ByVal docversion As String, ByVal permission As String)

        xmldom.LoadXml(responsestring)
        xmlelem = xmldom.DocumentElement
        If StrComp(typeofobject, "Excel", CompareMethod.Binary) = 0 Then
            Dim docid As String
            Dim lmtime As String
            Dim responsetype As String
            Dim updatelock As String
            docid = xmlelem.SelectSingleNode("//response/result/workbookId").InnerText
            lmtime = xmlelem.SelectSingleNode("//response/result/lastModifiedTime").InnerText
            updatelock = xmlelem.SelectSingleNode("//response/result/updateLock").InnerText
            ' The author and shared-flag arguments are passed as empty strings here, unlike in
            ' createsaveinfo.
            updatexlsmapxml(docid, bookname, pathname, lmtime, createdtime, servicetype, "xls", docversion, permission, "", "")
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Binary) = 0 Then
            Dim docid As String
            Dim lmtime As String
            Dim responsetype As String
            Dim bname As String
            Dim updatelock As String
            Dim version As String
            Dim burl As String
            Dim searchbookname As String
            Dim searchbookpath As String
            docid = xmlelem.SelectSingleNode("//methodResponse/save/document_id").InnerText
            version = xmlelem.SelectSingleNode("//methodResponse/save/version").InnerText
            burl = xmlelem.SelectSingleNode("//methodResponse/save/document_name_url").InnerText
            searchbookname = xmlelem.SelectSingleNode("//methodResponse/save/document_name").InnerText
            searchbookpath = pathname
            ' Word entries are written with the document id, version and name URL from the reply.
            ' The caller's path fills both path arguments.
            updatedocmapxml(docid, searchbookpath, searchbookname, version, burl, "doc", pathname, docversion, permission, "", "")


        End If
    End Sub
    ''' <summary>
    ''' Parses the reply like updatesaveinfo but is used after a fresh upload, so it also forwards
    ''' the author and shared-document values. The Excel branch reads docId and documentName and
    ''' stamps the entry with the current time.
    ''' </summary>
    Public Sub createsaveinfo(ByVal responsestring As String, ByVal bookname As String, ByVal pathname As String, ByVal createdtime As String, ByVal servicetype As String, ByVal docversion As String, ByVal permission As String, ByVal authorname As String, ByVal shareddocvalue As String)
        xmldom.LoadXml(responsestring)
        xmlelem = xmldom.DocumentElement
        If StrComp(typeofobject, "Excel", CompareMethod.Binary) = 0 Then
            Dim docid As String
            Dim lmtime As String
            Dim responsetype As String
            Dim bname As String

            docid = xmlelem.SelectSingleNode("//response/result/docId").InnerText
            bname = xmlelem.SelectSingleNode("//response/result/documentName").InnerText
            ' Counts the milliseconds elapsed since this origin by the local clock, because
            ' DateTime.Now is local time; a moment exactly one second after the origin gives 1000.
            ' The same number then replaces both the modified time and the createdtime argument.
            Dim origin As New DateTime(1970, 1, 1, 0, 0, 0, 0)
            Dim diff As Long = DateTime.Now.Subtract(origin).TotalMilliseconds
            lmtime = diff
            createdtime = diff

            updatexlsmapxml(docid, bookname, pathname, lmtime, createdtime, servicetype, "xls", docversion, permission, authorname, shareddocvalue)
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Binary) = 0 Then
            Dim docid As String
            Dim lmtime As String
            Dim responsetype As String
            Dim bname As String
            Dim updatelock As String
            Dim version As String
            Dim burl As String
            Dim searchbookname As String
            Dim searchbookpath As String
            docid = xmlelem.SelectSingleNode("//methodResponse/save/document_id").InnerText
            version = xmlelem.SelectSingleNode("//methodResponse/save/version").InnerText
            burl = xmlelem.SelectSingleNode("//methodResponse/save/document_name_url").InnerText
            searchbookname = xmlelem.SelectSingleNode("//methodResponse/save/document_name").InnerText
            searchbookpath = pathname
            ' The Word branch forwards docid and version from the reply, together with the
            ' caller's bookname, createdtime and service type.
            updatedocmapxml(docid, bookname, searchbookpath, version, createdtime, servicetype, "doc", docversion, permission, authorname, shareddocvalue)


        End If
    End Sub
    ''' <summary>
    ''' Uploads the active workbook's saved file as a multipart POST, moves the file into the user's
    ''' folder, and records the server's reply through createsaveinfo. The workbook must already be
    ''' saved locally; if not, a message asks the user to save it. Exceptions are logged and not
    ''' rethrown.
    ''' </summary>
    Public Sub addexcelworkbook()
        Try



                Dim searchbookname As String
                Dim searchbookpath As String
                Dim foldername As String

                Dim objexcelgetobject As Excel.Application
                Dim bookpath As String
                objexcelgetobject = GetObject(, "Excel.Application")
                ' The status bar shows progress during the upload and is reset to the common
                ' message after the mapping is written.
                objexcelgetobject.StatusBar = "Adding New workbook to EvdezaSheet"
                foldername = objexcelgetobject.ActiveWorkbook.Path
                bookpath = objexcelgetobject.ActiveWorkbook.Path & "\" & objexcelgetobject.ActiveWorkbook.Name
                Dim filepath As String = bookpath
                Dim fPath As String = filepath

                If Not (foldername = "") Then

                    Dim endBoundary As Byte()
                    ' The boundary is ten dashes followed by the current tick count in
                    ' hexadecimal, which makes it unlikely to appear inside the file bytes.
                    Dim boundaryStr As String = "----------" + System.DateTime.Now.Ticks.ToString("x")
                    ' The session ticket travels as a query parameter, so gEvdezaTicketId
                    ' must be set by a prior login.
                    Dim newRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(gEvdezaDocServerName + "api/private/xml/uploaddocument?ticket=" + gEvdezaTicketId)
                    ' The boundary in this header must match exactly the one written around the
                    ' file in the body.
                    newRequest.ContentType = "multipart/form-data; boundary=" + boundaryStr
                    newRequest.Method = "POST"
                    ' Build the form data (excluding the file to be uploaded).
                    Dim boundaryBuilder As New System.Text.StringBuilder
                    boundaryBuilder.Append("--")
                    boundaryBuilder.Append(boundaryStr)
                    boundaryBuilder.Append("" + vbCrLf)
                    ' The part's filename is taken from the file path, and its Content-Type is the
                    ' literal "xls".
                    boundaryBuilder.Append("Content-Disposition: form-data; name=" + Chr(34) + "content" + Chr(34) + "; filename=" + Chr(34) + System.IO.Path.GetFileName(fPath) + Chr(34) + "")
                    boundaryBuilder.Append("" + vbCrLf)
                    boundaryBuilder.Append("Content-Type: " + "xls" + "")
                    boundaryBuilder.Append("" + vbCrLf)
                    boundaryBuilder.Append("" + vbCrLf)


                    Dim boundaryBytes As String = boundaryBuilder.ToString
                    System.Console.WriteLine(boundaryBuilder.ToString)
                    Dim formDataBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(boundaryBytes)

                    ' The closing boundary is the opening one followed by "--". The line break
                    ' before it ends the file part.
                    endBoundary = System.Text.Encoding.ASCII.GetBytes(vbCrLf + "--" + boundaryStr + "--" + vbCrLf)
                    ' FileShare.ReadWrite allows the file to be opened even while Excel still
                    ' holds the workbook open.
                    Dim fStream As New System.IO.FileStream(fPath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)

                    ' ContentLength must be set before GetRequestStream and must equal the number
                    ' of bytes written. For example, a 150-byte header, a 20,000-byte file and a
                    ' 33-byte end boundary (a 25-character boundary string gives 2 + 2 + 25 + 2 +
                    ' 2) add up to 20,183.
                    Dim contentLength As Long = formDataBytes.Length + fStream.Length + endBoundary.Length

                    newRequest.ContentLength = contentLength
                    newRequest.KeepAlive = False
                    Dim requestStream As System.IO.Stream = newRequest.GetRequestStream()
                    requestStream.Write(formDataBytes, 0, formDataBytes.Length)

                    Dim bytesRead As Integer
                    ' The buffer holds at most 4096 bytes, or the whole file if it is smaller; a
                    ' 1,000-byte file gets a 1,000-byte buffer. An empty file gives a zero-length
                    ' buffer, Read returns 0, and the loop body never runs.
                    Dim buffer(System.Math.Min(4096, CType(fStream.Length, Integer)) - 1) As Byte
                    ' Copies the file in chunks until Read returns 0, writing only the bytes
                    ' actually read on each pass.
                    While (InlineAssignHelper(bytesRead, fStream.Read(buffer, 0, buffer.Length))) <> 0
                        requestStream.Write(buffer, 0, bytesRead)
                    End While
                    requestStream.Write(endBoundary, 0, endBoundary.Length)
                    ' The request stream is closed before GetResponse, which completes the request
                    ' and waits for the server's reply.
                    requestStream.Close()
                    fStream.Close()
                    Dim response As System.Net.WebResponse = newRequest.GetResponse
                    Dim responseStream As System.IO.Stream = response.GetResponseStream()
                    Dim sr As System.IO.StreamReader = New System.IO.StreamReader(responseStream)
                    Dim responseString As String
                    responseString = sr.ReadToEnd
                    sr.Close()
                    ' The file is moved to the location that getNewFileLocation returns for the
                    ' workbook name prefixed with osxlsdocusername. This happens before
                    ' createsaveinfo, which still receives the original file path.
                    Dim bname As String = osxlsdocusername & objexcelgetobject.ActiveWorkbook.Name
                    Dim ftpfilepath As String = getNewFileLocation(bname, 1)
                    MoveBookToUserFolder(ftpfilepath)


                    ' The times and most other values are passed empty with service type "upload".
                    ' createsaveinfo's Excel branch replaces the empty times with the current
                    ' time.
                    createsaveinfo(responseString, objexcelgetobject.ActiveWorkbook.Name, filepath, "", "upload", "", "", "", "")
                    objexcelgetobject.StatusBar = My.Resources.commonresource.commonmsg_statusexcel
                Else
                    Showmsgwindow("Save the Workbook Locally", 1)
                End If

        Catch ex As Exception
            logthemessage("AddExcelWorkBook-Error:" & ex.StackTrace)
            logthemessage("AddExcelWorkBook-Error:" & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Logs out, then reloads the side pane for whichever host typeofobject names, passing an empty
    ''' author.
    ''' </summary>
    Private Sub ObdelixRibbonsignout_OnClick(ByVal sender As Object, ByVal control As ObroVik.MSO.IRibbonControl, ByVal pressed As Boolean) Handles ObdelixRibbonsignout.OnClick

        logoutroutine()


        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
            excelsidecontrolwindowload("")
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
            wordsidecontrolwindow("")
        ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
            powersidecontrolwindow("")
        End If

    End Sub


End Class
