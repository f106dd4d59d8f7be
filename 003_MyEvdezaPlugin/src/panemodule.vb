Imports System.Windows.Forms

Module panemodule

    ''' <summary>
    ''' The share grid (DataGridView1) of each side pane: a click on the delete icon (column 3)
    ''' cancels that sharing on the server (docid = column 4, emailid = column 1, servicetype =
    ''' column 5), drops the document's share.xml entry and refreshes the pane, which then asks the
    ''' server for the list again. host is typeofobject's value for the pane: "Excel", "Word" or "Power".
    ''' </summary>
    Public Sub sharegriddeleteclick(ByVal sharegrid As DataGridView, ByVal e As DataGridViewCellEventArgs, ByVal host As String)
        If e.RowIndex < 0 Or e.ColumnIndex <> 3 Then Exit Sub
        Dim docid As String = sharegrid.Rows(e.RowIndex).Cells(4).Value
        If cancelsharingdocs(docid, sharegrid.Rows(e.RowIndex).Cells(1).Value, sharegrid.Rows(e.RowIndex).Cells(5).Value) Then
            removesharexmldetails(docid)
            Dim objinst As Object = ObroVik.MSO.OBDELIXAddinModule.CurrentInstance
            If StrComp(host, "Excel", CompareMethod.Text) = 0 Then
                objinst.excelsidecontrolwindowload("")
            ElseIf StrComp(host, "Word", CompareMethod.Text) = 0 Then
                wordcustompanewindow.DataGridView1.Rows.Clear()
                objinst.wordsidecontrolwindow("")
            ElseIf StrComp(host, "Power", CompareMethod.Text) = 0 Then
                objinst.powersidecontrolwindow("")
            End If
        End If
    End Sub

    ''' <summary>
    ''' "Add to Evdeza" (Labeladdzoho) of the Excel and Word panes: docstreewindow in save mode, as
    ''' Save As opens it, with the file name prefilled when the document was saved before.
    ''' </summary>
    Public Sub addtoevdezaclick(ByVal host As String)
        Dim ziptTree As docstreewindow
        Dim filename As String
        Dim docname As String
        Try
            If gEvdezaTicketId <> "" Then
                ziptTree = New docstreewindow
                If StrComp(host, "Excel", CompareMethod.Text) = 0 Then
                    Dim xapp As Excel.Application = GetObject(, "Excel.Application")
                    filename = xapp.ActiveWorkbook.Path
                    docname = xapp.ActiveWorkbook.Name
                Else
                    Dim wordapp As Word.Application = GetObject(, "Word.Application")
                    filename = wordapp.ActiveDocument.Path
                    docname = wordapp.ActiveDocument.Name
                End If
                ziptTree.Button1.Text = "Save"
                addingnew = True
                ziptTree.Button1.Enabled = True
                ziptTree.Labeldest.Visible = True
                ziptTree.labelfilename.Visible = True
                ziptTree.TextBox1.Visible = True
                If filename <> "" Then
                    ziptTree.TextBox1.Text = docname
                End If
                ziptTree.ShowDialog()
            End If
        Catch ex As Exception
            logthemessage("Error-addtoevdeza:" + ex.Message)
            logthemessage("Error-addtoevdeza:" + ex.StackTrace)
        End Try
    End Sub

End Module
