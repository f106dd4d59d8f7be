' Refreshes the Word task pane to match login state and the active document, and shows who the
' document is shared with. It attaches to the running Word instance, then picks one panel layout:
' login only, recent documents only, or document info, found by matching the active document's
' name against entries in a per-user mapping XML. For a matched own document it fills
' DataGridView1 with shared users. On the first lookup for a document id the list comes from a web
' request and is written to share.xml; later lookups for that id read share.xml and skip the
' network. The shared fields xmldom, xmlelem, documentpermission and documentsharetype are
' overwritten along the way, and every failure ends in a catch that shows a message only when the
' log level is "Info".
Imports System.ComponentModel
Imports System.Net
Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Net.Mail
Imports Microsoft.Win32
Imports VB = Microsoft.VisualBasic

Imports ObroVik.MSO
Imports ObroVik.XL
Imports ObroVik.WD
Imports ObroVik.PP
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Partial Public Class AddinModule
    Inherits ObroVik.MSO.OBDELIXAddinModule

    ''' <summary>
    ''' authorname is used only when the matched mapping entry marks the document as shared, where
    ''' it replaces the logged-in user in the author label.
    ''' </summary>
    Public Sub wordsidecontrolwindow(ByVal authorname As String)
        Try
            Dim firstcommaposition As Integer
            Dim firstoccurrence As Boolean = False
            Dim handlerror As String
            Dim bookid, servicetype, sharedtype As String
            Dim xmlxlsnode1 As Xml.XmlElement
            Dim tempbooknode1 As XmlNode
            Dim i As Integer

            Dim xmldoc As New XmlDocument()
            Dim bookname As String
            Dim ObjMSOWord As Word.Application
            ' GetObject with no path attaches to the already running Word instance; if none is
            ' running it raises an error that the outer catch handles.
            ObjMSOWord = GetObject(, "Word.Application")
            Dim reply As String = ""

            ' The grid and name labels are cleared first so a layout chosen below never shows
            ' values left from the previous document.
            wordcustompanewindow.DataGridView2.Rows.Clear()
            wordcustompanewindow.Labelwbnamevalue.Text = ""
            wordcustompanewindow.Labelauthorvalue.Text = ""
            ' Not logged in: only the login panel and the proxy settings link stay visible, and
            ' nothing else is read.
            If Not gloginsuccess Then
                wordcustompanewindow.Panelworkbookinfo.Visible = False
                wordcustompanewindow.Panelrecentdoc.Visible = False
                wordcustompanewindow.Panelshareinfo.Visible = False
                wordcustompanewindow.Panellogininfo.Visible = True
                wordcustompanewindow.Panelbigrecent.Visible = False
                wordcustompanewindow.Panel1.Visible = False
                wordcustompanewindow.Labellogout.Visible = False
                wordcustompanewindow.Labelproxysettings.Visible = True
                Exit Sub
            End If

            ' With no document open there is no ActiveDocument to query, so the pane shows the
            ' large recent list and stops here.
            If gloginsuccess And ObjMSOWord.Documents.Count < 1 Then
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
                Exit Sub
            End If

            If gloginsuccess = True Then
                ' At least one document is open here, so ActiveDocument is available. An empty
                ' Path means it has never been saved, so it has no name on disk to match against
                ' the mapping file.
                If ObjMSOWord.ActiveDocument.Path = "" Then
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

                    ' Unsaved documents are always treated as editable.
                    documentpermission = True

                    Exit Sub
                End If

                ' A saved document starts on the recent view, editable, and switches to the info
                ' view only if a mapping entry matches. A saved document without a match leaves
                ' documentsharetype at its previous value.
                If ObjMSOWord.ActiveDocument.Path <> "" Then
                    documentpermission = True
                    recentworddocroutine("", "", "", "")
                    wordcustompanewindow.Panelworkbookinfo.Visible = False
                    wordcustompanewindow.Panelrecentdoc.Visible = False
                    wordcustompanewindow.Panelshareinfo.Visible = False
                    wordcustompanewindow.Panellogininfo.Visible = False
                    wordcustompanewindow.Panelbigrecent.Visible = True
                    wordcustompanewindow.Panel1.Visible = False
                    wordcustompanewindow.Labellogout.Visible = True
                    wordcustompanewindow.ToolTip1.SetToolTip(wordcustompanewindow.Labellogout, gzohousername)
                    wordcustompanewindow.Labelproxysettings.Visible = False

                End If


                ' Without the mapping file the pane keeps the recent layout set above, and the
                ' whole share lookup below is skipped.
                If IO.File.Exists(oslogusername & "\mapzohoword.xml") Then
                    xmldom.Load(oslogusername & "\mapzohoword.xml")
                    xmlelem = xmldom.DocumentElement
                    ' Entries are checked in file order and the first match ends the loop through
                    ' Exit For, so a duplicate document_name later in the file is ignored.
                    For j As Integer = 0 To xmlelem.ChildNodes.Count - 1

                        ' Case-insensitive comparison of the Word file name with document_name.
                        ' Every entry must have a document_name child, otherwise InnerText on
                        ' Nothing throws and the outer catch hides the pane update.
                        If StrComp(ObjMSOWord.ActiveDocument.Name, xmlelem.ChildNodes(j).SelectSingleNode("document_name").InnerText, CompareMethod.Text) = 0 Then
                            wordcustompanewindow.Panelworkbookinfo.Visible = True
                            wordcustompanewindow.Panelrecentdoc.Visible = True
                            wordcustompanewindow.Panelshareinfo.Visible = False
                            wordcustompanewindow.Panellogininfo.Visible = False
                            wordcustompanewindow.Panelbigrecent.Visible = False
                            wordcustompanewindow.Panel1.Visible = True
                            wordcustompanewindow.Labellogout.Visible = True
                            wordcustompanewindow.ToolTip1.SetToolTip(wordcustompanewindow.Labellogout, gzohousername)
                            wordcustompanewindow.Labelproxysettings.Visible = False
                            wordcustompanewindow.Labelwbnamevalue.Text = ""
                            wordcustompanewindow.Labelwbnamevalue.Text = xmlelem.ChildNodes(j).SelectSingleNode("document_name").InnerText
                            wordcustompanewindow.Labelauthorvalue.Text = gzohousername

                            ' Only the text "false" in any letter case makes the document
                            ' read-only. In this branch permission must exist, while the URL
                            ' branch below treats it as optional.
                            If StrComp(xmlelem.ChildNodes(j).SelectSingleNode("permission").InnerText, "false", CompareMethod.Text) = 0 Then
                                documentsharetype = False
                                documentpermission = False
                                ObjMSOWord.StatusBar = "This is Readonly Document"
                            Else
                                documentsharetype = True
                                documentpermission = True

                                ObjMSOWord.StatusBar = ""
                            End If

                            bookid = xmlelem.ChildNodes(j).SelectSingleNode("document_id").InnerText
                            servicetype = xmlelem.ChildNodes(j).SelectSingleNode("servicetype").InnerText
                            sharedtype = xmlelem.ChildNodes(j).SelectSingleNode("sharedtype").InnerText
                            ' sharedtype decides the final documentsharetype and overrides the
                            ' value set from permission. Example: permission "true" with
                            ' sharedtype "False" ends with documentpermission True and
                            ' documentsharetype False.
                            If StrComp(sharedtype, "False", CompareMethod.Text) = 0 Then
                                wordcustompanewindow.Labeldoctypevalue.Text = "Own Document"
                                wordcustompanewindow.Panel1.Visible = True
                                documentsharetype = False
                            Else
                                wordcustompanewindow.Labeldoctypevalue.Text = "Shared to me"
                                wordcustompanewindow.Labelauthorvalue.Text = authorname
                                wordcustompanewindow.Panel1.Visible = False
                                documentsharetype = True
                            End If
                            recentworddocroutine("", "", "", "")
                            wordcustompanewindow.Panelworkbookinfo.Visible = True
                            wordcustompanewindow.Panelrecentdoc.Visible = True
                            wordcustompanewindow.Panellogininfo.Visible = False
                            wordcustompanewindow.Panelshareinfo.Visible = False
                            wordcustompanewindow.Panelbigrecent.Visible = False
                            wordcustompanewindow.Labellogout.Visible = True
                            wordcustompanewindow.ToolTip1.SetToolTip(wordcustompanewindow.Labellogout, gzohousername)
                            wordcustompanewindow.Labelproxysettings.Visible = False
                            Dim currenttime As New DateTime(1970, 1, 1)
                            Exit For

                        ElseIf xmlelem.ChildNodes(j).SelectSingleNode("document_name_url") IsNot Nothing Then
                            ' ".doc" is appended before comparing. Example: document_name_url
                            ' "Report" matches an active document named "report.doc", but not
                            ' "Report.docx".
                            If StrComp(ObjMSOWord.ActiveDocument.Name, Trim(xmlelem.ChildNodes(j).SelectSingleNode("document_name_url").InnerText & ".doc"), CompareMethod.Text) = 0 Then

                                wordcustompanewindow.Labelwbnamevalue.Text = ""
                                wordcustompanewindow.Labelwbnamevalue.Text = xmlelem.ChildNodes(j).SelectSingleNode("document_name").InnerText
                                wordcustompanewindow.Labelauthorvalue.Text = gzohousername
                                bookid = xmlelem.ChildNodes(j).SelectSingleNode("document_id").InnerText
                                ' Entries matched by URL name are fixed to service "zw" and not
                                ' shared, which routes them into the zw branches of the share
                                ' lookup below.
                                servicetype = "zw"
                                sharedtype = "False"

                                If StrComp(sharedtype, "False", CompareMethod.Text) = 0 Then
                                    wordcustompanewindow.Labeldoctypevalue.Text = "Own Document"
                                    ' Labelinviteusertop is made visible only on this URL-matched
                                    ' path.
                                    wordcustompanewindow.Labelinviteusertop.Visible = True
                                    wordcustompanewindow.Panel1.Visible = True
                                Else
                                    wordcustompanewindow.Labeldoctypevalue.Text = "Shared to me"
                                    wordcustompanewindow.Panel1.Visible = False
                                End If
                                ' handle permission
                                If xmlelem.ChildNodes(j).SelectSingleNode("permission") IsNot Nothing Then
                                    If StrComp(xmlelem.ChildNodes(j).SelectSingleNode("permission").InnerText, "false", CompareMethod.Text) = 0 Then
                                        documentpermission = False
                                    Else
                                        documentpermission = True
                                    End If
                                End If
                                'validation correction for secondtime uploading failure
                                recentworddocroutine("", "", "", "")
                                wordcustompanewindow.Panelworkbookinfo.Visible = True
                                wordcustompanewindow.Panelrecentdoc.Visible = True
                                wordcustompanewindow.Panelshareinfo.Visible = False
                                wordcustompanewindow.Panellogininfo.Visible = False
                                wordcustompanewindow.Panelbigrecent.Visible = False
                                wordcustompanewindow.Labellogout.Visible = True
                                wordcustompanewindow.ToolTip1.SetToolTip(wordcustompanewindow.Labellogout, gzohousername)
                                wordcustompanewindow.Labelproxysettings.Visible = False
                                Dim currenttime1 As New DateTime(1970, 1, 1)
                                Exit For
                            End If

                        End If

                    Next
                    ' share.xml is created with an empty root when missing, so the Load that
                    ' follows does not fail on a first run.
                    If Not IO.File.Exists(oslogusername & "share.xml") Then
                        xmldoc.LoadXml("<sharexml></sharexml>")
                        xmldoc.Save(oslogusername & "share.xml")
                    End If
                    xmldoc.Load(oslogusername & "share.xml")
                    Dim temppermission As String
                    Dim updatelogoutelem As XmlElement
                    updatelogoutelem = xmldoc.DocumentElement
                    ' share.xml holds one workbook element per document id already fetched.
                    ' Finding bookid here sets firstoccurrence and selects the cached branches
                    ' below. Every child of the root must carry a bookid attribute, or the lookup
                    ' throws.
                    For updatelogoutloop As Integer = 0 To updatelogoutelem.ChildNodes.Count - 1
                        If StrComp(updatelogoutelem.ChildNodes(updatelogoutloop).Attributes("bookid").InnerText, bookid, CompareMethod.Text) = 0 Then
                            firstoccurrence = True
                            Exit For
                        End If
                    Next
                    ' One of four cases is chosen from servicetype (zw or upload) and whether
                    ' bookid is already cached, always for own documents only. A document whose
                    ' sharedtype is not "False" matches none of them and gets no share list.
                    If StrComp(servicetype, "zw", CompareMethod.Text) = 0 And StrComp(sharedtype, "False", CompareMethod.Text) = 0 And gloginsuccess And firstoccurrence = False Then
                        ' store the firstoccurence information of evdeza saved document
                        Dim sendData As Byte() = Encoding.UTF8.GetBytes("")
                        ' Sends a POST with an empty form body to the writer server's share
                        ' endpoint for bookid, passing APIKEY and the session ticket in the query
                        ' string.
                        Dim myWebRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(gEvdezaWriterServerName & "api/private/xml/share/" & bookid & "?apikey=" & APIKEY & "&ticket=" & gEvdezaTicketId)
                        With myWebRequest
                            .AllowAutoRedirect = False
                            .KeepAlive = False
                            .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                            .Accept = "*/*"
                            .Method = "POST"
                            If proxypresent = True Then
                                .Proxy = cproxy
                            End If
                            .ContentType = "application/x-www-form-urlencoded"
                            ' The body is empty, so ContentLength is 0. It has to be set before
                            ' GetRequestStream is called.
                            .ContentLength = sendData.Length
                            .Headers.Add("Translate", "f")
                            .Headers.Add("Brief", "t")
                        End With
                        Dim sendStream As IO.Stream = myWebRequest.GetRequestStream()
                        Try
                            sendStream.Write(sendData, 0, sendData.Length)
                            sendStream.Flush()
                            sendStream.Close()

                        Finally
                            ' Dispose in Finally releases the stream even when Write throws.
                            ' Calling it after Close has no further effect.
                            If Not (sendStream Is Nothing) Then sendStream.Dispose()
                        End Try

                        ' GetResponse and the request stream sit outside the inner Try. A network
                        ' or HTTP error goes to the outer catch, which hides the progress bar.
                        Dim myWebResponse As HttpWebResponse = myWebRequest.GetResponse()
                        Dim responseStream As IO.StreamReader = New IO.StreamReader(myWebResponse.GetResponseStream())
                        Dim respdata As String = responseStream.ReadToEnd()
                        myWebResponse.Close()

                        ' xmldom and xmlelem, which held the mapping file, now hold the server
                        ' response. Code that reads these shared fields after this method sees the
                        ' response, not the mapping.
                        xmldom = New System.Xml.XmlDocument()
                        Try
                            xmldom.LoadXml(respdata)
                            xmlelem = xmldom.DocumentElement
                            ' The absolute XPath finds an error code anywhere in the response. On
                            ' an error the method leaves before anything is added to share.xml, so
                            ' the next call tries the server again.
                            If xmlelem.SelectSingleNode("//response/error/code") IsNot Nothing Then
                                handlerror = xmlelem.SelectSingleNode("//response/error/code").InnerText
                                handlingerrmsginwriter(handlerror)
                                Exit Sub
                            End If
                            i = 0
                            wordcustompanewindow.DataGridView1.Rows.Clear()
                            wordcustompanewindow.ProgressBar1.Visible = True
                            wordcustompanewindow.ProgressBar1.Minimum = 0
                            wordcustompanewindow.ProgressBar1.Maximum = 100
                            wordcustompanewindow.ProgressBar1.Value = 0
                            If firstoccurrence = False Then
                                ' The new cache element records bookid and the Word file name. It
                                ' is attached to the share.xml root now, but reaches disk only
                                ' through the Save further down.
                                xmlxlsnode1 = xmldoc.CreateElement("workbook")
                                xmlxlsnode1.SetAttribute("bookid", bookid)
                                xmlxlsnode1.SetAttribute("bookname", ObjMSOWord.ActiveDocument.Name)
                                tempbooknode1 = updatelogoutelem.AppendChild(xmlxlsnode1)

                            End If

                            ' A VB array bound is the highest index, so three SharedUser nodes
                            ' give a tooltip array of four slots.
                            m_arrItemToolTips = New String(xmlelem.FirstChild.ChildNodes(0).SelectNodes("SharedUser").Count) {}

                            For commoni As Integer = 0 To xmlelem.FirstChild.ChildNodes(0).SelectNodes("SharedUser").Count - 1
                                Dim sharedetailsnode As XmlElement
                                sharedetailsnode = xmlelem.FirstChild.ChildNodes(0).SelectNodes("SharedUser").Item(commoni)
                                ' A writepermission of "false" in any case lists the users as
                                ' ReadOnly. Any other value lists them as ReadWrite.
                                If StrComp(sharedetailsnode.SelectSingleNode("writepermission").InnerText, "false", CompareMethod.Text) = 0 Then
                                    Dim tempsharedemail As String() = Split(sharedetailsnode.SelectSingleNode("sharedto").InnerText, ",")
                                    wordcustompanewindow.ProgressBar1.Value = 25
                                    For commonj = 0 To tempsharedemail.Length - 1
                                        If Not StrComp(Trim(tempsharedemail(commonj)), "") = 0 Then
                                            ' Each row holds an icon, the address, the access
                                            ' label and a delete icon, and its last two cells
                                            ' carry bookid and the service type "zw".
                                            wordcustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, tempsharedemail(commonj), "ReadOnly", My.Resources.zohoplugin.delete_icon, bookid, "zw")
                                            If firstoccurrence = False Then
                                                ' AddChild is given the tags readonly and
                                                ' readwriteuser, the same names the cached branch
                                                ' reads back from share.xml.
                                                AddChild(xmldoc, xmlxlsnode1, "readonly", tempsharedemail(commonj))
                                            End If
                                        End If
                                        i = i + 1
                                    Next
                                    wordcustompanewindow.ProgressBar1.Value = 50
                                Else
                                    Dim tempsharedemail As String() = Split(sharedetailsnode.SelectSingleNode("sharedto").InnerText, ",")
                                    wordcustompanewindow.ProgressBar1.Value = 25
                                    For commonj As Integer = 0 To tempsharedemail.Length - 1
                                        If Not StrComp(Trim(tempsharedemail(commonj)), "") = 0 Then
                                            wordcustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, tempsharedemail(commonj), "ReadWrite", My.Resources.zohoplugin.delete_icon, bookid, "zw")
                                            If firstoccurrence = False Then
                                                AddChild(xmldoc, xmlxlsnode1, "readwriteuser", tempsharedemail(commonj))
                                            End If
                                        End If
                                    Next
                                End If
                                i = i + 1
                            Next

                            wordcustompanewindow.ProgressBar1.Value = 50
                            ' The share panel is shown only when at least one user was listed.
                            ' With none, the layout chosen earlier stays as it was.
                            If wordcustompanewindow.DataGridView1.Rows.Count > 0 Then
                                wordcustompanewindow.ProgressBar1.Value = 75
                                wordcustompanewindow.Labeladdzoho.Visible = False
                                recentworddocroutine("", "", "", "")
                                wordcustompanewindow.Panelworkbookinfo.Visible = True
                                wordcustompanewindow.Panelrecentdoc.Visible = True
                                wordcustompanewindow.Panelshareinfo.Visible = True
                                wordcustompanewindow.Panellogininfo.Visible = False
                                wordcustompanewindow.Panelbigrecent.Visible = False
                                wordcustompanewindow.Panel1.Visible = True
                                wordcustompanewindow.Labellogout.Visible = True
                                wordcustompanewindow.ToolTip1.SetToolTip(wordcustompanewindow.Labellogout, gzohousername)
                                wordcustompanewindow.Labelproxysettings.Visible = False

                            End If
                            ' The cache is saved even when no users were found. The empty workbook
                            ' element still marks bookid as fetched, so later calls show an empty
                            ' list without asking the server.
                            If firstoccurrence = False Then
                                xmldoc.Save(oslogusername & "share.xml")
                            End If
                            wordcustompanewindow.ProgressBar1.Value = 100

                            xmlelem = xmldom.DocumentElement
                            tempbooknode1 = xmlelem.SelectSingleNode("//response/result/sharedetail/EmailShared/sharedto")

                        Catch ex As Exception
                            ' Parse or UI errors are reported only when gEvdezaLogLevel is "Info"
                            ' in any case. Otherwise they are dropped, and share.xml is not saved.
                            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                                Showmsgwindow("Error wordsidecontrol window:" & ex.Message, 1)
                                Showmsgwindow("Error wordsidecontrol window:" & ex.Message, 1)
                            End If
                        End Try

                    ElseIf StrComp(servicetype, "zw", CompareMethod.Text) = 0 And StrComp(sharedtype, "False", CompareMethod.Text) = 0 And gloginsuccess And firstoccurrence Then
                        ' Cached zw case: the grid is rebuilt purely from share.xml with no
                        ' network call.
                        wordcustompanewindow.DataGridView1.Rows.Clear()

                        If Not IO.File.Exists(oslogusername & "share.xml") Then
                            xmldoc.LoadXml("<sharexml></sharexml>")
                            xmldoc.Save(oslogusername & "share.xml")
                        End If
                        ' share.xml is read from disk again, so the grid reflects the saved file.
                        xmldoc.Load(oslogusername & "share.xml")
                        updatelogoutelem = xmldoc.DocumentElement
                        For updatelogoutloop As Integer = 0 To updatelogoutelem.ChildNodes.Count - 1
                            If StrComp(updatelogoutelem.ChildNodes(updatelogoutloop).Attributes("bookid").InnerText, bookid, CompareMethod.Text) = 0 Then
                                ' All readonly children are added before all readwriteuser
                                ' children, so the grid groups users by access level, whatever
                                ' order the server first returned.
                                For commonj As Integer = 0 To updatelogoutelem.ChildNodes(updatelogoutloop).SelectNodes("readonly").Count - 1
                                    Dim tempreadobnode As String = updatelogoutelem.ChildNodes(updatelogoutloop).SelectNodes("readonly").Item(commonj).InnerText
                                    wordcustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, tempreadobnode, "ReadOnly", My.Resources.zohoplugin.delete_icon, bookid, "zw")
                                    wordcustompanewindow.Panelshareinfo.Visible = True
                                Next
                                For commonj As Integer = 0 To updatelogoutelem.ChildNodes(updatelogoutloop).SelectNodes("readwriteuser").Count - 1
                                    Dim tempreadwritenode As String = updatelogoutelem.ChildNodes(updatelogoutloop).SelectNodes("readwriteuser").Item(commonj).InnerText
                                    wordcustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, tempreadwritenode, "ReadWrite", My.Resources.zohoplugin.delete_icon, bookid, "zw")
                                    wordcustompanewindow.Panelshareinfo.Visible = True
                                Next
                            End If
                        Next
                    ElseIf StrComp(servicetype, "upload", CompareMethod.Text) = 0 And StrComp(sharedtype, "False", CompareMethod.Text) = 0 And gloginsuccess And firstoccurrence = False Then
                        ' Upload documents use a different server and a JSON endpoint, keyed by
                        ' docId and the ticket only. The request is the same empty-body POST as
                        ' the zw case.
                        Dim sendData As Byte() = Encoding.UTF8.GetBytes("")
                        Dim firstoccurence1 As Boolean = False, firstoccurence2 As Boolean = False
                        Dim usrfirstoccurence1 As Boolean = False, usrfirstoccurence2 As Boolean = False
                        wordcustompanewindow.ProgressBar1.Visible = True
                        wordcustompanewindow.ProgressBar1.Minimum = 0
                        wordcustompanewindow.ProgressBar1.Maximum = 100
                        wordcustompanewindow.ProgressBar1.Value = 0
                        Dim myWebRequest2 As System.Net.HttpWebRequest = System.Net.WebRequest.Create(gEvdezaDocServerName & "api/private/json/list/sharedDetails?docId=" & bookid & "&ticket=" & gEvdezaTicketId)
                        With myWebRequest2
                            .AllowAutoRedirect = False
                            .KeepAlive = False
                            .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                            .Accept = "*/*"
                            .Method = "POST"
                            If proxypresent = True Then
                                .Proxy = cproxy
                            End If
                            .ContentType = "application/x-www-form-urlencoded"
                            .ContentLength = sendData.Length
                            .Headers.Add("Translate", "f")
                            .Headers.Add("Brief", "t")
                        End With
                        Dim sendStream2 As IO.Stream = myWebRequest2.GetRequestStream()
                        Try
                            sendStream2.Write(sendData, 0, sendData.Length)
                            sendStream2.Flush()
                            sendStream2.Close()
                        Finally
                            If Not (sendStream2 Is Nothing) Then sendStream2.Dispose()
                        End Try
                        Dim myWebResponse2 As HttpWebResponse = myWebRequest2.GetResponse()
                        Dim responseStream2 As IO.StreamReader = New IO.StreamReader(myWebResponse2.GetResponseStream())
                        Dim respdata2 As String = responseStream2.ReadToEnd()
                        myWebResponse2.Close()
                        ' The cache element is added to the in-memory document before parsing. If
                        ' parsing throws, the catch skips the Save, so nothing reaches disk and
                        ' the server is asked again on the next call.
                        If Not firstoccurrence Then
                            xmlxlsnode1 = xmldoc.CreateElement("workbook")
                            xmlxlsnode1.SetAttribute("bookid", bookid)
                            xmlxlsnode1.SetAttribute("bookname", ObjMSOWord.ActiveDocument.Name)
                            tempbooknode1 = updatelogoutelem.AppendChild(xmlxlsnode1)

                        End If
                        wordcustompanewindow.DataGridView1.Rows.Clear()
                        Try
                            wordcustompanewindow.ProgressBar1.Value = 25
                            ' The JSON response is expected to be shaped as
                            ' response.result.{ReadOnly, ReadWrite, coOwner}.{sharedEmails,
                            ' sharedUsers}, each holding a comma-separated string.
                            Dim expandjson As JsonObject = JsonConvert.Import(respdata2)
                            ' An empty string means nobody has that access, so the split and the
                            ' rows are skipped.
                            If Not expandjson("response")("result")("ReadOnly")("sharedEmails").ToString = "" Then
                                Dim [readonly] As String() = Split(expandjson("response")("result")("ReadOnly")("sharedEmails").ToString, ",")
                                firstcommaposition = [readonly].Length
                                For commoni As Integer = 0 To [readonly].Length - 1
                                    If Not StrComp(Trim([readonly](commoni)), "") = 0 Then
                                        wordcustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, [readonly](commoni), "ReadOnly", My.Resources.zohoplugin.delete_icon, bookid, "upload")

                                        If firstoccurrence = False Then
                                            AddChild(xmldoc, xmlxlsnode1, "readonly", [readonly](commoni))
                                        End If
                                    End If
                                    i = i + 1
                                Next
                                wordcustompanewindow.ProgressBar1.Value = 25
                            End If
                            If Not expandjson("response")("result")("ReadOnly")("sharedUsers").ToString = "" Then
                                Dim [readonly] As String() = Split(expandjson("response")("result")("ReadOnly")("sharedUsers").ToString, ",")
                                For commoni As Integer = 0 To [readonly].Length - 1
                                    If Not StrComp(Trim([readonly](commoni)), "") = 0 Then
                                        wordcustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, [readonly](commoni), "ReadOnly", My.Resources.zohoplugin.delete_icon, bookid, "upload")

                                        If firstoccurrence = False Then
                                            AddChild(xmldoc, xmlxlsnode1, "readonly", [readonly](commoni))
                                        End If
                                    End If
                                    i = i + 1
                                Next
                                wordcustompanewindow.ProgressBar1.Value = 25
                            End If
                            If Not expandjson("response")("result")("ReadWrite")("sharedEmails").ToString = "" Then
                                Dim readwrite As String() = Split(expandjson("response")("result")("ReadWrite")("sharedEmails").ToString, ",")
                                For commonj As Integer = 0 To readwrite.Length - 1
                                    If Not StrComp(Trim(readwrite(commonj)), "") = 0 Then
                                        ' ReadWrite email entries appear as "Read/Write" in the
                                        ' grid. They are cached as readwriteuser, so a later
                                        ' cached load shows them as "ReadWrite".
                                        wordcustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, readwrite(commonj), "Read/Write", My.Resources.zohoplugin.delete_icon, bookid, "upload")

                                        If firstoccurrence = False Then
                                            AddChild(xmldoc, xmlxlsnode1, "readwriteuser", readwrite(commonj))
                                        End If
                                    End If

                                Next
                                wordcustompanewindow.ProgressBar1.Value = 25
                            End If
                            If Not expandjson("response")("result")("ReadWrite")("sharedUsers").ToString = "" Then
                                Dim readwrite As String() = Split(expandjson("response")("result")("ReadWrite")("sharedUsers").ToString, ",")
                                For commonj As Integer = 0 To readwrite.Length - 1
                                    If Not StrComp(Trim(readwrite(commonj)), "") = 0 Then
                                        wordcustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, readwrite(commonj), "ReadWrite", My.Resources.zohoplugin.delete_icon, bookid, "upload")

                                        If firstoccurrence = False Then
                                            AddChild(xmldoc, xmlxlsnode1, "readwriteuser", readwrite(commonj))
                                        End If
                                    End If

                                Next
                                wordcustompanewindow.ProgressBar1.Value = 25
                            End If
                            If Not expandjson("response")("result")("coOwner")("sharedEmails").ToString = "" Then
                                Dim readwrite As String() = Split(expandjson("response")("result")("coOwner")("sharedEmails").ToString, ",")
                                For commonj As Integer = 0 To readwrite.Length - 1
                                Next
                                wordcustompanewindow.ProgressBar1.Value = 25
                            End If

                            If Not expandjson("response")("result")("coOwner")("sharedUsers").ToString = "" Then
                                Dim readwrite As String() = Split(expandjson("response")("result")("coOwner")("sharedUsers").ToString, ",")
                                For commonj As Integer = 0 To readwrite.Length - 1
                                Next
                                wordcustompanewindow.ProgressBar1.Value = 25
                            End If
                            wordcustompanewindow.ProgressBar1.Value = 50
                            ' As in the zw case, the share panel appears only when the grid has
                            ' rows.
                            If wordcustompanewindow.DataGridView1.Rows.Count > 0 Then
                                wordcustompanewindow.ProgressBar1.Value = 75

                                recentworddocroutine("", "", "", "")
                                wordcustompanewindow.Panelworkbookinfo.Visible = True
                                wordcustompanewindow.Panelrecentdoc.Visible = True
                                wordcustompanewindow.Panelshareinfo.Visible = True
                                wordcustompanewindow.Panellogininfo.Visible = False
                                wordcustompanewindow.Panelbigrecent.Visible = False
                                wordcustompanewindow.Panel1.Visible = True
                                wordcustompanewindow.Labellogout.Visible = True
                                wordcustompanewindow.ToolTip1.SetToolTip(wordcustompanewindow.Labellogout, gzohousername)
                                wordcustompanewindow.Labelproxysettings.Visible = False

                            End If
                            wordcustompanewindow.ProgressBar1.Value = 100
                            ' firstoccurrence is always False in this branch, so a successful
                            ' parse always saves share.xml.
                            If Not firstoccurrence Then
                                xmldoc.Save(oslogusername & "share.xml")
                            End If
                        Catch ex As Exception
                            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                                Showmsgwindow("Error while sharing upload document" & ex.Message, 1)
                                Showmsgwindow("Error while sharing upload document:" & ex.StackTrace, 1)
                            End If
                        End Try
                    ElseIf StrComp(servicetype, "upload", CompareMethod.Text) = 0 And StrComp(sharedtype, "False", CompareMethod.Text) = 0 And gloginsuccess And firstoccurrence Then
                        ' Cached upload case: the same rebuild from share.xml as the zw branch,
                        ' with "upload" in the service cell. Errors here are dropped whatever the
                        ' log level.
                        Try
                            wordcustompanewindow.DataGridView1.Rows.Clear()

                            If Not IO.File.Exists(oslogusername & "share.xml") Then
                                xmldoc.LoadXml("<sharexml></sharexml>")
                                xmldoc.Save(oslogusername & "share.xml")
                            End If
                            xmldoc.Load(oslogusername & "share.xml")
                            updatelogoutelem = xmldoc.DocumentElement
                            For updatelogoutloop As Integer = 0 To updatelogoutelem.ChildNodes.Count - 1
                                If StrComp(updatelogoutelem.ChildNodes(updatelogoutloop).Attributes("bookid").InnerText, bookid, CompareMethod.Text) = 0 Then
                                    For commonj As Integer = 0 To updatelogoutelem.ChildNodes(updatelogoutloop).SelectNodes("readonly").Count - 1
                                        Dim tempreadobnode As String = updatelogoutelem.ChildNodes(updatelogoutloop).SelectNodes("readonly").Item(commonj).InnerText
                                        wordcustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, tempreadobnode, "ReadOnly", My.Resources.zohoplugin.delete_icon, bookid, "upload")
                                        wordcustompanewindow.Panelshareinfo.Visible = True
                                    Next
                                    For commonj As Integer = 0 To updatelogoutelem.ChildNodes(updatelogoutloop).SelectNodes("readwriteuser").Count - 1
                                        Dim tempreadwritenode As String = updatelogoutelem.ChildNodes(updatelogoutloop).SelectNodes("readwriteuser").Item(commonj).InnerText
                                        wordcustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, tempreadwritenode, "ReadWrite", My.Resources.zohoplugin.delete_icon, bookid, "upload")
                                        wordcustompanewindow.Panelshareinfo.Visible = True
                                    Next
                                End If

                            Next
                        Catch ex As Exception
                        End Try

                    End If
                End If
            End If
            ' The normal end of the method hides the progress bar. The earlier Exit Sub points all
            ' leave before the bar is made visible.
            wordcustompanewindow.ProgressBar1.Visible = False
        Catch ex As Exception
            ' The error path also hides the bar, so a failed request does not leave it showing a
            ' partial value.
            If Not wordcustompanewindow Is Nothing Then wordcustompanewindow.ProgressBar1.Visible = False
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow("Error wordsidecontrol window" & ex.Message, 1)
                Showmsgwindow("Error wordsidecontrol window:" & ex.StackTrace, 1)
            End If
        End Try

    End Sub

End Class
