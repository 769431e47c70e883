' Stand-in for Outlook's object model (Microsoft.Office.Interop.Outlook): mail items kept in memory.
Namespace Global.Microsoft.Office.Interop.Outlook
    Public Class Application
    End Class
End Namespace
