' Handles PowerPoint's window-activation event by attaching to the running PowerPoint, choosing
' the file extension from its major version and setting up the task pane for the current login
' state. For a saved presentation and a logged-in user, it scans a per-user XML mapping file for
' entries matching the active presentation. The shared flag, author or stored document name found
' there decides which pane view to show and what is passed to powersidecontrolwindow and
' getstatus. An unsaved presentation shows the recent-documents view, and a logged-out user gets
' the login view. Results go into shared module fields rather than a return value, and any
' exception is only logged.
Imports Microsoft.VisualBasic
Imports System
Imports System.Xml
Imports System.Diagnostics
Imports ObroVik.MSO
Imports System.Windows.Forms
Imports System.Drawing
Imports System.IO
Imports ObroVik.XL
Imports ObroVik.PP
Imports System.ComponentModel
Imports Microsoft.Win32
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Word

Partial Public Class AddinModule
    Inherits ObroVik.MSO.OBDELIXAddinModule

#Region "Designer Support"

#End Region

''' <summary>
''' Runs on every window activation, so the shared fields it sets (typeofobject, powerextn,
''' documentpermission, powercustompanewindow, workbooksharetype) always reflect the most recently
''' activated presentation.
''' </summary>
Private Sub obdelixPowerPointEvents_WindowActivate(ByVal sender As System.Object, ByVal hostObj As System.Object, ByVal window As System.Object) Handles obdelixPowerPointEvents.WindowActivate

    Try
        Dim lpowerpresentname As String
        Dim objpresentation As Microsoft.Office.Interop.PowerPoint.Application
        Dim shrtpresent As String
        Dim docname As String
        Dim authorName As String
        Dim Index As Integer
        typeofobject = "Power"
        ' GetObject with an empty path argument attaches to the PowerPoint instance that is
        ' already running instead of starting a new one.
        objpresentation = GetObject(, "Powerpoint.Application")
        objpresentationversion = New System.Version(objpresentation.Version)
        ' The version string is parsed into System.Version; for example "16.0" gives Major 16 and
        ' ".pptx", while "11.0" gives ".ppt".
        If objpresentationversion.Major >= 12 Then
            powerextn = ".pptx"
        Else
            powerextn = ".ppt"
        End If
        documentpermission = True
        ' Folder and name are joined into the full path that is later compared with each mapping
        ' entry's Location attribute.
        lpowerpresentname = objpresentation.ActivePresentation.Path & "\" & objpresentation.ActivePresentation.Name

        ' The pane reference is refreshed only when an instance exists; a logged-in user gets it
        ' shown, focused and sized to 288 by 574.
        If Not ObdelixPowerPointTaskPanesCollectionItem1.TaskPaneInstance Is Nothing Then
            powercustompanewindow = ObdelixPowerPointTaskPanesCollectionItem1.TaskPaneInstance
            If gloginsuccess Then
                powercustompanewindow.Visible = True
                powercustompanewindow.Activate()
                powercustompanewindow.Size = New System.Drawing.Size(288, 574)
            Else
                powercustompanewindow.Visible = False
            End If

        End If

        ' Only a saved presentation (non-empty Path) with a successful login consults the mapping
        ' file.
        If (objpresentation.ActivePresentation.Path <> "") And gloginsuccess Then
            ' The file name is appended directly to oslogusername, so any folder separator has to
            ' be part of that value.
            If System.IO.File.Exists(oslogusername & "mapzohopresent.xml") Then
                xmldom.Load(Trim(oslogusername & "mapzohopresent.xml"))
                xmlelem = xmldom.DocumentElement
                For Index = 0 To xmlelem.ChildNodes.Count - 1
                    ' A match needs both present_name to equal the active name and Location to
                    ' equal the full path, compared case-insensitively; later matching entries
                    ' overwrite values taken from earlier ones.
                    If StrComp(objpresentation.ActivePresentation.Name, Trim(xmlelem.ChildNodes(Index).SelectSingleNode("present_name").InnerText), CompareMethod.Text) = 0 And StrComp(lpowerpresentname, Trim(xmlelem.ChildNodes(Index).Attributes("Location").InnerText), CompareMethod.Text) = 0 Then
                        If Not xmlelem.ChildNodes(Index).SelectSingleNode("sharedtype") Is Nothing Then
                            shrtpresent = xmlelem.ChildNodes(Index).SelectSingleNode("sharedtype").InnerText
                        End If
                        If Not xmlelem.ChildNodes(Index).SelectSingleNode("authorName") Is Nothing Then
                            authorName = xmlelem.ChildNodes(Index).SelectSingleNode("authorName").InnerText
                        End If
                    End If

                    ' An entry with document_name_url matches on that name; only a matching entry
                    ' gives authorName.
                    If Not xmlelem.ChildNodes(Index).SelectSingleNode("document_name_url") Is Nothing Then
                        ' The stored text has no extension; "report" matches a presentation named
                        ' "report" & powerextn.
                        If StrComp(objpresentation.ActivePresentation.Name, Trim(xmlelem.ChildNodes(Index).SelectSingleNode("document_name_url").InnerText & powerextn), CompareMethod.Text) = 0 Then
                            ' docname keeps the stored text without the extension; the third
                            ' branch below re-adds powerextn to compare it and shows it in the
                            ' name label.
                            docname = xmlelem.ChildNodes(Index).SelectSingleNode("document_name_url").InnerText
                            If Not xmlelem.ChildNodes(Index).SelectSingleNode("authorName") Is Nothing Then
                                authorName = xmlelem.ChildNodes(Index).SelectSingleNode("authorName").InnerText
                            End If
                        End If
                    End If

                Next

            End If

            ' The branches are tried in order: sharedtype "True", then "False", then a
            ' document_name_url match. A shrtpresent that was never assigned compares as an empty
            ' string and matches neither of the first two.
            If StrComp(shrtpresent, "True", CompareMethod.Text) = 0 And gloginsuccess = True Then
                workbooksharetype = True
                ' The grid and labels are cleared before powersidecontrolwindow refills the pane
                ' for the shared presentation with its author.
                powercustompanewindow.DataGridView1.Rows.Clear()
                powercustompanewindow.Labelwbnamevalue.Text = ""
                powercustompanewindow.Labelauthorvalue.Text = ""
                powersidecontrolwindow(authorName)
                getstatus(authorName)
            ElseIf StrComp(shrtpresent, "False", CompareMethod.Text) = 0 And gloginsuccess = True Then
                workbooksharetype = False
                powercustompanewindow.DataGridView1.Rows.Clear()
                powercustompanewindow.Labelwbnamevalue.Text = ""
                powercustompanewindow.Labelauthorvalue.Text = ""
                ' An unshared presentation passes an empty author to both calls.
                powersidecontrolwindow("")
                getstatus("")
            ElseIf StrComp(objpresentation.ActivePresentation.Name, Trim(docname & powerextn), CompareMethod.Text) = 0 And gloginsuccess = True Then
                workbooksharetype = False
                powercustompanewindow.DataGridView1.Rows.Clear()
                powercustompanewindow.Labelwbnamevalue.Text = ""
                powercustompanewindow.Labelauthorvalue.Text = ""
                powersidecontrolwindow("")
                getstatus("")
                powercustompanewindow.Labelwbnamevalue.Text = ""
                powercustompanewindow.Labelwbnamevalue.Text = docname
                powercustompanewindow.Labelauthorvalue.Text = gzohousername
            Else
                ' No mapping applied, so the large recent-documents panel is shown with the logout
                ' label, whose tooltip carries the user name.
                recentpresentdocroutine("", "", "", "")
                powercustompanewindow.Panellogininfo.Visible = False
                powercustompanewindow.Panelshareinfo.Visible = False
                powercustompanewindow.Panelworkbookinfo.Visible = False
                powercustompanewindow.Panelrecentdoc.Visible = False
                powercustompanewindow.Panelbigrecent.Visible = True
                powercustompanewindow.Panel1.Visible = False
                powercustompanewindow.Labellogout.Visible = True
                powercustompanewindow.ToolTip1.SetToolTip(powercustompanewindow.Labellogout, gzohousername)
                powercustompanewindow.Labelproxysettings.Visible = False

            End If
        Else
            ' Reached for an unsaved presentation or when nobody is logged in.
            If gloginsuccess Then
                recentpresentdocroutine("", "", "", "")
                powercustompanewindow.Panellogininfo.Visible = False
                powercustompanewindow.Panelshareinfo.Visible = False
                powercustompanewindow.Panelworkbookinfo.Visible = False
                powercustompanewindow.Panelrecentdoc.Visible = False
                powercustompanewindow.Panelbigrecent.Visible = True
                powercustompanewindow.Panel1.Visible = False
            Else

                ' When logged out, the login panel and proxy settings are shown if a pane exists;
                ' otherwise sideloginroutine is called.
                If Not ObdelixPowerPointTaskPanesCollectionItem1.TaskPaneInstance Is Nothing Then
                    powercustompanewindow = ObdelixPowerPointTaskPanesCollectionItem1.TaskPaneInstance
                    powercustompanewindow.Panelworkbookinfo.Visible = False
                    powercustompanewindow.Panelrecentdoc.Visible = False
                    powercustompanewindow.Panelshareinfo.Visible = False
                    powercustompanewindow.Panellogininfo.Visible = True
                    powercustompanewindow.Panelbigrecent.Visible = False
                    powercustompanewindow.Panel1.Visible = False
                    powercustompanewindow.Labellogout.Visible = False
                    powercustompanewindow.Labelproxysettings.Visible = True


                Else
                    sideloginroutine()
                End If
            End If
        End If


    Catch ex As Exception

        ' Exceptions are swallowed; the message and stack trace are logged only when
        ' gEvdezaLogLevel equals "Info", ignoring case.
        If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
            Showmsgwindow("Power-window active:" & ex.Message, VBLogEventTypeCategory.Debug)
            Showmsgwindow("Power-window active:" & ex.StackTrace, VBLogEventTypeCategory.Debug)
        End If

    End Try

End Sub


End Class
