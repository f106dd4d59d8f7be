Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml
Imports System.Windows.Forms

''' <summary>
''' The Evdeza documents window. addingnew False (Open): the signed-in user's documents from the
''' docs listing, under "My Folders" and its folders, and the documents shared to the user
''' under "Shared to me"; the chosen one is opened through the routine of the current host.
''' addingnew True (Save As): the same tree is used to choose the destination folder.
''' Folder nodes have the folder id as Name ("folder" for My Folders) and no Tag; document nodes
''' have the document id as Name and the document type ("mydocs" or "sharedtomedocs") as Tag;
''' the shared node has no Name. FullPath of a node's parent, with "\" separators, is the
''' majorfolderpath of the document (the folder under osxlsdocusername it is downloaded to).
''' </summary>
Public Class docstreewindow

    Private Sub docstreewindow_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        filldocstree()
    End Sub

    ''' <summary>
    ''' Fetches the listing of the user's top folder (its folders and the documents shared to the
    ''' user), keeps it in documentstring, which sheetroutine/writerroutine/showroutine read with
    ''' callingfrom "main", and fills TreeView1 with the documents the current host opens.
    ''' </summary>
    Public Sub filldocstree()
        Try
            Dim requeststring As String = "folderid=folder"
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(requeststring)
            Dim docrequest As HttpWebRequest = DirectCast(WebRequest.Create(gEvdezaDocServerName & "api/private/xml/list/docsforfolder?ticket=" & gEvdezaTicketId), HttpWebRequest)
            With docrequest
                .AllowAutoRedirect = False
                .KeepAlive = False
                .UserAgent = "Evdeza Office plugin for microsoft office-using Docs as centre point"
                .Accept = "*/*"
                .Method = "POST"
                If proxypresent = True Then
                    .Proxy = cproxy
                End If
                .ContentType = "application/x-www-form-urlencoded"
                .ContentLength = bytes.Length
                .Headers.Add("Translate", "f")
                .Headers.Add("Brief", "t")
            End With
            Using requeststream As Stream = docrequest.GetRequestStream
                requeststream.Write(bytes, 0, bytes.Length)
                requeststream.Flush()
                requeststream.Close()
            End Using
            Dim getresponse As HttpWebResponse = DirectCast(docrequest.GetResponse(), HttpWebResponse)
            Dim getstreamReader As New StreamReader(getresponse.GetResponseStream)
            documentstring = getstreamReader.ReadToEnd()
            getresponse.Close()

            Dim listdom As New XmlDocument
            listdom.LoadXml(documentstring)
            TreeView1.Nodes.Clear()
            Dim myfolders As TreeNode = TreeView1.Nodes.Add("folder", "My Folders")
            Dim sharednode As TreeNode = Nothing
            ' An error reply has no documents element, so the tree keeps only My Folders.
            If listdom.DocumentElement.SelectSingleNode("error") Is Nothing Then
                For Each docelem As XmlElement In listdom.DocumentElement.FirstChild.ChildNodes(0).SelectNodes("document")
                    Dim docname As String = docelem.SelectSingleNode("documentName").InnerText
                    Dim servicetype As String = docelem.SelectSingleNode("serviceType").InnerText
                    Dim parentnode As TreeNode = myfolders
                    Dim doctype As String = "mydocs"
                    If Not (docelem.SelectSingleNode("authorId") Is Nothing) Then
                        If Not hostopens(docname, servicetype) Then
                            Continue For
                        End If
                        If sharednode Is Nothing Then
                            sharednode = TreeView1.Nodes.Add("", "Shared to me")
                        End If
                        parentnode = sharednode
                        doctype = "sharedtomedocs"
                    ElseIf Not (docelem.SelectSingleNode("folderId") Is Nothing) Then
                        Dim folderid As String = docelem.SelectSingleNode("folderId").InnerText
                        If StrComp(folderid, "folder", CompareMethod.Text) <> 0 And folderid <> "" Then
                            If Not myfolders.Nodes.ContainsKey(folderid) Then
                                myfolders.Nodes.Add(folderid, folderid)
                            End If
                            parentnode = myfolders.Nodes(folderid)
                        End If
                    End If
                    If hostopens(docname, servicetype) Then
                        Dim docnode As TreeNode = parentnode.Nodes.Add(docelem.SelectSingleNode("documentId").InnerText, docname)
                        docnode.Tag = doctype
                    End If
                Next
            End If
            TreeView1.ExpandAll()
        Catch ex As Exception
            logthemessage("Error-Listing-Documents:" & ex.StackTrace)
            logthemessage("Error-Listing-Documents:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The documents each host opens, as the recent lists choose them: Excel sheet documents and
    ''' uploaded .xls/.xlsx, Word writer documents and uploaded .doc/.docx, PowerPoint uploaded
    ''' .ppt/.pptx.
    ''' </summary>
    Private Function hostopens(ByVal docname As String, ByVal servicetype As String) As Boolean
        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
            Return StrComp(servicetype, "zohosheet", CompareMethod.Text) = 0 Or (StrComp(servicetype, "upload", CompareMethod.Text) = 0 And (docname.EndsWith(".xls") Or docname.EndsWith(".xlsx")))
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
            Return StrComp(servicetype, "zw", CompareMethod.Text) = 0 Or (StrComp(servicetype, "upload", CompareMethod.Text) = 0 And (docname.EndsWith(".doc") Or docname.EndsWith(".docx")))
        ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
            Return StrComp(servicetype, "upload", CompareMethod.Text) = 0 And (docname.EndsWith(".ppt") Or docname.EndsWith(".pptx"))
        End If
        Return False
    End Function

    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        If addingnew = False Then
            Button1.Enabled = Not (e.Node.Tag Is Nothing)
        End If
    End Sub

    Private Sub TreeView1_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseDoubleClick
        If addingnew = False And Not (e.Node.Tag Is Nothing) Then
            opendocument(e.Node)
        End If
    End Sub

    ''' <summary>
    ''' Open mode opens the chosen document. Save mode uploads the active document into the chosen
    ''' folder (a document node stands for its folder) under the name in TextBox1, through the
    ''' current host's add routine, with majorfolderpath set to that folder.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If addingnew = False Then
            If Not (TreeView1.SelectedNode Is Nothing) AndAlso Not (TreeView1.SelectedNode.Tag Is Nothing) Then
                opendocument(TreeView1.SelectedNode)
            End If
        Else
            Dim foldernode As TreeNode = TreeView1.SelectedNode
            If Not (foldernode Is Nothing) AndAlso Not (foldernode.Tag Is Nothing) Then
                foldernode = foldernode.Parent
            End If
            If foldernode Is Nothing OrElse foldernode.Name = "" Then
                Showmsgwindow(My.Resources.commonresource.commonmsg_selectfolder, logger.WarningMessage)
                Return
            End If
            If Trim(TextBox1.Text) = "" Then
                Showmsgwindow(My.Resources.commonresource.commonmsg_filenameerr, logger.WarningMessage)
                Return
            End If
            majorfolderpath = foldernode.FullPath & "\"
            Me.Hide()
            If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
                sheetmodule.addexcelworkbook(foldernode.Name, Trim(TextBox1.Text))
            ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                addworddocument(foldernode.Name, Trim(TextBox1.Text))
            ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
                addpresentation(foldernode.Name, Trim(TextBox1.Text))
            End If
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Sets majorfolderpath to the document's folder in the tree and opens the document through
    ''' the current host's routine with callingfrom "main". The window is hidden first, so the
    ''' local-copy question and the opened document are not behind it.
    ''' </summary>
    Private Sub opendocument(ByVal docnode As TreeNode)
        majorfolderpath = docnode.Parent.FullPath & "\"
        Me.Hide()
        If StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then
            sheetroutine(docnode.Name, CStr(docnode.Tag), "main")
        ElseIf StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
            writerroutine(docnode.Name, CStr(docnode.Tag), "main")
        ElseIf StrComp(typeofobject, "Power", CompareMethod.Text) = 0 Then
            showroutine(docnode.Name, CStr(docnode.Tag), "main")
        End If
        Me.Close()
    End Sub

End Class
