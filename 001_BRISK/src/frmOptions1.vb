Public Class frmOptions1

End Class
