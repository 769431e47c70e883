' Registers an Action row for each tag found in a Word or Excel template that has no Action yet.
' The target file comes either from InitializeForQuickRegistration or from the template selection
' pane, which Prelude sets up with AutoRegisterActions as its callback. AutoRegisterActions reads
' the file back from the pane and dispatches on its type. Each per-app routine checks every tag
' against the tag ID column, appends missing ones through AddNewTextTag, reports the count and
' offers to close the template. The module field TargettedFile is shared by all these steps.
Imports Microsoft.Office.Interop

Imports System.Threading

Module Action_AutoRegistration

    Dim TargettedFile As Opened_File = Nothing

    ''' <summary>
    ''' Sets the targetted file from a Workbook or Document template.
    ''' </summary>
    Public Sub InitializeForQuickRegistration(Template)
        ' TypeName gives the COM class name; any other object exits before the pane or the module
        ' field is touched.
        Select Case TypeName(Template)
            Case "WorkbookClass"
                TargettedFile = New Opened_File(CType(Template, Excel.Workbook))
            Case "DocumentClass"
                TargettedFile = New Opened_File(CType(Template, Word.Document))
            Case Else
                Exit Sub
        End Select
        ' AutoRegisterActions reads the file from the pane, so it must be stored there as well as
        ' in the module field.
        Pane_Control.TemplateSelection_WPF.TargettedFile = TargettedFile
    End Sub

    Public Sub Prelude()

        'Load wizard setup for Template Selection
        Pane_Control.TemplateSelection_WPF.Heading.Text = "Auto-Register Actions"
        Pane_Control.TemplateSelection_WPF.Subheading.Text = "Select a template; an Action will be created for every Tag (without an Action) found."
        ' The delegate is set before the pane loads so that picking a template runs
        ' AutoRegisterActions.
        Pane_Control.TemplateSelection_WPF.TargetAction = AddressOf AutoRegisterActions
        Pane_Control.Load(Pane_Control.sidepanel_TemplateSelection)
        Dim WPF_TemplateSelection As uc_TemplateSelection = CType(Pane_Control.sidepanel_TemplateSelection.ElementHost1.Child, uc_TemplateSelection)
        WPF_TemplateSelection.Initialize()


    End Sub

    'Auto-generate ALL actions for a given file.
    Public Sub AutoRegisterActions()
        ' The file chosen in the selection pane, or the one InitializeForQuickRegistration handed
        ' it. A file type other than Word or Excel does nothing.
        TargettedFile = Pane_Control.TemplateSelection_WPF.TargettedFile
        Select Case TargettedFile.FileType
            Case Opened_File.FileTypes.Word : CreateActionForAllTags_Word()
            Case Opened_File.FileTypes.Excel : CreateActionForAllTags_Excel()
        End Select

    End Sub
    Private Sub CreateActionForAllTags_Word()

        ' Exits without a message when either the application or the file object is not set.
        If IsNothing(TargettedFile.App) OrElse IsNothing(TargettedFile.File) Then Exit Sub
        Word_Functions.CheckCompatibility(CType(TargettedFile.File, Word.Document))

        Dim Count As Integer = 0

        'Iterate tags list & check that each has an action. Add a new action if not.
        For Each cc As Word.ContentControl In TargettedFile.GetListOfTags
            ' Only rich-text content controls are treated as tags; titled controls of other types
            ' are skipped.
            If cc.Type = Word.WdContentControlType.wdContentControlRichText Then
                ' A zero count means the title is not yet in the tag ID column. A title repeated
                ' in the document is added once, because the next CountIf sees the row just
                ' written.
                If ThisApplication.WorksheetFunction.CountIf(Global_Assets.wsTagActions.Range("aTagID").EntireColumn, cc.Title) = 0 Then
                    AddNewTextTag(cc.Title)
                    Count = Count + 1
                End If
            End If
        Next

        Addin_Agnostic_Methods.ActivateWorkbook_FromAnotherApp(Global_Assets.wbEvrinix)

        'User update --show count of registered items.
        Dim pReturn As MsgBoxResult = MsgBox($"{Count} new Actions registered!{vbCr}{vbCr}Close this template? {vbCr}{TargettedFile.Name}", vbYesNo + vbQuestion, "Finished")

        'Don't save it just close it.
        If pReturn = vbYes Then
            TargettedFile.File.close()
            ' Word is quit only when no other documents remain open in it.
            If TargettedFile.App.documents.count = 0 Then
                TargettedFile.App.quit()
                ' Polls up to 20 times at 100 ms, about two seconds. Setting the status bar throws
                ' once Word has gone, and i = 21 then ends the loop early.
                For i = 0 To 19
                    Try
                        TargettedFile.App.statusbar = "Waiting for app to close."
                    Catch ex As Exception
                        i = 21
                    End Try
                    Thread.Sleep(100)
                Next
            End If
        End If

    End Sub
    Private Sub CreateActionForAllTags_Excel()

        If IsNothing(TargettedFile.App) OrElse IsNothing(TargettedFile.File) Then Exit Sub

        Dim Count As Integer = 0
        For Each n As Excel.Name In TargettedFile.GetListOfTags
            ' The tag ID is derived from the Excel name, then checked and added by the same
            ' duplicate rule used for Word.
            If ThisApplication.WorksheetFunction.CountIf(Global_Assets.wsTagActions.Range("aTagID").EntireColumn, Global_Functions.GetTagFromName(n)) = 0 Then
                AddNewTextTag(Global_Functions.GetTagFromName(n))
                Count = Count + 1
            End If
        Next

        Addin_Agnostic_Methods.ActivateWorkbook_FromAnotherApp(Global_Assets.wbEvrinix)

        Dim pReturn As MsgBoxResult = MsgBox($"{Count} new Actions registered!{vbCr}{vbCr}Close this template? {vbCr}{TargettedFile.Name}", vbYesNo + vbQuestion, "Finished")
        'Don't save it just close it.
        If pReturn = vbYes Then
            TargettedFile.File.close()
            ' Excel quits only when no workbooks remain, and unlike Word there is no wait
            ' afterwards.
            If TargettedFile.App.workbooks.count = 0 Then TargettedFile.App.quit()

        End If

    End Sub
    Private Sub AddNewTextTag(TagID As String)

        ' The row is the aActionType row plus its CurrentRegion height minus one. For example, row
        ' 5 with a 10-row region gives row 14.
        Dim lngNewLineNum As Integer = Global_Assets.wsTagActions.Range("aActionType").Row + Global_Assets.wsTagActions.Range("aActionType").CurrentRegion.Rows.Count - 1

        'TagID
        Global_Assets.wsTagActions.Cells(lngNewLineNum, Global_Assets.wsTagActions.Range("aTagID").Column).value = TagID

        'Action Type. All rows in worksheet use formulas to populate.
        Global_Assets.wsTagActions.Cells(lngNewLineNum, Global_Assets.wsTagActions.Range("aActionType").Column).value = "Text"
    End Sub


End Module
