' Stand-in for Visual Basic's GetObject(, ProgId) (Microsoft.VisualBasic.Interaction.GetObject): there is no
' Windows running object table under Mono, so this answers from the running object table of the Office
' stand-ins (stubs/Office), where each stand-in application registers under its ProgId. Linked into the
' plugin's build, in its root namespace, so the plugin's GetObject calls reach it.
Module getobjectmodule

    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        Try
            Return Microsoft.Office.Core.RunningObjectTable.GetActiveObject([Class])
        Catch ex As System.Runtime.InteropServices.COMException
            ' VB reports a class with no running instance as error 429.
            Throw New Exception("Cannot create ActiveX component.")
        End Try
    End Function

End Module
