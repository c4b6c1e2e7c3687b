''' <summary>
''' Declares the frmEndPoints class; this declaration adds no fields, methods or handlers.
''' </summary>
Public Class frmEndPoints

End Class
