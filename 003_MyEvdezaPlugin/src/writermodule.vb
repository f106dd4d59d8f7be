' Moves Word documents between the local disk and a remote document service. writerroutine looks
' up a document in a cached XML listing, downloads it into a local folder, records it in the local
' map file and opens it in Word. saveroutine finds the active document in that map and uploads it,
' after checking for a version conflict. addworddocument saves a document that has no map entry
' into the local folder and uploads it. getupdatelatestversion and getupdatedocumentpermission ask
' the server for a version or a write permission. All routines share state through commonmodule
' fields: xmldom and xmlelem are reloaded by nearly every call, so a caller must finish reading
' one XML before calling another routine here. Failures are caught and logged rather than
' rethrown.
Imports System.Reflection
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Net
Imports ObroVik.MSO
Imports System.Security.Cryptography.X509Certificates
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Module writermodule
  ''' <summary>
  ''' Downloads the document whose documentId equals docname and opens it in the running Word
  ''' instance. callingfrom "main" reads commonmodule.documentstring and lets a blank active
  ''' document be replaced; any other value reads sidedocumentstring instead. doctype
  ''' "sharedtomedocs" marks the document as shared, which later selects the shared-version
  ''' endpoint. Nothing happens unless checkworkbooklocalexist answers "download".
  ''' </summary>
  Public Sub writerroutine(ByVal docname As String, ByVal doctype As String, ByVal callingfrom As String)
    Try

      Dim documentstatus As Boolean = False
      ' Cleared first so a shared id left by an earlier document cannot steer this download to the
      ' shared endpoint or end up in this document's map entry.
      commonmodule.shareddocvalue = ""

      Dim Authorname As String

      Dim docid As String

      Dim filename As String

      Dim absolutepath As String

      Dim version As String

      Dim lastmodifiedtime As String

      Dim createdtime As String

      Dim servicetype As String

      Dim authorid As String



      Dim updatedlocaldocurl As String

      Dim documentpermission As String

      Dim documentversion As String

      Dim docstreeobj As docstreewindow = New docstreewindow()

      ' StrComp with CompareMethod.Text ignores case, so "Main" and "MAIN" also select the main
      ' listing.
      If StrComp("main", callingfrom, CompareMethod.Text) = 0 Then

        ' LoadXml replaces whatever xmldom held before; a listing string that is not well-formed
        ' XML throws and ends in the catch block.
        commonmodule.xmldom.LoadXml(commonmodule.documentstring)

      Else

        commonmodule.xmldom.LoadXml(commonmodule.sidedocumentstring)

      End If

      commonmodule.xmlelem = commonmodule.xmldom.DocumentElement

      ' documentsharetype is read by getupdatelatestversion to choose between the
      ' shareddocversions and docversions endpoints.
      If (StrComp(doctype, "sharedtomedocs", CompareMethod.Text) = 0) Then

        commonmodule.documentsharetype = True

      Else

        commonmodule.documentsharetype = False

      End If


      Dim j As Integer
      ' Document elements sit two levels below the root, under the first child's first child.
      ' docname goes inside a single-quoted XPath literal, so it must not contain an apostrophe.
      ' When several elements match, the fields end up with the last match's values. When none
      ' match, every field stays Nothing, so servicetype compares as an empty string below.
      For j = 0 To commonmodule.xmlelem.FirstChild.ChildNodes.Item(0).SelectNodes("document[documentId= '" & docname & "']").Count - 1

        Dim myelemobjet As System.Xml.XmlElement = DirectCast(commonmodule.xmlelem.FirstChild.ChildNodes.Item(0).SelectNodes("document[documentId= '" & docname & "']").Item(j), System.Xml.XmlElement)

        ' documentId, documentName, lastModifiedTimeInMilliSeconds and serviceType are read
        ' without a Nothing check, so an element missing one of them throws and the download is
        ' abandoned in the catch block.
        docid = myelemobjet.SelectSingleNode("documentId").InnerText

        filename = myelemobjet.SelectSingleNode("documentName").InnerText

        lastmodifiedtime = myelemobjet.SelectSingleNode("lastModifiedTimeInMilliSeconds").InnerText

        If Not (myelemobjet.SelectSingleNode("createdTimeInMilliSeconds") Is Nothing) Then

          createdtime = myelemobjet.SelectSingleNode("createdTimeInMilliSeconds").InnerText

        End If

        servicetype = myelemobjet.SelectSingleNode("serviceType").InnerText

        ' A non-empty shareddocvalue later selects the shareddownloaddocument endpoint and is
        ' stored in the map entry.
        If Not (myelemobjet.SelectSingleNode("sharedDocId") Is Nothing) Then

          commonmodule.shareddocvalue = myelemobjet.SelectSingleNode("sharedDocId ").InnerText

        End If

        If Not (myelemobjet.SelectSingleNode("encryptedAuthorId") Is Nothing) Then

          ' DocEncryptAuthID is shared with saveroutine, where a non-empty value selects the
          ' shared save endpoint for uploaded documents.
          commonmodule.DocEncryptAuthID = myelemobjet.SelectSingleNode("encryptedAuthorId").InnerText

          createdtime = commonmodule.DocEncryptAuthID

        End If

        If Not (myelemobjet.SelectSingleNode("authorName") Is Nothing) Then

          Authorname = myelemobjet.SelectSingleNode("authorName").InnerText

        End If

      Next

      ' Documents of service type "zw" are listed without an extension, so wordextn is appended.
      ' For example, "Report" with a wordextn of ".docx" becomes "Report.docx".
      If StrComp(servicetype, "zw", CompareMethod.Text) = 0 Then

        filename = Trim(filename & commonmodule.wordextn)

      ElseIf StrComp(servicetype, "upload", CompareMethod.Text) = 0 Then

        ' InStr returns 0 when the text is absent, so this branch runs when ".docx" appears
        ' anywhere in the name, ignoring case. Word versions with a major number below 12 cannot
        ' open that format, so the download stops with a message.
        If Not InStr(filename, ".docx", CompareMethod.Text) = 0 Then

          If commonmodule.objwordversion.Major < 12 Then

            commonmodule.Showmsgwindow(".docx extension file is not supported in this version ", 1)
            Return

          End If

        End If

      End If

      ' Any answer other than "download" skips the download entirely and returns without a
      ' message.
      Dim documentallreadyexists As String = commonmodule.checkworkbooklocalexist(docid)

      If StrComp("download", documentallreadyexists, CompareMethod.Text) = 0 Then

        ' Splitting on backslashes keeps empty pieces. For example, "Docs\Word\" gives {"Docs",
        ' "Word", ""}.
        Dim folderarry() As String = Split(commonmodule.majorfolderpath, "\", , CompareMethod.Binary)

        Dim createfolder As String = sheetmodule.createfolderstructure(folderarry)

        createfolder = commonmodule.osxlsdocusername 'only for creating folder folder path may be changed base on requirement different path....

        Dim z As Integer

        ' Rebuilds the local folder from osxlsdocusername and the split pieces, skipping empty
        ' pieces after the first. For example, "C:\U\" plus {"Docs","Word",""} gives "C:\U\Docs"
        ' at z=0, then "C:\U\Docs\Word", and the empty piece is skipped. The first piece is added
        ' without a separator, so osxlsdocusername must already end in one.
        For z = 0 To folderarry.Length - 1 Step 1

          If z = 0 Then

            createfolder = Trim(createfolder & folderarry(z))

          ElseIf z > 0 And Not folderarry(z) = "" Then

            createfolder = Trim(createfolder & "\" & folderarry(z))

          End If
        Next
        ' The trailing backslash lets the file name be appended directly and makes the prefix test
        ' below match whole folder names only.
        createfolder = createfolder & "\"

        ' GetFullPath resolves "..", so a listed name such as "..\x.doc" resolves outside the
        ' folder and is refused with a log entry. Because folderfullpath ends in a backslash, a
        ' sibling such as "C:\U\Docs\Word2\" does not pass as a match.
        Dim folderfullpath As String = Path.GetFullPath(createfolder)
        Dim targetfullpath As String = Path.GetFullPath(Trim(createfolder & filename))
        If Not targetfullpath.StartsWith(folderfullpath, StringComparison.OrdinalIgnoreCase) Then
          commonmodule.logthemessage("Error-OpeningOnline-Document:invalid document name " & filename)
          Return
        End If

        Dim docstatus As Integer

        ' updatedlocaldocurl is set only when filestatus is 1 or 3; otherwise it stays Nothing for
        ' the existence checks below.
        If commonmodule.filestatus = 3 Or commonmodule.filestatus = 1 Then

          updatedlocaldocurl = createfolder & filename

        End If
        Dim docisopen As Boolean = commonmodule.WorkbookIsOpen(updatedlocaldocurl, createfolder)
        If (docisopen = True) Then
        End If

        ' Removes any earlier local copy before the fresh download is written. If no file exists
        ' at the .docx path, the same path with ".doc" is tried. For example, "C:\U\Docs\a.docx"
        ' becomes "C:\U\Docs\a.doc". Only one of the two is deleted, and the Replace is
        ' case-sensitive.
        If System.IO.File.Exists(updatedlocaldocurl) = True Then
          System.IO.File.Delete(updatedlocaldocurl)
        ElseIf System.IO.File.Exists(updatedlocaldocurl.Replace(".docx", ".doc")) = True Then
          System.IO.File.Delete(updatedlocaldocurl.Replace(".docx", ".doc"))
        End If

        ' absolutepath is what the map entry and the recent-documents list store as the document's
        ' local location.
        absolutepath = createfolder & filename

        ' CompareMethod.Binary is case-sensitive, so typeofobject must be exactly "Word" here,
        ' unlike the other comparisons in this routine.
        If StrComp(commonmodule.typeofobject, "Word", CompareMethod.Binary) = 0 Then

          If StrComp(servicetype, "ZW", CompareMethod.Text) = 0 Then

            ' The callback is assigned on ServicePointManager, so it governs certificate checks
            ' for every later HTTPS request in the process, not only this download.
            System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf commonmodule.ValidateCertificate
            Dim objclient As WebClient = New WebClient()

            ' The URL is the writer server, then "api/private/", then wordextn without its dot
            ' (".docx" gives "docx"), then "/download/", the docid, the API key and the ticket.
            ' DownloadFile writes the response straight to the target path.
            objclient.DownloadFile((commonmodule.gEvdezaWriterServerName & "api/private/" & Replace(commonmodule.wordextn, ".", "", , , CompareMethod.Binary) & "/download/" & docid & "?apikey=" & commonmodule.APIKEY & "&ticket=" & commonmodule.gEvdezaTicketId), Trim(createfolder & filename))

          ElseIf StrComp(servicetype, "upload", CompareMethod.Text) = 0 Then

            Dim postDataBytes() As Byte
            ' Shared documents post sharedDocName and call shareddownloaddocument with the shared
            ' id. Documents the user owns post docname and docid and call downloaddocument with
            ' the docid.
            If Not (shareddocvalue = "") Then
              postDataBytes = System.Text.Encoding.UTF8.GetBytes("sharedDocName=" & filename)
            Else
              postDataBytes = System.Text.Encoding.UTF8.GetBytes("&docname=" & filename & "&docid=" & docid)
            End If

            Dim request As HttpWebRequest

            If Not (shareddocvalue = "") Then
              request = HttpWebRequest.Create(commonmodule.gEvdezaDocServerName & "api/private/json/shareddownloaddocument/" & commonmodule.shareddocvalue & "?ticket=" & commonmodule.gEvdezaTicketId)
            Else
              request = HttpWebRequest.Create(commonmodule.gEvdezaDocServerName & "api/private/json/downloaddocument/" & docid & "?ticket=" & commonmodule.gEvdezaTicketId)
            End If


            With request
              .AllowAutoRedirect = False
              .KeepAlive = False
              .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
              .Accept = "*/*"
              .Method = "POST"

              If commonmodule.proxypresent = True Then
                .Proxy = commonmodule.cproxy
              End If
              .ContentType = "application/x-www-form-urlencoded"
              ' ContentLength must equal the number of bytes written to the request stream below,
              ' or the request fails.
              .ContentLength = postDataBytes.Length
              .Headers.Add("Translate", "f")
              .Headers.Add("Brief", "t")
            End With

            Using requestStream As Stream = request.GetRequestStream()
              requestStream.Write(postDataBytes, 0, postDataBytes.Length)
              requestStream.Flush()
              requestStream.Close()
            End Using

            Dim objrespone As HttpWebResponse = Nothing


            ' GetResponse throws a WebException for an error status. The output FileStream is
            ' created only after this call, so a failed request creates no new local file.
            objrespone = request.GetResponse()

            Dim reader As BinaryReader = Nothing

            ' FileMode.Create makes a new file or truncates an existing one.
            Dim outstm As FileStream = New FileStream(createfolder & filename, FileMode.Create, FileAccess.Write)

            Dim readcount As Long = 0

            Dim progcount As Long

            Dim resstream As Stream = objrespone.GetResponseStream

            Dim result As Byte()

            ' The encoding only affects character reads; ReadBytes returns the raw bytes
            ' unchanged.
            reader = New BinaryReader(resstream, Encoding.UTF8)


            ' ReadBytes returns up to 1024 bytes and an empty array at the end of the stream,
            ' which ends the loop. The last chunk is usually shorter.
            While (True)
              result = reader.ReadBytes(1024)
              If (result.Length = 0) Then Exit While

              outstm.Write(result, 0, result.Length)

              readcount = readcount + result.Length
              ' Percentage received so far. For example, 2048 of 8192 bytes gives 25. If the
              ' server sends no length, ContentLength is -1 and the value is negative.
              progcount = (readcount * 100) / objrespone.ContentLength

            End While
            reader.Close()
            objrespone.Close()
            outstm.Close()
          End If

          If docstatus = 0 Then

            ' GetObject with an empty path attaches to the running Word instance and throws if
            ' Word is not running.
            Dim app As word.Application = GetObject(, "Word.Application")

            If StrComp(servicetype, "ZW", CompareMethod.Text) = 0 Then

              ' The server version at download time is stored in the map; saveroutine later
              ' compares it with the current server version to detect saves made elsewhere.
              version = getupdatelatestversion(docid, "zw")

              ' Only the strings "true" and "false" are acted on. Anything else, such as the empty
              ' string returned after an exception, leaves documentpermission as the previous
              ' document left it and does not change the status bar.
              Dim updatedocpermission As String = getupdatedocumentpermission(docid)

              If StrComp("true", updatedocpermission, CompareMethod.Text) = 0 Then

                commonmodule.documentpermission = True

                app.StatusBar = ""

              ElseIf StrComp("false", updatedocpermission, CompareMethod.Text) = 0 Then

                commonmodule.documentpermission = False

                app.StatusBar = "This is Readonly Document"

              End If

            ElseIf StrComp(servicetype, "upload", CompareMethod.Text) = 0 Then

              ' Uploaded documents are always treated as writable; no permission query is made for
              ' them.
              commonmodule.documentpermission = True

              version = getupdatelatestversion(docid, "upload")

            End If

            ' The map entry links docid to the local path and version; saveroutine finds it again
            ' by document name and location.
            commonmodule.updatedocmapxml(docid, filename, absolutepath, lastmodifiedtime, createdtime, servicetype, "doc", version, commonmodule.documentpermission, Authorname, commonmodule.shareddocvalue)

            commonmodule.recentworddocroutine(docid, filename, absolutepath, servicetype)

            commonmodule.removesharexmldetails(docid)

            Dim EvdezaIntegrator As word.Application = GetObject(, "Word.Application")

            Dim openappwriter As word.Application = GetObject(, "Word.Application")

            ' From the main listing with documents already open, an active document with an empty
            ' Path has never been saved, for example a fresh blank document. It is closed so the
            ' download takes its place. Otherwise the download opens alongside the others.
            If openappwriter.Documents.Count > 0 And StrComp("main", callingfrom, CompareMethod.Text) = 0 Then

              If openappwriter.ActiveDocument.Path = "" Then

                openappwriter.ActiveDocument.Close()

                openappwriter = GetObject(, "Word.Application")

                openappwriter.Documents.Open(Trim(createfolder & filename))

              ElseIf Not openappwriter.ActiveDocument.Path = "" Then

                openappwriter = GetObject(, "Word.Application")

                openappwriter.Documents.Open(Trim(createfolder & filename))

                openappwriter.Visible = True

                ' Marking the Normal template as saved stops Word from asking to save it when Word
                ' exits.
                openappwriter.NormalTemplate.Saved = True

              End If

            Else

              openappwriter.Documents.Open(Trim(createfolder & filename))

              openappwriter.NormalTemplate.Saved = True
            End If
          End If
        End If
      End If
    Catch ex As Exception
      ' Failures are only logged, so the caller cannot tell whether the document opened.
      commonmodule.logthemessage("Error-OpeningOnline-Document:" & ex.StackTrace)
      commonmodule.logthemessage("Error-OpeningOnline-Document:" & ex.Message)
    End Try
  End Sub
  ''' <summary>
  ''' Saves the active Word document to disk, then finds it in the Word map file under
  ''' oslogusername. If it is found, it is uploaded as multipart form data: to the document server
  ''' for "upload" documents, or to the writer server for "zw" documents. A document that was never
  ''' saved, or has no map entry, opens docstreewindow as a save-as-new dialog instead. Finally the
  ''' side pane is refreshed with the author name.
  ''' </summary>
  Public Sub saveroutine()

    Try

      Dim EvdezaAdxword As word.Application = GetObject(, "Word.Application")

      Dim Alreadydocpresent As Boolean

      ' Path is empty for a document that has never been written to disk, which sends control to
      ' the add-new branch at the end.
      Dim docpath As String = EvdezaAdxword.ActiveDocument.Path

      Dim fullname As String = EvdezaAdxword.ActiveDocument.Path & "\" & EvdezaAdxword.ActiveDocument.Name

      Dim versionnr As String

      Dim filename As String

      Dim docid As String

      Dim createdtime As String

      Dim modifiedtime As String

      Dim servicetype As String

      Dim Fileextension As String

      Dim authorname As String

      Dim encauthid As String

      If Not docpath = "" Then

        ' Saving first makes sure the uploaded bytes include the latest edits.
        EvdezaAdxword.ActiveDocument.Save()


        ' Creating an empty map file lets the Load below succeed. The loop then has no entries,
        ' docid stays Nothing, and VB treats Nothing as equal to "", so the add-new dialog is
        ' shown.
        If System.IO.File.Exists(commonmodule.oslogusername & "mapzohoword.xml") = False Then

          commonmodule.xmldom.LoadXml("<mapxml></mapxml>")

          commonmodule.xmldom.Save(commonmodule.oslogusername & "mapzohoword.xml")

        End If

        commonmodule.xmldom.Load(Trim((commonmodule.oslogusername & "mapzohoword.xml")))

        commonmodule.xmlelem = commonmodule.xmldom.DocumentElement

        Dim i As Integer
        ' Entries are the root's children, each with a document_name child and a Location
        ' attribute. An exact, case-insensitive match on name and full path means the active
        ' document is the mapped one. A match only after removing "~" means it is a conflict copy.
        ' For example, "~Report.docx" in "C:\D" matches the entry "Report.docx" at
        ' "C:\D\Report.docx".
        For i = 0 To commonmodule.xmlelem.ChildNodes.Count - 1 Step 1

          ' An entry with no document_name or Location throws here and aborts the whole save
          ' through the catch block.
          If StrComp(EvdezaAdxword.ActiveDocument.Name, Trim(commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("document_name").InnerText), CompareMethod.Text) = 0 And StrComp(fullname, Trim(commonmodule.xmlelem.ChildNodes.Item(i).Attributes("Location").InnerText), CompareMethod.Text) = 0 Then

            filename = commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("document_name").InnerText

            docid = commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("document_id").InnerText

            If Not (commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("servicetype") Is Nothing) Then

              servicetype = commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText


            End If

            If Not (commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("sharedtype") Is Nothing) Then

              Dim sharechck As String = commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("sharedtype").InnerText

              ' CBool accepts "True" or "False" in any case; other text throws
              ' InvalidCastException.
              commonmodule.documentsharetype = CBool(sharechck)

            End If

            If Not (commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("EncryptedAuthID") Is Nothing) Then

              commonmodule.DocEncryptAuthID = commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("EncryptedAuthID").InnerText


            End If
            If Not (commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("shareddocvalue") Is Nothing) Then
              commonmodule.shareddocvalue = commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("shareddocvalue ").InnerText
            End If

            If Not (commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("authorName") Is Nothing) Then

              authorname = commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("authorName").InnerText

            End If
            commonmodule.tempconflictdocusername = ""

            ' The element's second attribute is taken as the stored full path, and the document
            ' name is cut out of it to leave the folder prefix. For example, "C:\D\Report.docx"
            ' minus "Report.docx" gives "C:\D\". The prefix is cleared just above, so only the
            ' attribute test decides.
            If Not (commonmodule.xmlelem.ChildNodes.Item(i).Attributes(1) Is Nothing) And commonmodule.tempconflictdocusername = "" Then

              commonmodule.tempconflictdocusername = commonmodule.xmlelem.ChildNodes.Item(i).Attributes(1).InnerText

              commonmodule.tempconflictdocusername = Replace(commonmodule.tempconflictdocusername, EvdezaAdxword.ActiveDocument.Name, "")

            End If
            If Not (commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("created_time") Is Nothing) Then

              createdtime = commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("created_time").InnerText

            End If
            If Not (commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("modified_time") Is Nothing) Then

            End If
            If Not (commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("docversion") Is Nothing) Then
              versionnr = commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("docversion").InnerText
              ' Stored versions may carry double quotes. For example, "\"1.2\"" becomes 1.2, so it
              ' compares equal to the server version, which gets the same stripping before the
              ' check.
              versionnr = Replace(versionnr, """", "")
            End If
            ' A "~"-prefixed file next to the original means a conflict copy already exists.
            ' documentonceagainoverwrite is set, which skips the version-conflict check below. Any
            ' open instance of the copy is saved and closed, and then its file is deleted.
            If System.IO.File.Exists(commonmodule.tempconflictdocusername & "~" & filename) = True Then


              commonmodule.documentonceagainoverwrite = True
              ' Word's Document.Name is the bare file name, so the folder prefix is prepended
              ' before comparing with the copy's full path.
              For Each doctempdel As word.Document In EvdezaAdxword.Documents
                Dim tempname As String = commonmodule.tempconflictdocusername & doctempdel.Name

                If tempname = commonmodule.tempconflictdocusername & "~" & filename Then
                  doctempdel.Save()
                  doctempdel.Close()


                  System.IO.File.Delete(tempname)
                  Exit For
                End If
              Next
              ' Deletes the copy when it was on disk but not open in Word.
              If System.IO.File.Exists(commonmodule.tempconflictdocusername & "~" & filename) = True Then
                System.IO.File.Delete(commonmodule.tempconflictdocusername & "~" & filename)
              End If
              commonmodule.tempconflictdocusername = ""
            Else
              commonmodule.documentonceagainoverwrite = False
            End If
            Alreadydocpresent = True

            ' The search stops at the first exact match. Conflict-copy matches do not stop it, so
            ' a later entry of either kind can still change the collected values.
            Exit For


          ElseIf StrComp(Replace(EvdezaAdxword.ActiveDocument.Name, "~", ""), Trim(commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("document_name").InnerText), CompareMethod.Text) = 0 And StrComp(Replace(fullname, "~", ""), Trim(commonmodule.xmlelem.ChildNodes.Item(i).Attributes("Location").InnerText), CompareMethod.Text) = 0 Then

            ' False marks the active document as the "~" conflict copy of a mapped document, which
            ' skips the version check and later replaces the original file.
            Alreadydocpresent = False

            filename = commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("document_name").InnerText

            docid = commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("document_id").InnerText

            If Not (commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("servicetype") Is Nothing) Then

              servicetype = commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("servicetype").InnerText


            End If

            If Not (commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("sharedtype") Is Nothing) Then

              Dim sharechck As String = commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("sharedtype").InnerText

              commonmodule.documentsharetype = CBool(sharechck)

            End If


            If Not (commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("authorName") Is Nothing) Then

              authorname = commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("authorName").InnerText

            End If
            If Not (commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("created_time") Is Nothing) Then

              createdtime = commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("created_time").InnerText

            End If
            If Not (commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("modified_time") Is Nothing) Then

              ' CLng throws on non-numeric text, which aborts the save through the catch block.
              modifiedtime = CLng(commonmodule.xmlelem.ChildNodes.Item(i).SelectSingleNode("modified_time").InnerText)

            End If


          End If
        Next

        ' A docid found in the map means an upload of an existing document; an empty one falls
        ' through to the add-new dialog.
        If Not (docid = "") Then


          commonmodule.addingnew = False

          ' The multipart boundary is the current tick count in hex after ten dashes; for example,
          ' 255 ticks would give "----------ff". It only has to be unlikely to occur inside the
          ' file.
          Dim stringformdata As String = "----------" & DateTime.Now.Ticks.ToString("x")

          Dim apirequest As String

          If StrComp(servicetype, "upload", CompareMethod.Text) = 0 Then

            commonmodule.servicename = "upload"


            ' Documents opened with an encrypted author id use the shared save endpoint, which
            ' also passes that id.
            If Not (commonmodule.DocEncryptAuthID = "") Then

              apirequest = commonmodule.gEvdezaDocServerName & "savepluginshareddoc.im?docid=" & docid & "&filename=" & EvdezaAdxword.ActiveDocument.Name & "&ticket=" & commonmodule.gEvdezaTicketId & "&authorid=" & commonmodule.DocEncryptAuthID

            Else

              apirequest = commonmodule.gEvdezaDocServerName & "saveplugindoc.im?docid=" & docid & "&filename=" & EvdezaAdxword.ActiveDocument.Name & "&ticket=" & commonmodule.gEvdezaTicketId
            End If

            ' The conflict check applies only when the active document is the mapped original; a
            ' conflict copy is uploaded without one.
            If Alreadydocpresent Then

              Dim lastsavedversion As String = getupdatelatestversion(docid, "upload")

              lastsavedversion = Replace(lastsavedversion, """", "")

              ' "Exit" means the server answered with an error code that has already been shown,
              ' so the save is abandoned.
              If StrComp(lastsavedversion, "Exit", CompareMethod.Text) = 0 Then
                Return
              End If

              ' A server version different from the stored one means the document changed
              ' elsewhere. The conflict dialog gets the docid and the "~"-prefixed name, and the
              ' upload continues only if documentonceagainoverwrite is True after the dialog
              ' closes. An empty server version, returned after a failed query, also counts as a
              ' mismatch unless the stored version is empty too.
              If Not (StrComp(lastsavedversion, versionnr, CompareMethod.Text) = 0) And Not (documentonceagainoverwrite) Then

                commonmodule.conflictdocid = docid

                commonmodule.conflictdocname = "~" & filename

                Dim uploadversions As New sharedocumentconflict()

                uploadversions.ShowDialog()

                If Not (documentonceagainoverwrite) Then

                  Return

                End If

              End If
            End If
            ' Cleared once the URL is built so the next document does not inherit the shared
            ' endpoint.
            commonmodule.DocEncryptAuthID = ""

          ElseIf StrComp(servicetype, "zw", CompareMethod.Text) = 0 Then

            commonmodule.servicename = "zw"

            apirequest = commonmodule.gEvdezaWriterServerName & "api/private/xml/saveDocument/" & docid & "?enctype=multipart&apikey=" & commonmodule.APIKEY & "&ticket=" & commonmodule.gEvdezaTicketId
            If Alreadydocpresent Then

              Dim lastsavedversion As String = getupdatelatestversion(docid, "zw")

              lastsavedversion = Replace(lastsavedversion, """", "")

              If StrComp(lastsavedversion, "Exit", CompareMethod.Text) = 0 Then
                Return
              End If

              If Not (StrComp(lastsavedversion, versionnr, CompareMethod.Text) = 0) And Not (documentonceagainoverwrite) Then

                commonmodule.conflictdocid = docid

                commonmodule.conflictdocname = "~" & filename

                Dim uploadversionzw As New sharedocumentconflict()

                uploadversionzw.ShowDialog()

                If Not (documentonceagainoverwrite) Then

                  Return

                End If

              End If
            End If
          End If


          ' When servicetype is neither "upload" nor "zw", apirequest is still Nothing; Create
          ' then throws and the user sees the save-failure message.
          Dim webrequest_savedocument As HttpWebRequest = DirectCast(WebRequest.Create(apirequest), HttpWebRequest)

          webrequest_savedocument.ContentType = "multipart/form-data; boundary=" & stringformdata
          webrequest_savedocument.Method = "POST"

          Dim postbuilder As StringBuilder = New StringBuilder()


          ' The multipart part is "--" plus the boundary, a Content-Disposition line, a
          ' Content-Type line and a blank line, then the file bytes, then a closing boundary
          ' followed by "--".
          postbuilder.Append("--")
          postbuilder.Append(stringformdata)
          postbuilder.Append(vbCrLf)

          postbuilder.Append("Content-Disposition: form-data; name=""")

          ' The document server expects the file in a field named "content"; the writer server
          ' expects "multipartcontent".
          If StrComp(servicetype, "upload", CompareMethod.Text) = 0 Then
            postbuilder.Append("content")
          Else
            postbuilder.Append("multipartcontent")
          End If

          postbuilder.Append("""; filename=""")
          postbuilder.Append(System.IO.Path.GetFileName(fullname))
          postbuilder.Append("""")
          postbuilder.Append(vbCrLf)
          postbuilder.Append("Content-Type: ")
          postbuilder.Append("application/msword")
          postbuilder.Append("")
          postbuilder.Append(vbCrLf)
          postbuilder.Append(vbCrLf)

          Dim postheader As String = postbuilder.ToString()

          Dim postheaderbytes As Byte() = Encoding.UTF8.GetBytes(postheader)

          Dim boundarybytes As Byte() = System.Text.Encoding.ASCII.GetBytes(vbCrLf & "--" & stringformdata & "--" & vbCrLf)

          ' FileShare.ReadWrite lets the file be read while Word still holds it open.
          Dim filestream As FileStream = New FileStream(fullname, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

          ' ContentLength is fixed before writing and must equal the header, the file and the
          ' trailer combined. For example, a 150-byte header, a 20000-byte file and a 30-byte
          ' trailer give 20180.
          Dim length As Long = postheaderbytes.Length + filestream.Length + boundarybytes.Length

          webrequest_savedocument.ContentLength = length

          Dim filedatastream As Stream = webrequest_savedocument.GetRequestStream()

          filedatastream.Write(postheaderbytes, 0, postheaderbytes.Length)

          '' Write out the file contents.
          Dim fileheaderbuffer As Byte() = New Byte(CUInt(Math.Min(4096, CInt(filestream.Length))) - 1) {}
          ' The buffer is 4096 bytes, or the file length when smaller. For example, a 3000-byte
          ' file gets a 3000-byte buffer and is copied in one pass; an empty file gets a
          ' zero-length buffer, and the loop ends at once.
          Dim filebytesread As Integer = 0

          ' InlineAssignHelper stores the byte count and returns it, so the loop copies until Read
          ' returns 0.
          While InlineAssignHelper(filebytesread, filestream.Read(fileheaderbuffer, 0, fileheaderbuffer.Length)) <> 0

            filedatastream.Write(fileheaderbuffer, 0, filebytesread)

          End While

          filedatastream.Write(boundarybytes, 0, boundarybytes.Length)
          '' Close the stream.
          filedatastream.Close()
          filestream.Close()

          ' The response can be requested only after the request stream is closed; closing it
          ' completes the upload.
          Dim fileresponse As WebResponse = webrequest_savedocument.GetResponse()
          Dim filedatastreamrec As Stream = fileresponse.GetResponseStream
          Dim filereader As StreamReader = New StreamReader(filedatastreamrec)
          Dim docstat As String = filereader.ReadToEnd()

          filereader.Close()

          If StrComp(servicetype, "upload", CompareMethod.Text) = 0 Then

            ' On success the new server version is fetched and written back to the map, so the
            ' next save compares against it instead of reporting a conflict.
            Dim savedocstsucces As Boolean = sheetmodule.checkingdocsresponse(docstat)
            If savedocstsucces Then
              EvdezaAdxword.StatusBar = "Sucessfully saved"
              versionnr = getupdatelatestversion(docid, "upload")

              modifylatestdocversion(docid, versionnr)

            End If
            ' The active document is a conflict copy, so the original file in the same folder is
            ' saved, closed and deleted. The copy is then saved under the original name, and the
            ' "~" file is removed. For example, "C:\D\~Report.docx" ends up as "C:\D\Report.docx".
            ' The name checks prepend tempconflictdocusername to Word's bare names, so they match
            ' only when it holds the folder path.
            If (Not Alreadydocpresent) Then

              Dim EvdezaAdxwordapp As word.Application = GetObject(, "Word.Application")

              Dim samefilefound As String

              If EvdezaAdxwordapp.Documents.Count > 0 Then
                samefilefound = EvdezaAdxword.ActiveDocument.Path & "\" & filename
                For Each doctempdel As word.Document In EvdezaAdxwordapp.Documents
                  Dim tempname As String = commonmodule.tempconflictdocusername & doctempdel.Name
                  If tempname = samefilefound Then

                    doctempdel.Save()
                    doctempdel.Close()
                    System.IO.File.Delete(tempname)

                    Exit For
                  End If
                Next
                If System.IO.File.Exists(samefilefound) = True Then

                  System.IO.File.Delete(samefilefound)
                End If

              End If
              samefilefound = commonmodule.tempconflictdocusername & Trim("~" & filename)
              For Each doctempdel As word.Document In EvdezaAdxwordapp.Documents
                Dim tempname As String = commonmodule.tempconflictdocusername & doctempdel.Name
                If tempname = samefilefound Then

                  ' After SaveAs, Word holds the new file rather than the "~" file, which is what
                  ' allows the "~" file to be deleted next.
                  doctempdel.SaveAs(FileName:=commonmodule.tempconflictdocusername & Replace(doctempdel.Name, "~", ""))
                  Exit For
                End If
              Next
              Dim fantasticname As String = commonmodule.tempconflictdocusername & Replace(samefilefound, "~", "")
              If System.IO.File.Exists(samefilefound) = True Then
                System.IO.File.Delete(samefilefound)
              End If

            ElseIf (Alreadydocpresent) Then

            End If

          Else
            ' Writer-server replies are XML; the absence of /response/error/code is taken as
            ' success.
            commonmodule.xmldom.LoadXml(docstat)

            commonmodule.xmlelem = commonmodule.xmldom.DocumentElement

            If commonmodule.xmlelem.SelectSingleNode("/response/error/code") Is Nothing Then

              EvdezaAdxword.StatusBar = "Successfully saved"

              ' updatesaveinfo receives the raw reply together with the document's local path and
              ' metadata.
              sheetmodule.updatesaveinfo(docstat, filename, Trim(docpath & "\" & filename), createdtime, servicetype, authorname, commonmodule.shareddocvalue)

              If Not Alreadydocpresent Then

                Dim EvdezaAdxwordapp As word.Application = GetObject(, "Word.Application")

                Dim samefilefound As String

                If EvdezaAdxwordapp.Documents.Count > 0 Then
                  samefilefound = EvdezaAdxword.ActiveDocument.Path & "\" & filename
                  For Each doctempdel As word.Document In EvdezaAdxwordapp.Documents
                    Dim tempname As String = commonmodule.tempconflictdocusername & doctempdel.Name
                    If tempname = samefilefound Then

                      doctempdel.Save()
                      doctempdel.Close()
                      System.IO.File.Delete(tempname)
                      Exit For
                    End If
                  Next
                  If System.IO.File.Exists(samefilefound) = True Then


                    System.IO.File.Delete(samefilefound)
                  End If
                End If
                samefilefound = commonmodule.tempconflictdocusername & Trim("~" & filename)
                For Each doctempdel As word.Document In EvdezaAdxwordapp.Documents
                  Dim tempname As String = commonmodule.tempconflictdocusername & doctempdel.Name
                  If tempname = samefilefound Then

                    doctempdel.SaveAs(FileName:=commonmodule.tempconflictdocusername & Replace(doctempdel.Name, "~", ""))
                    Exit For
                  End If
                Next
                Dim fantasticname As String = commonmodule.tempconflictdocusername & Replace(samefilefound, "~", "")

                If System.IO.File.Exists(samefilefound) = True Then

                  System.IO.File.Delete(samefilefound)
                End If
              ElseIf (Alreadydocpresent) Then

              End If
            Else

            End If
          End If
        Else

          ' The add-new dialog is offered only with a login ticket. addingnew tells the dialog it
          ' is adding a new document rather than browsing.
          If Not commonmodule.gEvdezaTicketId = "" Then

            Dim uploaddocs As New docstreewindow()

            commonmodule.addingnew = True


            uploaddocs.Button1.Text = "Save"

            uploaddocs.Button1.Enabled = True
            uploaddocs.Labeldest.Visible = True
            uploaddocs.labelfilename.Visible = True


            uploaddocs.TextBox1.Visible = True


            If Not docpath = "" Then

              uploaddocs.TextBox1.Text = EvdezaAdxword.ActiveDocument.Name

            End If

            uploaddocs.ShowDialog()

          End If
        End If
      Else

        ' A document never saved to disk follows the same add-new path, reached only when a login
        ' ticket exists.
        If Not commonmodule.gEvdezaTicketId = "" Then

          Dim uploaddocs As New docstreewindow()

          commonmodule.addingnew = True

          uploaddocs.Button1.Text = "Save"

          uploaddocs.Button1.Enabled = True
          uploaddocs.Labeldest.Visible = True
          uploaddocs.labelfilename.Visible = True


          uploaddocs.TextBox1.Visible = True

          If Not docpath = "" Then

            uploaddocs.TextBox1.Text = EvdezaAdxword.ActiveDocument.Name

          End If

          uploaddocs.ShowDialog()

        End If
      End If

      ' CurrentInstance is held as Object, so wordsidecontrolwindow is called late-bound. A
      ' Nothing authorname compares equal to "" and takes the first branch.
      Dim objinst As Object = ObroVik.MSO.OBDELIXAddinModule.CurrentInstance

      If authorname = "" Then

        objinst.wordsidecontrolwindow("")

      Else

        objinst.wordsidecontrolwindow(authorname)


      End If

    Catch ex As Exception
      ' Unlike the download routine, a failed save is also reported to the user.
      commonmodule.Showmsgwindow("Problem while saving word document", 1)
      commonmodule.logthemessage("Saveworddocument:" & ex.Message)
      commonmodule.logthemessage("Saveworddocument:" & ex.StackTrace)
    End Try
  End Sub

  ''' <summary>
  ''' Saves the active document under the local folder, uploads it to the server folder folderid,
  ''' and reads the new docId and documentName from the XML reply. It then records a map entry with
  ''' the server version, defaulting to "1.0", and switches the side pane to show document details.
  ''' Without a login ticket, only the local save happens and a message asks the user to log in.
  ''' </summary>
  Public Sub addworddocument(ByVal folderid As String, ByVal filename As String)
    Try

      Dim EvdezaObdelixMSWord As word.Application = GetObject(, "Word.Application")

      Dim updatelocaldocurl As String

      Dim absolutepath As String

      Dim docname As String

      Dim docid As String

      Dim createdfolder() As String = Split(commonmodule.majorfolderpath, "\", , CompareMethod.Binary)

      Dim createfolder As String = sheetmodule.createfolderstructure(createdfolder)

      createfolder = commonmodule.osxlsdocusername 'only for creating folder folder path may be changed base on requirement different path....

      Dim n As Integer
      ' Builds the same local folder path as the download routine: osxlsdocusername followed by
      ' the non-empty pieces of majorfolderpath, but without a trailing backslash.
      For n = 0 To createdfolder.Length - 1 Step 1

        If n = 0 Then

          createfolder = Trim(createfolder & createdfolder(n))

        ElseIf (n > 0) And Not createdfolder(n) = "" Then

          createfolder = Trim(createfolder & "\" & createdfolder(n))

        End If
      Next

      ' The extension is removed before SaveAs so that Word adds the extension of its save format.
      ' For example, "C:\D\Report.docx" is saved as "C:\D\Report" plus Word's extension. EndsWith
      ' is case-sensitive here.
      If filename.EndsWith(".docx") Then
        updatelocaldocurl = commonmodule.getNewFileLocation(createfolder & "\" & filename, 1)
        absolutepath = updatelocaldocurl
        absolutepath = absolutepath.Replace(".docx", "")
        EvdezaObdelixMSWord.ActiveDocument.SaveAs(absolutepath)

      ElseIf filename.EndsWith(".doc") Then
        updatelocaldocurl = commonmodule.getNewFileLocation(createfolder & "\" & filename, 1)
        absolutepath = updatelocaldocurl
        absolutepath = absolutepath.Replace(".doc", "")
        EvdezaObdelixMSWord.ActiveDocument.SaveAs(absolutepath)

      Else
        ' A name with no recognised extension gets wordextn appended before the new location is
        ' chosen.
        updatelocaldocurl = commonmodule.getNewFileLocation(createfolder & "\" & filename & commonmodule.wordextn, 1)
        absolutepath = updatelocaldocurl

        EvdezaObdelixMSWord.ActiveDocument.SaveAs(absolutepath)

      End If


      createfolder = createfolder & "\"

      ' The path is reread from Word because the saved file name may differ from the one passed to
      ' SaveAs.
      absolutepath = EvdezaObdelixMSWord.ActiveDocument.Path & "\" & EvdezaObdelixMSWord.ActiveDocument.Name

      If Not commonmodule.gEvdezaTicketId = "" Then

        Dim stringformdata As String = "----------" & DateTime.Now.Ticks.ToString("x")


        Dim webrequest_uploaddocument As HttpWebRequest = DirectCast(WebRequest.Create(commonmodule.gEvdezaDocServerName & "api/private/xml/uploaddocument?ticket=" & commonmodule.gEvdezaTicketId & "&fid=" & folderid), HttpWebRequest)


        webrequest_uploaddocument.ContentType = "multipart/form-data; boundary=" & stringformdata
        webrequest_uploaddocument.Method = "POST"

        ' Build up the post message header


        Dim postbuilder As StringBuilder = New StringBuilder()
        postbuilder.Append("--")
        postbuilder.Append(stringformdata)
        postbuilder.Append(vbCrLf)

        postbuilder.Append("Content-Disposition: form-data; name=""")
        postbuilder.Append("content")
        postbuilder.Append("""; filename=""")
        postbuilder.Append(System.IO.Path.GetFileName(absolutepath))
        postbuilder.Append("""")
        postbuilder.Append(vbCrLf)
        postbuilder.Append("Content-Type: ")
        postbuilder.Append("application/octet-stream")
        postbuilder.Append("")
        postbuilder.Append(vbCrLf)
        postbuilder.Append(vbCrLf)

        Dim postheader As String = postbuilder.ToString()
        Console.WriteLine(postbuilder.ToString())
        Dim postheaderbytes As Byte() = Encoding.UTF8.GetBytes(postheader)

        Dim boundarybytes As Byte() = System.Text.Encoding.ASCII.GetBytes(vbCrLf & "--" & stringformdata & "--" & vbCrLf)

        ' The document is still open in Word, so the file is opened with FileShare.ReadWrite to
        ' read it alongside Word.
        Dim filestream As FileStream = New FileStream(absolutepath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

        ' As in saveroutine, ContentLength is the multipart header plus the file plus the closing
        ' boundary and must match the bytes written.
        Dim length As Long = postheaderbytes.Length + filestream.Length + boundarybytes.Length

        webrequest_uploaddocument.ContentLength = length

        Dim filedatastream As Stream = webrequest_uploaddocument.GetRequestStream

        filedatastream.Write(postheaderbytes, 0, postheaderbytes.Length)

        '' Write out the file contents.
        Dim fileheaderbuffer As Byte() = New Byte(CUInt(Math.Min(4096, CInt(filestream.Length))) - 1) {}
        Dim filebytesread As Integer = 0

        While InlineAssignHelper(filebytesread, filestream.Read(fileheaderbuffer, 0, fileheaderbuffer.Length)) <> 0

          filedatastream.Write(fileheaderbuffer, 0, filebytesread)

        End While

        filedatastream.Write(boundarybytes, 0, boundarybytes.Length)
        '' Close the stream.
        filedatastream.Close()
        filestream.Close()


        Dim fileresponse As WebResponse = webrequest_uploaddocument.GetResponse()
        Dim filedatastreamrec As Stream = fileresponse.GetResponseStream
        Dim filereader As StreamReader = New StreamReader(filedatastreamrec)
        Dim docstat As String = filereader.ReadToEnd()

        filereader.Close()


        ' When nothing exists at the location getNewFileLocation chose, the active document is
        ' also saved there, so that path holds a copy.
        If Not (System.IO.File.Exists(updatelocaldocurl)) Then

          MoveDocToUserFolder(updatelocaldocurl)

        End If

        ' The first child of the reply's root carries documentName and docId. An empty reply
        ' leaves both Nothing, and the version lookup then runs with an empty docid.
        If Not (docstat = "") Then
          commonmodule.xmldom.LoadXml(docstat)

          commonmodule.xmlelem = commonmodule.xmldom.DocumentElement

          docname = commonmodule.xmlelem.ChildNodes.Item(0).SelectSingleNode("documentName").InnerText

          docid = commonmodule.xmlelem.ChildNodes.Item(0).SelectSingleNode("docId").InnerText

        End If

        ' A newly added document belongs to the user, so the version lookup must use the
        ' docversions endpoint rather than the shared one.
        commonmodule.documentsharetype = False
        Dim versionnr As String = getupdatelatestversion(docid, "upload")

        ' An empty version, whether from a failed lookup or a reply with no version, is recorded
        ' as "1.0".
        If versionnr = "" Then
          versionnr = "1.0"
        End If

        commonmodule.updatedocmapxml(docid, docname, createfolder & EvdezaObdelixMSWord.ActiveDocument.Name, "", "", "upload", "doc", versionnr, "permission", "", "")

        EvdezaObdelixMSWord.StatusBar = "Successfullly added to Evdeza"

        commonmodule.recentworddocroutine(docid, docname, absolutepath, "upload")

        commonmodule.removesharexmldetails(docid)

        Dim objinst As Object = ObroVik.MSO.OBDELIXAddinModule.CurrentInstance

        objinst.wordsidecontrolwindow("")

        ' Switches the side pane from its add prompt to the document-details layout.
        commonmodule.wordcustompanewindow.Labeladdzoho.Visible = False

        commonmodule.wordcustompanewindow.BackgroundImage = My.Resources.zohoplugin.back

        commonmodule.wordcustompanewindow.Labelwbname.Visible = True
        commonmodule.wordcustompanewindow.Labelauthor.Visible = True
        commonmodule.wordcustompanewindow.Labelwbnamevalue.Visible = True
        commonmodule.wordcustompanewindow.Labelauthorvalue.Visible = True

        commonmodule.wordcustompanewindow.labelwbookinfo.Visible = True
      Else

        commonmodule.Showmsgwindow("Login to your Account and Add", 1)

      End If

    Catch ex As Exception
      commonmodule.logthemessage("Addworddocument-Error:" & ex.StackTrace)
      commonmodule.logthemessage("Addworddocument-Error:" & ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' VB has no assignment expression, so this stores value in target and returns it, letting a
  ''' While condition both save and test a Read result.
  ''' </summary>
  Private Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
    target = value
    Return value
  End Function

  ''' <summary>
  ''' Saves the active Word document to localfilename and returns True; there is no Try, so a SaveAs
  ''' failure reaches the caller.
  ''' </summary>
  Public Function MoveDocToUserFolder(ByVal localfilename As String) As Boolean

    Dim EvdezaObdelixMSWord As word.Application = GetObject(, "Word.Application")

    EvdezaObdelixMSWord.ActiveDocument.SaveAs(localfilename)

    Return True
  End Function

  ''' <summary>
  ''' Builds a version URL from typeofobject and servicetype, posts an empty form and parses the
  ''' reply: JSON for "upload", XML otherwise. Returns the version text, "Exit" when the XML reply
  ''' carries an error code, and "" after any exception. When nothing matches, the result is
  ''' Nothing, which callers treat as "".
  ''' </summary>
  Public Function getupdatelatestversion(ByVal docid As String, ByVal servicetype As String) As String

    Dim latestversion As String

    Try

      Dim getversionurl As String

      If StrComp(commonmodule.typeofobject, "Word", CompareMethod.Text) = 0 Then

        If StrComp(servicetype, "zw", CompareMethod.Text) = 0 Then

          getversionurl = commonmodule.gEvdezaWriterServerName & "api/private/xml/version/" & docid & "?apikey=" & commonmodule.APIKEY & "&ticket=" & commonmodule.gEvdezaTicketId

        ElseIf StrComp(servicetype, "upload", CompareMethod.Text) = 0 Then

          ' documentsharetype must be set by the caller beforehand; it picks shareddocversions
          ' over docversions.
          If commonmodule.documentsharetype = True Then
            getversionurl = commonmodule.gEvdezaDocServerName & "api/private/json/shareddocversions?ticket=" & commonmodule.gEvdezaTicketId & "&docid=" & docid
          Else
            getversionurl = commonmodule.gEvdezaDocServerName & "api/private/json/docversions?ticket=" & commonmodule.gEvdezaTicketId & "&docid=" & docid
          End If
        End If

      ElseIf StrComp(commonmodule.typeofobject, "Excel", CompareMethod.Text) = 0 Then

        If StrComp(servicetype, "zohosheet", CompareMethod.Text) = 0 Then

          getversionurl = commonmodule.gEvdezaSheetServerName & "api/private/xml/currentversion/" & docid & "?apikey=" & commonmodule.APIKEY & "&ticket=" & commonmodule.gEvdezaTicketId

        ElseIf StrComp(servicetype, "upload", CompareMethod.Text) = 0 Then
          If commonmodule.workbooksharetype = True Then
            getversionurl = commonmodule.gEvdezaDocServerName & "api/private/json/shareddocversions?ticket=" & commonmodule.gEvdezaTicketId & "&docid=" & docid
          Else
            getversionurl = commonmodule.gEvdezaDocServerName & "api/private/json/docversions?ticket=" & commonmodule.gEvdezaTicketId & "&docid=" & docid
          End If
        End If

      ElseIf StrComp(commonmodule.typeofobject, "Power", CompareMethod.Text) = 0 Then

        If StrComp(servicetype, "upload", CompareMethod.Text) = 0 Then
          If commonmodule.presentationsharetype = True Then
            getversionurl = commonmodule.gEvdezaDocServerName & "api/private/json/shareddocversions?ticket=" & commonmodule.gEvdezaTicketId & "&docid=" & docid
          Else
            getversionurl = commonmodule.gEvdezaDocServerName & "api/private/json/docversions?ticket=" & commonmodule.gEvdezaTicketId & "&docid=" & docid
          End If
        End If

      End If


      ' An empty servicetype skips the request. An unmatched type or service leaves getversionurl
      ' Nothing, so Create throws and "" is returned.
      If Not (servicetype = "") Then

        ' The body is empty, so ContentLength below is 0; the parameters all travel in the URL.
        Dim getversionposdata As Byte() = Encoding.UTF8.GetBytes("")

        Dim getversionreq As HttpWebRequest = DirectCast(WebRequest.Create(getversionurl), HttpWebRequest)

        With getversionreq
          .AllowAutoRedirect = False
          .KeepAlive = False
          .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
          .Accept = "*/*"
          .Method = "POST"

          If commonmodule.proxypresent = True Then
            .Proxy = commonmodule.cproxy
          End If
          .ContentType = "application/x-www-form-urlencoded"
          .ContentLength = getversionposdata.Length
          .Headers.Add("Translate", "f")
          .Headers.Add("Brief", "t")
        End With

        Using requestStream As Stream = getversionreq.GetRequestStream()
          requestStream.Write(getversionposdata, 0, getversionposdata.Length)
          requestStream.Flush()
          requestStream.Close()
        End Using

        Dim getversionres As HttpWebResponse = getversionreq.GetResponse()

        Dim getversionstream As StreamReader = New StreamReader(getversionres.GetResponseStream())

        Dim updatedocmessage As String = getversionstream.ReadToEnd()
        getversionres.Close()

        If StrComp(servicetype, "upload", CompareMethod.Text) = 0 Then

          ' Element 0 of the VERSION_INFO array is taken as the latest version. A reply without
          ' that key or array throws and gives "".
          Dim sharedversionnotation As Jayrock.Json.JsonObject = DirectCast(Jayrock.Json.Conversion.JsonConvert.Import(updatedocmessage), Jayrock.Json.JsonObject)

          If Not (sharedversionnotation("VERSION_INFO")(0)("VERSION").ToString = "") Then

            latestversion = sharedversionnotation("VERSION_INFO")(0)("VERSION").ToString
          End If

        Else

          commonmodule.xmldom.LoadXml(updatedocmessage)

          commonmodule.xmlelem = commonmodule.xmldom.DocumentElement


        End If
        If Not (commonmodule.xmlelem.SelectSingleNode("//response/error/code") Is Nothing) Then

          ' The error code is handed to handlingerrmsginwriter for display, and "Exit" tells the
          ' saving code to stop.
          commonmodule.handlingerrmsginwriter(commonmodule.xmlelem.SelectSingleNode("//response/error/code").InnerText)

          latestversion = "Exit"

        Else

          If StrComp(commonmodule.typeofobject, "Word", CompareMethod.Text) = 0 Then

            If StrComp(servicetype, "zw", CompareMethod.Text) = 0 Then

              ' Only the first version node is read before the loop exits; with no nodes,
              ' latestversion is left unchanged.
              For i As Integer = 0 To commonmodule.xmlelem.SelectNodes("//response/result/versiondetails/version").Count - 1 Step 1

                latestversion = commonmodule.xmlelem.SelectNodes("//response/result/versiondetails/version").Item(i).InnerText

                Exit For
              Next
            ElseIf StrComp(servicetype, "upload", CompareMethod.Text) = 0 Then


            End If

          ElseIf StrComp(commonmodule.typeofobject, "Excel", CompareMethod.Text) = 0 Then

            If StrComp(servicetype, "zohosheet", CompareMethod.Text) = 0 Then

              ' The sheet service reports a single currentversion node, which is read directly.
              latestversion = commonmodule.xmlelem.SelectSingleNode("//response/result/currentversion").InnerText

            ElseIf StrComp(servicetype, "upload", CompareMethod.Text) = 0 Then

            End If

          End If
        End If
      End If
    Catch ex As Exception
      commonmodule.logthemessage("getupdatelatestversion---" & ex.Message)
      commonmodule.logthemessage("getupdatelatestversion---" & ex.StackTrace)
      latestversion = ""
    End Try

    Return latestversion

  End Function

  ''' <summary>
  ''' Posts an empty form to the Word documentpermission or Excel isBookShared endpoint and returns
  ''' the WritePermission or allowToWrite text. The return type is undeclared, so the result is
  ''' Object. An error code in the reply is displayed and leaves the result Nothing; an exception
  ''' gives "". writerroutine acts only on "true" and "false".
  ''' </summary>
  Public Function getupdatedocumentpermission(ByVal docid As String)

    Try
      Dim postgetpermisiionurl As String

      If StrComp(commonmodule.typeofobject, "Word", CompareMethod.Text) = 0 Then
        postgetpermisiionurl = commonmodule.gEvdezaWriterServerName & "api/private/xml/documentpermission/" & docid & "?apikey=" & commonmodule.APIKEY & "&ticket=" & commonmodule.gEvdezaTicketId
      ElseIf StrComp(commonmodule.typeofobject, "Excel", CompareMethod.Text) = 0 Then
        postgetpermisiionurl = commonmodule.gEvdezaSheetServerName & "api/private/xml/isBookShared/" & docid & "?apikey=" & commonmodule.APIKEY & "&ticket=" & commonmodule.gEvdezaTicketId
      End If

      Dim getpermissiondata As Byte() = Encoding.UTF8.GetBytes("")

      Dim getpermission_request As HttpWebRequest = DirectCast(WebRequest.Create(postgetpermisiionurl), HttpWebRequest)

      With getpermission_request
        .AllowAutoRedirect = False
        .KeepAlive = False
        .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
        .Accept = "*/*"
        .Method = "POST"

        If commonmodule.proxypresent = True Then
          .Proxy = commonmodule.cproxy
        End If

        .ContentType = "application/x-www-form-urlencoded"
        .ContentLength = getpermissiondata.Length
        .Headers.Add("Translate", "f")
        .Headers.Add("Brief", "t")
      End With

      Using requestStream As Stream = getpermission_request.GetRequestStream()
        requestStream.Write(getpermissiondata, 0, getpermissiondata.Length)
        requestStream.Flush()
        requestStream.Close()
      End Using


      Dim getpermissionresponse As HttpWebResponse = getpermission_request.GetResponse()

      Dim getpermissionstream As StreamReader = New StreamReader(getpermissionresponse.GetResponseStream())

      Dim updatedocmessage As String = getpermissionstream.ReadToEnd()
      getpermissionresponse.Close()
      ' The permission reply is XML for both Word and Excel, so it is loaded into the shared
      ' xmldom.
      commonmodule.xmldom.LoadXml(updatedocmessage)

      commonmodule.xmlelem = commonmodule.xmldom.DocumentElement

      If Not (commonmodule.xmlelem.SelectSingleNode("//response/error/code") Is Nothing) Then

        commonmodule.handlingerrmsginwriter(commonmodule.xmlelem.SelectSingleNode("//response/error/code").InnerText)

      Else

        If StrComp(commonmodule.typeofobject, "Word", CompareMethod.Text) = 0 Then

          getupdatedocumentpermission = commonmodule.xmlelem.SelectSingleNode("//response/result/WritePermission").InnerText

        ElseIf StrComp(commonmodule.typeofobject, "Excel", CompareMethod.Text) = 0 Then

          getupdatedocumentpermission = commonmodule.xmlelem.SelectSingleNode("//response/result/allowToWrite").InnerText

        End If
      End If
    Catch ex As Exception
      commonmodule.logthemessage("getupdatedocumentpermission---" & ex.Message)
      commonmodule.logthemessage("getupdatedocumentpermission---" & ex.StackTrace)
      getupdatedocumentpermission = ""
    End Try

  End Function

  ''' <summary>
  ''' Reads the stored version of docid from the Word or Excel map file, with double quotes removed.
  ''' Returns Nothing when the file, the entry or its docversion is missing, and "" after an
  ''' exception.
  ''' </summary>
  Public Function getlocalversion(ByVal docid As String) As String

    Try

      Dim docpresent As System.Xml.XmlElement

      If StrComp(commonmodule.typeofobject, "Word", CompareMethod.Text) = 0 Then

        If System.IO.File.Exists(commonmodule.oslogusername & "mapzohoword.xml") Then

          commonmodule.xmldom.Load(Trim((commonmodule.oslogusername & "mapzohoword.xml")))

          commonmodule.xmlelem = commonmodule.xmldom.DocumentElement

          Dim i As Integer
          ' Matches on the documentid attribute, unlike the listing lookups that match a child
          ' element. Each pass reads Item(0), so with duplicate entries the first entry's version
          ' is returned.
          For i = 0 To commonmodule.xmlelem.SelectNodes("document[@documentid= '" & docid & "']").Count - 1


            docpresent = DirectCast(commonmodule.xmlelem.SelectNodes("document[@documentid= '" & docid & "']").Item(0), System.Xml.XmlElement)

            If Not (docpresent.SelectSingleNode("docversion") Is Nothing) Then

              Dim versions As String = docpresent.SelectSingleNode("docversion").InnerText

              versions = Replace(versions, """", "")

              getlocalversion = versions

            End If

          Next
        End If
      ElseIf StrComp(commonmodule.typeofobject, "Excel", CompareMethod.Text) = 0 Then

        If System.IO.File.Exists(commonmodule.oslogusername & "mapzohoexcel.xml") Then

          commonmodule.xmldom.Load(Trim((commonmodule.oslogusername & "mapzohoexcel.xml")))

          commonmodule.xmlelem = commonmodule.xmldom.DocumentElement

          Dim i As Integer
          ' Excel entries are workbook elements keyed by a workbookid attribute in the Excel map
          ' file, and are otherwise read the same way.
          For i = 0 To commonmodule.xmlelem.SelectNodes("workbook[@workbookid= '" & docid & "']").Count - 1

            docpresent = DirectCast(commonmodule.xmlelem.SelectNodes("workbook[@workbookid= '" & docid & "']").Item(0), System.Xml.XmlElement)

            If Not (docpresent.SelectSingleNode("docversion") Is Nothing) Then

              Dim versions As String = docpresent.SelectSingleNode("docversion").InnerText

              versions = Replace(versions, """", "")

              getlocalversion = versions

            End If

          Next
        End If
      End If
    Catch ex As Exception

      getlocalversion = ""

      commonmodule.logthemessage("Getlocalversion:" & ex.Message)
      commonmodule.logthemessage("Getlocalversion:" & ex.StackTrace)
    End Try
  End Function

End Module
