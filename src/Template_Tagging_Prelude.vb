' Lets the user choose a template and opens the tagging task pane for it. PromptUser fills in the
' shared selection panel, registers TagSelectedTemplate as its callback and shows it. When the
' panel calls back, the chosen file is brought forward and LaunchTemplateTagging opens the pane:
' in Word through the Evrinix-Word add-in's COM object, in Excel through Pane_Control.
' TargettedFile keeps the choice between those two calls.
Imports Evrinix_Control_Panel

Imports Evrinix_Shared.Shared_Utilities

Public Module Template_Tagging_Prelude

    Private TargettedFile As Opened_File = Nothing

    Public Sub PromptUser()
        ' Cleared so that nothing from an earlier prompt survives if the user never picks a file.
        TargettedFile = Nothing

        TemplateSelection_WPF.Heading.Text = "Tag which Template?"
        TemplateSelection_WPF.Subheading.Text = "Select or Open a template."
        ' Set before the panel is loaded, so the panel already holds the callback when the user
        ' makes a choice.
        TemplateSelection_WPF.TargetAction = AddressOf TagSelectedTemplate

        Pane_Control.Load(sidepanel_TemplateSelection)

        Dim TP As uc_TemplateSelection = sidepanel_TemplateSelection.ElementHost1.Child
        TP.Initialize()

    End Sub

    Public Sub TagSelectedTemplate()
        ' Read back from the panel, which must have set TargettedFile before invoking this
        ' callback.
        TargettedFile = TemplateSelection_WPF.TargettedFile

        ' Another application instance is activated only when it differs from the host
        ' application, then the file itself is brought forward.
        If TargettedFile.App IsNot Globals.ThisAddIn.Application Then TargettedFile.App.activate
        TargettedFile.File.activate


        Call LaunchTemplateTagging(TargettedFile)


        ' Any type other than Word or Excel matches no case and falls through to ExcelCondition,
        ' which exits.
        Select Case TargettedFile.FileType
            Case Opened_File.FileTypes.Word : GoTo WordCondition
            Case Opened_File.FileTypes.Excel : GoTo ExcelCondition
        End Select

ExcelCondition:
        Exit Sub

WordCondition:
        ' Runs after the pane is loaded; a minimised Word window is restored so the pane can be
        ' seen.
        If CType(TargettedFile.App, Microsoft.Office.Interop.Word.Application).WindowState = Microsoft.Office.Interop.Word.WdWindowState.wdWindowStateMinimize Then
            CType(TargettedFile.App, Microsoft.Office.Interop.Word.Application).WindowState = Microsoft.Office.Interop.Word.WdWindowState.wdWindowStateNormal
        End If

    End Sub

    Private Sub LaunchTemplateTagging(TargettedFile As Opened_File)

        Select Case TargettedFile.FileType

            Case Opened_File.FileTypes.Word
                InitializeWordTaskpane(TargettedFile.App)

            Case Opened_File.FileTypes.Excel
                Pane_Control.LoadTaskPane_External(TargettedFile.File)

        End Select

    End Sub

    Private Sub InitializeWordTaskpane(ByVal App As Microsoft.Office.Interop.Word.Application)

        Try
            ' Item throws when no add-in of this name is registered, and the outer Catch turns
            ' that into the user message.
            With App.COMAddIns.Item("Evrinix-Word")
                Try
                    ' A late-bound call on the add-in's exposed object, passing the workbook held
                    ' in wbEvrinix; its errors are shown only in dev mode.
                    .object.LoadTaskPane_FromExternal(wbEvrinix)

                Catch ex As Exception
                    If Global_Assets.isDevMode Then MsgBox("object with block error? Invoking this code in debug mode will error if the addin is also installed on this machine." & ControlChars.Cr & ControlChars.Cr & ex.Message)
                End Try
            End With

        Catch ex As Exception
            MsgBox("The Evrinix-Word addin was not found." & ControlChars.Cr & ControlChars.Cr &
                   "Is the 'Evrinix (Word)' ribbon tab visible in your Word application?  If not, the addin may have not been installed, or may be disabled.",
                   MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                   "Cannot Proceed")
        End Try

    End Sub

End Module
