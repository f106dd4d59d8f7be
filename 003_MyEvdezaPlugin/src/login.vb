Public Class login

End Class
