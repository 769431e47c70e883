' Exposes add-in operations to outside COM callers through IAddInUtilities: generating files and
' emails, opening the action-management side panel, writing log entries, and showing or hiding a
' custom ribbon group. Each call goes directly to shared objects such as winGen, wsTagActions,
' Pane_Control and rbn_Main. Only CustomRibbonGroup_Initialize makes the custom group visible and
' fills its label and five buttons, and CustomRibbonGroup_Hide clears the stored assembly name and
' hides the group again.
Imports System.Deployment
Imports Microsoft.Office.Tools
Imports Microsoft.Win32
Imports Evrinix_Shared

#Region "EXPOSED WINDOW: "
Public Interface IAddInUtilities
    Sub ProduceRequiredFiles(SilentMode As Boolean)
    Sub ProduceRequiredEmails(SilentMode As Boolean)
    Sub StartActionManagement(Optional TargetWordDoc As Object = Nothing)
    Sub AddLog(Subject As String, Note As String)
    Sub CustomRibbonGroup_Hide()
    Sub CustomRibbonGroup_Initialize(CustomAddinAssemblyName As String, GroupLabel As String, Optional btn_Big1 As Object = Nothing, Optional btn_Big2 As Object = Nothing, Optional btn_Small1 As Object = Nothing, Optional btn_Small2 As Object = Nothing, Optional btn_Small3 As Object = Nothing)
End Interface

''' <summary>
''' With ClassInterfaceType.None no class interface is generated, so COM clients can reach these
''' members only through IAddInUtilities. StandardOleMarshalObject makes cross-apartment calls use
''' standard OLE marshaling.
''' </summary>
<Runtime.InteropServices.ComVisible(True)>
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)>
Public Class AddInUtilities
    Inherits System.Runtime.InteropServices.StandardOleMarshalObject
    Implements IAddInUtilities
    Public Sub ProduceRequiredFiles(SilentMode As Boolean) Implements IAddInUtilities.ProduceRequiredFiles
        ' The new window replaces whatever winGen held before, so only the latest instance is
        ' kept.
        winGen = New win_Generate(True, SilentMode)
    End Sub
    Public Sub ProduceRequiredEmails(SilentMode As Boolean) Implements IAddInUtilities.ProduceRequiredEmails
        ' Only the constructor runs here, because the instance goes into a local that is never
        ' used again.
        Dim winEmailProduce As New win_ProduceEmails(True, SilentMode)
    End Sub
    Public Sub StartActionManagement(Optional TargetWordDoc As Object = Nothing) Implements IAddInUtilities.StartActionManagement
        ' Switching sheets and loading the panel happen outside the Try, so their failures reach
        ' the caller. Only the pointing and registration steps below produce the message box and
        ' unload the panel.
        Goto_ConfigSheet("Actions")
        Pane_Control.Load(Pane_Control.sidepanel_ActionManagement)
        Try
            ' The panel is pointed at the next empty row of wsTagActions, ready for a new action
            ' entry.
            CType(Pane_Control.sidepanel_ActionManagement.ElementHost1.Child, uc_ActionManagement).PointToSelection(row_GetNextEmpty(wsTagActions))
            ' Quick registration starts only when the caller passes a Word document.
            If TargetWordDoc IsNot Nothing Then CType(Pane_Control.sidepanel_ActionManagement.ElementHost1.Child, uc_ActionManagement).Initialize_ActionQuickRegistration(TargetWordDoc)
        Catch ex As Exception
            MsgBox("Cannot load sidepanel while worksheet is being edited by user.", Microsoft.VisualBasic.MsgBoxStyle.Information, "Docmo")
            Pane_Control.Unload(Pane_Control.sidepanel_ActionManagement, Nothing)
        End Try
    End Sub
    Public Sub AddLog(Subject As String, Note As String) Implements IAddInUtilities.AddLog
        ' Calls made while wbEvrinix is Nothing are dropped without error.
        If Not wbEvrinix Is Nothing Then Global_Functions.AddLog(Subject, Note, False)
    End Sub
    Public Sub CustomRibbonGroup_Hide() Implements IAddInUtilities.CustomRibbonGroup_Hide
        With Globals.Ribbons.rbn_Main
            .CustomAddinAssemblyName = ""
            .group_Custom.Visible = False
        End With
    End Sub
    ''' <summary>
    ''' Each button argument is an Object that is handed to ConfigureButton as a string array.
    ''' Leaving an argument out passes Nothing and hides that button.
    ''' </summary>
    Public Sub CustomRibbonGroup_Initialize(CustomAddinAssemblyName As String, GroupLabel As String, Optional btn_Big1 As Object = Nothing, Optional btn_Big2 As Object = Nothing, Optional btn_Small1 As Object = Nothing, Optional btn_Small2 As Object = Nothing, Optional btn_Small3 As Object = Nothing) Implements IAddInUtilities.CustomRibbonGroup_Initialize
        With Globals.Ribbons.rbn_Main
            .CustomAddinAssemblyName = CustomAddinAssemblyName
            .group_Custom.Visible = True
            .group_Custom.Label = GroupLabel
            ConfigureButton(.btn_CustomBig1, btn_Big1)
            ConfigureButton(.btn_CustomBig2, btn_Big2)
            ConfigureButton(.btn_CustomSmall1, btn_Small1)
            ConfigureButton(.btn_CustomSmall2, btn_Small2)
            ConfigureButton(.btn_CustomSmall3, btn_Small3)
        End With
    End Sub
    ''' <summary>
    ''' Callers pass a string array: element 0 is the label and an optional element 1 an Office
    ''' image ID. Nothing hides the button, and an array shows it (with no image when element 1 is
    ''' missing); an empty array fails on element 0.
    ''' </summary>
    Private Sub ConfigureButton(ctrlButton As Microsoft.Office.Tools.Ribbon.RibbonButton, astrDetails As String())
        If astrDetails Is Nothing Then
            ctrlButton.Visible = False
        Else
            ctrlButton.Visible = True
            ctrlButton.Label = astrDetails(0)
            If astrDetails.Length > 1 Then
                ctrlButton.OfficeImageId = astrDetails(1)
                ctrlButton.ShowImage = True
            Else
                ctrlButton.ShowImage = False
            End If
        End If
    End Sub
End Class

#End Region
