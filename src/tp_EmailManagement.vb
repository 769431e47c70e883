''' <summary>
''' An empty class body that declares no fields, properties or methods.
''' </summary>
Public Class tp_EmailManagement
End Class
