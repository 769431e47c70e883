' Runs the add-in's ribbon. SetGroupVisibilities decides which groups show for a workbook, and the
' click handlers send the user to configuration sheets, side panels, generation windows and
' support actions. SetGroupVisibilities is called shortly after the ribbon loads, after a workbook
' is marked as an add-in workbook, and from the refresh button. The Files, Actions and Emails
' buttons share one order of steps: check that Excel is accessible, switch to the named
' configuration sheet, then, only if the matching worksheet variable is set, load a side panel and
' point it at a row. The Custom group's buttons pass each click to another COM add-in, found by
' CustomAddinAssemblyName.
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.Windows
Imports Microsoft.Office.Tools.Ribbon
Imports Application = Microsoft.Office.Interop.Excel.Application
Imports Excel = Microsoft.Office.Interop.Excel
Imports Office = Microsoft.Office.Core
Imports WinForms = System.Windows.Forms


Public Class rbn_Main

    ''' <summary>
    ''' The dialog launcher setting is applied before the Nothing check, so it takes effect even
    ''' without a workbook. When WB is Nothing, every group keeps its current visibility.
    ''' </summary>
    Public Sub SetGroupVisibilities(Optional WB As Excel.Workbook = Nothing)
        If isDevMode Then
            ' Always show admin tools when in Dev Mode (only used by developers)
            group_Support.DialogLauncher.Visible = True
        Else
            group_Support.DialogLauncher.Visible = False
        End If

        If WB Is Nothing Then Return

        ' Only show Generation and Support ribbon tabs when the selected workbook is a valid Evrinix Workbook
        Dim EvrinixEnabled As Boolean = Is_Workbook_a_DocmoWorkbook(WB)

        ' This group is visible exactly when the other groups below are hidden, so a workbook that
        ' fails the check shows only this group.
        group_NotAEvrinixWorkbook.Visible = Not EvrinixEnabled

        group_Administration.Visible = EvrinixEnabled
        ' group_Custom stays while another add-in has it set up (CustomRibbonGroup_Initialize).
        group_Custom.Visible = EvrinixEnabled And CustomAddinAssemblyName <> ""
        group_Configure.Visible = EvrinixEnabled
        group_Generation.Visible = EvrinixEnabled
        ' Integration needs both a qualifying workbook and dev mode. Turning dev mode off hides it
        ' on the next call.
        group_Integration.Visible = EvrinixEnabled And isDevMode
        group_Support.Visible = EvrinixEnabled
    End Sub

    ''' <summary>
    ''' The visibility update is not done inside Load. It runs as a continuation of a 500 ms delay
    ''' and reads whichever workbook is active when the delay ends.
    ''' </summary>
    Private Sub rbn_Main_Load(sender As Object, e As RibbonUIEventArgs) Handles Me.Load
        Dim DelayTask As Task = Task.Delay(500)
        DelayTask.ContinueWith(Sub(t) SetGroupVisibilities(Globals.ThisAddIn.Application.ActiveWorkbook))
    End Sub

    ''' <summary>
    ''' The panel is loaded only if wsFiles is set after switching sheets. If the cast or
    ''' PointToSelection throws, the panel that was just loaded is unloaded again and the user sees
    ''' a message.
    ''' </summary>
    Public Sub btn_Files_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_Files.Click
        If Not IsExcelAccessible() Then Return
        Goto_ConfigSheet("Files")
        If wsFiles IsNot Nothing Then
            Pane_Control.Load(sidepanel_FileManagement)
            Try
                ' The panel's selection is moved to the row returned by row_GetNextEmpty for
                ' wsFiles.
                DirectCast(sidepanel_FileManagement.ElementHost1.Child, uc_FileManagement).PointToSelection(row_GetNextEmpty(wsFiles))
            Catch ex As Exception
                MsgBox("Cannot load sidepanel while worksheet is being edited by user.", MsgBoxStyle.Information, "Evrinix")
                Pane_Control.Unload(sidepanel_FileManagement, Nothing)
                Return
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same steps as the Files button, but with wsTagActions and the action management panel.
    ''' </summary>
    Private Sub btn_Actions_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_Actions.Click
        If Not IsExcelAccessible() Then Return
        Goto_ConfigSheet("Actions")
        If wsTagActions IsNot Nothing Then
            Pane_Control.Load(sidepanel_ActionManagement)
            Try
                DirectCast(sidepanel_ActionManagement.ElementHost1.Child, uc_ActionManagement).PointToSelection(row_GetNextEmpty(wsTagActions))
            Catch ex As Exception
                MsgBox("Cannot load sidepanel while worksheet is being edited by user.", MsgBoxStyle.Information, "Evrinix")
                Pane_Control.Unload(sidepanel_ActionManagement, Nothing)
                Return
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Auto-registration starts only if wsTagActions is set after switching to the Actions sheet.
    ''' </summary>
    Private Sub btn_AutoRegisterActions_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_AutoRegisterActions.Click
        If Not IsExcelAccessible() Then Return
        Goto_ConfigSheet("Actions")
        If wsTagActions IsNot Nothing Then
            Action_AutoRegistration.Prelude()
        End If
    End Sub

    Private Sub btn_Emails_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_Emails.Click
        ' This message only informs the user. The handler still goes on to open the Emails sheet
        ' and its panel.
        If Account_Settings_Interface.GetLicense = Account_Settings_Interface.DocmoLicense.Free Then
            MsgBox("Our email automation feature is not included with the Free license.", MsgBoxStyle.Information, "Evrinix Free Trial License")
        End If
        If Not IsExcelAccessible() Then Return
        Goto_ConfigSheet("Emails")
        If wsEmails IsNot Nothing Then
            Pane_Control.Load(sidepanel_EmailManagement)
            Try
                DirectCast(sidepanel_EmailManagement.ElementHost1.Child, uc_EmailManagement).PointToSelection(row_GetNextEmpty(wsEmails))
            Catch ex As Exception
                MsgBox("Cannot load sidepanel while worksheet is being edited by user.", MsgBoxStyle.Information, "Evrinix")
                Pane_Control.Unload(sidepanel_EmailManagement, Nothing)
            End Try
        End If

        ' After the panel step, the handler switches again, this time to the sheet named by the
        ' clicked button's Tag. Because sender is typed as Object, Tag is read through late
        ' binding.
        Goto_ConfigSheet(sender.Tag)
    End Sub

    Private Sub btn_Tags_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_Tags.Click
        StartTagging()
    End Sub

    ''' <summary>
    ''' The Actions sheet is selected before the user is prompted, so tagging always starts from
    ''' that sheet.
    ''' </summary>
    Public Sub StartTagging()
        Goto_ConfigSheet("Actions")
        Template_Tagging_Prelude.PromptUser()
    End Sub

    Private Sub btn_Log_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_Log.Click
        ' The sheet to open comes from the button's Tag, not from a fixed name.
        Goto_ConfigSheet(sender.Tag)
    End Sub

    Private Sub btn_ConfigureSheets_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_ConfigureSheets.Click
        Pane_Control.Load(sidepanel_WorkbookConfiguration)
    End Sub
    Private Sub btn_SetBatchIndex_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_SetBatchIndex.Click
        ' Defines the workbook name evrinix_BatchIndex as a formula that refers to the current
        ' selection. Because External:=True includes the workbook and sheet, a selection of B2
        ' gives something like "=[Book1.xlsx]Sheet1!$B$2". Adding a name that already exists
        ' redefines it.
        wbEvrinix.Names.Add("evrinix_BatchIndex", "=" & ThisApplication.Selection.Address(External:=True))
    End Sub

    Private Sub btn_Generate_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_ProduceFiles.Click
        Goto_ConfigSheet("Log")
        ' The generation window opens only if the Log, Files and Actions sheets all pass IsHealthy
        ' with 4. Because the last operator is And, not AndAlso, the Actions check runs even when
        ' an earlier check fails.
        If (IsHealthy("Log", 4) AndAlso IsHealthy("Files", 4)) And IsHealthy("Actions", 4) Then
            ' The window is kept in winGen. The two constructor flags are False for a full run.
            winGen = New win_Generate(False, False)
        End If
    End Sub
    Private Sub btn_GenerateRequired_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_ProduceRequired.Click
        Goto_ConfigSheet("Log")
        ' Same checks as the full run. The only difference is that the first constructor flag is
        ' True.
        If (IsHealthy("Log", 4) AndAlso IsHealthy("Files", 4)) And IsHealthy("Actions", 4) Then
            winGen = New win_Generate(True, False)
        End If
    End Sub
    Private Sub btn_GenerateEmails_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_ProduceEmails.Click
        Goto_ConfigSheet("Log")
        ' Emails are checked in place of Files. The window is held only in a local variable.
        If (IsHealthy("Log", 4) AndAlso IsHealthy("Emails", 4)) And IsHealthy("Actions", 4) Then
            Dim winProduceEmails = New win_ProduceEmails(False, False)
        End If
    End Sub

    Private Sub btn_Authenticate_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_Authenticate.Click
        ' If logging to the Log sheet fails, the authentication check is not stopped. The message
        ' is informational, and the handler carries on.
        Try
            AddLog("Authentication Check", "Testing", True)
        Catch ex As Exception
            MsgBox("Problem logging activity on the Log sheet.  Proceeding with authentication check." & vbCr & vbCr & ex.Message, MsgBoxStyle.Information, "Evrinix")
        End Try
        ' Any exception from Authenticate2021 shows its message and returns, so the success
        ' message appears only when no exception was thrown.
        Try
            Authenticate2021()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return
        End Try
        MsgBox("Authentication successful.  You're set for document freedom!", MsgBoxStyle.Information)
    End Sub

    Private Sub btn_RegisterDevice_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_RegisterDevice.Click
    End Sub

    Private Sub btn_Settings_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_Settings.Click
        Try
            ' For a manual install, the control panel is started as a ClickOnce application
            ' through rundll32 and dfshim, using the path from settings. Otherwise the window is
            ' opened modally inside Excel.
            If Evrinix_Control_Panel.MySettings.Default.Install_Method_Manual Then
                Dim script As String = IO.Path.Combine(Evrinix_Control_Panel.MySettings.Default.Manual_Install_RootDir, "Evrinix Control Panel.application")
                Process.Start("rundll32.exe", $"dfshim.dll,ShOpenVerbApplication {script}")
            Else
                Dim win = New Evrinix_Control_Panel.MainWindow()
                win.ShowDialog() ' ShowDialog() will launch window as a popup on top of Evrinix
            End If
        Catch ex As Exception
            Dim win = New Evrinix_Control_Panel.MainWindow()
            win.ShowDialog() ' ShowDialog() will launch window as a popup on top of Evrinix
        End Try
    End Sub

    ''' <summary>
    ''' Stores the active workbook and marks it before refreshing group visibilities. It then runs
    ''' the automated configuration and opens the user guide with its walkthrough highlighted.
    ''' </summary>
    Private Sub btn_AddEvrinixToWorkbook_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_AddEvrinixToWorkbook.Click
        wbEvrinix = Globals.ThisAddIn.Application.ActiveWorkbook
        SetPropertyValue("Settings", "Is Evrinix Workbook", "True")
        SetGroupVisibilities(wbEvrinix)
        Dim ucWorkbookConfiguration = DirectCast(sidepanel_WorkbookConfiguration.ElementHost1.Child, uc_WorkbookConfiguration)
        ucWorkbookConfiguration.AutomatedWorkbookConfiguration()
        Pane_Control.Load(sidepanel_UserGuide)
        CallAttentionTo(DirectCast(sidepanel_UserGuide.ElementHost1.Child, uc_UserGuide).ex_Walkthrough, Nothing, Nothing, 2, 10000)
    End Sub

    ''' <summary>
    ''' Same marking as the automated button, but no automated configuration. The configuration
    ''' panel opens so the user can set up the workbook by hand.
    ''' </summary>
    Private Sub btn_AddEvrinixManually_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_AddEvrinixManually.Click
        wbEvrinix = Globals.ThisAddIn.Application.ActiveWorkbook
        SetPropertyValue("Settings", "Is Evrinix Workbook", "True")
        SetGroupVisibilities(wbEvrinix)
        Pane_Control.Load(sidepanel_WorkbookConfiguration)
    End Sub

    Private Sub btn_NewUserGuide_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_NewUserGuide.Click
        Pane_Control.Load(sidepanel_UserGuide)
    End Sub

    ''' <summary>
    ''' These three buttons only show fixed messages.
    ''' </summary>
    Private Sub btn_HealthCheck_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_HealthCheck.Click
        MsgBox("This feature is not enabled on your license.", MsgBoxStyle.Information, "Enterprise Features")
    End Sub

    Private Sub btn_Chat_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_Chat.Click
        MsgBox("This feature is not enabled on your license.", MsgBoxStyle.Information, "Evrinix Features")
    End Sub

    Private Sub btn_Documentation_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_Documentation.Click
        MsgBox("Please email our support team directly with questions.", MsgBoxStyle.Information, "Evrinix Features")
    End Sub

    ''' <summary>
    ''' The body is left empty, so the draft opens with only the recipient and subject filled in.
    ''' </summary>
    Private Sub btn_EmailSupport_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_EmailSupport.Click

        ' Define email parameters
        Dim body As String = ""

        Dim recipients As String() = {"inquiry@helpdesk.example"}
        ' wbEvrinix must already be set. Example subject: "[Official Support Request] 123//Files"
        ' for account 123 with the Files sheet active.
        Dim subject As String = "[Official Support Request] " & GetAccountID & "//" & wbEvrinix.ActiveSheet.Name

        ' Build the mailto URI, encoding the subject and body so that characters such as & and #
        ' stay in them
        Dim mailTo As String = String.Format("mailto:{0}?Subject={1}&Body={2}",
                                         String.Join(",", recipients),
                                         Uri.EscapeDataString(subject),
                                         Uri.EscapeDataString(body))

        ' Open the default mail client
        Process.Start(mailTo)
    End Sub


    ''' <summary>
    ''' Dev mode is switched off only in memory, and the message shows the new value, "isdevmode :
    ''' False". The next call to SetGroupVisibilities hides the Support dialog launcher and the
    ''' Integration group.
    ''' </summary>
    Private Sub btn_DevModeOff_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_DevModeOff.Click
        isDevMode = False
        MsgBox("isdevmode : " & isDevMode)
    End Sub

    Private Sub btn_Test1_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_Test1.Click

    End Sub

    ''' <summary>
    ''' Test buttons: each calls one tag or XML helper with fixed arguments on the active workbook,
    ''' or shows the stored workbook's name.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As RibbonControlEventArgs) Handles Button1.Click
        AddTagNode(ThisApplication.ActiveWorkbook, "newid", "addresslol")
    End Sub

    Private Sub Button2_Click(sender As Object, e As RibbonControlEventArgs) Handles Button2.Click
        ShowEvrinixXML()
    End Sub
    Private Sub Button3_Click(sender As Object, e As RibbonControlEventArgs) Handles Button3.Click

        ' Looks up the tag node for "Customer" at Sheet1!B5 and sets its ID attribute. Every other
        ' attribute argument is passed as Nothing.
        UpdateNodeAtts(GetTagNode(ThisApplication.ActiveWorkbook, "Customer", "Sheet1!B5"), "ID", "New New id", Nothing, Nothing, Nothing, Nothing)

    End Sub

    Private Sub Button4_Click(sender As Object, e As RibbonControlEventArgs) Handles Button4.Click
        MsgBox(wbEvrinix.Name)
    End Sub

    ''' <summary>
    ''' The admin group can only be shown again through the Support group's dialog launcher.
    ''' SetGroupVisibilities makes that launcher visible only in dev mode.
    ''' </summary>
    Private Sub group_EvrinixAdmin_DialogLauncherClick(sender As Object, e As RibbonControlEventArgs) Handles group_EvrinixAdmin.DialogLauncherClick
        group_EvrinixAdmin.Visible = False
    End Sub

    Private Sub group_Support_DialogLauncherClick(sender As Object, e As RibbonControlEventArgs) Handles group_Support.DialogLauncherClick
        ' To re-unhide the admin group, go to the EvrinixSupport group and click on the dialoglauncher 
        group_EvrinixAdmin.Visible = True
    End Sub

    Private Sub gallery_APIs_Click(sender As Object, e As RibbonControlEventArgs) Handles gallery_APIs.Click
        ' Writes the selected item's label to debug output only.
        Debug.Print(DirectCast(sender, RibbonGallery).SelectedItem.Label)
    End Sub

    ''' <summary>
    ''' An empty value means no other add-in has set up the Custom group, and SetGroupVisibilities
    ''' keeps that group hidden.
    ''' </summary>
    Public Property CustomAddinAssemblyName As String = ""
    Private Sub btn_CustomBig1_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_CustomBig1.Click
        ' Each Custom button passes the clicked control itself to the named add-in's exposed
        ' Object. Because the call is late-bound, a missing member fails only at run time.
        If CustomAddinAssemblyName IsNot Nothing Then
            ' This is a late-bound call. The add-in's exposed object must have a
            ' EvrinixRibbon_CustomButtonClick member that accepts the clicked button.
            ThisApplication.COMAddIns.Item(CustomAddinAssemblyName).Object.EvrinixRibbon_CustomButtonClick(sender)
        End If
    End Sub

    ''' <summary>
    ''' Same forwarding as the other Custom buttons. The receiving add-in tells the buttons apart by
    ''' the sender it receives.
    ''' </summary>
    Private Sub btn_CustomBig2_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_CustomBig2.Click
        If CustomAddinAssemblyName IsNot Nothing Then
            ThisApplication.COMAddIns.Item(CustomAddinAssemblyName).Object.EvrinixRibbon_CustomButtonClick(sender)
        End If
    End Sub
    Private Sub btn_CustomSmall1_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_CustomSmall1.Click
        If CustomAddinAssemblyName IsNot Nothing Then
            ThisApplication.COMAddIns.Item(CustomAddinAssemblyName).Object.EvrinixRibbon_CustomButtonClick(sender)
        End If
    End Sub
    Private Sub btn_CustomSmall2_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_CustomSmall2.Click
        If CustomAddinAssemblyName IsNot Nothing Then
            ThisApplication.COMAddIns.Item(CustomAddinAssemblyName).Object.EvrinixRibbon_CustomButtonClick(sender)
        End If
    End Sub

    Private Sub btn_CustomSmall3_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_CustomSmall3.Click
        If CustomAddinAssemblyName IsNot Nothing Then
            ThisApplication.COMAddIns.Item(CustomAddinAssemblyName).Object.EvrinixRibbon_CustomButtonClick(sender)
        End If
    End Sub

    Private Sub btn_RefreshGroups_Click(sender As Object, e As RibbonControlEventArgs) Handles btn_RefreshGroups.Click
        ' Reapplies visibility for the workbook that is active now, which is useful after
        ' switching workbooks, since SetGroupVisibilities is otherwise called only on load and
        ' when a workbook is marked.
        Globals.Ribbons.rbn_Main.SetGroupVisibilities(Globals.ThisAddIn.Application.ActiveWorkbook)
    End Sub
End Class
