Imports System.Windows.Forms

Module panemodule

    ''' <summary>
    ''' The share grid (DataGridView1) of each side pane: a click on the delete icon (column 3)
    ''' cancels that sharing on the server (docid = column 4, emailid = column 1, servicetype =
    ''' column 5), drops the document's share.xml entry and refreshes the pane, which then asks the
    ''' server for the list again.
    ''' </summary>
    Public Sub sharegriddeleteclick(ByVal sharegrid As DataGridView, ByVal e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 Or e.ColumnIndex <> 3 Then Exit Sub
        Dim docid As String = sharegrid.Rows(e.RowIndex).Cells(4).Value
        If cancelsharingdocs(docid, sharegrid.Rows(e.RowIndex).Cells(1).Value, sharegrid.Rows(e.RowIndex).Cells(5).Value) Then
            removesharexmldetails(docid)
            If StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                wordcustompanewindow.DataGridView1.Rows.Clear()
            End If
            sidecontrolroutine(ObroVik.MSO.OBDELIXAddinModule.CurrentInstance)
        End If
    End Sub

End Module
