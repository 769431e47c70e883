Imports Microsoft.Office.Interop

Module Workbook_Accessibility

    Public Sub Goto_ConfigSheet(Name As String)

        '============## Quit if worksheet cannot be activated ##===============
        If Config_Sheet_Mgmt.IsHealthy(Name, 4) = False Then
            MsgBox("Evrinix configuration sheet " & Name & " not found.  Does this workbook need to be configured?", MsgBoxStyle.OkCancel + MsgBoxStyle.Information)
            Pane_Control.Load(Pane_Control.sidepanel_WorkbookConfiguration)
            Exit Sub
        End If

        Try
            ' The sheet is made visible before it is activated, because a hidden sheet cannot be
            ' activated.
            wbEvrinix.Worksheets(Name).visible = True
            wbEvrinix.Worksheets(Name).activate
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Public Function IsWorksheetExisting(ByVal wsName As String) As Boolean
        ' Worksheets(wsName) throws for a missing name, so the names are searched, ignoring case as it does.
        Return wbEvrinix.Worksheets.OfType(Of Excel.Worksheet)().Any(Function(X) String.Equals(X.Name, wsName, StringComparison.OrdinalIgnoreCase))
    End Function

End Module
