' Moves workbooks between the running Excel instance and two remote services. It downloads a
' listed document into a local folder tree and opens it, uploads the active workbook when it is
' saved, and adds a new workbook to a server folder. The routines share module-wide state declared
' elsewhere: the xmldom/xmlelem parser, the ticket and server base addresses, and flags such as
' workbooksharetype, workbookpermission and ExcelEncryptAuthID, so each routine reloads xmldom
' before it reads it. Opened and added workbooks are recorded through updatedocmapxml, and
' saveexcelroutine finds the active workbook again by name and location in a mapping XML file
' under oslogusername. Server replies are turned back into mapping entries by updatesaveinfo and
' createsaveinfo.
Imports System.IO
Imports System.Net
Imports System.XML
Imports System.Text
Imports ObroVik.MSO
Module sheetmodule

    ''' <summary>
    ''' Downloads the document whose id is bookname, stores it under the local folder built from
    ''' majorfolderpath, records it and opens it in Excel. callingfrom "main" reads the listing from
    ''' documentstring and any other value reads sidedocumentstring. booktype "sharedtomedocs" marks
    ''' the workbook as shared, which later decides whether the server permission is consulted. Any
    ''' exception is logged and swallowed, so a failed download leaves Excel unchanged and the
    ''' caller is not told.
    ''' </summary>
    Public Sub sheetroutine(ByVal bookname As String, ByVal booktype As String, ByVal callingfrom As String)
        Dim workbookid As String, workbook_name As String, latestversion As String, lastmodifiedtime As String
        Dim workbookauthor As String, workbookcreatedtime As String
        Dim counter As Integer
        Dim wbookdownloadpath As String
        Try
            Dim pathstring As String
            Dim fullpathstring As String
            Dim permissionvalue As String
            Dim workbookservicetype As String
            Dim j As Integer
            Dim xmlnodelist As XmlNodeList
            Dim xmlthirdchild As XmlElement
            ' Reset on every call so that flags from an earlier document do not carry over.
            ' sharedoc becomes True only if a matching entry has an authorId node.
            sharedoc = False
            If (StrComp("main", callingfrom, CompareMethod.Text) = 0) Then
                xmldom.LoadXml(documentstring)
            Else
                xmldom.LoadXml(sidedocumentstring)
            End If
            xmlelem = xmldom.DocumentElement
            workbookservicetype = ""
            shareddocvalue = ""
            If (StrComp(booktype, "sharedtomedocs", CompareMethod.Text) = 0) Then
                workbooksharetype = True
            Else
                workbooksharetype = False
            End If
            ' Matches document elements under the root's first child's first child by exact
            ' documentId. If nothing matches, the loop does not run and workbookid, workbook_name
            ' and lastmodifiedtime stay Nothing.
            xmlnodelist = xmlelem.FirstChild.ChildNodes(0).SelectNodes("document[documentId= '" & bookname & "']")
            For j = 0 To xmlnodelist.Count - 1
                ' Each pass takes the j-th match again. If several entries share the id, the
                ' values from the last one are the ones that remain.
                xmlthirdchild = CType(xmlelem.FirstChild.ChildNodes(0).SelectNodes("document[documentId= '" & bookname & "']").Item(j), XmlElement)
                workbookid = xmlthirdchild.SelectSingleNode("documentId").InnerText
                workbook_name = xmlthirdchild.SelectSingleNode("documentName").InnerText
                lastmodifiedtime = xmlthirdchild.SelectSingleNode("lastModifiedTimeInMilliSeconds").InnerText
                If Not (xmlthirdchild.SelectSingleNode("createdTimeInMilliSeconds") Is Nothing) Then
                    workbookcreatedtime = xmlthirdchild.SelectSingleNode("createdTimeInMilliSeconds").InnerText
                End If
                If Not (xmlthirdchild.SelectSingleNode("authorId") Is Nothing) Then
                    sharedoc = True
                End If
                If Not (xmlthirdchild.SelectSingleNode("serviceType") Is Nothing) Then
                    workbookservicetype = xmlthirdchild.SelectSingleNode("serviceType").InnerText
                End If
                If Not (xmlthirdchild.SelectSingleNode("sharedDocId") Is Nothing) Then
                    shareddocvalue = xmlthirdchild.SelectSingleNode("sharedDocId ").InnerText
                End If
                If Not (xmlthirdchild.SelectSingleNode("authorName") Is Nothing) Then
                    workbookauthor = xmlthirdchild.SelectSingleNode("authorName ").InnerText
                End If
                ' When encryptedAuthorId is present it is stored module-wide for later shared
                ' saves, and it also replaces workbookcreatedtime. That replaced value is what
                ' updatedocmapxml receives as the created-time argument.
                If Not (xmlthirdchild.SelectSingleNode("encryptedAuthorId") Is Nothing) Then
                    ExcelEncryptAuthID = xmlthirdchild.SelectSingleNode("encryptedAuthorId").InnerText
                    workbookcreatedtime = ExcelEncryptAuthID
                End If
            Next
            ' Documents of the sheet service type carry no extension in their listing name, so
            ' excelextn is appended. Uploaded documents keep their own name, and an .xlsx one is
            ' refused when the Excel major version is below 12.
            If (StrComp(workbookservicetype, "zohosheet", CompareMethod.Text) = 0) Then
                workbook_name = Trim(workbook_name & excelextn)
            ElseIf (StrComp(workbookservicetype, "upload", CompareMethod.Text) = 0) Then
                If (InStr(workbook_name, ".xlsx", CompareMethod.Text) <> 0) Then
                    If (objexcelversion.Major < 12) Then
                        Showmsgwindow(".xlsx extension file is not supported in this version ", 1)
                        Exit Sub
                    End If
                End If
            End If
            ' Work goes ahead only when checkworkbooklocalexist reports "download" for this id;
            ' any other answer ends the routine without opening anything.
            If StrComp("download", checkworkbooklocalexist(workbookid), CompareMethod.Text) = 0 Then
                Dim strFolderList() As String
                strFolderList = Split(majorfolderpath, "\", , CompareMethod.Binary)
                ' Called to create each folder level on disk. The path is then rebuilt from
                ' osxlsdocusername in the loop below, which skips empty segments. For example,
                ' majorfolderpath "A\B\" splits into {"A","B",""} and gives osxlsdocusername &
                ' "A\B", followed by the trailing "\" added next.
                pathstring = createfolderstructure(strFolderList)
                pathstring = osxlsdocusername
                For j = 0 To (strFolderList.Length - 1)
                    If j = 0 Then
                        pathstring = Trim(pathstring & strFolderList(j))
                    ElseIf (j > 0 And strFolderList(j) <> "") Then
                        pathstring = Trim(pathstring & "\" & strFolderList(j))
                    End If
                Next
                pathstring = pathstring & "\"
                If Not IsPathInsideFolder(pathstring, pathstring & workbook_name) Then
                    logthemessage("Error-OpeningOnline-Workbook:invalid workbook name " & workbook_name)
                    Exit Sub
                End If
                ' The download path is assigned only for filestatus 1 or 3; for other values
                ' wbookdownloadpath keeps its earlier value.
                If (filestatus = 3) Or (filestatus = 1) Then
                    wbookdownloadpath = (pathstring & workbook_name)
                End If
                If WorkbookIsOpen((wbookdownloadpath), pathstring) Then
                End If
                ' Removes the stale local copy before downloading. If the .xlsx file is absent but
                ' a same-named .xls exists, that file is deleted instead.
                If (File.Exists(wbookdownloadpath) = True) Then
                    File.Delete(wbookdownloadpath)
                ElseIf (File.Exists(wbookdownloadpath.Replace(".xlsx", ".xls")) = True) Then
                    File.Delete(wbookdownloadpath.Replace(".xlsx", ".xls"))
                End If
                fullpathstring = pathstring & workbook_name
                If (StrComp(typeofobject, "Excel") = 0) Then
                    If (StrComp(workbookservicetype, "zohosheet", CompareMethod.Text) = 0) Then
                        Dim workBookInfo As New WebClient()
                        ' The extension without its dot becomes a path segment, so excelextn
                        ' ".xls" gives ".../api/private/xls/download/<id>". WebClient writes the
                        ' reply straight to pathstring & workbook_name.
                        workBookInfo.DownloadFile(gEvdezaSheetServerName & "api/private/" & Replace(excelextn, ".", "") & "/download/" & workbookid & "?apikey=" & APIKEY & "&ticket=" & gEvdezaTicketId, Trim(pathstring & workbook_name))
                    ElseIf (StrComp(workbookservicetype, "upload", CompareMethod.Text) = 0) Then
                        Dim xbuffer() As Byte
                        Dim request As HttpWebRequest
                        ' Shared documents are fetched by their shared id with a sharedDocName
                        ' form field. Owned documents are fetched by document id with docname and
                        ' docid fields. Either way the body is form-encoded and POSTed.
                        If (shareddocvalue <> "") Then
                            xbuffer = System.Text.Encoding.UTF8.GetBytes("sharedDocName=" & workbook_name)
                            request = HttpWebRequest.Create(gEvdezaDocServerName & "api/private/json/shareddownloaddocument/" & shareddocvalue & "?ticket=" & gEvdezaTicketId)
                        Else
                            xbuffer = System.Text.Encoding.UTF8.GetBytes("&docname=" & workbook_name & "&docid=" & workbookid)
                            request = HttpWebRequest.Create(gEvdezaDocServerName & "api/private/json/downloaddocument/" & workbookid & "?ticket=" & gEvdezaTicketId & "&apikey=" & APIKEY)
                        End If

                        With request
                            ' With redirects off, a redirect reply is returned as it is rather
                            ' than followed, and its body is what gets written to the file below.
                            .AllowAutoRedirect = False
                            .KeepAlive = False
                            .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                            .Accept = "*/*"
                            .Method = "POST"
                            If (proxypresent = True) Then
                                .Proxy = cproxy
                            End If
                            .ContentType = "application/x-www-form-urlencoded"
                            ' ContentLength must equal the bytes written to the request stream
                            ' below, which is exactly xbuffer.
                            .ContentLength = xbuffer.Length
                            .Headers.Add("Translate", "f")
                            .Headers.Add("Brief", "t")
                        End With
                        Dim filestream As FileStream
                        Dim downloadcount As Long
                        Dim response As HttpWebResponse = Nothing
                        Dim readstream As Stream
                        Dim currentPercent As Long

                        Using requeststream As Stream = request.GetRequestStream
                            requeststream.Write(xbuffer, 0, xbuffer.Length)
                            requeststream.Flush()
                            requeststream.Close()
                        End Using
                        ' The request body has to be fully written and the stream closed before
                        ' GetResponse, or the request is not sent as a complete POST.
                        response = request.GetResponse
                        Dim readdata As BinaryReader = Nothing
                        filestream = New FileStream(pathstring & workbook_name, FileMode.Create, FileAccess.ReadWrite)
                        downloadcount = 0
                        readstream = response.GetResponseStream()
                        readdata = New BinaryReader(readstream, System.Text.Encoding.UTF8)
                        ' Copies the reply in blocks of up to 1024 bytes. ReadBytes returns an
                        ' empty array only at end of stream, which ends the loop. The BinaryReader
                        ' encoding plays no part because only raw bytes are read.
                        Do
                            Dim toReadFromStream() As Byte = readdata.ReadBytes(1024)
                            If toReadFromStream.Length = 0 Then
                                Exit Do
                            End If
                            filestream.Write(toReadFromStream, 0, toReadFromStream.Length)
                            downloadcount = downloadcount + toReadFromStream.Length
                            ' Progress as a percentage of the declared length: 51200 of 102400
                            ' bytes gives 50.
                            currentPercent = (downloadcount * 100) / response.ContentLength
                        Loop
                        readdata.Close()
                        response.Close()
                        filestream.Close()
                    End If
                    If (counter = 0) Then
                        Dim objExcelProcess As Excel.Application
                        ' Attaches to the Excel instance that is already running. If none is
                        ' running, GetObject throws and the Catch logs the error.
                        objExcelProcess = GetObject(, "Excel.Application")
                        If (StrComp(workbookservicetype, "zohosheet", CompareMethod.Text) = 0) Then
                            latestversion = getupdatelatestversion(workbookid, "zohosheet")
                            permissionvalue = getupdatedocumentpermission(workbookid)
                            ' Owned workbooks are always writable. For shared ones the server
                            ' permission string decides: "TRUE" makes the workbook writable and
                            ' "FALSE" makes it read-only with a status-bar note. Any other string
                            ' leaves workbookpermission as the last call set it.
                            If workbooksharetype = False Then
                                workbookpermission = True
                            ElseIf workbooksharetype = True Then
                                If (StrComp("TRUE", permissionvalue, CompareMethod.Text) = 0) Then
                                    workbookpermission = True
                                    objExcelProcess.StatusBar = ""
                                ElseIf (StrComp("FALSE", permissionvalue, CompareMethod.Text) = 0) Then
                                    workbookpermission = False
                                    objExcelProcess = GetObject(, "Excel.Application")
                                    objExcelProcess.StatusBar = "This is Readonly WorkBook"
                                End If
                            End If
                        ElseIf (StrComp(workbookservicetype, "upload", CompareMethod.Text) = 0) Then
                            workbookpermission = True
                            latestversion = getupdatelatestversion(workbookid, "upload")
                        End If
                        ' The mapping entry and the recent-documents entry are written before the
                        ' file is opened. fullpathstring here is the same folder and name that
                        ' Workbooks.Open uses just below.
                        updatedocmapxml(workbookid, workbook_name, fullpathstring, lastmodifiedtime, workbookcreatedtime, workbookservicetype, "xls", latestversion, workbookpermission, workbookauthor, shareddocvalue)
                        recentexceldocroutine(workbookid, workbook_name, fullpathstring, workbookservicetype)
                        objExcelProcess = GetObject(, "Excel.Application")
                        removesharexmldetails(workbookid)
                        objExcelProcess.Workbooks.Open(Trim(pathstring & workbook_name))
                        objExcelProcess.ActiveWorkbook.Activate()
                        objExcelProcess.Visible = True
                    End If
                End If
            End If
        Catch ex As Exception
            logthemessage("Error-OpeningOnline-Workbook:" & ex.StackTrace)
            logthemessage("Error-OpeningOnline-Workbook:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the active Excel workbook locally and then uploads it to the service recorded for it
    ''' in the mapping file. A workbook with no path has never been saved to disk, and a workbook
    ''' with no mapping entry is unknown to the services; in both cases the save-as-new dialog is
    ''' shown instead of an upload. A name starting with "~" marks a conflict copy. Its upload
    ''' replaces the original, after which the original is closed and deleted and the copy takes the
    ''' original's name.
    ''' </summary>
    Public Sub saveexcelroutine()
        Dim workbookname As String, createdtime As String, fullworkbook As String, tempname As String
        Dim path_str As String, authorname As String, bookservicetype As String, bookid As String
        Dim docversion As String
        Dim latestversion As String
        Dim pathstring As String
        Dim samename As Boolean
        Dim objObject As Object
        Try
            Dim objexcelprocess As Excel.Application
            objexcelprocess = GetObject(, "Excel.application")
            path_str = objexcelprocess.ActiveWorkbook.Path
            fullworkbook = objexcelprocess.ActiveWorkbook.Path & "\" & objexcelprocess.ActiveWorkbook.Name
            tempname = fullworkbook
            ' ActiveWorkbook.Path is empty for a workbook never saved to disk, which sends control
            ' to the new-document dialog at the end.
            If path_str <> "" Then
                objexcelprocess.StatusBar = "Saving Excel Workbook"
                objexcelprocess.ActiveWorkbook.Save()
                ' Creates an empty mapping document on first use so the Load below always has a
                ' file to read.
                If (File.Exists(oslogusername & "mapzohoexcel.xml") = False) Then
                    xmldom.LoadXml("<mapxml></mapxml>")
                    xmldom.Save(oslogusername & "mapzohoexcel.xml")
                End If
                xmldom.Load(Trim(oslogusername & "mapzohoexcel.xml"))
                xmlelem = xmldom.DocumentElement
                Dim i As Integer
                Dim Isequal As String
                ' The first branch matches an entry on both the workbook name and the full
                ' location, ignoring case. The second matches after removing "~" from both. For
                ' example, "C:\d\~Budget.xlsx" matches the entry for "Budget.xlsx" at
                ' "C:\d\Budget.xlsx". Only the first matching entry is used.
                For i = 0 To xmlelem.ChildNodes.Count - 1
                    If StrComp(objexcelprocess.ActiveWorkbook.Name, Trim(xmlelem.ChildNodes(i).SelectSingleNode("book_name").InnerText), CompareMethod.Text) = 0 And StrComp(tempname, Trim(xmlelem.ChildNodes(i).Attributes("Location").InnerText), CompareMethod.Text) = 0 Then
                        workbookname = xmlelem.ChildNodes(i).SelectSingleNode("book_name").InnerText
                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("book_id") Is Nothing) Then
                            bookid = xmlelem.ChildNodes(i).SelectSingleNode("book_id").InnerText
                        End If
                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("servicetype") Is Nothing) Then
                            bookservicetype = xmlelem.ChildNodes(i).SelectSingleNode("servicetype").InnerText
                        End If
                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("sharedtype") Is Nothing) Then
                            Isequal = xmlelem.ChildNodes(i).SelectSingleNode("sharedtype").InnerText
                            workbooksharetype = CBool(Isequal)
                        End If
                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("EncryptedAuthID") Is Nothing) Then
                            ExcelEncryptAuthID = xmlelem.ChildNodes(i).SelectSingleNode("EncryptedAuthID").InnerText
                        End If
                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("shareddocvalue") Is Nothing) Then
                            shareddocvalue = xmlelem.ChildNodes(i).SelectSingleNode("shareddocvalue ").InnerText
                        End If
                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("authorName") Is Nothing) Then
                            authorname = xmlelem.ChildNodes(i).SelectSingleNode("authorName").InnerText
                        End If
                        tempconflictxlsusername = ""
                        ' The node's second attribute, with the active workbook name removed,
                        ' gives the folder prefix where a "~" conflict copy of this workbook would
                        ' sit.
                        If Not (xmlelem.ChildNodes(i).Attributes(1) Is Nothing) And tempconflictxlsusername = "" Then
                            tempconflictxlsusername = xmlelem.ChildNodes(i).Attributes(1).InnerText
                            tempconflictxlsusername = Replace(tempconflictxlsusername, objexcelprocess.ActiveWorkbook.Name, "")
                        End If
                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("created_time") Is Nothing) Then
                            createdtime = xmlelem.ChildNodes(i).SelectSingleNode("created_time").InnerText
                        End If
                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("modified_time") Is Nothing) Then
                        End If
                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("docversion") Is Nothing) Then
                            docversion = xmlelem.ChildNodes(i).SelectSingleNode("docversion").InnerText
                        End If
                        ' If a conflict copy exists beside the original, it is saved, closed and
                        ' deleted. workbookonceagainoverwrite is set so that the version check
                        ' below uploads without asking again.
                        If (File.Exists(tempconflictxlsusername & "~" & workbookname) = True) Then
                            workbookonceagainoverwrite = True
                            For Each wb As Excel.Workbook In objexcelprocess.Workbooks
                                pathstring = tempconflictxlsusername & wb.Name
                                If pathstring = tempconflictxlsusername & "~" & workbookname Then
                                    wb.Save()
                                    wb.Close()
                                    File.Delete(pathstring)
                                    Exit For
                                End If
                            Next
                            If (File.Exists(tempconflictxlsusername & "~" & workbookname) = True) Then
                                File.Delete(tempconflictxlsusername & "~" & workbookname)
                            End If
                            tempconflictxlsusername = ""
                        Else
                            workbookonceagainoverwrite = False
                        End If
                        samename = True
                        Exit For
                    ElseIf StrComp(Replace(objexcelprocess.ActiveWorkbook.Name, "~", ""), Trim(xmlelem.ChildNodes(i).SelectSingleNode("book_name").InnerText), CompareMethod.Text) = 0 And StrComp(Replace(tempname, "~", ""), Trim(xmlelem.ChildNodes(i).Attributes("Location").InnerText), CompareMethod.Text) = 0 Then
                        samename = False
                        workbookname = xmlelem.ChildNodes(i).SelectSingleNode("book_name").InnerText
                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("book_id") Is Nothing) Then
                            bookid = xmlelem.ChildNodes(i).SelectSingleNode("book_id").InnerText
                        End If
                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("servicetype") Is Nothing) Then
                            bookservicetype = xmlelem.ChildNodes(i).SelectSingleNode("servicetype").InnerText
                        End If
                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("sharedtype") Is Nothing) Then
                            Isequal = xmlelem.ChildNodes(i).SelectSingleNode("sharedtype").InnerText
                            workbooksharetype = CBool(Isequal)
                        End If

                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("created_time") Is Nothing) Then
                            createdtime = xmlelem.ChildNodes(i).SelectSingleNode("created_time").InnerText
                        End If
                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("modified_time") Is Nothing) Then
                        End If
                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("docversion") Is Nothing) Then
                            docversion = xmlelem.ChildNodes(i).SelectSingleNode("docversion").InnerText
                        End If
                        If Not (xmlelem.ChildNodes(i).SelectSingleNode("authorName") Is Nothing) Then
                            authorname = xmlelem.ChildNodes(i).SelectSingleNode("authorName").InnerText
                        End If
                        Exit For
                    End If
                Next
                ' If no entry matched, bookid is still Nothing. In VB, Nothing compares equal to
                ' "", so the new-document dialog is shown instead of an upload.
                If bookid <> "" Then
                    Dim objXmlhttp As HttpWebRequest
                    Dim strstream As String
                    Dim buffer As Byte()
                    Dim boundaryline As String
                    Dim buffer1 As Byte()
                    Dim fileStream As FileStream
                    Dim bytesRead As Integer
                    Dim requestStream As Stream
                    Dim totallength As Long
                    Dim objWebHttpResponse As WebResponse
                    Dim objStream As Stream
                    Dim objStreamReader As StreamReader
                    Dim strWebpage As String
                    Dim requesturl As String
                    addingnew = False
                    ' The boundary is ten dashes followed by the current tick count in hex. It
                    ' separates the multipart header and trailer from the file bytes, so it must
                    ' not occur inside the file content.
                    boundaryline = "----------" & DateTime.Now.Ticks.ToString("x")
                    If StrComp(bookservicetype, "upload", CompareMethod.Text) = 0 Then
                        servicename = "upload"
                        ' Workbooks carrying an encrypted author id are saved through the
                        ' shared-document endpoint, with that id as authorid. The rest go through
                        ' the plain save endpoint.
                        If (ExcelEncryptAuthID <> "") Then
                            requesturl = (gEvdezaDocServerName & "savepluginshareddoc.im?docid=" & bookid & "&filename=" & workbookname & "&ticket=" & gEvdezaTicketId & "&authorid=" & ExcelEncryptAuthID)
                        Else
                            requesturl = (gEvdezaDocServerName & "saveplugindoc.im?docid=" & bookid & "&filename=" & workbookname & "&ticket=" & gEvdezaTicketId)
                        End If

                        latestversion = getupdatelatestversion(bookid, "upload")
                        If samename Then
                            ' A server version different from the one recorded at download means
                            ' someone else saved in between. The conflict dialog gets the id and a
                            ' "~" name for a copy. If the dialog leaves workbookonceagainoverwrite
                            ' False, the save stops before anything is uploaded.
                            If (StrComp(latestversion, docversion, CompareMethod.Text) <> 0) And workbookonceagainoverwrite = False Then
                                conflictbookid = ""
                                conflictbookname = ""
                                conflictbookid = bookid
                                conflictbookname = "~" & workbookname
                                Dim saveconflict As New sharedocumentconflict()
                                saveconflict.ShowDialog()
                                If workbookonceagainoverwrite = False Then
                                    Exit Sub
                                End If
                            End If
                        End If
                        ' Cleared once the URL is built so that the id is not reused when a
                        ' different workbook is saved next.
                        ExcelEncryptAuthID = ""
                    ElseIf StrComp(bookservicetype, "zohosheet", CompareMethod.Text) = 0 Then
                        servicename = "zohosheet"
                        latestversion = getupdatelatestversion(bookid, "zohosheet")
                        ' The version just fetched is sent with the overwrite request, and the
                        ' same value is compared with docversion below.
                        requesturl = (gEvdezaSheetServerName & "api/private/xml/overwritebook/" & bookid & "?apikey=" & APIKEY & Trim("&ticket=") & gEvdezaTicketId & "&version=" & latestversion)
                        If samename Then
                            If (StrComp(latestversion, docversion, CompareMethod.Text) <> 0) And workbookonceagainoverwrite = False Then
                                conflictbookid = ""
                                conflictbookname = ""
                                conflictbookid = bookid
                                conflictbookname = "~" & workbookname
                                Dim saveconflict As New sharedocumentconflict()
                                saveconflict.ShowDialog()
                                If workbookonceagainoverwrite = False Then
                                    Exit Sub
                                End If
                            End If
                        End If
                        ExcelEncryptAuthID = ""
                    End If
                    ExcelEncryptAuthID = ""
                    objXmlhttp = HttpWebRequest.Create(requesturl)
                    objXmlhttp.ContentType = "multipart/form-data; boundary=" & boundaryline
                    objXmlhttp.Method = "POST"
                    Dim builder As StringBuilder = New StringBuilder
                    builder.Append("--")
                    builder.Append(boundaryline)
                    builder.Append(vbCrLf)
                    builder.Append("Content-Disposition: form-data; name=""")
                    builder.Append("content")
                    builder.Append("""; filename=""")
                    builder.Append(Path.GetFileName(fullworkbook))
                    builder.Append("""")
                    builder.Append(vbCrLf)
                    builder.Append("Content-Type: ")
                    builder.Append("xls;")
                    builder.Append("")
                    builder.Append(vbCrLf)
                    builder.Append(vbCrLf)
                    strstream = builder.ToString()
                    Console.WriteLine(builder.ToString())
                    buffer = System.Text.Encoding.UTF8.GetBytes(strstream)
                    ' The trailer closes the multipart body: CRLF, "--", boundary, "--", CRLF.
                    ' That is eight bytes plus the boundary, so a 25-character boundary gives 33
                    ' bytes.
                    buffer1 = System.Text.Encoding.ASCII.GetBytes(vbCrLf & "--" & boundaryline & "--" & vbCrLf)
                    fileStream = New FileStream(fullworkbook, FileMode.Open, IO.FileAccess.Read, FileShare.ReadWrite)
                    ' Content-Length must be exactly header bytes plus file bytes plus trailer
                    ' bytes. With a 150-byte header, a 20000-byte file and a 33-byte trailer it is
                    ' 20183, and a mismatch makes the stream writes fail.
                    totallength = buffer.Length + fileStream.Length + buffer1.Length
                    objXmlhttp.ContentLength = totallength
                    objXmlhttp.KeepAlive = False
                    requestStream = objXmlhttp.GetRequestStream()
                    requestStream.Write(buffer, 0, buffer.Length)
                    ' The buffer is 4096 bytes, or the whole file if smaller. A 1000-byte file
                    ' gets a 1000-byte buffer, and an empty file gets a zero-length array whose
                    ' first Read returns 0.
                    Dim chunk As Byte() = New Byte(Math.Min(4096, CInt(fileStream.Length)) - 1) {}
                    ' InlineAssignHelper stores the count in bytesRead and also returns it, so one
                    ' expression both feeds the Write and ends the loop at 0.
                    Do While (InlineAssignHelper(bytesRead, fileStream.Read(chunk, 0, chunk.Length))) <> 0
                        requestStream.Write(chunk, 0, bytesRead)
                    Loop
                    requestStream.Write(buffer1, 0, buffer1.Length)
                    requestStream.Close()
                    fileStream.Close()
                    objWebHttpResponse = objXmlhttp.GetResponse()
                    objStream = objWebHttpResponse.GetResponseStream
                    objStreamReader = New StreamReader(objStream)
                    strWebpage = objStreamReader.ReadToEnd()
                    objStreamReader.Close()
                    ' The upload service replies in plain text, which checkingdocsresponse
                    ' inspects. The sheet service replies in XML, checked for an error code below.
                    ' The stored version is refreshed only after a text reply that reports
                    ' success.
                    If (StrComp(bookservicetype, "upload", CompareMethod.Text) = 0) Then
                        If (checkingdocsresponse(strWebpage) = True) Then
                            objexcelprocess.StatusBar = "Sucessfully saved"
                            latestversion = getupdatelatestversion(bookid, "upload")
                            modifylatestdocversion(bookid, latestversion)
                        End If
                        ' After a conflict copy is uploaded, any open workbook at the original
                        ' path is saved, closed and deleted, along with the file itself. The
                        ' active "~" copy is then saved under the name without "~", and the "~"
                        ' file is removed. For example, "C:\d\~Budget.xlsx" becomes
                        ' "C:\d\Budget.xlsx".
                        If (samename = False) Then
                            Dim oldworkbookmatch As String
                            Dim fullworkbook1 As String
                            Dim excelprocess1 As Excel.Application = GetObject(, "Excel.Application")
                            If (excelprocess1.Workbooks.Count > 0) Then
                                fullworkbook1 = objexcelprocess.ActiveWorkbook.Path & "\" & workbookname
                                For Each wb As Excel.Workbook In excelprocess1.Workbooks
                                    oldworkbookmatch = tempconflictxlsusername & wb.Name
                                    If oldworkbookmatch = fullworkbook1 Then
                                        wb.Save()
                                        wb.Close()
                                        File.Delete(oldworkbookmatch)
                                        Exit For
                                    End If
                                Next
                                If (File.Exists(fullworkbook1) = True) Then
                                    File.Delete(fullworkbook1)
                                End If
                            End If
                            fullworkbook1 = objexcelprocess.ActiveWorkbook.Path & "\" & objexcelprocess.ActiveWorkbook.Name
                            tempname = tempconflictxlsusername & Replace(objexcelprocess.ActiveWorkbook.Name, "~", "")
                            ' xlNoChange keeps the workbook's access mode as it is during SaveAs.
                            objexcelprocess.ActiveWorkbook.SaveAs(tempconflictxlsusername & Replace(objexcelprocess.ActiveWorkbook.Name, "~", ""), , , , , , Excel.XlSaveAsAccessMode.xlNoChange)
                            If (File.Exists(fullworkbook1) = True) Then
                                File.Delete(fullworkbook1)
                            End If
                        ElseIf (samename = True) Then
                        End If
                    Else
                        xmldom.LoadXml(strWebpage)
                        xmlelem = xmldom.DocumentElement
                        ' An error code in the reply is passed to handlingerrmsginsheet, and the
                        ' routine stops before the mapping is updated or the status bar cleared.
                        If Not (xmlelem.SelectSingleNode("//response/error/code") Is Nothing) Then
                            handlingerrmsginsheet(xmlelem.SelectSingleNode("//response/error/code").InnerText)
                            Exit Sub
                        ElseIf (xmlelem.SelectSingleNode("/response/error/code") Is Nothing) Then
                            ' The mapping entry is rebuilt from the reply's workbook id, modified
                            ' time, update lock and version, together with the values read from
                            ' the old entry.
                            updatesaveinfo(strWebpage, workbookname, Trim(path_str & "\" & workbookname), createdtime, bookservicetype, authorname, shareddocvalue)
                            objexcelprocess.StatusBar = "Sucessfully saved"
                            If (samename = False) Then
                                Dim oldworkbookmatch As String
                                Dim fullworkbook1 As String
                                Dim excelprocess1 As Excel.Application = GetObject(, "Excel.Application")
                                If (excelprocess1.Workbooks.Count > 0) Then
                                    fullworkbook1 = objexcelprocess.ActiveWorkbook.Path & "\" & workbookname
                                    For Each wb As Excel.Workbook In excelprocess1.Workbooks
                                        oldworkbookmatch = tempconflictxlsusername & wb.Name
                                        If oldworkbookmatch = fullworkbook1 Then
                                            wb.Save()
                                            wb.Close()
                                            File.Delete(oldworkbookmatch)
                                            Exit For
                                        End If
                                    Next
                                    If (File.Exists(fullworkbook1) = True) Then
                                        File.Delete(fullworkbook1)
                                    End If
                                End If
                                fullworkbook1 = objexcelprocess.ActiveWorkbook.Path & "\" & objexcelprocess.ActiveWorkbook.Name
                                tempname = tempconflictxlsusername & Replace(objexcelprocess.ActiveWorkbook.Name, "~", "")
                                objexcelprocess.ActiveWorkbook.SaveAs(tempconflictxlsusername & Replace(objexcelprocess.ActiveWorkbook.Name, "~", ""), , , , , , Excel.XlSaveAsAccessMode.xlNoChange)
                                If (File.Exists(fullworkbook1) = True) Then
                                    File.Delete(fullworkbook1)
                                End If
                            ElseIf (samename = True) Then

                            End If
                        End If
                    End If

                Else
                    ' Without a ticket the user is not signed in, so nothing is shown. With one,
                    ' the folder tree dialog opens in save mode with addingnew set, prefilled with
                    ' the current workbook name.
                    If (gEvdezaTicketId <> "") Then
                        Dim obj As New docstreewindow()
                        addingnew = True
                        obj.Button1.Text = My.Resources.commonresource.ribbon_save
                        obj.Button1.Enabled = True
                        obj.Labeldest.Visible = True
                        obj.labelfilename.Visible = True
                        obj.TextBox1.Visible = True
                        If path_str <> "" Then
                            obj.TextBox1.Text = objexcelprocess.ActiveWorkbook.Name
                        End If
                        obj.ShowDialog()
                    End If
                End If
            Else
                If (gEvdezaTicketId <> "") Then
                    Dim obj As New docstreewindow()
                    addingnew = True
                    obj.Button1.Text = My.Resources.commonresource.ribbon_save
                    obj.Button1.Enabled = True
                    obj.Labeldest.Visible = True
                    obj.labelfilename.Visible = True
                    obj.TextBox1.Visible = True
                    If path_str <> "" Then
                        obj.TextBox1.Text = objexcelprocess.ActiveWorkbook.Name
                    End If
                    obj.ShowDialog()
                End If
            End If
            ' CurrentInstance is used late-bound through Object, and the side pane is reloaded
            ' with the author name read from the mapping, or "" when there is none.
            objObject = OBDELIXAddinModule.CurrentInstance
            If authorname = "" Then
                objObject.excelsidecontrolwindowload("")
            Else
                objObject.excelsidecontrolwindowload(authorname)
            End If
            objexcelprocess.StatusBar = ""
        Catch ex As Exception
            Showmsgwindow("problem while saving excel workbook", logger.WarningMessage)
            logthemessage("Saveexcelworkbook:" & ex.Message)
            logthemessage("Saveexcelworkbook:" & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the active workbook into the local folder tree under filename and uploads it as a new
    ''' document into folderid. The server's reply supplies the document name and id that are
    ''' recorded locally. Without a ticket, the login dialog is shown instead and nothing is
    ''' uploaded.
    ''' </summary>
    Public Sub addexcelworkbook(ByVal folderid As String, ByVal filename As String)
        Dim docversion As String, docname As String, localdirectory As String
        Try
            Dim pathstring As String
            Dim newlocalfilename As String
            Dim objExcelProcess As Excel.Application
            Dim filepath As String
            Dim strFolderList() As String
            Dim i As Integer
            Dim servicename As String
            Dim boundaryline As String
            Dim strstream As String
            Dim buffer As Byte()
            Dim buffer1 As Byte()
            Dim fileStream As FileStream
            Dim bytesRead As Integer
            Dim requestStream As Stream
            Dim totallength As Long
            Dim objWebHttpResponse As WebResponse
            Dim objStream As Stream
            Dim objStreamReader As StreamReader
            Dim strWebpage As String
            Dim objObject As Object
            objExcelProcess = GetObject(, "Excel.Application")
            objExcelProcess.StatusBar = "Adding New workbook to EvdezaSheet"

            ' Same path construction as in sheetroutine: create the folder levels, then rebuild
            ' the path from osxlsdocusername while skipping empty segments. No trailing separator
            ' is added until later.
            strFolderList = Split(majorfolderpath, "\", , CompareMethod.Binary)
            pathstring = createfolderstructure(strFolderList)
            pathstring = osxlsdocusername
            For i = 0 To (strFolderList.Length - 1)
                If i = 0 Then
                    pathstring = Trim(pathstring & strFolderList(i))
                ElseIf (i > 0 And strFolderList(i) <> "") Then
                    pathstring = Trim(pathstring & "\" & strFolderList(i))
                End If
            Next
            ' getNewFileLocation is given the wanted full path and returns the one to use. For
            ' .xlsx and .xls names the extension is removed before SaveAs, and the real saved name
            ' is read back from ActiveWorkbook afterwards.
            If filename.EndsWith(".xlsx") Then
                newlocalfilename = getNewFileLocation(pathstring & "\" & filename, 1)
                filepath = newlocalfilename
                filepath = filepath.Replace(".xlsx", "")
                objExcelProcess.ActiveWorkbook.SaveAs(filepath)
            ElseIf filename.EndsWith(".xls") Then
                newlocalfilename = getNewFileLocation(pathstring & "\" & filename, 1)
                filepath = newlocalfilename
                filepath = filepath.Replace(".xls", "")
                objExcelProcess.ActiveWorkbook.SaveAs(filepath)
            Else
                newlocalfilename = getNewFileLocation(pathstring & "\" & filename, 1)
                filepath = newlocalfilename
                objExcelProcess.ActiveWorkbook.SaveAs(filepath)
            End If
            pathstring = pathstring & "\"
            ' Read back from Excel because SaveAs decides the final name, and that name is what
            ' gets uploaded and recorded.
            filepath = objExcelProcess.ActiveWorkbook.Path & "\" & objExcelProcess.ActiveWorkbook.Name
            If (gEvdezaTicketId <> "") Then
                boundaryline = "----------" & DateTime.Now.Ticks.ToString("x")
                ' New documents go to the uploaddocument endpoint, with the target folder given as
                ' fid.
                Dim objXmlhttp As HttpWebRequest = HttpWebRequest.Create(gEvdezaDocServerName & "api/private/xml/uploaddocument?ticket=" & gEvdezaTicketId & "&fid=" & folderid)
                objXmlhttp.ContentType = "multipart/form-data; boundary=" & boundaryline
                objXmlhttp.Method = "POST"
                Dim batchesdetails As StringBuilder = New StringBuilder
                batchesdetails.Append("--")
                batchesdetails.Append(boundaryline)
                batchesdetails.Append(vbCrLf)
                batchesdetails.Append("Content-Disposition: form-data; name=""")
                batchesdetails.Append("content")
                batchesdetails.Append("""; filename=""")
                batchesdetails.Append(Path.GetFileName(filepath))
                batchesdetails.Append("""")
                batchesdetails.Append(vbCrLf)
                batchesdetails.Append("Content-Type: ")
                batchesdetails.Append("application/octet-stream")
                batchesdetails.Append("")
                batchesdetails.Append(vbCrLf)
                batchesdetails.Append(vbCrLf)
                strstream = batchesdetails.ToString()
                Console.WriteLine(batchesdetails.ToString())
                buffer = System.Text.Encoding.UTF8.GetBytes(strstream)
                buffer1 = System.Text.Encoding.ASCII.GetBytes(vbCrLf & "--" & boundaryline & "--" & vbCrLf)
                fileStream = New FileStream(filepath, FileMode.Open, IO.FileAccess.Read, FileShare.ReadWrite)
                ' Header bytes plus file bytes plus trailer bytes, matching exactly what is
                ' written to the request stream below.
                totallength = buffer.Length + _
                    fileStream.Length + _
                    buffer1.Length
                objXmlhttp.ContentLength = totallength
                objXmlhttp.KeepAlive = False
                requestStream = objXmlhttp.GetRequestStream()
                requestStream.Write(buffer, 0, buffer.Length)
                Dim chunk As Byte() = New Byte(Math.Min(4096, CInt(fileStream.Length)) - 1) {}
                Do While (InlineAssignHelper(bytesRead, fileStream.Read(chunk, 0, chunk.Length))) <> 0
                    requestStream.Write(chunk, 0, bytesRead)
                Loop
                requestStream.Write(buffer1, 0, buffer1.Length)
                requestStream.Close()
                fileStream.Close()
                objWebHttpResponse = objXmlhttp.GetResponse()
                objStream = objWebHttpResponse.GetResponseStream
                objStreamReader = New StreamReader(objStream)
                strWebpage = objStreamReader.ReadToEnd()
                objStreamReader.Close()
                ' If nothing exists at filepath after the upload, MoveBookToUserFolder is given
                ' that path.
                If Not (File.Exists(filepath)) Then
                    MoveBookToUserFolder(filepath)
                End If
                ' An empty reply leaves docname and localdirectory as Nothing. When there is a
                ' reply, its first child's documentName and docId become the recorded name and id.
                If (strWebpage <> "") Then
                    xmldom.LoadXml(strWebpage)
                    xmlelem = xmldom.DocumentElement
                    docname = xmlelem.ChildNodes(0).SelectSingleNode("documentName").InnerText
                    localdirectory = xmlelem.ChildNodes(0).SelectSingleNode("docId").InnerText
                End If
                workbooksharetype = False
                workbookpermission = True
                docversion = "1.0"
                ' servicename holds the server's latest version for the new id, or "1.0" when none
                ' comes back. It is passed to updatedocmapxml as the version.
                servicename = getupdatelatestversion(localdirectory, "upload")
                If (servicename = "") Then
                    servicename = "1.0"
                End If
                updatedocmapxml(localdirectory, docname, pathstring & objExcelProcess.ActiveWorkbook.Name, "", "", "upload", "xls", servicename, workbookpermission, "", "")
                objExcelProcess.StatusBar = "Successfully Added New workbook to EvdezaSheet"

                recentexceldocroutine(localdirectory, docname, filepath, "upload")
                removesharexmldetails(localdirectory)
                objObject = OBDELIXAddinModule.CurrentInstance
                objObject.excelsidecontrolwindowload("")

                ' Switches the side pane from its introduction labels to the workbook-information
                ' labels now that the workbook is linked.
                custompanewindow.Labeladdzoho.Visible = False
                custompanewindow.Labelintroduc.Visible = False
                custompanewindow.Labelwbname.Visible = True
                custompanewindow.Labelauthor.Visible = True
                custompanewindow.Labelwbnamevalue.Visible = True
                custompanewindow.Labelauthorvalue.Visible = True
                custompanewindow.labelwbookinfo.Visible = True
            Else
                Dim objobj As New login()
                objobj.ShowDialog()
            End If
            objExcelProcess.StatusBar = ""
        Catch ex As Exception
            logthemessage("AddExcelWorkBook-Error:" & ex.StackTrace)
            logthemessage("AddExcelWorkBook-Error:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turns a save reply into an updated mapping entry, with the fields read depending on
    ''' typeofobject. For "Excel" the workbookId node is required; a missing one throws a
    ''' NullReferenceException, which this method does not catch, so it reaches the caller. Modified
    ''' time, update lock and version are optional and stay Nothing when absent. For "Word" the
    ''' document version is passed both as the modified time and as the version. Any other
    ''' typeofobject value changes nothing.
    ''' </summary>
    Public Sub updatesaveinfo(ByVal responsestring As String, ByVal bookname As String, ByVal pathname As String, _
                              ByVal createdtime As String, ByVal servicetype As String, ByVal authorname As String, _
                              ByVal shareddocvalue As String)
        xmldom.LoadXml(responsestring)
        xmlelem = xmldom.DocumentElement
        Dim resultid As String, lmodifiedtime As String
        Dim lupdatelock As String, wbookname As String, wbookpath As String
        Dim ldocversion As String
        If (StrComp(typeofobject, "Excel", CompareMethod.Binary) = 0) Then
            resultid = xmlelem.SelectSingleNode("//response/result/workbookId").InnerText
            If Not (xmlelem.SelectSingleNode("//response/result/lastModifiedTime") Is Nothing) Then
                lmodifiedtime = xmlelem.SelectSingleNode("//response/result/lastModifiedTime").InnerText
            End If

            If Not (xmlelem.SelectSingleNode("//response/result/updateLock") Is Nothing) Then
                lupdatelock = xmlelem.SelectSingleNode("//response/result/updateLock").InnerText
            End If
            If Not (xmlelem.SelectSingleNode("//response/result/version") Is Nothing) Then
                ldocversion = xmlelem.SelectSingleNode("//response/result/version").InnerText
            End If
            updatexlsmapxml(resultid, bookname, pathname, lmodifiedtime, createdtime, servicetype, "xls", ldocversion, "permission", authorname, shareddocvalue)
        ElseIf (StrComp(typeofobject, "Word", CompareMethod.Binary) = 0) Then
            resultid = xmlelem.SelectSingleNode("//response/result/documentId").InnerText
            ldocversion = xmlelem.SelectSingleNode("//response/result/documentVersion").InnerText
            wbookname = xmlelem.SelectSingleNode("//response/result/documentName").InnerText
            wbookpath = pathname
            updatedocmapxml(resultid, bookname, wbookpath, ldocversion, "", servicetype, "doc", ldocversion, documentpermission, authorname, shareddocvalue)
        End If
    End Sub

    ''' <summary>
    ''' Records a newly created document from the server's reply, using the node layout for Excel or
    ''' Word. For Excel both timestamps are set to the current time in milliseconds since
    ''' 1970-01-01, computed from local DateTime.Now. The CType to Long rounds, so 1234.7 ms is
    ''' stored as 1235.
    ''' </summary>
    Public Sub createsaveinfo(ByVal responsestring As String, ByVal bookname As String, ByVal pathname As String, _
                             ByVal createdtime As String, ByVal servicetype As String)
        xmldom.LoadXml(responsestring)
        xmlelem = xmldom.DocumentElement
        Dim resultid As String, lmodifiedtime As String
        Dim wbookname As String, burl As String, wbookpath As String
        Dim ldocversion As String
        If (StrComp(typeofobject, "Excel", CompareMethod.Binary) = 0) Then
            resultid = xmlelem.SelectSingleNode("//response/result/docId").InnerText
            wbookname = xmlelem.SelectSingleNode("//response/result/documentName").InnerText
            Dim lorigin As New DateTime(1970, 1, 1, 0, 0, 0, 0)
            Dim lcurrent As System.TimeSpan = DateTime.Now.Subtract(lorigin)
            Dim liJavaTime As Double = CType(lcurrent.TotalMilliseconds, Long)
            lmodifiedtime = liJavaTime
            createdtime = liJavaTime
            updatexlsmapxml(resultid, bookname, pathname, lmodifiedtime, createdtime, servicetype, "xls", "docversion", "permission", "", "")
        ElseIf (StrComp(typeofobject, "Word", CompareMethod.Binary) = 0) Then
            resultid = xmlelem.SelectSingleNode("//methodResponse/save/document_id").InnerText
            ldocversion = xmlelem.SelectSingleNode("//methodResponse/save/version").InnerText
            burl = xmlelem.SelectSingleNode("//methodResponse/save/document_name_url").InnerText
            wbookname = xmlelem.SelectSingleNode("//methodResponse/save/document_name").InnerText
            wbookpath = pathname
            updatedocmapxml(resultid, bookname, wbookpath, ldocversion, createdtime, servicetype, "doc", ldocversion, documentpermission, "", "")
        End If
    End Sub

    ''' <summary>
    ''' Lets a Do While condition assign and test in one expression: target receives value and value
    ''' is returned.
    ''' </summary>
    Private Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

    Private Function IsPathInsideFolder(ByVal basefolder As String, ByVal fullpath As String) As Boolean
        Dim basefull As String = Path.GetFullPath(basefolder)
        If Not basefull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            basefull = basefull & Path.DirectorySeparatorChar
        End If
        Return Path.GetFullPath(fullpath).StartsWith(basefull, StringComparison.OrdinalIgnoreCase)
    End Function


    ''' <summary>
    ''' Classifies the upload service's text reply by case-insensitive substring checks. A success
    ''' marker returns True. A read-only notice or a checked-out notice shows a warning and returns
    ''' False. Any other reply falls through and returns the default False with no message.
    ''' </summary>
    Public Function checkingdocsresponse(ByVal sres As String) As Boolean
        If InStr(sres, "DOCUMENT_SAVED_SUCCESSFULLY", CompareMethod.Text) <> 0 Then
            Return True
        ElseIf InStr(sres, "Your permission is changed to Read-Only", CompareMethod.Text) <> 0 Then
            Showmsgwindow("The File is shared to you as Readonly. You cannot save the document.", logger.WarningMessage)
            Return False
        ElseIf InStr(sres, "DOCUMENT_CHECKEDOUT_BY", CompareMethod.Text) <> 0 Then
            Dim strval() As String, authorname As String
            ' Takes the second space-separated word as the name of the person holding the
            ' checkout, so "DOCUMENT_CHECKEDOUT_BY X" gives "X". A reply with no space leaves the
            ' name empty.
            strval = Split(sres, " ", , CompareMethod.Binary)
            If strval.Length > 1 Then
                authorname = strval(1)
            End If
            Showmsgwindow("The Document is Checked Out by " & authorname & ". You cannot save the document.", logger.WarningMessage)
            Return False
        End If
    End Function

    Public Function createfolderstructure(ByVal folderval As String()) As String
        Dim foldername
        If Directory.Exists(osxlsdocusername) = True Then
            Dim j As Integer
            For j = 0 To folderval.Length - 1
                If j = 0 Then
                    foldername = Trim(osxlsdocusername & folderval(j))
                    If Directory.Exists(foldername) = False Then
                        Directory.CreateDirectory(foldername)
                    End If
                ElseIf j > 0 Then
                    ' Unlike the callers' loops, empty segments are not skipped here, so a
                    ' trailing empty segment adds an extra "\" to the returned path.
                    foldername = Trim(foldername & "\" & folderval(j))
                    If Directory.Exists(foldername & "\") = False Then
                        Directory.CreateDirectory(foldername & "\")
                    End If
                End If
            Next
            Return foldername
        Else
            Return ""
        End If
    End Function

End Module
