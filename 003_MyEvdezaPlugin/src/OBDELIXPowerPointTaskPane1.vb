Public Class OBDELIXPowerPointTaskPane1

End Class
