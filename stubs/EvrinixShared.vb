' Stand-in for the maker's shared library Evrinix_Shared, which isn't here: the members the add-in
' calls, working.
Namespace Global.Evrinix_Shared
    Public Class DelegateCommand(Of T)
    End Class
End Namespace
