Module presentmodule

    ''' <summary>
    ''' Opens an Evdeza presentation (counterpart of sheetroutine and writerroutine).
    ''' Placeholder: declared so the add-in builds; the work comes with issue [I].
    ''' </summary>
    Public Sub showroutine(ByVal docid As String, ByVal doctype As String, ByVal callingfrom As String)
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
            Dim presentpath As String = pptapp.ActivePresentation.Path
            Dim fullname As String = presentpath & "\" & pptapp.ActivePresentation.Name
            Dim filename As String, docid As String, versionnr As String
            Dim samename As Boolean
            If presentpath <> "" Then
                pptapp.ActivePresentation.Save()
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
                        tempconflictdocusername = Replace(entry.Attributes("Location").InnerText, filename, "")
                        ' A "~" copy beside the presentation means the conflict dialog already ran:
                        ' the copy is saved, closed and deleted, and the version check is skipped.
                        If samename And System.IO.File.Exists(tempconflictdocusername & "~" & filename) Then
                            documentonceagainoverwrite = True
                            For Each pres As PowerPoint.Presentation In pptapp.Presentations
                                If tempconflictdocusername & pres.Name = tempconflictdocusername & "~" & filename Then
                                    pres.Save()
                                    pres.Close()
                                    Exit For
                                End If
                            Next
                            System.IO.File.Delete(tempconflictdocusername & "~" & filename)
                        Else
                            documentonceagainoverwrite = False
                        End If
                        Exit For
                    End If
                Next
            End If

            If docid <> "" Then
                addingnew = False
                servicename = "upload"
                Dim requesturl As String
                If PresentEncryptAuthID <> "" Then
                    requesturl = gEvdezaDocServerName & "savepluginshareddoc.im?docid=" & docid & "&filename=" & filename & "&ticket=" & gEvdezaTicketId & "&authorid=" & PresentEncryptAuthID
                Else
                    requesturl = gEvdezaDocServerName & "saveplugindoc.im?docid=" & docid & "&filename=" & filename & "&ticket=" & gEvdezaTicketId
                End If
                PresentEncryptAuthID = ""
                If samename Then
                    ' The server version differs from the one recorded at download: someone else
                    ' saved in between, and the conflict dialog decides.
                    Dim lastsavedversion As String = Replace(getupdatelatestversion(docid, "upload"), """", "")
                    If StrComp(lastsavedversion, "Exit", CompareMethod.Text) = 0 Then
                        Return
                    End If
                    If StrComp(lastsavedversion, versionnr, CompareMethod.Text) <> 0 And Not documentonceagainoverwrite Then
                        conflictdocid = docid
                        conflictdocname = "~" & filename
                        Dim saveconflict As New sharedocumentconflict()
                        saveconflict.ShowDialog()
                        If Not documentonceagainoverwrite Then
                            Return
                        End If
                    End If
                End If
                Dim docstat As String = uploadpresentation(requesturl, fullname)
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
                If presentpath <> "" Then
                    uploaddocs.TextBox1.Text = pptapp.ActivePresentation.Name
                End If
                uploaddocs.ShowDialog()
            End If

            Dim objinst As Object = ObroVik.MSO.OBDELIXAddinModule.CurrentInstance
            If authorname = "" Then
                objinst.powersidecontrolwindow("")
            Else
                objinst.powersidecontrolwindow(authorname)
            End If
        Catch ex As Exception
            Showmsgwindow("Problem while saving presentation", 2)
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
            If Not (filename.EndsWith(".pptx") Or filename.EndsWith(".ppt")) Then
                filename = filename & powerextn
            End If
            pptapp.ActivePresentation.SaveAs(getNewFileLocation(createfolder & "\" & filename, 1))
            Dim absolutepath As String = pptapp.ActivePresentation.Path & "\" & pptapp.ActivePresentation.Name
            If gEvdezaTicketId <> "" Then
                Dim docstat As String = uploadpresentation(gEvdezaDocServerName & "api/private/xml/uploaddocument?ticket=" & gEvdezaTicketId & "&fid=" & folderid, absolutepath)
                If docstat <> "" Then
                    xmldom.LoadXml(docstat)
                    xmlelem = xmldom.DocumentElement
                    docname = xmlelem.ChildNodes(0).SelectSingleNode("documentName").InnerText
                    docid = xmlelem.ChildNodes(0).SelectSingleNode("docId").InnerText
                End If
                presentationsharetype = False
                Dim versionnr As String = getupdatelatestversion(docid, "upload")
                If versionnr = "" Then
                    versionnr = "1.0"
                End If
                updatedocmapxml(docid, docname, absolutepath, "", "", "upload", "ppt", versionnr, "permission", "", "")
                recentpresentdocroutine(docid, docname, absolutepath, "upload")
                removesharexmldetails(docid)
                Dim objinst As Object = ObroVik.MSO.OBDELIXAddinModule.CurrentInstance
                objinst.powersidecontrolwindow("")
            Else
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
        Dim boundaryline As String = "----------" & DateTime.Now.Ticks.ToString("x")
        Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(requesturl)
        request.ContentType = "multipart/form-data; boundary=" & boundaryline
        request.Method = "POST"
        request.KeepAlive = False
        Dim header As Byte() = System.Text.Encoding.UTF8.GetBytes("--" & boundaryline & vbCrLf & "Content-Disposition: form-data; name=""content""; filename=""" & System.IO.Path.GetFileName(filepath) & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
        Dim trailer As Byte() = System.Text.Encoding.ASCII.GetBytes(vbCrLf & "--" & boundaryline & "--" & vbCrLf)
        Dim filebytes As Byte() = System.IO.File.ReadAllBytes(filepath)
        request.ContentLength = header.Length + filebytes.Length + trailer.Length
        Using requeststream As System.IO.Stream = request.GetRequestStream()
            requeststream.Write(header, 0, header.Length)
            requeststream.Write(filebytes, 0, filebytes.Length)
            requeststream.Write(trailer, 0, trailer.Length)
        End Using
        Using reader As New System.IO.StreamReader(request.GetResponse().GetResponseStream())
            Return reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' Receives the path of a local presentation right before PowerPoint opens it.
    ''' Placeholder: declared so the add-in builds; the work comes with issue [I].
    ''' </summary>
    Public Sub filepowerpointclose(ByVal fullPath As String)
    End Sub

End Module
