Module loginmodule

    ''' <summary>
    ''' Sign-in from the ribbon, the command bar and the WindowActivate handlers.
    ''' Placeholder: declared so the add-in builds; the sign-in work comes with issue [H].
    ''' </summary>
    Public Sub sideloginroutine()
    End Sub

End Module
