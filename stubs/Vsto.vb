' Stand-in for the VSTO runtime (Microsoft.Office.Tools): the add-in's base, ribbon classes, task
' panes and the host-item workbook, enough for the add-in to load and its ribbon buttons to be clicked.
Namespace Global.Microsoft.Office.Tools
    ''' <summary>
    ''' What the VSTO runtime calls on a loaded add-in: its ribbons, the object it exposes to other
    ''' add-ins, and its start.
    ''' </summary>
    Public Interface IAddInExtension
        Function CreateRibbonObjects() As Ribbon.RibbonBase()
        Function RequestComAddInAutomationService() As Object
        Sub OnStartup()
    End Interface
    ''' <summary>
    ''' The base of an add-in's ThisAddIn: the runtime reaches the add-in's overrides through
    ''' IAddInExtension, and OnStartup raises Startup.
    ''' </summary>
    Public MustInherit Class AddInBase
        Implements IAddInExtension
        Public Event Startup As EventHandler
        Protected Overridable Function CreateRibbonObjects() As Ribbon.RibbonBase()
            Return {}
        End Function
        Protected Overridable Function RequestComAddInAutomationService() As Object
            Return Nothing
        End Function
        Private Function CreateRibbonObjects1() As Ribbon.RibbonBase() Implements IAddInExtension.CreateRibbonObjects
            Return CreateRibbonObjects()
        End Function
        Private Function RequestComAddInAutomationService1() As Object Implements IAddInExtension.RequestComAddInAutomationService
            Return RequestComAddInAutomationService()
        End Function
        Private Sub OnStartup() Implements IAddInExtension.OnStartup
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub
    End Class
    Public Class CustomTaskPane
        Public Property Control As System.Windows.Forms.UserControl
        Public Property Window As Object
        Public Property Visible As Boolean
        Public Property Width As Integer
    End Class
    Public Class CustomTaskPaneCollection
        Inherits List(Of CustomTaskPane)
        ''' <summary>
        ''' Adds a hidden pane holding Control for the host's Window; its Title shows only in Excel's window.
        ''' </summary>
        Public Overloads Function Add(Control As System.Windows.Forms.UserControl, Title As String, Window As Object) As CustomTaskPane
            Dim Pane As New CustomTaskPane With {.Control = Control, .Window = Window}
            Add(Pane)
            Return Pane
        End Function
    End Class
End Namespace
Namespace Global.Microsoft.Office.Tools.Excel
    ''' <summary>
    ''' The VSTO host item for an Excel workbook.
    ''' </summary>
    Public Class Workbook
    End Class
    Public Class ApplicationFactory
        Private ReadOnly RibbonFactory As New Ribbon.RibbonFactory
        Public Function GetRibbonFactory() As Ribbon.RibbonFactory
            Return RibbonFactory
        End Function
        Public Function GetVstoObject(Workbook As Global.Microsoft.Office.Interop.Excel.Workbook) As Workbook
            Return New Workbook
        End Function
    End Class
End Namespace
Namespace Global.Microsoft.Office.Tools.Ribbon
    Public Class RibbonFactory
        ''' <summary>
        ''' The ribbons made with this factory, which RibbonCollectionBase finds by type.
        ''' </summary>
        Public ReadOnly Property Ribbons As New List(Of RibbonBase)
        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab
        End Function
        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup
        End Function
        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton
        End Function
        Public Function CreateRibbonGallery() As RibbonGallery
            Return New RibbonGallery
        End Function
        Public Function CreateRibbonDropDownItem() As RibbonDropDownItem
            Return New RibbonDropDownItem
        End Function
        Public Function CreateRibbonDialogLauncher() As RibbonDialogLauncher
            Return New RibbonDialogLauncher
        End Function
    End Class
    Public Delegate Sub RibbonControlEventHandler(sender As Object, e As RibbonControlEventArgs)
    Public Delegate Sub RibbonUIEventHandler(sender As Object, e As RibbonUIEventArgs)
    Public Class RibbonBase
        Inherits System.ComponentModel.Component
        Public Event Load As RibbonUIEventHandler
        Public ReadOnly Property Factory As RibbonFactory
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public Property Name As String
        Public Property RibbonType As String
        Public Sub New(Factory As RibbonFactory)
            Me.Factory = Factory
            Factory.Ribbons.Add(Me)
        End Sub
        ''' <summary>
        ''' The host's part: raises Load once the ribbon is shown.
        ''' </summary>
        Public Sub PerformLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs)
        End Sub
        Public Sub SuspendLayout()
        End Sub
        Public Sub ResumeLayout(PerformLayout As Boolean)
        End Sub
    End Class
    Public Class RibbonCollectionBase
        Private ReadOnly Factory As RibbonFactory
        Public Sub New(Factory As RibbonFactory)
            Me.Factory = Factory
        End Sub
        Protected Function GetRibbon(Of T As RibbonBase)() As T
            Return Factory.Ribbons.OfType(Of T).FirstOrDefault
        End Function
    End Class
    Public Class RibbonControlEventArgs
    End Class
    Public Class RibbonUIEventArgs
    End Class
    ''' <summary>
    ''' What the ribbon's parts share; layout calls change nothing here.
    ''' </summary>
    Public Class RibbonControl
        Public Property Name As String
        Public Property Label As String
        Public Property Visible As Boolean = True
        Public Property Tag As Object
        Public Property Image As System.Drawing.Image
        Public Property OfficeImageId As String
        Public Property ShowImage As Boolean
        Public Property ScreenTip As String
        Public Property SuperTip As String
        Public Property ControlSize As Microsoft.Office.Core.RibbonControlSize
        Public Sub SuspendLayout()
        End Sub
        Public Sub ResumeLayout(PerformLayout As Boolean)
        End Sub
        Public Sub PerformLayout()
        End Sub
    End Class
    Public Class RibbonTab
        Inherits RibbonControl
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class
    Public Class RibbonGroup
        Inherits RibbonControl
        Public Event DialogLauncherClick As RibbonControlEventHandler
        Public ReadOnly Property Items As New List(Of RibbonControl)
        Public Property DialogLauncher As RibbonDialogLauncher
        ''' <summary>
        ''' The host's part: a click on the group's dialog launcher.
        ''' </summary>
        Public Sub PerformClick()
            RaiseEvent DialogLauncherClick(Me, New RibbonControlEventArgs)
        End Sub
    End Class
    Public Class RibbonButton
        Inherits RibbonControl
        Public Event Click As RibbonControlEventHandler
        ''' <summary>
        ''' The host's part: a click on the button.
        ''' </summary>
        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs)
        End Sub
    End Class
    Public Class RibbonGallery
        Inherits RibbonControl
        Public Event Click As RibbonControlEventHandler
        Public ReadOnly Property Items As New List(Of RibbonDropDownItem)
        Public Property ItemImageSize As System.Drawing.Size
        Public Property SelectedItem As RibbonDropDownItem
        ''' <summary>
        ''' The host's part: a click on the gallery's SelectedItem.
        ''' </summary>
        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs)
        End Sub
    End Class
    Public Class RibbonDropDownItem
        Inherits RibbonControl
    End Class
    Public Class RibbonDialogLauncher
        Inherits RibbonControl
    End Class
End Namespace
