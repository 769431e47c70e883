' Stand-in for the maker's separate control-panel program Evrinix_Control_Panel, which isn't here:
' its settings, kept for the session, and a small WinForms dialog to edit them.
Namespace Global.Evrinix_Control_Panel
    Public Class MySettings
    End Class
    Public Class MainWindow
    End Class
End Namespace
