Imports System.IO
Imports System.Net
Imports System.Xml
Imports System.Text
''' <summary>
''' Holds the PowerPoint side of the add-in. showroutine downloads and opens presentations, while
''' savepresentation and addpresentation upload them through uploadpresentation. All of them work
''' through the shared xmldom, xmlelem, presentationsharetype and PresentEncryptAuthID rather than
''' local copies.
''' </summary>
Module presentmodule

    ''' <summary>
    ''' Opens an Evdeza presentation (counterpart of sheetroutine and writerroutine). "main" reads
    ''' the listing in documentstring (docstreewindow); any other caller reads sidedocumentstring.
    ''' Presentations are stored as "upload" documents only, so they come through the docs
    ''' download, or the shared download when the listing gives a sharedDocId.
    ''' </summary>
    Public Sub showroutine(ByVal docid As String, ByVal doctype As String, ByVal callingfrom As String)
        Try
            Dim presentid As String
            Dim filename As String
            Dim lastmodifiedtime As String
            Dim createdtime As String
            Dim servicetype As String
            Dim Authorname As String
            Dim version As String
            Dim absolutepath As String
            Dim updatedlocaldocurl As String
            Dim j As Integer
            ' Both values are cleared first because the loop sets them only when the matched entry
            ' has sharedDocId or encryptedAuthorId. Without this reset, ids left from an earlier
            ' shared presentation would steer this download and mapping.
            shareddocvalue = ""
            PresentEncryptAuthID = ""
            If StrComp("main", callingfrom, CompareMethod.Text) = 0 Then
                xmldom.LoadXml(documentstring)
            Else
                xmldom.LoadXml(sidedocumentstring)
            End If
            xmlelem = xmldom.DocumentElement
            ' Only the tree's Tag value "sharedtomedocs" (in any case) marks the presentation as
            ' shared; "mydocs" or anything else gives False.
            If StrComp(doctype, "sharedtomedocs", CompareMethod.Text) = 0 Then
                presentationsharetype = True
            Else
                presentationsharetype = False
            End If
            ' The id is placed straight into the XPath predicate. If several entries match, the
            ' loop keeps the values of the last one. If none match, servicetype stays Nothing,
            ' StrComp treats it as "" and the upload check below exits.
            Dim xmlnodelist As XmlNodeList = xmlelem.FirstChild.ChildNodes(0).SelectNodes("document[documentId= '" & docid & "']")
            For j = 0 To xmlnodelist.Count - 1
                Dim presentelem As XmlElement = CType(xmlnodelist.Item(j), XmlElement)
                presentid = presentelem.SelectSingleNode("documentId").InnerText
                filename = presentelem.SelectSingleNode("documentName").InnerText
                lastmodifiedtime = presentelem.SelectSingleNode("lastModifiedTimeInMilliSeconds").InnerText
                If Not (presentelem.SelectSingleNode("createdTimeInMilliSeconds") Is Nothing) Then
                    createdtime = presentelem.SelectSingleNode("createdTimeInMilliSeconds").InnerText
                End If
                servicetype = presentelem.SelectSingleNode("serviceType").InnerText
                If Not (presentelem.SelectSingleNode("sharedDocId") Is Nothing) Then
                    shareddocvalue = presentelem.SelectSingleNode("sharedDocId").InnerText
                End If
                ' For a document with encryptedAuthorId, createdtime is replaced by that id. The
                ' createdtime argument given to updatedocmapxml then carries the author id instead
                ' of a time.
                If Not (presentelem.SelectSingleNode("encryptedAuthorId") Is Nothing) Then
                    PresentEncryptAuthID = presentelem.SelectSingleNode("encryptedAuthorId").InnerText
                    createdtime = PresentEncryptAuthID
                End If
                If Not (presentelem.SelectSingleNode("authorName") Is Nothing) Then
                    Authorname = presentelem.SelectSingleNode("authorName").InnerText
                End If
            Next
            ' Anything but an "upload" document, including a document id not found in the listing,
            ' ends here with nothing downloaded.
            If StrComp(servicetype, "upload", CompareMethod.Text) <> 0 Then
                Exit Sub
            End If
            ' InStr finds ".pptx" anywhere in the name, in any case. For example, with a Major of
            ' 11 the message is shown and nothing is downloaded.
            If InStr(filename, ".pptx", CompareMethod.Text) <> 0 Then
                If objpresentationversion.Major < 12 Then
                    Showmsgwindow(".pptx extension file is not supported in this version ", 1)
                    Exit Sub
                End If
            End If
            ' Any reply from checkworkbooklocalexist other than "download" (compared in any case)
            ' skips the download and the opening altogether.
            If StrComp("download", checkworkbooklocalexist(presentid), CompareMethod.Text) = 0 Then
                ' majorfolderpath ends in "\", so "My Folders\abc\" splits into "My Folders",
                ' "abc" and "". The path used below is rebuilt from osxlsdocusername.
                Dim folderarry() As String = Split(majorfolderpath, "\", , CompareMethod.Binary)
                Dim createfolder As String = createfolderstructure(folderarry)
                createfolder = osxlsdocusername
                ' The first part is appended directly to osxlsdocusername with no "\", and empty
                ' later parts are skipped. For example, "My Folders", "abc" and "" give
                ' osxlsdocusername & "My Folders\abc", and the next line adds the trailing "\".
                For j = 0 To folderarry.Length - 1
                    If j = 0 Then
                        createfolder = Trim(createfolder & folderarry(j))
                    ElseIf j > 0 And folderarry(j) <> "" Then
                        createfolder = Trim(createfolder & "\" & folderarry(j))
                    End If
                Next
                createfolder = createfolder & "\"
                ' The name comes from the server; one that resolves outside the download folder
                ' is refused before anything is deleted or written.
                Dim folderfullpath As String = Path.GetFullPath(createfolder)
                ' createfolder ends in "\", so its full path keeps that separator, and a sibling
                ' folder whose name only starts the same cannot pass. A name such as "..\a.pptx"
                ' resolves one level up and is refused.
                If Not Path.GetFullPath(Trim(createfolder & filename)).StartsWith(folderfullpath, StringComparison.OrdinalIgnoreCase) Then
                    logthemessage("Error-OpeningOnline-Presentation:invalid presentation name " & filename)
                    Exit Sub
                End If
                If filestatus = 3 Or filestatus = 1 Then
                    updatedlocaldocurl = createfolder & filename
                End If
                ' The summary of filepowerpointclose says the Power branch of WorkbookIsOpen
                ' closes a presentation open at this path and deletes the file, so the checks
                ' below may find nothing left to delete.
                WorkbookIsOpen(updatedlocaldocurl, createfolder)
                ' When no .pptx copy exists, a stale .ppt copy of the same name is removed
                ' instead. For example, "deck.pptx" also clears "deck.ppt".
                If File.Exists(updatedlocaldocurl) Then
                    File.Delete(updatedlocaldocurl)
                ElseIf File.Exists(updatedlocaldocurl.Replace(".pptx", ".ppt")) Then
                    File.Delete(updatedlocaldocurl.Replace(".pptx", ".ppt"))
                End If
                absolutepath = createfolder & filename
                ' The download and opening happen only when the host is PowerPoint; in any other
                ' host this routine stops after the folder and file cleanup.
                If StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                    Dim postDataBytes() As Byte
                    Dim request As HttpWebRequest
                    ' A shared document is fetched through the shared download by its sharedDocId.
                    ' An own document is fetched through the docs download by its document id, and
                    ' each kind gets its own form body.
                    If shareddocvalue <> "" Then
                        postDataBytes = Encoding.UTF8.GetBytes("sharedDocName=" & filename)
                        request = HttpWebRequest.Create(gEvdezaDocServerName & "api/private/json/shareddownloaddocument/" & shareddocvalue & "?ticket=" & gEvdezaTicketId)
                    Else
                        postDataBytes = Encoding.UTF8.GetBytes("&docname=" & filename & "docid=" & presentid)
                        request = HttpWebRequest.Create(gEvdezaDocServerName & "api/private/json/downloaddocument/" & presentid & "?ticket=" & gEvdezaTicketId)
                    End If
                    With request
                        .AllowAutoRedirect = False
                        .KeepAlive = False
                        .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                        .Accept = "*/*"
                        .Method = "POST"
                        If proxypresent = True Then
                            .Proxy = cproxy
                        End If
                        .ContentType = "application/x-www-form-urlencoded"
                        .ContentLength = postDataBytes.Length
                        .Headers.Add("Translate", "f")
                        .Headers.Add("Brief", "t")
                    End With
                    Using requestStream As Stream = request.GetRequestStream()
                        requestStream.Write(postDataBytes, 0, postDataBytes.Length)
                        requestStream.Flush()
                        requestStream.Close()
                    End Using
                    ' FileMode.Create truncates any existing file. ReadBytes returns an empty
                    ' array only at the end of the stream, which ends the 1024-byte copy loop.
                    Dim objrespone As HttpWebResponse = request.GetResponse()
                    Dim reader As New BinaryReader(objrespone.GetResponseStream, Encoding.UTF8)
                    Dim outstm As New FileStream(absolutepath, FileMode.Create, FileAccess.Write)
                    Do
                        Dim result As Byte() = reader.ReadBytes(1024)
                        If result.Length = 0 Then Exit Do
                        outstm.Write(result, 0, result.Length)
                    Loop
                    reader.Close()
                    objrespone.Close()
                    outstm.Close()

                    ' Uploaded presentations are always treated as writable, as uploaded
                    ' documents are in Word.
                    presentationpermission = True
                    ' The server version recorded here is what savepresentation later compares
                    ' with, to spot a save made by someone else in between.
                    version = getupdatelatestversion(presentid, "upload")
                    updatedocmapxml(presentid, filename, absolutepath, lastmodifiedtime, createdtime, servicetype, "ppt", version, presentationpermission, Authorname, shareddocvalue)
                    recentpresentdocroutine(presentid, filename, absolutepath, servicetype)
                    ' Any share.xml entry left for this id is dropped, as the share grid does
                    ' after cancelling a share.
                    removesharexmldetails(presentid)
                    ' GetObject attaches to the running PowerPoint. If none is running it throws,
                    ' and the error is only logged below.
                    Dim openappshow As PowerPoint.Application = GetObject(, "PowerPoint.Application")
                    ' As in writerroutine, an unsaved active presentation makes way for the
                    ' downloaded one when it is opened from the documents window.
                    If openappshow.Presentations.Count > 0 And StrComp("main", callingfrom, CompareMethod.Text) = 0 Then
                        ' This nested test runs only when the count check passed, so
                        ' ActivePresentation is never read with no presentation open.
                        If openappshow.ActivePresentation.Path = "" Then
                            openappshow.ActivePresentation.Close()
                        End If
                    End If
                    ' The arguments are ReadOnly False, Untitled False and WithWindow True, so the
                    ' download opens as an editable, visible presentation at its own path.
                    openappshow.Presentations.Open(Trim(absolutepath), Office.MsoTriState.msoFalse, Office.MsoTriState.msoFalse, Office.MsoTriState.msoTrue)
                End If
            End If
        Catch ex As Exception
            ' Failures are only logged; the user sees no message and the window has already
            ' closed.
            logthemessage("Error-OpeningOnline-Presentation:" & ex.StackTrace)
            logthemessage("Error-OpeningOnline-Presentation:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the active presentation to Evdeza (counterpart of saveexcelroutine and saveroutine).
    ''' The presentation is saved locally, looked up in mapzohopresent.xml by name and Location and
    ''' uploaded to its document (presentations only have the "upload" service). An unsaved or
    ''' unmapped presentation goes to the add-new dialog instead.
    ''' </summary>
    Public Sub savepresentation()
        Dim authorname As String
        Try
            Dim pptapp As PowerPoint.Application = GetObject(, "PowerPoint.Application")
            ' A presentation that was never saved has an empty Path. The mapping lookup is then
            ' skipped, docid stays empty and the add-new dialog is used.
            Dim presentpath As String = pptapp.ActivePresentation.Path
            Dim fullname As String = presentpath & "\" & pptapp.ActivePresentation.Name
            Dim filename As String, docid As String, versionnr As String
            Dim samename As Boolean
            If presentpath <> "" Then
                ' The local save comes first so the later upload reads the current content from
                ' disk.
                pptapp.ActivePresentation.Save()
                ' An empty map is written when the file is missing, so the Load below always finds
                ' a document to read.
                If System.IO.File.Exists(oslogusername & "mapzohopresent.xml") = False Then
                    xmldom.LoadXml("<mapxml></mapxml>")
                    xmldom.Save(oslogusername & "mapzohopresent.xml")
                End If
                xmldom.Load(Trim(oslogusername & "mapzohopresent.xml"))
                xmlelem = xmldom.DocumentElement
                Dim i As Integer
                For i = 0 To xmlelem.ChildNodes.Count - 1
                    Dim entry As System.Xml.XmlNode = xmlelem.ChildNodes(i)
                    ' As in saveroutine, the "~" conflict copy matches its original's entry once
                    ' every "~" is removed; samename tells the two apart.
                    If StrComp(Replace(pptapp.ActivePresentation.Name, "~", ""), Trim(entry.SelectSingleNode("present_name").InnerText), CompareMethod.Text) = 0 And StrComp(Replace(fullname, "~", ""), Trim(entry.Attributes("Location").InnerText), CompareMethod.Text) = 0 Then
                        filename = entry.SelectSingleNode("present_name").InnerText
                        ' For example, an active "~deck.pptx" matches the entry "deck.pptx" once
                        ' "~" is removed, and samename is then False.
                        samename = (StrComp(pptapp.ActivePresentation.Name, Trim(filename), CompareMethod.Text) = 0)
                        docid = entry.SelectSingleNode("present_id").InnerText
                        If Not entry.SelectSingleNode("sharedtype") Is Nothing Then
                            presentationsharetype = CBool(entry.SelectSingleNode("sharedtype").InnerText)
                        End If
                        If Not entry.SelectSingleNode("EncryptedAuthID") Is Nothing Then
                            PresentEncryptAuthID = entry.SelectSingleNode("EncryptedAuthID").InnerText
                        End If
                        If Not entry.SelectSingleNode("authorName") Is Nothing Then
                            authorname = entry.SelectSingleNode("authorName").InnerText
                        End If
                        If Not entry.SelectSingleNode("docversion") Is Nothing Then
                            versionnr = Replace(entry.SelectSingleNode("docversion").InnerText, """", "")
                        End If
                        ' Removing the name from Location leaves its folder with a trailing "\".
                        ' For example, "C:\x\abc\deck.pptx" gives "C:\x\abc\".
                        tempconflictdocusername = Replace(entry.Attributes("Location").InnerText, filename, "")
                        ' A "~" copy beside the presentation means the conflict dialog already ran:
                        ' the copy is saved, closed and deleted, and the version check is skipped.
                        If samename And System.IO.File.Exists(tempconflictdocusername & "~" & filename) Then
                            documentonceagainoverwrite = True
                            For Each pres As PowerPoint.Presentation In pptapp.Presentations
                                ' Both sides share the same prefix, so this is a case-sensitive
                                ' test of pres.Name against "~" & filename.
                                If tempconflictdocusername & pres.Name = tempconflictdocusername & "~" & filename Then
                                    pres.Save()
                                    pres.Close()
                                    Exit For
                                End If
                            Next
                            ' The copy is deleted only after it has been closed in PowerPoint.
                            System.IO.File.Delete(tempconflictdocusername & "~" & filename)
                        Else
                            documentonceagainoverwrite = False
                        End If
                        Exit For
                    End If
                Next
            End If

            ' docid is set only when a map entry matched; Nothing counts as "" here.
            If docid <> "" Then
                addingnew = False
                servicename = "upload"
                Dim requesturl As String
                ' A shared presentation is saved through savepluginshareddoc.im with the encrypted
                ' author id, and an own one through saveplugindoc.im.
                If PresentEncryptAuthID <> "" Then
                    requesturl = gEvdezaDocServerName & "savepluginshareddoc.im?docid=" & docid & "&filename=" & filename & "&ticket=" & gEvdezaTicketId & "&authorid=" & PresentEncryptAuthID
                Else
                    requesturl = gEvdezaDocServerName & "saveplugindoc.im?docid=" & docid & "&filename=" & filename & "&ticket=" & gEvdezaTicketId
                End If
                ' Cleared once the URL is built, so a later save of another presentation does not
                ' inherit the author id.
                PresentEncryptAuthID = ""
                If samename Then
                    ' The server version differs from the one recorded at download: someone else
                    ' saved in between, and the conflict dialog decides.
                    Dim lastsavedversion As String = Replace(getupdatelatestversion(docid, "upload"), """", "")
                    ' "Exit" from getupdatelatestversion stops the save before anything is
                    ' uploaded.
                    If StrComp(lastsavedversion, "Exit", CompareMethod.Text) = 0 Then
                        Return
                    End If
                    ' For example, a recorded version "3" and a server version "4" open the
                    ' conflict dialog, unless the "~" branch above has already set
                    ' documentonceagainoverwrite.
                    If StrComp(lastsavedversion, versionnr, CompareMethod.Text) <> 0 And Not documentonceagainoverwrite Then
                        conflictdocid = docid
                        conflictdocname = "~" & filename
                        Dim saveconflict As New sharedocumentconflict()
                        saveconflict.ShowDialog()
                        ' The upload continues only if the dialog leaves
                        ' documentonceagainoverwrite True.
                        If Not documentonceagainoverwrite Then
                            Return
                        End If
                    End If
                End If
                Dim docstat As String = uploadpresentation(requesturl, fullname)
                ' After an accepted upload, the new server version is stored so the next save
                ' compares against it.
                If checkingdocsresponse(docstat) Then
                    modifylatestdocversion(docid, Replace(getupdatelatestversion(docid, "upload"), """", ""))
                    ' Saved from the "~" copy: it takes over the original's name, as in saveroutine.
                    If Not samename Then
                        For Each pres As PowerPoint.Presentation In pptapp.Presentations
                            If tempconflictdocusername & pres.Name = tempconflictdocusername & filename Then
                                pres.Close()
                                Exit For
                            End If
                        Next
                        pptapp.ActivePresentation.SaveAs(tempconflictdocusername & filename)
                        System.IO.File.Delete(fullname)
                    End If
                End If
            ElseIf gEvdezaTicketId <> "" Then
                Dim uploaddocs As New docstreewindow()
                addingnew = True
                uploaddocs.Button1.Text = "Save"
                uploaddocs.Button1.Enabled = True
                uploaddocs.Labeldest.Visible = True
                uploaddocs.labelfilename.Visible = True
                uploaddocs.TextBox1.Visible = True
                ' A non-empty path here means a saved but unmapped file, so its name is offered;
                ' an unsaved one leaves the box empty.
                If presentpath <> "" Then
                    uploaddocs.TextBox1.Text = pptapp.ActivePresentation.Name
                End If
                uploaddocs.ShowDialog()
            End If

            Dim objinst As Object = ObroVik.MSO.OBDELIXAddinModule.CurrentInstance
            ' The pane is refreshed with the author name when the map entry had one, and with ""
            ' otherwise.
            If authorname = "" Then
                objinst.powersidecontrolwindow("")
            Else
                objinst.powersidecontrolwindow(authorname)
            End If
        Catch ex As Exception
            Showmsgwindow("Problem while saving presentation", logger.WarningMessage)
            logthemessage("Savepresentation:" & ex.Message)
            logthemessage("Savepresentation:" & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the active presentation under the local add-in folder (majorfolderpath), uploads it to
    ''' folder folderid and maps it (counterpart of addworddocument).
    ''' </summary>
    Public Sub addpresentation(ByVal folderid As String, ByVal filename As String)
        Try
            Dim pptapp As PowerPoint.Application = GetObject(, "PowerPoint.Application")
            Dim docname As String, docid As String
            ' The local folder is built exactly as in showroutine: osxlsdocusername, then the
            ' parts of majorfolderpath, with empty parts skipped.
            Dim createdfolder() As String = Split(majorfolderpath, "\", , CompareMethod.Binary)
            Dim createfolder As String = sheetmodule.createfolderstructure(createdfolder)
            createfolder = osxlsdocusername
            Dim n As Integer
            For n = 0 To createdfolder.Length - 1
                If n = 0 Then
                    createfolder = Trim(createfolder & createdfolder(n))
                ElseIf Not createdfolder(n) = "" Then
                    createfolder = Trim(createfolder & "\" & createdfolder(n))
                End If
            Next
            ' EndsWith is case-sensitive, so "Deck.PPTX" also gets powerextn appended; "Report"
            ' becomes "Report" & powerextn.
            If Not (filename.EndsWith(".pptx") Or filename.EndsWith(".ppt")) Then
                filename = filename & powerextn
            End If
            pptapp.ActivePresentation.SaveAs(getNewFileLocation(createfolder & "\" & filename, 1))
            ' The path is read back from PowerPoint after SaveAs, so it is the location actually
            ' saved to.
            Dim absolutepath As String = pptapp.ActivePresentation.Path & "\" & pptapp.ActivePresentation.Name
            If gEvdezaTicketId <> "" Then
                ' The presentation is uploaded into folder folderid, and the reply gives the new
                ' documentName and docId.
                Dim docstat As String = uploadpresentation(gEvdezaDocServerName & "api/private/xml/uploaddocument?ticket=" & gEvdezaTicketId & "&fid=" & folderid, absolutepath)
                ' With an empty reply, docname and docid stay unset but the mapping steps still
                ' run.
                If docstat <> "" Then
                    xmldom.LoadXml(docstat)
                    xmlelem = xmldom.DocumentElement
                    docname = xmlelem.ChildNodes(0).SelectSingleNode("documentName").InnerText
                    docid = xmlelem.ChildNodes(0).SelectSingleNode("docId").InnerText
                End If
                presentationsharetype = False
                Dim versionnr As String = getupdatelatestversion(docid, "upload")
                ' An empty version reply is recorded as "1.0".
                If versionnr = "" Then
                    versionnr = "1.0"
                End If
                updatedocmapxml(docid, docname, absolutepath, "", "", "upload", "ppt", versionnr, "permission", "", "")
                recentpresentdocroutine(docid, docname, absolutepath, "upload")
                removesharexmldetails(docid)
                Dim objinst As Object = ObroVik.MSO.OBDELIXAddinModule.CurrentInstance
                objinst.powersidecontrolwindow("")
            Else
                ' The presentation has already been saved locally by this point; only the upload
                ' and mapping are skipped.
                Showmsgwindow("Login to your Account and Add", 1)
            End If
        Catch ex As Exception
            logthemessage("Addpresentation-Error:" & ex.StackTrace)
            logthemessage("Addpresentation-Error:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the file as the one "content" part of a multipart POST (as addworddocument and
    ''' saveroutine do) and returns the reply text.
    ''' </summary>
    Private Function uploadpresentation(ByVal requesturl As String, ByVal filepath As String) As String
        ' The boundary is the current tick count in hex, so each request gets a fresh one.
        Dim boundaryline As String = "----------" & DateTime.Now.Ticks.ToString("x")
        Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(requesturl)
        request.ContentType = "multipart/form-data; boundary=" & boundaryline
        request.Method = "POST"
        request.KeepAlive = False
        ' The part header is UTF-8 so a non-ASCII file name survives, while the closing boundary
        ' needs only ASCII.
        Dim header As Byte() = System.Text.Encoding.UTF8.GetBytes("--" & boundaryline & vbCrLf & "Content-Disposition: form-data; name=""content""; filename=""" & System.IO.Path.GetFileName(filepath) & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
        Dim trailer As Byte() = System.Text.Encoding.ASCII.GetBytes(vbCrLf & "--" & boundaryline & "--" & vbCrLf)
        Dim filebytes As Byte() = System.IO.File.ReadAllBytes(filepath)
        ' The whole file is read into memory, and the length is the exact sum of the three pieces
        ' written below.
        request.ContentLength = header.Length + filebytes.Length + trailer.Length
        Using requeststream As System.IO.Stream = request.GetRequestStream()
            requeststream.Write(header, 0, header.Length)
            requeststream.Write(filebytes, 0, filebytes.Length)
            requeststream.Write(trailer, 0, trailer.Length)
        End Using
        ' Any network or HTTP error is thrown from here into the caller's Try.
        Using reader As New System.IO.StreamReader(request.GetResponse().GetResponseStream())
            Return reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' Receives the path of a local presentation right before PowerPoint opens it, and closes
    ''' an open presentation of that path (compare the Power branch of WorkbookIsOpen, which also
    ''' deletes the file) so that the file is opened afresh from disk.
    ''' </summary>
    Public Sub filepowerpointclose(ByVal fullPath As String)
        Try
            Dim bkTmp As PowerPoint.Presentation
            Dim oppt As PowerPoint.Application = GetObject(, "PowerPoint.Application")
            For Each bkTmp In oppt.Presentations
                ' FullName is compared with the normalized path in any case, and only the first
                ' match is closed.
                If StrComp(bkTmp.FullName, Path.GetFullPath(fullPath), CompareMethod.Text) = 0 Then
                    bkTmp.Close()
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' A failure, such as no running PowerPoint, is only logged, and the caller's open goes
            ' ahead.
            logthemessage("Error while closing an open presentation:" & ex.Message)
        End Try
    End Sub

End Module
