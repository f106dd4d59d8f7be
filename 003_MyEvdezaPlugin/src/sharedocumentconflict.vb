Imports System.IO
Imports System.Net

''' <summary>
''' Resolves a save conflict between the local copy and the server version of a workbook, document
''' or presentation, using only module-level state that must be set before the dialog opens.
''' typeofobject picks the application, servicename picks the download endpoint, and the conflict
''' id, name and temp-folder globals say what to fetch and where to put it. Overwrite only raises a
''' flag for the caller to read after Close, while merge fetches the server copy and opens it in the
''' running application.
''' </summary>
Public Class sharedocumentconflict

    Private Sub sharedocumentconflict_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label1.Text = My.Resources.commonresource.frmconflict_msg
        Buttonmerge.Text = My.Resources.commonresource.frmconflict_merge
        Buttonoverwrite.Text = My.Resources.commonresource.frmcongflict_overwrite
    End Sub

    ''' <summary>
    ''' The local copy replaces the server version: the save routine that showed this dialog goes on
    ''' to upload.
    ''' </summary>
    Private Sub Buttonoverwrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Buttonoverwrite.Click
        ' The match ignores case, and any type other than Excel, including presentations, sets the
        ' document flag.
        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
            workbookonceagainoverwrite = True
        Else
            documentonceagainoverwrite = True
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' The server version is downloaded beside the local file as "~name" and opened, so the user can
    ''' merge by hand. Nothing is uploaded now; the next save finds the "~" copy (see saveexcelroutine,
    ''' saveroutine and savepresentation).
    ''' </summary>
    Private Sub Buttonmerge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Buttonmerge.Click
        Dim docid As String, copyname As String, copypath As String
        Try
            ' Excel takes the book globals, while Word and PowerPoint share the doc globals.
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                docid = conflictbookid
                copyname = conflictbookname
                ' The name is appended to the folder prefix with no separator added, so the prefix
                ' must end in one: "C:\t\" and "~a.xlsx" give "C:\t\~a.xlsx".
                copypath = tempconflictxlsusername & conflictbookname
            Else
                docid = conflictdocid
                copyname = conflictdocname
                copypath = tempconflictdocusername & conflictdocname
            End If
            If StrComp(servicename, "zohosheet", CompareMethod.Text) = 0 Then
                Dim sheetclient As New WebClient()
                ' Replace drops every dot of the extension, so ".xlsx" becomes the format segment
                ' "xlsx".
                sheetclient.DownloadFile(gEvdezaSheetServerName & "api/private/" & Replace(excelextn, ".", "") & "/download/" & docid & "?apikey=" & APIKEY & "&ticket=" & gEvdezaTicketId, copypath)
            ElseIf StrComp(servicename, "zw", CompareMethod.Text) = 0 Then
                Dim writerclient As New WebClient()
                writerclient.DownloadFile(gEvdezaWriterServerName & "api/private/" & Replace(wordextn, ".", "") & "/download/" & docid & "?apikey=" & APIKEY & "&ticket=" & gEvdezaTicketId, copypath)
            Else
                ' The "~" is removed from the name sent in the form body, but the downloaded file
                ' is still saved under the "~" name in copypath.
                Dim xbuffer() As Byte = System.Text.Encoding.UTF8.GetBytes("&docname=" & Replace(copyname, "~", "") & "docid=" & docid)
                Dim request As HttpWebRequest = HttpWebRequest.Create(gEvdezaDocServerName & "api/private/json/downloaddocument/" & docid & "?ticket=" & gEvdezaTicketId & "&apikey=" & APIKEY)
                With request
                    .AllowAutoRedirect = False
                    .KeepAlive = False
                    .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                    .Accept = "*/*"
                    .Method = "POST"
                    If (proxypresent = True) Then
                        .Proxy = cproxy
                    End If
                    .ContentType = "application/x-www-form-urlencoded"
                    ' ContentLength must equal the number of bytes written to the request stream
                    ' below, or the write fails.
                    .ContentLength = xbuffer.Length
                    .Headers.Add("Translate", "f")
                    .Headers.Add("Brief", "t")
                End With
                Using requeststream As Stream = request.GetRequestStream
                    requeststream.Write(xbuffer, 0, xbuffer.Length)
                End Using
                ' FileMode.Create replaces any earlier copy at the same path.
                Using response As WebResponse = request.GetResponse, filestream As New FileStream(copypath, FileMode.Create, FileAccess.Write)
                    response.GetResponseStream().CopyTo(filestream)
                End Using
            End If
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                ' GetObject with no path attaches to an already running instance; if none is
                ' running it throws, and the catch below logs that.
                Dim xapp As Excel.Application = GetObject(, "Excel.Application")
                xapp.Workbooks.Open(copypath)
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                Dim wordapp As Word.Application = GetObject(, "Word.Application")
                wordapp.Documents.Open(copypath)
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                Dim pptapp As PowerPoint.Application = GetObject(, "PowerPoint.Application")
                pptapp.Presentations.Open(copypath)
            End If
        Catch ex As Exception
            ' Errors are logged and swallowed, so the dialog still closes with neither overwrite
            ' flag set.
            logthemessage("Conflict-merge:" & ex.Message)
            logthemessage("Conflict-merge:" & ex.StackTrace)
        End Try
        Me.Close()
    End Sub

End Class
