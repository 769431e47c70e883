''' <summary>
''' Gives typed access to the add-in's ribbon: the rbn_Main property asks the base ribbon collection
''' for its instance of that ribbon type, and the constructor passes the factory to the base class.
''' </summary>
<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0")> _
Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend ReadOnly Property rbn_Main() As rbn_Main
        Get
            Return Me.GetRibbon(Of rbn_Main)()
        End Get
    End Property

    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub
End Class
