''' <summary>
''' The designer part of ThisAddIn, as VSTO makes it: the host's Application, the add-in's task
''' panes, its ribbon, and Globals.
''' </summary>
Partial Public Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddInBase

    Friend WithEvents Application As Microsoft.Office.Interop.Excel.Application
    Friend ReadOnly CustomTaskPanes As New Microsoft.Office.Tools.CustomTaskPaneCollection

    ''' <summary>
    ''' The VSTO runtime's part when the host loads the add-in: it takes the host's Application,
    ''' whose events it then handles, and Globals are set.
    ''' </summary>
    Public Sub New(Application As Microsoft.Office.Interop.Excel.Application)
        Me.Application = Application
        Globals.ThisAddIn = Me
        Globals.Ribbons = New ThisRibbonCollection(Globals.Factory.GetRibbonFactory())
    End Sub

    ''' <summary>
    ''' The ribbons the host shows for the add-in; each is then found through Globals.Ribbons.
    ''' </summary>
    Protected Overrides Function CreateRibbonObjects() As Microsoft.Office.Tools.Ribbon.RibbonBase()
        Return {New rbn_Main}
    End Function

End Class

Friend NotInheritable Class Globals
    Friend Shared ThisAddIn As ThisAddIn
    Friend Shared ReadOnly Factory As New Microsoft.Office.Tools.Excel.ApplicationFactory
    Friend Shared Ribbons As ThisRibbonCollection
End Class
