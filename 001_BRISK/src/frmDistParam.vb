''' <summary>
''' Declares the frmDistParam class; this declaration adds no fields, methods or handlers.
''' </summary>
Public Class frmDistParam

End Class
