Public Class sharedocumentconflict

End Class
