Public Class OBDELIXExcelTaskPane2

End Class
