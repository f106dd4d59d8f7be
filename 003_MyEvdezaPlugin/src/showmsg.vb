''' <summary>
''' Declares the showmsg class, which has no members of its own.
''' </summary>
Public Class showmsg

End Class
