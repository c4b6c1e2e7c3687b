Public Class frmGraph

End Class
