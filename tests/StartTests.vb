Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The start, as the host example does it: ThisAddIn on Excel's Application, reached through
''' IAddInExtension as the VSTO runtime does; the ribbon through Globals, and the object other
''' add-ins reach through COMAddIns.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub AnotherAddInShapesTheCustomGroupThroughComAddIns()
        Dim App As New Excel.Application()
        Dim AddIn As Microsoft.Office.Tools.IAddInExtension = New ZenviNix.ThisAddIn(App)
        App.COMAddIns.Add("ZenviNix", AddIn.RequestComAddInAutomationService())
        AddIn.CreateRibbonObjects()
        Dim Ribbon = ZenviNix.Globals.Ribbons.rbn_Main

        App.COMAddIns.Item("ZenviNix").Object.CustomRibbonGroup_Initialize("OtherAddIn", "Other", {"Run", "Play"}, Nothing, {"Small"})

        Assert.True(Ribbon.group_Custom.Visible)
        Assert.Equal("Other", Ribbon.group_Custom.Label)
        Assert.Equal("Run", Ribbon.btn_CustomBig1.Label)
        Assert.Equal("Play", Ribbon.btn_CustomBig1.OfficeImageId)
        Assert.False(Ribbon.btn_CustomBig2.Visible)
        Assert.Equal("Small", Ribbon.btn_CustomSmall1.Label)
        Assert.False(Ribbon.btn_CustomSmall1.ShowImage)

        App.COMAddIns.Item("ZenviNix").Object.CustomRibbonGroup_Hide()
        Assert.False(Ribbon.group_Custom.Visible)
        Assert.Equal("", Ribbon.CustomAddinAssemblyName)

        ' Set up again: the button omitted before shows, and one now given no image shows none.
        App.COMAddIns.Item("ZenviNix").Object.CustomRibbonGroup_Initialize("OtherAddIn", "Other", {"Run"}, {"Stop"})
        Assert.True(Ribbon.btn_CustomBig2.Visible)
        Assert.False(Ribbon.btn_CustomBig1.ShowImage)
    End Sub
End Class
