Public Class OBDELIXWordTaskPane1

End Class
