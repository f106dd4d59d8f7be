Module presentmodule

    ''' <summary>
    ''' Opens an Evdeza presentation (counterpart of sheetroutine and writerroutine).
    ''' Placeholder: declared so the add-in builds; the work comes with issue [I].
    ''' </summary>
    Public Sub showroutine(ByVal docid As String, ByVal doctype As String, ByVal callingfrom As String)
    End Sub

    ''' <summary>
    ''' Saves the active presentation to Evdeza (counterpart of saveexcelroutine and saveroutine).
    ''' Placeholder: declared so the add-in builds; the work comes with issue [J].
    ''' </summary>
    Public Sub savepresentation()
    End Sub

    ''' <summary>
    ''' Receives the path of a local presentation right before PowerPoint opens it.
    ''' Placeholder: declared so the add-in builds; the work comes with issue [I].
    ''' </summary>
    Public Sub filepowerpointclose(ByVal fullPath As String)
    End Sub

End Module
