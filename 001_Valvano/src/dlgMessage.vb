''' <summary>
''' Declares the class without adding any fields, methods or event handlers.
''' </summary>
Public Class dlgMessage

End Class
