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
    ''' A double-click below the header row of the Files or Actions sheet opens that sheet's pane at
    ''' the row, in place of Excel's in-cell edit; other cells keep Excel's own double-click.
    ''' </summary>
    Private Sub Application_SheetBeforeDoubleClick(Sh As Object, Target As Excel.Range, ByRef Cancel As Boolean) Handles Application.SheetBeforeDoubleClick
        Dim Pane As UserControl
        If Sh Is wsFiles AndAlso Target.Row > wsFiles.Range("fTitle").Row Then
            Pane = sidepanel_FileManagement
        ElseIf Sh Is wsTagActions AndAlso Target.Row > wsTagActions.Range("aTagID").Row Then
            Pane = sidepanel_ActionManagement
        Else
            Return
        End If
        Cancel = True
        Pane_Control.Load(Pane)
        Try
            If Pane Is sidepanel_FileManagement Then
                DirectCast(sidepanel_FileManagement.ElementHost1.Child, uc_FileManagement).PointToSelection(Target.Row)
            Else
                DirectCast(sidepanel_ActionManagement.ElementHost1.Child, uc_ActionManagement).PointToSelection(Target.Row)
            End If
        Catch ex As Exception
            MsgBox("Cannot load sidepanel while worksheet is being edited by user.", MsgBoxStyle.Information, "Evrinix")
            Pane_Control.Unload(Pane, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' What other add-ins reach through the host's COMAddIns under this add-in's name.
    ''' </summary>
    Protected Overrides Function RequestComAddInAutomationService() As Object
        Return New AddInUtilities
    End Function

End Class
