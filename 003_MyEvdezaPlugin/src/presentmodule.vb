Imports System.IO
Imports System.Net
Imports System.Xml
Imports System.Text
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
            shareddocvalue = ""
            PresentEncryptAuthID = ""
            If StrComp("main", callingfrom, CompareMethod.Text) = 0 Then
                xmldom.LoadXml(documentstring)
            Else
                xmldom.LoadXml(sidedocumentstring)
            End If
            xmlelem = xmldom.DocumentElement
            If StrComp(doctype, "sharedtomedocs", CompareMethod.Text) = 0 Then
                presentationsharetype = True
            Else
                presentationsharetype = False
            End If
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
                If Not (presentelem.SelectSingleNode("encryptedAuthorId") Is Nothing) Then
                    PresentEncryptAuthID = presentelem.SelectSingleNode("encryptedAuthorId").InnerText
                    createdtime = PresentEncryptAuthID
                End If
                If Not (presentelem.SelectSingleNode("authorName") Is Nothing) Then
                    Authorname = presentelem.SelectSingleNode("authorName").InnerText
                End If
            Next
            If StrComp(servicetype, "upload", CompareMethod.Text) <> 0 Then
                Exit Sub
            End If
            If InStr(filename, ".pptx", CompareMethod.Text) <> 0 Then
                If objpresentationversion.Major < 12 Then
                    Showmsgwindow(".pptx extension file is not supported in this version ", 1)
                    Exit Sub
                End If
            End If
            If StrComp("download", checkworkbooklocalexist(presentid), CompareMethod.Text) = 0 Then
                Dim folderarry() As String = Split(majorfolderpath, "\", , CompareMethod.Binary)
                Dim createfolder As String = createfolderstructure(folderarry)
                createfolder = osxlsdocusername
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
                If Not Path.GetFullPath(Trim(createfolder & filename)).StartsWith(folderfullpath, StringComparison.OrdinalIgnoreCase) Then
                    logthemessage("Error-OpeningOnline-Presentation:invalid presentation name " & filename)
                    Exit Sub
                End If
                If filestatus = 3 Or filestatus = 1 Then
                    updatedlocaldocurl = createfolder & filename
                End If
                WorkbookIsOpen(updatedlocaldocurl, createfolder)
                If File.Exists(updatedlocaldocurl) Then
                    File.Delete(updatedlocaldocurl)
                ElseIf File.Exists(updatedlocaldocurl.Replace(".pptx", ".ppt")) Then
                    File.Delete(updatedlocaldocurl.Replace(".pptx", ".ppt"))
                End If
                absolutepath = createfolder & filename
                If StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                    Dim postDataBytes() As Byte
                    Dim request As HttpWebRequest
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
                    version = getupdatelatestversion(presentid, "upload")
                    updatedocmapxml(presentid, filename, absolutepath, lastmodifiedtime, createdtime, servicetype, "ppt", version, presentationpermission, Authorname, shareddocvalue)
                    recentpresentdocroutine(presentid, filename, absolutepath, servicetype)
                    removesharexmldetails(presentid)
                    Dim openappshow As PowerPoint.Application = GetObject(, "PowerPoint.Application")
                    ' As in writerroutine, an unsaved active presentation makes way for the
                    ' downloaded one when it is opened from the documents window.
                    If openappshow.Presentations.Count > 0 And StrComp("main", callingfrom, CompareMethod.Text) = 0 Then
                        If openappshow.ActivePresentation.Path = "" Then
                            openappshow.ActivePresentation.Close()
                        End If
                    End If
                    openappshow.Presentations.Open(Trim(absolutepath), Office.MsoTriState.msoFalse, Office.MsoTriState.msoFalse, Office.MsoTriState.msoTrue)
                End If
            End If
        Catch ex As Exception
            logthemessage("Error-OpeningOnline-Presentation:" & ex.StackTrace)
            logthemessage("Error-OpeningOnline-Presentation:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the active presentation to Evdeza (counterpart of saveexcelroutine and saveroutine).
    ''' Placeholder: declared so the add-in builds; the work comes with issue [J].
    ''' </summary>
    Public Sub savepresentation()
    End Sub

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
                If StrComp(bkTmp.FullName, Path.GetFullPath(fullPath), CompareMethod.Text) = 0 Then
                    bkTmp.Close()
                    Exit For
                End If
            Next
        Catch ex As Exception
            logthemessage("Error while closing an open presentation:" & ex.Message)
        End Try
    End Sub

End Module
