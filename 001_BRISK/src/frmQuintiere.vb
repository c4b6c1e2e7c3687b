Public Class frmQuintiere

End Class
