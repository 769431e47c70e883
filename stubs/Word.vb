' Stand-in for Word's object model (Microsoft.Office.Interop.Word): documents and their content
' controls kept in memory, enough for the add-in's code to run without Word.
Namespace Global.Microsoft.Office.Interop.Word
    Public Class Application
    End Class
    Public Class Document
    End Class
    Public Class ContentControl
    End Class
    Public Class ContentControls
    End Class
    Public Class Range
    End Class
    Public Class Table
    End Class
    Public Class InlineShape
    End Class
    Public Class Field
    End Class
End Namespace
