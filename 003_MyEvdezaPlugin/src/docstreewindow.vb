Public Class docstreewindow

End Class
