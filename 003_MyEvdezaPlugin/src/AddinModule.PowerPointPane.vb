' Refreshes the PowerPoint side pane held in commonmodule.powercustompanewindow so that it matches
' the login state and the active presentation. powersidecontrolwindow attaches to the running
' PowerPoint and picks one of several panel layouts. For a saved presentation it looks the
' presentation up in a per-user mapping file, which fills the name, author and permission flags
' that commonmodule shares with other code. For an uploaded presentation the user owns, it then
' lists who the document is shared with. That list comes from the local share.xml cache or, when
' the cache has no entry for the document id, from a POST to the document server whose JSON answer
' also seeds the cache. Most failures end in the outer Catch, which hides the progress bar.
Imports System.IO
Imports System.Text
Imports ObroVik.MSO
Imports System.Net
Imports System.Web
Imports Microsoft.Office.Interop
Imports Jayrock
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word
Imports Excel = Microsoft.Office.Interop.Excel
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint


Partial Public Class AddinModule
    Inherits ObroVik.MSO.OBDELIXAddinModule

#Region "Private Subs"
    ''' <summary>
    ''' authorname is shown as the author only when the matched mapping entry's sharedtype is not
    ''' "False". In every other case the author label shows the logged-in user name held in
    ''' commonmodule. The method returns nothing. Its results are the pane's visible panels, the
    ''' grid rows, the flags documentpermission and documentsharetype, and possibly a new entry in
    ''' share.xml.
    ''' </summary>
    Public Sub powersidecontrolwindow(ByVal authorname As String)

        Try
            ' fins records whether share.xml already holds a workbook element for bookid, and it
            ' decides between fetching shares from the server and rebuilding them from the cache.
            ' bookid, servicetype and sharedtype stay Nothing when no mapping entry matches.
            ' StrComp treats Nothing as an empty string, so neither share branch below runs in
            ' that case.
            Dim bookid As String, servicetype As String, sharedtype As String, xmlelemtmp As System.Xml.XmlElement, share_New_Child As System.Xml.XmlElement, book_find_loop1 As Integer
            Dim fins As Boolean

            fins = False
            Dim sh5xmldom As New System.Xml.XmlDocument
            Dim tempemail() As String
            Dim myapp As PowerPoint.Application
            Dim mywb As PowerPoint.Presentation
            Dim tempreading() As String, tempreading1 As Integer
            Dim i, k As Integer
            Dim temp1 As String, newsharedxmldom As System.Xml.XmlNode
            Dim readxmlelem, xmlupdateelem As System.Xml.XmlElement, xmlupdatedoc As System.Xml.XmlDocument, newsharedxmlelem As System.Xml.XmlElement
            Dim datevalue As DateTime, newdatevalue As DateTime
            Dim xmlid As String, databody As Byte(), fsuc2mesg As Boolean, fsuc2errormesg As Boolean
            Dim requestv4sharedetails As HttpWebRequest, myStreamsharedetails As Stream, proxysharedetails As Boolean, proxysharedetailserror As Boolean
            Dim responsev4sharedetails As HttpWebResponse, readStreamsharedetails As StreamReader
            Dim strResponsesharedetails As String
            Dim jsonsharedetails As JsonObject

            ' GetObject with an empty path attaches to the PowerPoint instance that is already
            ' running rather than starting one. If none is running it raises an error, which goes
            ' to the outer Catch.
            myapp = CType(GetObject(, "Powerpoint.Application"), PowerPoint.Application)

            Dim str As String = ""

            ' The grids and labels are cleared before any branch is chosen. This way no layout
            ' picked below shows rows or names left from a presentation shown on an earlier call.
            commonmodule.powercustompanewindow.DataGridView1.Rows.Clear()
            commonmodule.powercustompanewindow.DataGridView2.Rows.Clear()
            commonmodule.powercustompanewindow.Labelwbnamevalue.Text = ""
            commonmodule.powercustompanewindow.Labelauthorvalue.Text = ""
            ' When the user is not logged in, only the login panel and the proxy settings link
            ' stay visible. Nothing else in the method runs, because every remaining branch
            ' requires gloginsuccess to be True.
            If (commonmodule.gloginsuccess = False) Then
                commonmodule.powercustompanewindow.Panelworkbookinfo.Visible = False
                commonmodule.powercustompanewindow.Panelrecentdoc.Visible = False
                commonmodule.powercustompanewindow.Panelshareinfo.Visible = False
                commonmodule.powercustompanewindow.Panellogininfo.Visible = True
                commonmodule.powercustompanewindow.Panelbigrecent.Visible = False
                commonmodule.powercustompanewindow.Panel1.Visible = False
                commonmodule.powercustompanewindow.Labellogout.Visible = False
                commonmodule.powercustompanewindow.Labelproxysettings.Visible = True
            ElseIf (commonmodule.gloginsuccess = True) And (myapp.Presentations.Count < 1) Then
                ' When the user is logged in but no presentation is open, the large
                ' recent-documents panel replaces the document panels, and the logout label gets
                ' the user name as its tooltip. ActivePresentation is not read on this path, since
                ' with zero presentations it raises an error.
                commonmodule.recentpresentdocroutine("", "", "", "")
                commonmodule.powercustompanewindow.Panellogininfo.Visible = False
                commonmodule.powercustompanewindow.Panelshareinfo.Visible = False
                commonmodule.powercustompanewindow.Panelworkbookinfo.Visible = False
                commonmodule.powercustompanewindow.Panelrecentdoc.Visible = False
                commonmodule.powercustompanewindow.Panelbigrecent.Visible = True
                commonmodule.powercustompanewindow.Panel1.Visible = False
                commonmodule.powercustompanewindow.Labellogout.Visible = True
                commonmodule.powercustompanewindow.ToolTip1.SetToolTip(commonmodule.powercustompanewindow.Labellogout, commonmodule.gzohousername)
                commonmodule.powercustompanewindow.Labelproxysettings.Visible = False
            ElseIf commonmodule.gloginsuccess = True Then

                ' An empty Path means the presentation has never been saved, so it cannot match a
                ' mapping entry. The method leaves it on the recent panel and sets
                ' documentpermission to True. It then returns before the share lookup and before
                ' ProgressBar1 is hidden.
                If myapp.ActivePresentation.Path = "" Then
                    commonmodule.recentpresentdocroutine("", "", "", "")
                    commonmodule.powercustompanewindow.Panellogininfo.Visible = False
                    commonmodule.powercustompanewindow.Panelshareinfo.Visible = False
                    commonmodule.powercustompanewindow.Panelworkbookinfo.Visible = False
                    commonmodule.powercustompanewindow.Panelrecentdoc.Visible = False
                    commonmodule.powercustompanewindow.Panelbigrecent.Visible = True
                    commonmodule.powercustompanewindow.Panel1.Visible = False
                    commonmodule.powercustompanewindow.Labellogout.Visible = True
                    commonmodule.powercustompanewindow.ToolTip1.SetToolTip(commonmodule.powercustompanewindow.Labellogout, commonmodule.gzohousername)
                    commonmodule.powercustompanewindow.Labelproxysettings.Visible = False
                    commonmodule.documentpermission = True
                    Exit Sub
                ElseIf myapp.ActivePresentation.Path <> "" Then
                    ' A saved presentation starts on the same recent-panel layout. It switches to
                    ' the document layout only if a mapping entry below matches; otherwise this is
                    ' the layout the user sees.
                    commonmodule.recentpresentdocroutine("", "", "", "")
                    commonmodule.powercustompanewindow.Panelworkbookinfo.Visible = False
                    commonmodule.powercustompanewindow.Panelrecentdoc.Visible = False
                    commonmodule.powercustompanewindow.Panelshareinfo.Visible = False
                    commonmodule.powercustompanewindow.Panellogininfo.Visible = False
                    commonmodule.powercustompanewindow.Panelbigrecent.Visible = True
                    commonmodule.powercustompanewindow.Panel1.Visible = False
                    commonmodule.powercustompanewindow.Labellogout.Visible = True
                    commonmodule.powercustompanewindow.ToolTip1.SetToolTip(commonmodule.powercustompanewindow.Labellogout, commonmodule.gzohousername)
                    commonmodule.powercustompanewindow.Labelproxysettings.Visible = False

                End If

                ' The mapping file sits under the folder held in oslogusername. Without that file
                ' no entry can match, and the pane keeps the recent-panel layout set just above.
                If System.IO.File.Exists(commonmodule.oslogusername & "\mapzohopresent.xml") = True Then

                    ' commonmodule.xmldom and xmlelem are shared fields. After this call they hold
                    ' the mapping file for any other code that reads them.
                    commonmodule.xmldom.Load(commonmodule.oslogusername & "\mapzohopresent.xml")
                    commonmodule.xmlelem = commonmodule.xmldom.DocumentElement
                    ' Entries are checked in document order, and Exit For stops at the first
                    ' match, so when two entries name the same presentation only the earlier one
                    ' is used. Each entry must have a present_name child. If one lacks it,
                    ' InnerText is read on Nothing and the outer Catch ends the method.
                    For i = 0 To commonmodule.xmlelem.ChildNodes.Count - 1
                        If StrComp(myapp.ActivePresentation.Name, (commonmodule.xmlelem.ChildNodes(i).SelectSingleNode("present_name").InnerText), vbTextCompare) = 0 Then

                            commonmodule.powercustompanewindow.Panelworkbookinfo.Visible = True
                            commonmodule.powercustompanewindow.Panelrecentdoc.Visible = True
                            commonmodule.powercustompanewindow.Panelshareinfo.Visible = False
                            commonmodule.powercustompanewindow.Panellogininfo.Visible = False
                            commonmodule.powercustompanewindow.Panelbigrecent.Visible = False
                            commonmodule.powercustompanewindow.Panel1.Visible = True
                            commonmodule.powercustompanewindow.Labellogout.Visible = True
                            commonmodule.powercustompanewindow.ToolTip1.SetToolTip(commonmodule.powercustompanewindow.Labellogout, commonmodule.gzohousername)
                            commonmodule.powercustompanewindow.Labelproxysettings.Visible = False
                            commonmodule.powercustompanewindow.Labelwbnamevalue.Text = ""
                            commonmodule.powercustompanewindow.Labelwbnamevalue.Text = commonmodule.xmlelem.ChildNodes(i).SelectSingleNode("present_name").InnerText
                            commonmodule.powercustompanewindow.Labelauthorvalue.Text = commonmodule.gzohousername
                            ' permission is compared ignoring case, so "false", "FALSE" and
                            ' "False" all clear both flags. Any other text, including an empty
                            ' one, sets both flags to True. documentsharetype is decided again by
                            ' sharedtype just below, so its value here is only provisional.
                            If StrComp((commonmodule.xmlelem.ChildNodes(i).SelectSingleNode("permission").InnerText), "false", vbTextCompare) = 0 Then
                                commonmodule.documentsharetype = False
                                commonmodule.documentpermission = False
                            Else
                                commonmodule.documentsharetype = True
                                commonmodule.documentpermission = True
                            End If
                            ' These three values drive the share lookup after the loop. bookid is
                            ' the key into share.xml and into the server query. Only servicetype
                            ' "upload" together with sharedtype "False" leads to a share listing.
                            bookid = commonmodule.xmlelem.ChildNodes(i).SelectSingleNode("present_id").InnerText
                            servicetype = commonmodule.xmlelem.ChildNodes(i).SelectSingleNode("servicetype").InnerText
                            sharedtype = commonmodule.xmlelem.ChildNodes(i).SelectSingleNode("sharedtype").InnerText

                            ' sharedtype "False" shows Panel1 and keeps the user name in the
                            ' author label. Any other value, for example "True", puts the caller's
                            ' authorname in the author label and hides Panel1.
                            If StrComp(sharedtype, "False", vbTextCompare) = 0 Then
                                commonmodule.powercustompanewindow.Panel1.Visible = True
                                commonmodule.documentsharetype = False
                            Else
                                commonmodule.powercustompanewindow.Labelauthorvalue.Text = authorname
                                commonmodule.powercustompanewindow.Panel1.Visible = False
                                commonmodule.documentsharetype = True
                            End If

                            ' The layout is set again after the sharedtype decision. Panel1 is not
                            ' in this list, so the visibility chosen just above is what remains.
                            commonmodule.recentpresentdocroutine("", "", "", "")
                            commonmodule.powercustompanewindow.Panelworkbookinfo.Visible = True
                            commonmodule.powercustompanewindow.Panelrecentdoc.Visible = True
                            commonmodule.powercustompanewindow.Panellogininfo.Visible = False
                            commonmodule.powercustompanewindow.Panelshareinfo.Visible = False
                            commonmodule.powercustompanewindow.Panelbigrecent.Visible = False
                            commonmodule.powercustompanewindow.Labellogout.Visible = True
                            commonmodule.powercustompanewindow.ToolTip1.SetToolTip(commonmodule.powercustompanewindow.Labellogout, commonmodule.gzohousername)
                            commonmodule.powercustompanewindow.Labelproxysettings.Visible = False

                            datevalue = New DateTime(1970, 1, 1)
                            Exit For
                        ElseIf (commonmodule.xmlelem.ChildNodes(i).SelectSingleNode("document_name_url") IsNot Nothing) = True Then
                            ' The stored name gets powerextn appended before comparing. For
                            ' example, "Q3 plan" is compared as "Q3 plan.pptx" against the
                            ' presentation name, ignoring case.
                            If StrComp(myapp.ActivePresentation.Name, Trim(commonmodule.xmlelem.ChildNodes(i).SelectSingleNode("document_name_url").InnerText & commonmodule.powerextn), vbTextCompare) = 0 Then

                                commonmodule.powercustompanewindow.Labelwbnamevalue.Text = ""
                                commonmodule.powercustompanewindow.Labelwbnamevalue.Text = commonmodule.xmlelem.ChildNodes(i).SelectSingleNode("present_name").InnerText
                                commonmodule.powercustompanewindow.Labelauthorvalue.Text = commonmodule.gzohousername
                                bookid = commonmodule.xmlelem.ChildNodes(i).SelectSingleNode("present_id").InnerText
                                ' Entries matched by their URL name get servicetype "zw", which is
                                ' never "upload", so no share listing is fetched or rebuilt for
                                ' them. sharedtype is fixed at "False", so the test below always
                                ' shows Panel1.
                                servicetype = "zw"
                                sharedtype = "False"
                                If StrComp(sharedtype, "False", vbTextCompare) = 0 Then
                                    commonmodule.powercustompanewindow.Panel1.Visible = True
                                Else
                                    commonmodule.powercustompanewindow.Panel1.Visible = False
                                End If
                                ' permission is optional in URL-matched entries. When it is
                                ' missing, documentpermission keeps the value it had before this
                                ' call. documentsharetype is not changed on this path at all.
                                If commonmodule.xmlelem.ChildNodes(i).SelectSingleNode("permission") IsNot Nothing Then
                                    If StrComp((commonmodule.xmlelem.ChildNodes(i).SelectSingleNode("permission").InnerText), "false", vbTextCompare) = 0 Then
                                        commonmodule.documentpermission = False

                                    Else
                                        commonmodule.documentpermission = True
                                    End If
                                End If

                                commonmodule.recentpresentdocroutine("", "", "", "")
                                commonmodule.powercustompanewindow.Panelworkbookinfo.Visible = True
                                commonmodule.powercustompanewindow.Panelrecentdoc.Visible = True
                                commonmodule.powercustompanewindow.Panelshareinfo.Visible = False
                                commonmodule.powercustompanewindow.Panellogininfo.Visible = False
                                commonmodule.powercustompanewindow.Panelbigrecent.Visible = False
                                commonmodule.powercustompanewindow.Labellogout.Visible = True
                                commonmodule.powercustompanewindow.ToolTip1.SetToolTip(commonmodule.powercustompanewindow.Labellogout, commonmodule.gzohousername)
                                commonmodule.powercustompanewindow.Labelproxysettings.Visible = False

                                newdatevalue = New DateTime(1970, 1, 1)
                                Exit For
                            End If


                        End If
                    Next

                    ' Creating the file with an empty root first means the Load below always finds
                    ' a document, so the cache can start empty on first use.
                    If System.IO.File.Exists(commonmodule.oslogusername & "share.xml") = False Then
                        sh5xmldom.LoadXml("<sharexml></sharexml>")
                        sh5xmldom.Save(commonmodule.oslogusername & "share.xml")
                    End If

                    sh5xmldom.Load(commonmodule.oslogusername & "share.xml")
                    newsharedxmlelem = sh5xmldom.DocumentElement
                    ' fins becomes True when any workbook element has a bookid attribute equal to
                    ' bookid, ignoring case. Every child of the root must carry that attribute. A
                    ' child without it makes Attributes return Nothing, and the outer Catch ends
                    ' the method.
                    For book_find_loop1 = 0 To newsharedxmlelem.ChildNodes.Count - 1
                        If (StrComp(newsharedxmlelem.ChildNodes(book_find_loop1).Attributes("bookid").InnerText, bookid, vbTextCompare) = 0) Then
                            fins = True
                            Exit For
                        End If
                    Next

                    ' The server is queried only for an uploaded presentation whose sharedtype is
                    ' "False" and whose shares are not yet cached. Once fins is True, this method
                    ' never calls the server for that document again and relies on share.xml
                    ' instead.
                    If StrComp(servicetype, "upload", vbTextCompare) = 0 And StrComp(sharedtype, "False", vbTextCompare) = 0 And commonmodule.gloginsuccess = True And fins = False Then
                        databody = System.Text.Encoding.UTF8.GetBytes("")
                        fsuc2mesg = False
                        fsuc2errormesg = False
                        proxysharedetails = False
                        proxysharedetailserror = False
                        commonmodule.powercustompanewindow.ProgressBar1.Visible = True
                        commonmodule.powercustompanewindow.ProgressBar1.Minimum = 0
                        commonmodule.powercustompanewindow.ProgressBar1.Maximum = 100
                        commonmodule.powercustompanewindow.ProgressBar1.Value = 0
                        ' The document id and the session identifier travel in the query string,
                        ' so the POST body is empty and ContentLength is 0. Redirects are not
                        ' followed. The proxy held in commonmodule is used only when proxypresent
                        ' is True.
                        requestv4sharedetails = DirectCast(HttpWebRequest.Create(commonmodule.gEvdezaDocServerName & "api/private/json/list/sharedDetails?docId=" & bookid & "&ticket=" & commonmodule.gEvdezaTicketId), HttpWebRequest)
                        With requestv4sharedetails
                            .AllowAutoRedirect = False
                            .KeepAlive = False
                            .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                            .Accept = "*/*"
                            .Method = WebRequestMethods.Http.Post
                            If commonmodule.proxypresent = True Then
                                .Proxy = commonmodule.cproxy
                            End If
                            .ContentType = "application/x-www-form-urlencoded"
                            .ContentLength = databody.Length
                            .Headers.Add("Translate", "f")
                            .Headers.Add("Brief", "t")
                        End With

                        ' The request stream has to be written and closed before GetResponse is
                        ' called. Failures from here through ReadToEnd are outside the inner Try.
                        ' They end the method in the outer Catch, which also hides ProgressBar1.
                        myStreamsharedetails = requestv4sharedetails.GetRequestStream()
                        Try
                            myStreamsharedetails.Write(databody, 0, databody.Length)
                            myStreamsharedetails.Flush()
                            myStreamsharedetails.Close()
                        Finally
                            If Not myStreamsharedetails Is Nothing Then
                                myStreamsharedetails.Dispose()
                            End If
                        End Try
                        ' A 4xx or 5xx status makes GetResponse throw, which ends the method in
                        ' the outer Catch without touching share.xml.
                        responsev4sharedetails = DirectCast(requestv4sharedetails.GetResponse(), HttpWebResponse)
                        readStreamsharedetails = New StreamReader(responsev4sharedetails.GetResponseStream)
                        strResponsesharedetails = readStreamsharedetails.ReadToEnd()
                        responsev4sharedetails.Close()

                        ' This branch is entered only when fins is False, so a new workbook
                        ' element is always appended here before the JSON is read. The element is
                        ' keyed by bookid and records the presentation's name. It exists only in
                        ' memory until the Save below.
                        If fins = False Then
                            share_New_Child = sh5xmldom.CreateElement("workbook")
                            share_New_Child.SetAttribute("bookid", bookid)
                            share_New_Child.SetAttribute("bookname", myapp.ActivePresentation.Name)

                            newsharedxmldom = newsharedxmlelem.AppendChild(share_New_Child)
                        End If

                        commonmodule.powercustompanewindow.DataGridView1.Rows.Clear()
                        Try

                            commonmodule.powercustompanewindow.ProgressBar1.Value = 25
                            ' The answer is read as response.result holding ReadOnly, ReadWrite
                            ' and coOwner objects, each with sharedEmails and sharedUsers as
                            ' comma-separated strings. A parse error lands in the Catch below,
                            ' which skips the Save. The in-memory element is then lost, so the
                            ' next call queries the server again.
                            jsonsharedetails = CType(JsonConvert.Import(strResponsesharedetails), JsonObject)
                            If (jsonsharedetails("response")("result")("ReadOnly")("sharedEmails").ToString <> "") Then
                                Dim tempsharereadonlyemail() As String = Split((jsonsharedetails("response")("result")("ReadOnly")("sharedEmails").ToString), ",")
                                k = tempsharereadonlyemail.Length
                                For i = 0 To tempsharereadonlyemail.Length - 1
                                    If (Trim(tempsharereadonlyemail(i)) <> "") Then
                                        ' Each row holds, in order, a user icon, the address, the
                                        ' access label, a delete icon, the document id and
                                        ' "upload". This carries the document id and service type
                                        ' with every row.
                                        commonmodule.powercustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, tempsharereadonlyemail(i), "ReadOnly", My.Resources.zohoplugin.delete_icon, bookid, "upload")
                                        If fins = False Then
                                            commonmodule.AddChild(sh5xmldom, share_New_Child, "readonly", tempsharereadonlyemail(i))
                                        End If
                                    End If
                                    tempreading1 = tempreading1 + 1
                                Next

                                commonmodule.powercustompanewindow.ProgressBar1.Value = 25
                            End If

                            If (jsonsharedetails("response")("result")("ReadOnly")("sharedUsers").ToString <> "") Then
                                Dim tempsharereadonlyemail() As String = Split((jsonsharedetails("response")("result")("ReadOnly")("sharedUsers").ToString), ",")
                                For i = 0 To tempsharereadonlyemail.Length - 1
                                    If (Trim(tempsharereadonlyemail(i)) <> "") Then
                                        commonmodule.powercustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, tempsharereadonlyemail(i), "ReadOnly", My.Resources.zohoplugin.delete_icon, bookid, "upload")
                                        If fins = False Then
                                            commonmodule.AddChild(sh5xmldom, share_New_Child, "readonly", tempsharereadonlyemail(i))
                                        End If
                                    End If
                                    tempreading1 = tempreading1 + 1
                                Next

                                commonmodule.powercustompanewindow.ProgressBar1.Value = 25
                            End If
                            ' Read/write shares are stored as readwriteuser children, which is the
                            ' element name the cache rebuild below reads back.
                            If (jsonsharedetails("response")("result")("ReadWrite")("sharedEmails").ToString <> "") Then
                                Dim tempsharereadwriteemail() As String = Split((jsonsharedetails("response")("result")("ReadWrite")("sharedEmails").ToString), ",")
                                For i = 0 To tempsharereadwriteemail.Length - 1
                                    If (Trim(tempsharereadwriteemail(i)) <> "") Then
                                        commonmodule.powercustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, tempsharereadwriteemail(i), "Read/Write", My.Resources.zohoplugin.delete_icon, bookid, "upload")
                                        If fins = False Then
                                            commonmodule.AddChild(sh5xmldom, share_New_Child, "readwriteuser", tempsharereadwriteemail(i))
                                        End If
                                    End If
                                Next

                                commonmodule.powercustompanewindow.ProgressBar1.Value = 25
                            End If
                            If (jsonsharedetails("response")("result")("ReadWrite")("sharedUsers").ToString <> "") Then
                                Dim tempsharereadwriteemail() As String = Split((jsonsharedetails("response")("result")("ReadWrite")("sharedUsers").ToString), ",")
                                For i = 0 To tempsharereadwriteemail.Length - 1
                                    If (Trim(tempsharereadwriteemail(i)) <> "") Then
                                        commonmodule.powercustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, tempsharereadwriteemail(i), "ReadWrite", My.Resources.zohoplugin.delete_icon, bookid, "upload")
                                        If fins = False Then
                                            commonmodule.AddChild(sh5xmldom, share_New_Child, "readwriteuser", tempsharereadwriteemail(i))
                                        End If
                                    End If
                                Next

                                commonmodule.powercustompanewindow.ProgressBar1.Value = 25
                            End If

                            If (jsonsharedetails("response")("result")("coOwner")("sharedEmails").ToString <> "") Then
                                Dim tempsharecoownerreademail() As String = Split((jsonsharedetails("response")("result")("coOwner")("sharedEmails").ToString), ",")
                                For i = 0 To tempsharecoownerreademail.Length - 1
                                Next
                                commonmodule.powercustompanewindow.ProgressBar1.Value = 25
                            End If
                            If (jsonsharedetails("response")("result")("coOwner")("sharedUsers").ToString <> "") Then
                                Dim tempsharecoownerreademail() As String = Split((jsonsharedetails("response")("result")("coOwner")("sharedUsers").ToString), ",")
                                For i = 0 To tempsharecoownerreademail.Length - 1
                                Next
                                commonmodule.powercustompanewindow.ProgressBar1.Value = 25
                            End If
                            ' The bar steps to 50 once the lists are read, and to 75 only if at
                            ' least one row was added. Only then is the share panel shown next to
                            ' the document panels, so a document with no shares keeps
                            ' Panelshareinfo hidden.
                            commonmodule.powercustompanewindow.ProgressBar1.Value = 50
                            If commonmodule.powercustompanewindow.DataGridView1.Rows.Count > 0 Then
                                commonmodule.powercustompanewindow.ProgressBar1.Value = 75
                                commonmodule.recentpresentdocroutine("", "", "", "")
                                commonmodule.powercustompanewindow.Panelworkbookinfo.Visible = True
                                commonmodule.powercustompanewindow.Panelrecentdoc.Visible = True
                                commonmodule.powercustompanewindow.Panelshareinfo.Visible = True
                                commonmodule.powercustompanewindow.Panellogininfo.Visible = False
                                commonmodule.powercustompanewindow.Panelbigrecent.Visible = False
                                commonmodule.powercustompanewindow.Panel1.Visible = True
                                commonmodule.powercustompanewindow.Labellogout.Visible = True
                                commonmodule.powercustompanewindow.ToolTip1.SetToolTip(commonmodule.powercustompanewindow.Labellogout, commonmodule.gzohousername)
                                commonmodule.powercustompanewindow.Labelproxysettings.Visible = False
                            End If
                            commonmodule.powercustompanewindow.ProgressBar1.Value = 100
                            ' Within this branch fins is False, so the cache is always written
                            ' after a successful parse, even when no shares came back. Such a
                            ' document then has an empty workbook element, and later calls show no
                            ' rows without asking the server.
                            If fins = False Then
                                sh5xmldom.Save(commonmodule.oslogusername & "share.xml")
                            End If
                        Catch ex As Exception
                            ' Parse failures are shown only at the "Info" log level, as two
                            ' messages: the exception text and its stack trace.
                            If (StrComp(commonmodule.gEvdezaLogLevel, "Info", vbTextCompare) = 0) Then
                                commonmodule.Showmsgwindow("Error while sharing upload document" & ex.Message, 1)
                                commonmodule.Showmsgwindow("Error while sharing upload document:" & ex.StackTrace, 1)
                            End If
                        End Try
                    ElseIf StrComp(servicetype, "upload", vbTextCompare) = 0 And StrComp(sharedtype, "False", vbTextCompare) = 0 And commonmodule.gloginsuccess = True And fins = True Then
                        Try
                            ' On the cached path the grid is rebuilt entirely from share.xml
                            ' without a network call. It therefore shows the shares as they were
                            ' when the element was written.
                            commonmodule.powercustompanewindow.DataGridView1.Rows.Clear()
                            If System.IO.File.Exists(commonmodule.oslogusername & "share.xml") = False Then
                                sh5xmldom.LoadXml("<sharexml></sharexml>")
                                sh5xmldom.Save(commonmodule.oslogusername & "share.xml")
                            End If

                            sh5xmldom.Load(commonmodule.oslogusername & "share.xml")
                            xmlupdateelem = sh5xmldom.DocumentElement

                            ' The loop does not stop at the first matching element, so if
                            ' share.xml holds several elements for one bookid, rows from all of
                            ' them are listed. Panelshareinfo becomes visible only when at least
                            ' one stored child is found. Errors here are swallowed, and the grid
                            ' is left as far as it got.
                            For book_find_loop1 = 0 To xmlupdateelem.ChildNodes.Count - 1
                                If StrComp(xmlupdateelem.ChildNodes(book_find_loop1).Attributes("bookid").InnerText, bookid, vbTextCompare) = 0 Then
                                    For k = 0 To xmlupdateelem.ChildNodes(book_find_loop1).SelectNodes("readonly").Count - 1
                                        temp1 = xmlupdateelem.ChildNodes(book_find_loop1).SelectNodes("readonly").Item(k).InnerText
                                        commonmodule.powercustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, temp1, "ReadOnly", My.Resources.zohoplugin.delete_icon, bookid, "upload")

                                        commonmodule.powercustompanewindow.Panelshareinfo.Visible = True

                                    Next

                                    For k = 0 To xmlupdateelem.ChildNodes(book_find_loop1).SelectNodes("readwriteuser").Count - 1
                                        temp1 = xmlupdateelem.ChildNodes(book_find_loop1).SelectNodes("readwriteuser").Item(k).InnerText

                                        commonmodule.powercustompanewindow.DataGridView1.Rows.Add(My.Resources.zohoplugin.usericongif, temp1, "ReadWrite", My.Resources.zohoplugin.delete_icon, bookid, "upload")
                                        commonmodule.powercustompanewindow.Panelshareinfo.Visible = True

                                    Next

                                End If
                            Next

                        Catch ex As Exception

                        End Try
                    End If

                End If
                ' Only this logged-in path hides the progress bar. The not-logged-in and
                ' no-presentation branches leave the bar as it was, and the unsaved branch returns
                ' before reaching this line.
                commonmodule.powercustompanewindow.ProgressBar1.Visible = False

            End If

        Catch ex As Exception
            ' Errors reach the user only at the "Info" log level. At any other level the panel
            ' keeps whatever state it had when the exception occurred, less the progress bar.
            If Not commonmodule.powercustompanewindow Is Nothing Then commonmodule.powercustompanewindow.ProgressBar1.Visible = False
            If (StrComp(commonmodule.gEvdezaLogLevel, "Info", vbTextCompare) = 0) Then
                commonmodule.Showmsgwindow("Error wordsidecontrol window" & ex.Message, 1)
                commonmodule.Showmsgwindow("Error wordsidecontrol window:" & ex.StackTrace, 1)
            End If

        End Try

    End Sub

#End Region

End Class
