' Refreshes the Excel side pane so it matches the active workbook, the login state and what the
' local XML stores say about that workbook. The one method first chooses panels from three facts:
' whether a workbook is open, whether it is saved to disk and whether gloginsuccess is set. It
' returns early when no one is logged in. It then looks the workbook up in mapzohoexcel.xml under
' oslogusername to get its book id, service type and shared type. The share grid is filled from
' share.xml when that file already has an entry for the book id; otherwise it is filled from a
' POST to the sheet server (XML reply) or the doc server (JSON reply read with Jayrock), and the
' reply is saved to share.xml so the next call reads the cache.
Imports ObroVik.MSO

Imports System.Xml
Imports System.Net
Imports System.Text
Imports System.IO
Imports Jayrock.Json
Imports Jayrock.Json.conversion

Partial Public Class AddinModule
    Inherits ObroVik.MSO.OBDELIXAddinModule

    ''' <summary>
    ''' Rebuilds the pane for whichever workbook Excel reports as active, working through
    ''' class-level state (custompanewindow, xmldom, xmlelem, conflictvalue, workbooksharetype,
    ''' workbookpermission, the server names and the ticket). The authorname argument is shown only
    ''' when the matched workbook is recorded as shared to the user. Every failure is caught here,
    ''' so the method never throws to its caller.
    ''' </summary>
    Public Sub excelsidecontrolwindowload(ByVal authorname As String)

        Dim xmlnodelistreadonly As XmlElement
        Dim xmlnodelistreadis As XmlElement
        ' Stays Nothing when no workbook entry matches the active workbook; share.xml lookups then
        ' compare against it as an empty string.
        Dim bookid As String
        ' Set to True when share.xml already holds a workbook element whose bookid attribute
        ' equals bookid; it decides whether shares come from that cache or from a server request.
        Dim zohocontinuefromdb As Boolean
        Dim users() As String
        Dim users2() As String
        ' Holds "zohosheet", "upload" or whatever the entry stores. A value that is neither, or
        ' Nothing, matches none of the four branches below, so no request is made and the grid is
        ' left as it was.
        Dim service_type As String
        Dim sharedtype As String
        Dim cnt As Integer
        Dim folderpath As String
        Dim i As Integer
        Dim xmlzohoelem As Xml.XmlElement
        Dim user As String
        Dim guser As String
        Dim utfencoding As Byte()
        Dim workbookelement As XmlElement
        Dim xmlzohochildelem1 As XmlElement
        Dim xmlnodelist1 As XmlNode

        Try
            Dim m_objexcelappt As Excel.Application
            ' GetObject with no path attaches to the Excel instance that is already running
            ' instead of starting one. If none is running it raises an error, which the outer
            ' Catch reports.
            m_objexcelappt = GetObject(, "Excel.Application")
            Dim chkstromailid As String = ""

            zohocontinuefromdb = False

            ' Local document used only for share.xml; the class-level xmldom is used for
            ' mapzohoexcel.xml and later for the server reply.
            Dim xmldoc As New XmlDocument
            '*******Find out whether the workbook already opened is present in local DB(XML)


            If m_objexcelappt.Workbooks.Count > 0 Then

                ' Full path used as the Location key in mapzohoexcel.xml. For example, Path
                ' "C:\Books" and Name "Q1.xls" give "C:\Books\Q1.xls". For an unsaved workbook
                ' Path is empty, so the key becomes "\Book1".
                folderpath = m_objexcelappt.ActiveWorkbook.Path & "\" & m_objexcelappt.ActiveWorkbook.Name

                ' Four cases of saved or unsaved and logged in or not. Both logged-in cases show
                ' the large recent-documents panel and go on to the lookup below. Both logged-out
                ' cases show the login panel and proxy link, then return.
                If m_objexcelappt.ActiveWorkbook.Path = "" And gloginsuccess Then


                    recentexceldocroutine("", "", "", "")

                    custompanewindow.Panellogininfo.Visible = False
                    custompanewindow.Panelshareinfo.Visible = False
                    custompanewindow.Panelworkbookinfo.Visible = False
                    custompanewindow.Panelrecentdoc.Visible = False
                    custompanewindow.Panelbigrecent.Visible = True
                    custompanewindow.Panel1.Visible = False
                    custompanewindow.Labellogout.Visible = True
                    ' The logout label's tooltip carries the logged-in user name, set in every
                    ' logged-in layout of this method.
                    custompanewindow.ToolTip1.SetToolTip(custompanewindow.Labellogout, gzohousername)
                    custompanewindow.Labelproxysettings.Visible = False

                ElseIf m_objexcelappt.ActiveWorkbook.Path = "" And Not gloginsuccess Then


                    custompanewindow.Panelworkbookinfo.Visible = False
                    custompanewindow.Panelrecentdoc.Visible = False
                    custompanewindow.Panelshareinfo.Visible = False
                    custompanewindow.Panelbigrecent.Visible = False
                    custompanewindow.Panellogininfo.Visible = True
                    custompanewindow.Panel1.Visible = False
                    custompanewindow.Labellogout.Visible = False

                    custompanewindow.Labelproxysettings.Visible = True


                    ' Returns before the progress bar is shown and before any local file is read,
                    ' so nothing below runs without a login.
                    Exit Sub

                ElseIf m_objexcelappt.ActiveWorkbook.Path <> "" And Not gloginsuccess Then


                    custompanewindow.Panelworkbookinfo.Visible = False
                    custompanewindow.Panelrecentdoc.Visible = False
                    custompanewindow.Panelshareinfo.Visible = False
                    custompanewindow.Panelbigrecent.Visible = False
                    custompanewindow.Panellogininfo.Visible = True
                    custompanewindow.Panel1.Visible = False
                    custompanewindow.Labellogout.Visible = False
                    custompanewindow.Labelproxysettings.Visible = True

                    Exit Sub
                ElseIf m_objexcelappt.ActiveWorkbook.Path <> "" And gloginsuccess Then

                    ' Same layout as the unsaved logged-in case; whether the workbook is saved
                    ' only matters for the Location key used in the lookup.
                    recentexceldocroutine("", "", "", "")

                    custompanewindow.Panellogininfo.Visible = False
                    custompanewindow.Panelshareinfo.Visible = False
                    custompanewindow.Panelworkbookinfo.Visible = False
                    custompanewindow.Panelrecentdoc.Visible = False
                    custompanewindow.Panelbigrecent.Visible = True
                    custompanewindow.Panel1.Visible = False
                    custompanewindow.Labellogout.Visible = True
                    custompanewindow.ToolTip1.SetToolTip(custompanewindow.Labellogout, gzohousername)
                    custompanewindow.Labelproxysettings.Visible = False


                End If
            Else
                'No excel file opened

                If gloginsuccess Then


                    ' No workbook open but logged in: the recent panel is shown and execution goes
                    ' on to the lookup, which reads ActiveWorkbook.
                    custompanewindow.Panelworkbookinfo.Visible = False
                    custompanewindow.Panelrecentdoc.Visible = False
                    custompanewindow.Panelshareinfo.Visible = False
                    custompanewindow.Panelbigrecent.Visible = True
                    custompanewindow.Panellogininfo.Visible = False
                    custompanewindow.Panel1.Visible = False
                    custompanewindow.Labellogout.Visible = True
                    custompanewindow.ToolTip1.SetToolTip(custompanewindow.Labellogout, gzohousername)
                    custompanewindow.Labelproxysettings.Visible = False

                Else

                    custompanewindow.Panelworkbookinfo.Visible = False
                    custompanewindow.Panelrecentdoc.Visible = False
                    custompanewindow.Panelshareinfo.Visible = False
                    custompanewindow.Panelbigrecent.Visible = False
                    custompanewindow.Panellogininfo.Visible = True
                    custompanewindow.Panel1.Visible = False
                    custompanewindow.Labellogout.Visible = False
                    custompanewindow.Labelproxysettings.Visible = True

                    ' Logged-out users get only the login panel; the lookup and the progress bar
                    ' are skipped.
                    Exit Sub

                End If

            End If


            ' The file paths below are built from oslogusername right after this call, so this
            ' call must come first.
            osxlsusernamepath()

            ' The whole lookup and share display depend on mapzohoexcel.xml existing. Without it,
            ' the panels chosen above stay as they are and only the progress bar is hidden at the
            ' end.
            If System.IO.File.Exists(oslogusername & "\mapzohoexcel.xml") Then
                ' Loads into the class-level xmldom. The sheet branch below replaces xmldom and
                ' xmlelem with the server reply, so code reading them after this call sees
                ' whichever was loaded last.
                xmldom.Load(oslogusername & "\mapzohoexcel.xml")

                xmlelem = xmldom.DocumentElement()


                ' Finds a workbook element whose book_name child equals the workbook name and
                ' whose Location attribute equals folderpath, for example workbook[book_name=
                ' "Q1.xls" and @Location="C:\Books\Q1.xls"]. XPath string equality is
                ' case-sensitive, unlike the CompareMethod.Text loop further down.
                If Not xmlelem.SelectSingleNode("workbook[book_name= """ & m_objexcelappt.ActiveWorkbook.Name & """ and @Location=""" & folderpath & """]") Is Nothing Then

                    ' SelectNodes(...).Item(0) returns the same first match that SelectSingleNode
                    ' just found.
                    workbookelement = xmlelem.SelectNodes("workbook[book_name= """ & m_objexcelappt.ActiveWorkbook.Name & """ and @Location=""" & folderpath & """]").Item(0)

                    ' A matched entry must have book_id, servicetype and sharedtype children. If
                    ' one is missing, InnerText is read on Nothing and the outer Catch takes over.
                    bookid = workbookelement.SelectSingleNode("book_id").InnerText
                    service_type = workbookelement.SelectSingleNode("servicetype").InnerText

                    sharedtype = workbookelement.SelectSingleNode("sharedtype").InnerText
                    ' Only the presence of a latetsversion child matters, not its content;
                    ' conflictvalue is left unchanged when neither lookup matches.
                    If Not workbookelement.SelectSingleNode("latetsversion") Is Nothing Then
                        conflictvalue = True
                    Else
                        conflictvalue = False
                    End If

                End If

                ' Second lookup for entries stored without the extension. Replace removes each
                ' ".xls", so "Q1.xls" is searched as "Q1". If both lookups match, this one runs
                ' last and its values win.
                If Not xmlelem.SelectSingleNode("workbook[book_name= """ & Trim(m_objexcelappt.ActiveWorkbook.Name).Replace(".xls", "") & """ and @Location=""" & folderpath & """]") Is Nothing Then

                    workbookelement = xmlelem.SelectNodes("workbook[book_name= """ & Trim(m_objexcelappt.ActiveWorkbook.Name).Replace(".xls", "") & """ and @Location=""" & folderpath & """]").Item(0)

                    bookid = workbookelement.SelectSingleNode("book_id").InnerText
                    ' Entries matched without the extension are treated as own "zohosheet"
                    ' workbooks; their stored servicetype and sharedtype are not read.
                    service_type = "zohosheet"

                    sharedtype = "False"

                End If


                ' Case-insensitive, so "false" and "FALSE" also count as own. Any other value
                ' counts as shared, including Nothing when neither lookup matched.
                If StrComp(sharedtype, "False", CompareMethod.Text) = 0 Then

                    custompanewindow.Labeldoctypevalue.Text = "Own WorkBook"
                    workbooksharetype = False

                Else

                    custompanewindow.Labeldoctypevalue.Text = "Shared to me"
                    workbooksharetype = True
                End If

                ' The bar starts at 0. The server branches raise it to 25, 50, 75 and 100 as they
                ' go, and it is hidden again after the branches or in the outer Catch.
                custompanewindow.ProgressBar1.Visible = True
                custompanewindow.ProgressBar1.Maximum = 100
                custompanewindow.ProgressBar1.Minimum = 0
                custompanewindow.ProgressBar1.Value = 0
                'Handle shared workbook to me permission
                For cnt = 0 To xmlelem.ChildNodes.Count - 1

                    ' Walks every child of the root and stops at the first one whose book_name and
                    ' Location both equal the active workbook, case-insensitively. Each child must
                    ' have a book_name child and a Location attribute, otherwise the outer Catch
                    ' takes over. The values read here overwrite bookid, service_type and
                    ' sharedtype from the XPath lookups.
                    If StrComp(m_objexcelappt.ActiveWorkbook.Name, xmlelem.ChildNodes(cnt).SelectSingleNode("book_name").InnerText, CompareMethod.Text) = 0 And StrComp(folderpath, xmlelem.ChildNodes(cnt).Attributes("Location").InnerText, CompareMethod.Text) = 0 Then

                        recentexceldocroutine("", "", "", "")
                        custompanewindow.Panelworkbookinfo.Visible = True
                        custompanewindow.Panelshareinfo.Visible = False
                        custompanewindow.Panellogininfo.Visible = False
                        custompanewindow.Panelbigrecent.Visible = False
                        custompanewindow.Panelrecentdoc.Visible = True
                        custompanewindow.Panel1.Visible = True
                        custompanewindow.Labellogout.Visible = True
                        custompanewindow.ToolTip1.SetToolTip(custompanewindow.Labellogout, gzohousername)
                        custompanewindow.Labelproxysettings.Visible = False
                        custompanewindow.Labelwbnamevalue.Text = ""
                        custompanewindow.Labelwbnamevalue.Text = xmlelem.ChildNodes(cnt).SelectSingleNode("book_name").InnerText()
                        custompanewindow.Labelauthorvalue.Text = gzohousername
                        ' bookid is taken again from the matched entry, so the share.xml search
                        ' and the server request below use the book found by this loop.
                        bookid = xmlelem.ChildNodes(cnt).SelectSingleNode("book_id").InnerText
                        service_type = xmlelem.ChildNodes(cnt).SelectSingleNode("servicetype").InnerText
                        sharedtype = xmlelem.ChildNodes(cnt).SelectSingleNode("sharedtype").InnerText

                        ' An own workbook shows Panel1 and keeps the logged-in user as author. A
                        ' shared one hides Panel1 and shows the authorname argument instead.
                        If StrComp(xmlelem.ChildNodes(cnt).SelectSingleNode("sharedtype").InnerText, "False", CompareMethod.Text) = 0 Then
                            custompanewindow.Panel1.Visible = True

                            workbooksharetype = False

                        Else
                            workbooksharetype = True
                            custompanewindow.Labelauthorvalue.Text = authorname
                            custompanewindow.Panel1.Visible = False

                        End If

                        ' permission is optional. When it is absent, workbookpermission and
                        ' Excel's status bar keep whatever an earlier call left. "false" in any
                        ' case marks the book read-only; any other text marks it writable.
                        If Not xmlelem.ChildNodes(cnt).SelectSingleNode("permission") Is Nothing Then
                            If StrComp(xmlelem.ChildNodes(cnt).SelectSingleNode("permission").InnerText, "false", CompareMethod.Text) = 0 Then
                                workbookpermission = False
                                ' The read-only notice goes to Excel's own status bar, not the
                                ' pane, so it stays while the workbook is active.
                                m_objexcelappt.StatusBar = "This is Readonly workBook"
                            Else
                                workbookpermission = True
                                m_objexcelappt.StatusBar = "" 'To overwrite previously set status bar

                            End If

                        End If

                        ' Only the first matching entry is used; later duplicates with the same
                        ' name and Location are ignored.
                        Exit For
                    ElseIf StrComp(m_objexcelappt.ActiveWorkbook.Name, xmlelem.ChildNodes(cnt).SelectSingleNode("book_name").InnerText & ".xls", CompareMethod.Text) = 0 And StrComp(folderpath, xmlelem.ChildNodes(cnt).Attributes("Location").InnerText, CompareMethod.Text) = 0 Then

                        custompanewindow.Labelwbnamevalue.Text = xmlelem.ChildNodes(cnt).SelectSingleNode("book_name").InnerText()
                        custompanewindow.Labelauthorvalue.Text = gzohousername
                        bookid = xmlelem.ChildNodes(cnt).SelectSingleNode("book_id").InnerText
                        recentexceldocroutine("", "", "", "")
                        custompanewindow.Panelworkbookinfo.Visible = True
                        custompanewindow.Panelshareinfo.Visible = False
                        custompanewindow.Panellogininfo.Visible = False
                        custompanewindow.Panelbigrecent.Visible = False
                        custompanewindow.Panelrecentdoc.Visible = True
                        custompanewindow.Panel1.Visible = True
                        custompanewindow.Labellogout.Visible = True
                        custompanewindow.ToolTip1.SetToolTip(custompanewindow.Labellogout, gzohousername)
                        custompanewindow.Labelproxysettings.Visible = False
                        ' As in the second XPath lookup, extension-less entries are forced to
                        ' service "zohosheet", owned by the user and writable by share type.
                        service_type = "zohosheet"

                        sharedtype = "False"
                        workbooksharetype = False

                        ' Same permission handling as the first branch: missing leaves the state
                        ' unchanged, "false" sets read-only and shows the status bar notice.
                        If Not xmlelem.ChildNodes(cnt).SelectSingleNode("permission") Is Nothing Then
                            If StrComp(xmlelem.ChildNodes(cnt).SelectSingleNode("permission").InnerText, "false", CompareMethod.Text) = 0 Then
                                workbookpermission = False
                                m_objexcelappt.StatusBar = "This is Readonly workBook"
                            Else
                                workbookpermission = True
                                m_objexcelappt.StatusBar = ""
                            End If

                        End If


                        Exit For
                    End If

                Next

                ' Creates share.xml with an empty sharexml root when it is missing, so the Load
                ' below always has a file to read. The path is oslogusername followed directly by
                ' "share.xml".
                If Not System.IO.File.Exists(oslogusername & "share.xml") Then
                    xmldoc.LoadXml("<sharexml></sharexml>")


                    xmldoc.Save(oslogusername & "share.xml")

                End If

                xmldoc.Load(oslogusername & "share.xml")

                xmlzohoelem = xmldoc.DocumentElement
                ' The cache counts as a hit when any root child's bookid attribute equals bookid,
                ' case-insensitively. Every child must carry a bookid attribute, otherwise reading
                ' it fails into the outer Catch.
                For i = 0 To xmlzohoelem.ChildNodes.Count - 1

                    If StrComp(xmlzohoelem.ChildNodes(i).Attributes("bookid").InnerText, bookid, CompareMethod.Text) = 0 Then

                        zohocontinuefromdb = True

                        Exit For

                    End If

                Next
                ' Shares are shown only for own workbooks (sharedtype "False") while logged in.
                ' The service type picks the server and the cache flag picks cache or network,
                ' giving four branches. Shared-to-me workbooks skip all of them, so the grid is
                ' neither cleared nor filled.
                If StrComp(service_type, "zohosheet", CompareMethod.Text) = 0 And StrComp(sharedtype, "False", CompareMethod.Text) = 0 And gloginsuccess = True And zohocontinuefromdb = False Then

                    ' UTF-8 of an empty string is zero bytes, so the POST has no body and
                    ' ContentLength 0. All parameters travel in the query string.
                    utfencoding = System.Text.Encoding.UTF8.GetBytes("")
                    custompanewindow.ProgressBar1.Value = 25


                    ' The server name is joined directly to "api/private/xml/share/", so it must
                    ' end with "/". The book id goes in the path, and the API key and ticket go in
                    ' the query.
                    Dim request1 As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(gEvdezaSheetServerName & "api/private/xml/share/" & bookid & "?apikey=" & APIKEY & "&ticket=" & gEvdezaTicketId), System.Net.HttpWebRequest)

                    With request1
                        ' With redirects off, a redirect reply is returned to this code as it is
                        ' instead of being followed.
                        .AllowAutoRedirect = False
                        .KeepAlive = False
                        .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"

                        .Accept = "*/*"

                        .Method = "POST"

                        ' The request goes through cproxy only when proxypresent is set; otherwise
                        ' the default proxy handling of WebRequest applies.
                        If proxypresent Then
                            .Proxy = cproxy

                        End If
                        ' ContentType and ContentLength have to be set before GetRequestStream
                        ' below; after that the headers are already sent.
                        .ContentType = "application/x-www-form-urlencoded"

                        .ContentLength = utfencoding.Length()
                        .Headers.Add("Translate", "f")
                        .Headers.Add("Brief", "t")

                    End With

                    ' Opening the request stream starts the request. The zero-byte write and Close
                    ' finish the body, and Finally disposes the stream even if Write throws.
                    Dim newStream11 As Stream = request1.GetRequestStream()

                    '  Send the data.
                    Try
                        newStream11.Write(utfencoding, 0, utfencoding.Length)

                        newStream11.Flush()
                        newStream11.Close()


                    Finally

                        If Not newStream11 Is Nothing Then
                            newStream11.Dispose()

                        End If

                    End Try

                    ' GetResponse lies outside the inner Try. A network failure or an error status
                    ' throws to the outer Catch, which leaves share.xml and the grid untouched.
                    Dim response4 As System.Net.HttpWebResponse = CType(request1.GetResponse, System.Net.HttpWebResponse)

                    Dim reader4 As New StreamReader(response4.GetResponseStream)

                    ' The whole reply is read as text before the response is closed, so parsing
                    ' below does not depend on the open connection.
                    Dim strsharedetails As String = reader4.ReadToEnd
                    response4.Close()

                    ' A fresh document replaces the class-level xmldom. With XmlResolver set to
                    ' Nothing, external DTDs or entities named in the reply are not fetched while
                    ' loading.
                    xmldom = New XmlDocument
                    xmldom.XmlResolver = Nothing

                    Try
                        xmldom.LoadXml(strsharedetails)

                        xmlelem = xmldom.DocumentElement

                        ' The grid is cleared only after the reply has parsed, so a malformed
                        ' reply leaves the previous rows on screen.
                        custompanewindow.DataGridView1.Rows.Clear()

                        ' Inside this branch the cache flag is always False, so a new workbook
                        ' element with bookid and bookname attributes is always appended under the
                        ' sharexml root. Every listed user is then added under it.
                        If Not zohocontinuefromdb Then
                            xmlzohochildelem1 = xmldoc.CreateElement("workbook")
                            xmlzohochildelem1.SetAttribute("bookid", bookid)
                            xmlzohochildelem1.SetAttribute("bookname", m_objexcelappt.ActiveWorkbook.Name)
                            xmlnodelist1 = xmlzohoelem.AppendChild(xmlzohochildelem1)

                        End If
                        custompanewindow.ProgressBar1.Value = 25
                        ' The reply's root must have a first child holding repeated ReadOnly and
                        ' ReadWrite elements, each with a comma-separated sharedUsers. The loop
                        ' pairs the cnt-th ReadOnly with the cnt-th ReadWrite, so there must be at
                        ' least as many ReadWrite elements as ReadOnly ones, or the inner Catch
                        ' takes over.
                        For cnt = 0 To xmlelem.FirstChild.SelectNodes("ReadOnly").Count - 1


                            xmlnodelistreadonly = xmlelem.FirstChild.SelectNodes("ReadOnly").Item(cnt)


                            ' Split keeps empty pieces. For example, "a,b," gives "a", "b" and "",
                            ' and the empty one is skipped by the test below.
                            users = Split(xmlnodelistreadonly.SelectSingleNode("sharedUsers").InnerText, ",")

                            'Adding hierarchy to the view
                            For i = 0 To users.Length - 1

                                If Not users(i) = "" Then
                                    ' Each row holds the user icon, the user, the access level
                                    ' text, a delete icon, the bookid and the service name, so
                                    ' every row records which book and service it belongs to.
                                    custompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, users(i), "ReadOnly", My.Resources.zohoplugin.delete_icon, bookid, "zohosheet")
                                    If Not zohocontinuefromdb Then
                                        ' The cache branch later reads users back from child
                                        ' elements named readonly and readwriteuser, the same tag
                                        ' names passed to AddChild here.
                                        AddChild(xmldoc, xmlzohochildelem1, "readonly", users(i))

                                    End If
                                End If


                            Next
                            custompanewindow.ProgressBar1.Value = 50
                            ' The ReadWrite element is looked up by the same index as the ReadOnly
                            ' one.
                            xmlnodelistreadis = xmlelem.FirstChild.SelectNodes("ReadWrite").Item(cnt)


                            users2 = Split(xmlnodelistreadis.SelectSingleNode("sharedUsers").InnerText, ",")

                            'Adding hierarchy to the view
                            For i = 0 To users2.Length - 1

                                If Not users2(i) = "" Then
                                    custompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, users2(i), "ReadWrite", My.Resources.zohoplugin.delete_icon, bookid, "zohosheet")
                                    If Not zohocontinuefromdb Then
                                        AddChild(xmldoc, xmlzohochildelem1, "readwriteuser", users2(i))


                                    End If


                                End If


                            Next

                            custompanewindow.ProgressBar1.Value = 75
                            ' Panels switch to the share view only once at least one row exists. A
                            ' book with no shared users keeps the layout chosen earlier, with the
                            ' share panel as it was.
                            If custompanewindow.DataGridView1.Rows.Count > 0 Then


                                custompanewindow.Labeladdzoho.Visible = False

                                recentexceldocroutine("", "", "", "")

                                custompanewindow.Panelworkbookinfo.Visible = True
                                custompanewindow.Panellogininfo.Visible = False
                                custompanewindow.Panelbigrecent.Visible = False
                                custompanewindow.Panelrecentdoc.Visible = True
                                custompanewindow.Panelshareinfo.Visible = True
                                custompanewindow.Panel1.Visible = True
                                custompanewindow.Labellogout.Visible = True
                                custompanewindow.ToolTip1.SetToolTip(custompanewindow.Labellogout, gzohousername)
                                custompanewindow.Labelproxysettings.Visible = False
                            End If
                        Next
                        ' The cache is written only after every user has been appended. An
                        ' exception earlier in this Try leaves share.xml without the book, so the
                        ' next call asks the server again.
                        If Not zohocontinuefromdb Then

                            xmldoc.Save(oslogusername & "share.xml")


                        End If
                        custompanewindow.ProgressBar1.Value = 100

                    Catch ex As System.Exception


                        ' Errors here are shown only at log level "Info"; at other levels the bar
                        ' stops wherever it was and is hidden after the branches.
                        If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                            Showmsgwindow("Excel side bar control:" + ex.Message, 1)
                            Showmsgwindow("Excel side bar control" + ex.StackTrace, 1)

                        End If

                    End Try
                ElseIf StrComp(service_type, "zohosheet", CompareMethod.Text) = 0 And StrComp(sharedtype, "False", CompareMethod.Text) = 0 And gloginsuccess = True And zohocontinuefromdb = True Then
                    ' Cache path: the grid is rebuilt from share.xml with no network call, so the
                    ' progress bar stays at 0 until it is hidden. This branch has no inner Try, so
                    ' its errors go to the outer Catch.
                    custompanewindow.DataGridView1.Rows.Clear()
                    If Not System.IO.File.Exists(oslogusername & "share.xml") Then
                        xmldoc.LoadXml("<sharexml></sharexml>")


                        xmldoc.Save(oslogusername & "share.xml")

                    End If

                    xmldoc.Load(oslogusername & "share.xml")

                    xmlzohoelem = xmldoc.DocumentElement

                    ' Every workbook element with a matching bookid adds rows, so duplicate cache
                    ' entries list their users again. All readonly users are listed before
                    ' readwriteuser users.
                    For i = 0 To xmlzohoelem.ChildNodes.Count - 1
                        If StrComp(xmlzohoelem.ChildNodes(i).Attributes("bookid").InnerText, bookid, CompareMethod.Text) = 0 Then
                            For j = 0 To xmlzohoelem.ChildNodes(i).SelectNodes("readonly").Count - 1
                                user = xmlzohoelem.ChildNodes(i).SelectNodes("readonly").Item(j).InnerText
                                custompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, user, "ReadOnly", My.Resources.zohoplugin.delete_icon, bookid, "zohosheet")

                                ' Only the share panel is made visible here; the other panels keep
                                ' the layout set by the workbook loop.
                                custompanewindow.Panelshareinfo.Visible = True
                            Next


                            For j = 0 To xmlzohoelem.ChildNodes(i).SelectNodes("readwriteuser").Count - 1
                                guser = xmlzohoelem.ChildNodes(i).SelectNodes("readwriteuser").Item(j).InnerText
                                custompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, guser, "ReadWrite", My.Resources.zohoplugin.delete_icon, bookid, "zohosheet")


                                custompanewindow.Panelshareinfo.Visible = True
                            Next
                        End If


                    Next

                ElseIf StrComp(service_type, "upload", CompareMethod.Text) = 0 And StrComp(sharedtype, "False", CompareMethod.Text) = 0 And gloginsuccess = True And zohocontinuefromdb = False Then

                    ' The upload branch asks the doc server's JSON endpoint, passing the book id
                    ' as docId plus the ticket. Unlike the sheet request, it sends no API key.
                    utfencoding = System.Text.Encoding.UTF8.GetBytes("")
                    custompanewindow.ProgressBar1.Value = 25
                    ' As with the sheet server, gEvdezaDocServerName must end with "/" because the
                    ' API path is joined directly to it.
                    Dim request2 As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(gEvdezaDocServerName & "api/private/json/list/sharedDetails?docId=" & bookid & "&ticket=" & gEvdezaTicketId), System.Net.HttpWebRequest)
                    With request2
                        .AllowAutoRedirect = False
                        .KeepAlive = False
                        .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"

                        .Accept = "*/*"

                        .Method = "POST"
                        If proxypresent Then
                            .Proxy = cproxy

                        End If
                        .ContentType = "application/x-www-form-urlencoded"

                        .ContentLength = utfencoding.Length()
                        .Headers.Add("Translate", "f")
                        .Headers.Add("Brief", "t")

                    End With
                    ' Send the request to the server.
                    Dim newStream5 As Stream = request2.GetRequestStream()

                    '  Send the data.
                    Try
                        newStream5.Write(utfencoding, 0, utfencoding.Length)

                        newStream5.Flush()
                        newStream5.Close()


                    Finally

                        If Not newStream5 Is Nothing Then
                            newStream5.Dispose()

                        End If

                    End Try

                    ' As in the sheet branch, a failed request throws here to the outer Catch
                    ' before the inner Try is reached.
                    Dim response As System.Net.HttpWebResponse = CType(request2.GetResponse, System.Net.HttpWebResponse)

                    Dim reader As New StreamReader(response.GetResponseStream)

                    ' Here the grid is cleared as soon as the reply arrives, before parsing, so a
                    ' malformed JSON reply leaves it empty.
                    custompanewindow.DataGridView1.Rows.Clear()

                    chkstromailid = ""
                    Dim responseX As String = reader.ReadToEnd
                    response.Close()
                    Try
                        ' The reply must contain response, then result, then the ReadOnly,
                        ' ReadWrite and coOwner groups, each with sharedEmails and sharedUsers. A
                        ' missing level makes the chained late-bound lookup fail, and the inner
                        ' Catch handles it before share.xml is saved.
                        Dim jsondc As Jayrock.Json.JsonObject = Jayrock.Json.Conversion.JsonConvert.Import(responseX)
                        ' As in the sheet branch, the flag is always False here, so a new cache
                        ' element is always created for this book.
                        If Not zohocontinuefromdb Then
                            xmlzohochildelem1 = xmldoc.CreateElement("workbook")
                            xmlzohochildelem1.SetAttribute("bookid", bookid)
                            xmlzohochildelem1.SetAttribute("bookname", m_objexcelappt.ActiveWorkbook.Name)
                            xmlnodelist1 = xmlzohoelem.AppendChild(xmlzohochildelem1)
                        End If

                        ' Adding readonly emails
                        If jsondc("response")("result")("ReadOnly")("sharedEmails").ToString <> "" Then

                            ' Emails and user names go into the same grid column and the same
                            ' cache tag. For example, ReadOnly sharedEmails "a,b" and sharedUsers
                            ' "c" give three ReadOnly rows and three readonly cache children.
                            users = Split(jsondc("response")("result")("ReadOnly")("sharedEmails").ToString, ",")

                            'Adding hierarchy to the view
                            For i = 0 To users.Length - 1

                                If Not users(i) = "" Then
                                    custompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, users(i), "ReadOnly", My.Resources.zohoplugin.delete_icon, bookid, "upload")
                                    If Not zohocontinuefromdb Then
                                        AddChild(xmldoc, xmlzohochildelem1, "readonly", users(i))

                                    End If


                                End If


                            Next
                            ' The bar moves to 50 after any list that was present and stays there
                            ' until the save below sets 75.
                            custompanewindow.ProgressBar1.Value = 50

                        End If
                        'Adding readonly users 
                        If jsondc("response")("result")("ReadOnly")("sharedUsers").ToString <> "" Then

                            users = Split(jsondc("response")("result")("ReadOnly")("sharedUsers").ToString, ",")

                            'Adding hierarchy to the view
                            For i = 0 To users.Length - 1

                                If Not users(i) = "" Then
                                    custompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, users(i), "ReadOnly", My.Resources.zohoplugin.delete_icon, bookid, "upload")

                                    If Not zohocontinuefromdb Then
                                        AddChild(xmldoc, xmlzohochildelem1, "readonly", users(i))

                                    End If

                                End If


                            Next
                            custompanewindow.ProgressBar1.Value = 50


                        End If


                        'Adding ReadWrite emails
                        If jsondc("response")("result")("ReadWrite")("sharedEmails").ToString <> "" Then

                            ' ReadWrite emails are handled like ReadOnly ones but stored under
                            ' readwriteuser, which the cache branch reads back as "ReadWrite"
                            ' rows.
                            users2 = Split(jsondc("response")("result")("ReadWrite")("sharedEmails").ToString, ",")

                            'Adding hierarchy to the view
                            For i = 0 To users2.Length - 1

                                If Not users2(i) = "" Then
                                    custompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, users2(i), "ReadWrite", My.Resources.zohoplugin.delete_icon, bookid, "upload")

                                    If Not zohocontinuefromdb Then
                                        AddChild(xmldoc, xmlzohochildelem1, "readwriteuser", users2(i))


                                    End If


                                End If


                            Next
                            custompanewindow.ProgressBar1.Value = 50
                        End If

                        'Adding ReadWrite users
                        If jsondc("response")("result")("ReadWrite")("sharedUsers").ToString <> "" Then

                            users2 = Split(jsondc("response")("result")("ReadWrite")("sharedUsers").ToString, ",")

                            'Adding hierarchy to the view
                            For i = 0 To users2.Length - 1

                                If Not users2(i) = "" Then
                                    custompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, users2(i), "ReadWrite", My.Resources.zohoplugin.delete_icon, bookid, "upload")
                                    If Not zohocontinuefromdb Then
                                        AddChild(xmldoc, xmlzohochildelem1, "readwriteuser", users2(i))
                                    End If

                                End If


                            Next
                            custompanewindow.ProgressBar1.Value = 50

                        End If


                        'Adding Coowner
                        If jsondc("response")("result")("coOwner")("sharedEmails").ToString <> "" Then

                            users = Split(jsondc("response")("result")("coOwner")("sharedEmails").ToString, ",")

                            For i = 0 To users.Length - 1
                            Next
                            custompanewindow.ProgressBar1.Value = 50
                        End If
                        If jsondc("response")("result")("coOwner")("sharedUsers").ToString <> "" Then

                            users = Split(jsondc("response")("result")("coOwner")("sharedUsers").ToString, ",")

                            For i = 0 To users.Length - 1
                            Next

                            custompanewindow.ProgressBar1.Value = 50
                        End If


                        ' Saved before the panels switch. An exception while reading any group
                        ' above leaves share.xml without this book, so the next call requests it
                        ' again.
                        If Not zohocontinuefromdb Then


                            xmldoc.Save(oslogusername & "share.xml")

                        End If

                        custompanewindow.ProgressBar1.Value = 75
                        ' As in the sheet branch, the share layout appears only when at least one
                        ' row was added.
                        If custompanewindow.DataGridView1.Rows.Count > 0 Then


                            custompanewindow.Labeladdzoho.Visible = False

                            recentexceldocroutine("", "", "", "")

                            custompanewindow.Panelworkbookinfo.Visible = True
                            custompanewindow.Panellogininfo.Visible = False
                            custompanewindow.Panelbigrecent.Visible = False
                            custompanewindow.Panelrecentdoc.Visible = True
                            custompanewindow.Panelshareinfo.Visible = True
                            custompanewindow.Panel1.Visible = True
                            custompanewindow.Labellogout.Visible = True
                            custompanewindow.ToolTip1.SetToolTip(custompanewindow.Labellogout, gzohousername)
                            custompanewindow.Labelproxysettings.Visible = False
                        End If
                        custompanewindow.ProgressBar1.Value = 100

                    Catch ex As System.Exception


                        ' Failures are shown only at log level "Info", with logger.WarningMessage
                        ' as the message level.
                        If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                            Showmsgwindow("Excel sidebar window error:" + ex.Message, logger.WarningMessage)
                            Showmsgwindow("Excel sidebar window error:" + ex.StackTrace, logger.WarningMessage)

                        End If


                    End Try
                ElseIf StrComp(service_type, "upload", CompareMethod.Text) = 0 And StrComp(sharedtype, "False", CompareMethod.Text) = 0 And gloginsuccess = True And zohocontinuefromdb = True Then
                    ' Cache path for uploaded documents, wrapped in its own Try so that a
                    ' malformed share.xml is reported here instead of by the outer Catch.
                    Try
                        custompanewindow.DataGridView1.Rows.Clear()

                        If Not System.IO.File.Exists(oslogusername & "share.xml") Then
                            xmldoc.LoadXml("<sharexml></sharexml>")


                            xmldoc.Save(oslogusername & "share.xml")

                        End If

                        xmldoc.Load(oslogusername & "share.xml")

                        xmlzohoelem = xmldoc.DocumentElement

                        ' Rows are rebuilt exactly as in the sheet cache branch, but each row is
                        ' tagged "upload" so it records the service it came from.
                        For i = 0 To xmlzohoelem.ChildNodes.Count - 1
                            If StrComp(xmlzohoelem.ChildNodes(i).Attributes("bookid").InnerText, bookid, CompareMethod.Text) = 0 Then


                                For j = 0 To xmlzohoelem.ChildNodes(i).SelectNodes("readonly").Count - 1
                                    user = xmlzohoelem.ChildNodes(i).SelectNodes("readonly").Item(j).InnerText
                                    custompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, user, "ReadOnly", My.Resources.zohoplugin.delete_icon, bookid, "upload")

                                    custompanewindow.Panelshareinfo.Visible = True
                                Next


                                For j = 0 To xmlzohoelem.ChildNodes(i).SelectNodes("readwriteuser").Count - 1
                                    guser = xmlzohoelem.ChildNodes(i).SelectNodes("readwriteuser").Item(j).InnerText
                                    custompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, guser, "ReadWrite", My.Resources.zohoplugin.delete_icon, bookid, "upload")


                                    custompanewindow.Panelshareinfo.Visible = True
                                Next

                            End If

                        Next


                    Catch ex As System.Exception


                        ' As in the other handlers, nothing is shown unless gEvdezaLogLevel is
                        ' "Info".
                        If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                            Showmsgwindow("Error excelsidecontrolwindow " + ex.Message, logger.WarningMessage)
                            Showmsgwindow("Error excelsidecontrolwindow " + ex.StackTrace, logger.WarningMessage)

                        End If


                    End Try

                End If


            End If

            ' Reached after every branch that returns normally, including when mapzohoexcel.xml is
            ' missing. The early Exit Sub paths never showed the bar.
            custompanewindow.ProgressBar1.Visible = False

        Catch ex As System.Exception

            ' Errors are shown only at log level "Info"; at any other level they are swallowed
            ' silently. The progress bar is hidden either way.
            If Not custompanewindow Is Nothing Then custompanewindow.ProgressBar1.Visible = False
            ' The two messages carry the message and the stack trace separately.
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow("Excel sidecontrol window:" + ex.Message, 1)
                Showmsgwindow("Excel sidecontrol window:" + ex.StackTrace, 1)

            End If


        End Try
    End Sub
End Class
