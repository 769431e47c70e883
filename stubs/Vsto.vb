' Stand-in for the VSTO runtime (Microsoft.Office.Tools): ribbon classes, task panes and the
' host-item workbook, enough for the add-in to load and its ribbon buttons to be clicked.
Namespace Global.Microsoft.Office.Tools
    Public Class CustomTaskPane
    End Class
    Public Class CustomTaskPaneCollection
    End Class
End Namespace
Namespace Global.Microsoft.Office.Tools.Excel
    Public Class Workbook
    End Class
End Namespace
Namespace Global.Microsoft.Office.Tools.Ribbon
    Public Class RibbonFactory
    End Class
    Public Delegate Sub RibbonControlEventHandler(sender As Object, e As RibbonControlEventArgs)
    Public Delegate Sub RibbonUIEventHandler(sender As Object, e As RibbonUIEventArgs)
    Public Class RibbonBase
        Inherits System.ComponentModel.Component
        Public Event Load As RibbonUIEventHandler
    End Class
    Public Class RibbonCollectionBase
    End Class
    Public Class RibbonControlEventArgs
    End Class
    Public Class RibbonUIEventArgs
    End Class
    Public Class RibbonTab
    End Class
    Public Class RibbonGroup
        Public Event DialogLauncherClick As RibbonControlEventHandler
    End Class
    Public Class RibbonButton
        Public Event Click As RibbonControlEventHandler
    End Class
    Public Class RibbonGallery
        Public Event Click As RibbonControlEventHandler
    End Class
    Public Class RibbonDropDownItem
    End Class
    Public Class RibbonDialogLauncher
    End Class
End Namespace
