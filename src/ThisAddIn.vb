Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The add-in's start: the host events the code relies on, and the object other add-ins call.
''' </summary>
Public Class ThisAddIn

    ''' <summary>
    ''' A workbook already active when the add-in loads is taken up as one activated afterwards.
    ''' </summary>
    Private Sub ThisAddIn_Startup() Handles Me.Startup
        If Application.ActiveWorkbook IsNot Nothing Then Application_WorkbookActivate(Application.ActiveWorkbook)
    End Sub

    ''' <summary>
    ''' An Evrinix workbook becomes wbEvrinix with its configuration sheets; the ribbon's groups
    ''' follow every workbook.
    ''' </summary>
    Private Sub Application_WorkbookActivate(WB As Excel.Workbook) Handles Application.WorkbookActivate
        If Is_Workbook_a_DocmoWorkbook(WB) Then
            wbEvrinix = WB
            FindEvrinixWorksheetsInNewWorkbook()
        End If
        Globals.Ribbons.rbn_Main.SetGroupVisibilities(WB)
    End Sub

    ''' <summary>
    ''' The pane an Evrinix workbook's sheet had open is hidden and recorded, and shown again when
    ''' the sheet returns; other workbooks' sheets keep their panes.
    ''' </summary>
    Private Sub Application_SheetDeactivate(Sh As Object) Handles Application.SheetDeactivate
        If Sh.Parent IsNot wbEvrinix Then Return
        For Each Pane In CustomTaskPanes
            If Pane.Visible Then Pane_Control.Unload(Pane.Control, Sh)
        Next
    End Sub

    Private Sub Application_SheetActivate(Sh As Object) Handles Application.SheetActivate
        If Sh.Parent Is wbEvrinix AndAlso PanesUnloaded_OnSheetDeactivate.ContainsKey(Sh) Then Pane_Control.Load(PanesUnloaded_OnSheetDeactivate(Sh))
    End Sub

    ''' <summary>
    ''' What other add-ins reach through the host's COMAddIns under this add-in's name.
    ''' </summary>
    Protected Overrides Function RequestComAddInAutomationService() As Object
        Return New AddInUtilities
    End Function

End Class
