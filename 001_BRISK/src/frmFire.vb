''' <summary>
''' Declares the frmFire class; this declaration adds no fields, methods or handlers.
''' </summary>
Public Class frmFire

End Class
