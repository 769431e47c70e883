<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rbn_Main
     Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DropDownItem1 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim DropDownItem2 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim DropDownItem3 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim DropDownItem4 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim DropDownItem5 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim DropDownItem6 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim RibbonDialogLauncher1 As Microsoft.Office.Tools.Ribbon.RibbonDialogLauncher = Me.Factory.CreateRibbonDialogLauncher()
        Dim RibbonDialogLauncher2 As Microsoft.Office.Tools.Ribbon.RibbonDialogLauncher = Me.Factory.CreateRibbonDialogLauncher()
        Me.Tab1 = Me.Factory.CreateRibbonTab()
        Me.group_Administration = Me.Factory.CreateRibbonGroup()
        Me.btn_Settings = Me.Factory.CreateRibbonButton()
        Me.btn_Authenticate = Me.Factory.CreateRibbonButton()
        Me.btn_RegisterDevice = Me.Factory.CreateRibbonButton()
        Me.btn_ConfigureSheets = Me.Factory.CreateRibbonButton()
        Me.group_Configure = Me.Factory.CreateRibbonGroup()
        Me.btn_Files = Me.Factory.CreateRibbonButton()
        Me.btn_Tags = Me.Factory.CreateRibbonButton()
        Me.btn_Actions = Me.Factory.CreateRibbonButton()
        Me.btn_Emails = Me.Factory.CreateRibbonButton()
        Me.btn_AutoRegisterActions = Me.Factory.CreateRibbonButton()
        Me.btn_SetBatchIndex = Me.Factory.CreateRibbonButton()
        Me.group_Custom = Me.Factory.CreateRibbonGroup()
        Me.btn_CustomBig1 = Me.Factory.CreateRibbonButton()
        Me.btn_CustomSmall1 = Me.Factory.CreateRibbonButton()
        Me.btn_CustomSmall2 = Me.Factory.CreateRibbonButton()
        Me.btn_CustomSmall3 = Me.Factory.CreateRibbonButton()
        Me.btn_CustomBig2 = Me.Factory.CreateRibbonButton()
        Me.group_Generation = Me.Factory.CreateRibbonGroup()
        Me.btn_ProduceFiles = Me.Factory.CreateRibbonButton()
        Me.btn_ProduceRequired = Me.Factory.CreateRibbonButton()
        Me.btn_ProduceEmails = Me.Factory.CreateRibbonButton()
        Me.btn_Log = Me.Factory.CreateRibbonButton()
        Me.group_Integration = Me.Factory.CreateRibbonGroup()
        Me.gallery_APIs = Me.Factory.CreateRibbonGallery()
        Me.gallery_Databases = Me.Factory.CreateRibbonGallery()
        Me.gallery_Files = Me.Factory.CreateRibbonGallery()
        Me.Button5 = Me.Factory.CreateRibbonButton()
        Me.group_NotAEvrinixWorkbook = Me.Factory.CreateRibbonGroup()
        Me.btn_AddEvrinixToWorkbook = Me.Factory.CreateRibbonButton()
        Me.btn_AddEvrinixManually = Me.Factory.CreateRibbonButton()
        Me.btn_RefreshGroups = Me.Factory.CreateRibbonButton()
        Me.group_Support = Me.Factory.CreateRibbonGroup()
        Me.btn_NewUserGuide = Me.Factory.CreateRibbonButton()
        Me.btn_HealthCheck = Me.Factory.CreateRibbonButton()
        Me.btn_EmailSupport = Me.Factory.CreateRibbonButton()
        Me.btn_Documentation = Me.Factory.CreateRibbonButton()
        Me.btn_Chat = Me.Factory.CreateRibbonButton()
        Me.group_EvrinixAdmin = Me.Factory.CreateRibbonGroup()
        Me.btn_DevModeOff = Me.Factory.CreateRibbonButton()
        Me.btn_Test1 = Me.Factory.CreateRibbonButton()
        Me.Button1 = Me.Factory.CreateRibbonButton()
        Me.Button2 = Me.Factory.CreateRibbonButton()
        Me.Button3 = Me.Factory.CreateRibbonButton()
        Me.Button4 = Me.Factory.CreateRibbonButton()
        Me.Tab1.SuspendLayout()
        Me.group_Administration.SuspendLayout()
        Me.group_Configure.SuspendLayout()
        Me.group_Custom.SuspendLayout()
        Me.group_Generation.SuspendLayout()
        Me.group_Integration.SuspendLayout()
        Me.group_NotAEvrinixWorkbook.SuspendLayout()
        Me.group_Support.SuspendLayout()
        Me.group_EvrinixAdmin.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.Groups.Add(Me.group_Administration)
        Me.Tab1.Groups.Add(Me.group_Configure)
        Me.Tab1.Groups.Add(Me.group_Custom)
        Me.Tab1.Groups.Add(Me.group_Generation)
        Me.Tab1.Groups.Add(Me.group_Integration)
        Me.Tab1.Groups.Add(Me.group_NotAEvrinixWorkbook)
        Me.Tab1.Groups.Add(Me.group_Support)
        Me.Tab1.Groups.Add(Me.group_EvrinixAdmin)
        Me.Tab1.Label = "Evrinix"
        Me.Tab1.Name = "Tab1"
        '
        'group_Administration
        '
        Me.group_Administration.Items.Add(Me.btn_Settings)
        Me.group_Administration.Items.Add(Me.btn_Authenticate)
        Me.group_Administration.Items.Add(Me.btn_RegisterDevice)
        Me.group_Administration.Items.Add(Me.btn_ConfigureSheets)
        Me.group_Administration.Label = "Administration"
        Me.group_Administration.Name = "group_Administration"
        '
        'btn_Settings
        '
        Me.btn_Settings.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btn_Settings.Label = "Control Panel"
        Me.btn_Settings.Name = "btn_Settings"
        Me.btn_Settings.OfficeImageId = "AddInManager"
        Me.btn_Settings.ShowImage = True
        '
        'btn_Authenticate
        '
        Me.btn_Authenticate.Label = "Auth."
        Me.btn_Authenticate.Name = "btn_Authenticate"
        Me.btn_Authenticate.OfficeImageId = "ConferenceMeetNow"
        Me.btn_Authenticate.ShowImage = True
        '
        'btn_RegisterDevice
        '
        Me.btn_RegisterDevice.Label = "Register Device"
        Me.btn_RegisterDevice.Name = "btn_RegisterDevice"
        Me.btn_RegisterDevice.OfficeImageId = "ContactInviteToWorkspace"
        Me.btn_RegisterDevice.ShowImage = True
        Me.btn_RegisterDevice.Visible = False
        '
        'btn_ConfigureSheets
        '
        Me.btn_ConfigureSheets.Label = "Workbook Configuration"
        Me.btn_ConfigureSheets.Name = "btn_ConfigureSheets"
        Me.btn_ConfigureSheets.OfficeImageId = "ComAddInsDialog"
        Me.btn_ConfigureSheets.ShowImage = True
        Me.btn_ConfigureSheets.Visible = False
        '
        'group_Configure
        '
        Me.group_Configure.Items.Add(Me.btn_Files)
        Me.group_Configure.Items.Add(Me.btn_Tags)
        Me.group_Configure.Items.Add(Me.btn_Actions)
        Me.group_Configure.Items.Add(Me.btn_Emails)
        Me.group_Configure.Items.Add(Me.btn_AutoRegisterActions)
        Me.group_Configure.Items.Add(Me.btn_SetBatchIndex)
        Me.group_Configure.Label = "Configuration"
        Me.group_Configure.Name = "group_Configure"
        '
        'btn_Files
        '
        Me.btn_Files.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btn_Files.Label = "Files"
        Me.btn_Files.Name = "btn_Files"
        Me.btn_Files.OfficeImageId = "CompareAndCombine"
        Me.btn_Files.ShowImage = True
        Me.btn_Files.Tag = "Files"
        '
        'btn_Tags
        '
        Me.btn_Tags.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btn_Tags.Label = "Tags"
        Me.btn_Tags.Name = "btn_Tags"
        Me.btn_Tags.OfficeImageId = "MailMergeGreetingLineInsert"
        Me.btn_Tags.ShowImage = True
        Me.btn_Tags.Tag = "Actions"
        '
        'btn_Actions
        '
        Me.btn_Actions.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btn_Actions.Label = "Actions"
        Me.btn_Actions.Name = "btn_Actions"
        Me.btn_Actions.OfficeImageId = "PostcardWizard"
        Me.btn_Actions.ShowImage = True
        '
        'btn_Emails
        '
        Me.btn_Emails.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btn_Emails.Label = "Emails"
        Me.btn_Emails.Name = "btn_Emails"
        Me.btn_Emails.OfficeImageId = "ArrangeByConversation"
        Me.btn_Emails.ShowImage = True
        Me.btn_Emails.Tag = "Emails"
        '
        'btn_AutoRegisterActions
        '
        Me.btn_AutoRegisterActions.Label = "Auto Tag"
        Me.btn_AutoRegisterActions.Name = "btn_AutoRegisterActions"
        Me.btn_AutoRegisterActions.OfficeImageId = "ControlWizards"
        Me.btn_AutoRegisterActions.ScreenTip = "Auto-register Actions (from Tags found in a template)."
        Me.btn_AutoRegisterActions.ShowImage = True
        '
        'btn_SetBatchIndex
        '
        Me.btn_SetBatchIndex.Label = "Name Index"
        Me.btn_SetBatchIndex.Name = "btn_SetBatchIndex"
        Me.btn_SetBatchIndex.OfficeImageId = "AdpDiagramAddRelatedTables"
        Me.btn_SetBatchIndex.ShowImage = True
        '
        'group_Custom
        '
        Me.group_Custom.Items.Add(Me.btn_CustomBig1)
        Me.group_Custom.Items.Add(Me.btn_CustomSmall1)
        Me.group_Custom.Items.Add(Me.btn_CustomSmall2)
        Me.group_Custom.Items.Add(Me.btn_CustomSmall3)
        Me.group_Custom.Items.Add(Me.btn_CustomBig2)
        Me.group_Custom.Label = "Evrinix Proservices"
        Me.group_Custom.Name = "group_Custom"
        Me.group_Custom.Visible = False
        '
        'btn_CustomBig1
        '
        Me.btn_CustomBig1.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btn_CustomBig1.Label = "CustomBig1"
        Me.btn_CustomBig1.Name = "btn_CustomBig1"
        Me.btn_CustomBig1.ShowImage = True
        '
        'btn_CustomSmall1
        '
        Me.btn_CustomSmall1.Label = "CustomSmall1"
        Me.btn_CustomSmall1.Name = "btn_CustomSmall1"
        '
        'btn_CustomSmall2
        '
        Me.btn_CustomSmall2.Label = "CustomSmall2"
        Me.btn_CustomSmall2.Name = "btn_CustomSmall2"
        '
        'btn_CustomSmall3
        '
        Me.btn_CustomSmall3.Label = "CustomSmall3"
        Me.btn_CustomSmall3.Name = "btn_CustomSmall3"
        '
        'btn_CustomBig2
        '
        Me.btn_CustomBig2.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btn_CustomBig2.Label = "CustomBig2"
        Me.btn_CustomBig2.Name = "btn_CustomBig2"
        Me.btn_CustomBig2.ShowImage = True
        '
        'group_Generation
        '
        Me.group_Generation.Items.Add(Me.btn_ProduceFiles)
        Me.group_Generation.Items.Add(Me.btn_ProduceRequired)
        Me.group_Generation.Items.Add(Me.btn_ProduceEmails)
        Me.group_Generation.Items.Add(Me.btn_Log)
        Me.group_Generation.Label = "Operation"
        Me.group_Generation.Name = "group_Generation"
        '
        'btn_ProduceFiles
        '
        Me.btn_ProduceFiles.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btn_ProduceFiles.Image = My.Resources.Resources.Evrinix_Icon_Small
        Me.btn_ProduceFiles.Label = "Produce Files"
        Me.btn_ProduceFiles.Name = "btn_ProduceFiles"
        Me.btn_ProduceFiles.OfficeImageId = "CreateDocumentLibrary"
        Me.btn_ProduceFiles.ScreenTip = "Select which templates, folders, and static files to prepare and produce."
        Me.btn_ProduceFiles.ShowImage = True
        '
        'btn_ProduceRequired
        '
        Me.btn_ProduceRequired.Label = "Produce Required"
        Me.btn_ProduceRequired.Name = "btn_ProduceRequired"
        Me.btn_ProduceRequired.OfficeImageId = "CreateDocumentLibrary"
        Me.btn_ProduceRequired.ScreenTip = "Produce all Required files."
        Me.btn_ProduceRequired.ShowImage = True
        '
        'btn_ProduceEmails
        '
        Me.btn_ProduceEmails.Label = "Produce Emails"
        Me.btn_ProduceEmails.Name = "btn_ProduceEmails"
        Me.btn_ProduceEmails.OfficeImageId = "ArrangeByConversation"
        Me.btn_ProduceEmails.ShowImage = True
        '
        'btn_Log
        '
        Me.btn_Log.Label = "Activity Log"
        Me.btn_Log.Name = "btn_Log"
        Me.btn_Log.OfficeImageId = "CreateMacro"
        Me.btn_Log.ShowImage = True
        Me.btn_Log.Tag = "Log"
        '
        'group_Integration
        '
        Me.group_Integration.Items.Add(Me.gallery_APIs)
        Me.group_Integration.Items.Add(Me.gallery_Databases)
        Me.group_Integration.Items.Add(Me.gallery_Files)
        Me.group_Integration.Items.Add(Me.Button5)
        Me.group_Integration.Label = "Integrations"
        Me.group_Integration.Name = "group_Integration"
        '
        'gallery_APIs
        '
        Me.gallery_APIs.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.gallery_APIs.ItemImageSize = New System.Drawing.Size(50, 50)
        DropDownItem1.Label = "Salesforce"
        DropDownItem2.Label = "QuickBooks Online"
        DropDownItem3.Label = "Sage"
        DropDownItem4.Label = "HubSpot"
        DropDownItem5.Label = "Procore"
        DropDownItem6.Label = "Other"
        DropDownItem6.OfficeImageId = "OfficeExtensionsGallery3"
        Me.gallery_APIs.Items.Add(DropDownItem1)
        Me.gallery_APIs.Items.Add(DropDownItem2)
        Me.gallery_APIs.Items.Add(DropDownItem3)
        Me.gallery_APIs.Items.Add(DropDownItem4)
        Me.gallery_APIs.Items.Add(DropDownItem5)
        Me.gallery_APIs.Items.Add(DropDownItem6)
        Me.gallery_APIs.Label = "Web Apps (APIs)"
        Me.gallery_APIs.Name = "gallery_APIs"
        Me.gallery_APIs.OfficeImageId = "OfficeExtensionsGallery3"
        Me.gallery_APIs.ShowImage = True
        '
        'gallery_Databases
        '
        Me.gallery_Databases.Label = "Databases"
        Me.gallery_Databases.Name = "gallery_Databases"
        Me.gallery_Databases.OfficeImageId = "PowerQueryGetTransformDataMenuSubscription19"
        Me.gallery_Databases.ShowImage = True
        '
        'gallery_Files
        '
        Me.gallery_Files.Label = "Files and Exports"
        Me.gallery_Files.Name = "gallery_Files"
        Me.gallery_Files.OfficeImageId = "GetPowerQueryDataFromExcel"
        Me.gallery_Files.ShowImage = True
        '
        'Button5
        '
        Me.Button5.Label = "Refresh All"
        Me.Button5.Name = "Button5"
        Me.Button5.OfficeImageId = "DataRefreshDialog"
        Me.Button5.ShowImage = True
        '
        'group_NotAEvrinixWorkbook
        '
        Me.group_NotAEvrinixWorkbook.Items.Add(Me.btn_AddEvrinixToWorkbook)
        Me.group_NotAEvrinixWorkbook.Items.Add(Me.btn_AddEvrinixManually)
        Me.group_NotAEvrinixWorkbook.Items.Add(Me.btn_RefreshGroups)
        Me.group_NotAEvrinixWorkbook.Label = "Intelligent Automation"
        Me.group_NotAEvrinixWorkbook.Name = "group_NotAEvrinixWorkbook"
        '
        'btn_AddEvrinixToWorkbook
        '
        Me.btn_AddEvrinixToWorkbook.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btn_AddEvrinixToWorkbook.Image = My.Resources.Resources.Evrinix_Icon_Small
        Me.btn_AddEvrinixToWorkbook.Label = "Add Evrinix to this Workbook"
        Me.btn_AddEvrinixToWorkbook.Name = "btn_AddEvrinixToWorkbook"
        Me.btn_AddEvrinixToWorkbook.ShowImage = True
        '
        'btn_AddEvrinixManually
        '
        Me.btn_AddEvrinixManually.Image = My.Resources.Resources.Evrinix_Icon_Small
        Me.btn_AddEvrinixManually.Label = "Manual Configuration"
        Me.btn_AddEvrinixManually.Name = "btn_AddEvrinixManually"
        Me.btn_AddEvrinixManually.ShowImage = True
        '
        'btn_RefreshGroups
        '
        Me.btn_RefreshGroups.Label = "Refresh Ribbon"
        Me.btn_RefreshGroups.Name = "btn_RefreshGroups"
        Me.btn_RefreshGroups.OfficeImageId = "RefreshMeetingDetails"
        Me.btn_RefreshGroups.ShowImage = True
        '
        'group_Support
        '
        Me.group_Support.DialogLauncher = RibbonDialogLauncher1
        Me.group_Support.Items.Add(Me.btn_NewUserGuide)
        Me.group_Support.Items.Add(Me.btn_HealthCheck)
        Me.group_Support.Items.Add(Me.btn_EmailSupport)
        Me.group_Support.Items.Add(Me.btn_Documentation)
        Me.group_Support.Items.Add(Me.btn_Chat)
        Me.group_Support.Label = "Support"
        Me.group_Support.Name = "group_Support"
        '
        'btn_NewUserGuide
        '
        Me.btn_NewUserGuide.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btn_NewUserGuide.Label = "Getting Started Guide"
        Me.btn_NewUserGuide.Name = "btn_NewUserGuide"
        Me.btn_NewUserGuide.OfficeImageId = "ContentsAndIndex"
        Me.btn_NewUserGuide.ShowImage = True
        '
        'btn_HealthCheck
        '
        Me.btn_HealthCheck.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btn_HealthCheck.Label = "Health Check "
        Me.btn_HealthCheck.Name = "btn_HealthCheck"
        Me.btn_HealthCheck.OfficeImageId = "MailMergeAutoCheckForErrors"
        Me.btn_HealthCheck.ShowImage = True
        '
        'btn_EmailSupport
        '
        Me.btn_EmailSupport.Label = "Email the Support Team"
        Me.btn_EmailSupport.Name = "btn_EmailSupport"
        Me.btn_EmailSupport.OfficeImageId = "NewItem"
        Me.btn_EmailSupport.ShowImage = True
        '
        'btn_Documentation
        '
        Me.btn_Documentation.Label = "View Documentation"
        Me.btn_Documentation.Name = "btn_Documentation"
        Me.btn_Documentation.OfficeImageId = "BuildingBlocksOrganizer"
        Me.btn_Documentation.ShowImage = True
        '
        'btn_Chat
        '
        Me.btn_Chat.Label = "Open Live Chat"
        Me.btn_Chat.Name = "btn_Chat"
        Me.btn_Chat.OfficeImageId = "PersonaSendIMMenu"
        Me.btn_Chat.ShowImage = True
        '
        'group_EvrinixAdmin
        '
        RibbonDialogLauncher2.Image = My.Resources.Resources.Evrinix_Icon_Small
        RibbonDialogLauncher2.SuperTip = "Hide this group."
        Me.group_EvrinixAdmin.DialogLauncher = RibbonDialogLauncher2
        Me.group_EvrinixAdmin.Items.Add(Me.btn_DevModeOff)
        Me.group_EvrinixAdmin.Items.Add(Me.btn_Test1)
        Me.group_EvrinixAdmin.Items.Add(Me.Button1)
        Me.group_EvrinixAdmin.Items.Add(Me.Button2)
        Me.group_EvrinixAdmin.Items.Add(Me.Button3)
        Me.group_EvrinixAdmin.Items.Add(Me.Button4)
        Me.group_EvrinixAdmin.Label = "Evrinix Admin"
        Me.group_EvrinixAdmin.Name = "group_EvrinixAdmin"
        Me.group_EvrinixAdmin.Visible = False
        '
        'btn_DevModeOff
        '
        Me.btn_DevModeOff.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btn_DevModeOff.Label = "Turn Dev Mode Off"
        Me.btn_DevModeOff.Name = "btn_DevModeOff"
        Me.btn_DevModeOff.OfficeImageId = "PersonaSendIMMenu"
        Me.btn_DevModeOff.ShowImage = True
        '
        'btn_Test1
        '
        Me.btn_Test1.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btn_Test1.Label = "Test1"
        Me.btn_Test1.Name = "btn_Test1"
        Me.btn_Test1.OfficeImageId = "BusinessFormWizard"
        Me.btn_Test1.ShowImage = True
        '
        'Button1
        '
        Me.Button1.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button1.Label = "Add Node"
        Me.Button1.Name = "Button1"
        Me.Button1.OfficeImageId = "NewMailMessage"
        Me.Button1.ShowImage = True
        '
        'Button2
        '
        Me.Button2.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button2.Label = "Show XML"
        Me.Button2.Name = "Button2"
        Me.Button2.OfficeImageId = "MailMergeAutoCheckForErrors"
        Me.Button2.ShowImage = True
        '
        'Button3
        '
        Me.Button3.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button3.Label = "update tag"
        Me.Button3.Name = "Button3"
        Me.Button3.OfficeImageId = "UpgradeWorkbook"
        Me.Button3.ShowImage = True
        '
        'Button4
        '
        Me.Button4.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button4.Label = "Button4"
        Me.Button4.Name = "Button4"
        Me.Button4.OfficeImageId = "Heart"
        Me.Button4.ShowImage = True
        '
        'rbn_Main
        '
        Me.Name = "rbn_Main"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.Tab1)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.group_Administration.ResumeLayout(False)
        Me.group_Administration.PerformLayout()
        Me.group_Configure.ResumeLayout(False)
        Me.group_Configure.PerformLayout()
        Me.group_Custom.ResumeLayout(False)
        Me.group_Custom.PerformLayout()
        Me.group_Generation.ResumeLayout(False)
        Me.group_Generation.PerformLayout()
        Me.group_Integration.ResumeLayout(False)
        Me.group_Integration.PerformLayout()
        Me.group_NotAEvrinixWorkbook.ResumeLayout(False)
        Me.group_NotAEvrinixWorkbook.PerformLayout()
        Me.group_Support.ResumeLayout(False)
        Me.group_Support.PerformLayout()
        Me.group_EvrinixAdmin.ResumeLayout(False)
        Me.group_EvrinixAdmin.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents group_Administration As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents group_Generation As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btn_Settings As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_Authenticate As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_RegisterDevice As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_ProduceFiles As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_ProduceRequired As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_Emails As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_ConfigureSheets As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_ProduceEmails As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents group_Configure As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btn_Files As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_Tags As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_Log As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents group_EvrinixAdmin As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btn_Test1 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_DevModeOff As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_Actions As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button1 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button2 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button3 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents group_NotAEvrinixWorkbook As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btn_AddEvrinixToWorkbook As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button4 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents group_Support As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btn_NewUserGuide As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_Chat As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_EmailSupport As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_Documentation As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_HealthCheck As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_AddEvrinixManually As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents group_Integration As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents gallery_APIs As Microsoft.Office.Tools.Ribbon.RibbonGallery
    Friend WithEvents gallery_Databases As Microsoft.Office.Tools.Ribbon.RibbonGallery
    Friend WithEvents gallery_Files As Microsoft.Office.Tools.Ribbon.RibbonGallery
    Friend WithEvents Button5 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_AutoRegisterActions As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents group_Custom As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btn_CustomBig1 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_CustomSmall1 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_CustomSmall2 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_CustomSmall3 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_CustomBig2 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_RefreshGroups As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btn_SetBatchIndex As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class
