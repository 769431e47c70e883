' Stand-in for Office's shared library (Microsoft.Office.Core): document properties, custom XML
' parts held with System.Xml, and the Mso enums the add-in names.
Namespace Global.Microsoft.Office.Core
    Public Class DocumentProperty
    End Class
    Public Class DocumentProperties
    End Class
    Public Class CustomXMLParts
    End Class
    Public Class CustomXMLPart
    End Class
    Public Class CustomXMLNode
    End Class
    Public Class COMAddIns
    End Class
    Public Class COMAddIn
    End Class
    Public Class CommandBars
    End Class
    Public Class FileDialog
    End Class
    Public Enum MsoFileDialogType
        msoFileDialogOpen = 1
        msoFileDialogSaveAs = 2
        msoFileDialogFilePicker = 3
        msoFileDialogFolderPicker = 4
    End Enum
End Namespace
