' Manages Excel custom task panes for the add-in: a per-workbook tag-content pane, a set of shared
' side panels, and a record of panes hidden when a sheet is deactivated. The side-panel controls
' are created once with the module and reused. Load finds an existing CustomTaskPane by its
' control before adding a new one. Both show paths reset out-of-range widths, make the pane
' visible and focus its control. Unload hides a pane rather than removing it, so a later Load
' finds and reuses it.
Imports ZenviNix.Global_Assets
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Tools

Public Module Pane_Control
    ''' <summary>
    ''' Width bounds: a pane narrower than 500 or wider than 900 is reset to 700, so 450 becomes 700
    ''' while 800 is kept.
    ''' </summary>
    Private Const MIN_WIDTH As Integer = 500
    Private Const NORM_WIDTH As Integer = 700
    Private Const MAX_WIDTH As Integer = 900

    ''' <summary>
    ''' Keyed by the deactivated worksheet and holding the control whose pane was hidden then;
    ''' Unload keeps at most one entry per sheet.
    ''' </summary>
    Public Dim PanesUnloaded_OnSheetDeactivate As New Dictionary(Of Worksheet, UserControl)
    Public Dim sidepanel_ActionManagement As New tp_ActionManagement
    Public Dim sidepanel_FileManagement As New tp_FileManagement
    Public Dim sidepanel_EmailManagement As New tp_EmailManagement
    Public Dim sidepanel_WorkbookConfiguration As New tp_WorkbookConfiguration
    Public Dim sidepanel_UserGuide As New tp_UserGuide
    Public Dim sidepanel_TemplateSelection As New tp_TemplateSelection
    Public ReadOnly Property TemplateSelection_WPF As uc_TemplateSelection
        Get
            Return sidepanel_TemplateSelection.ElementHost1.Child
        End Get
    End Property

    ''' <summary>
    ''' Reuses a pane whose window's parent is WB, so one workbook never gets a second tag-content
    ''' pane from here.
    ''' </summary>
    Public Sub LoadTaskPane_External(WB As Workbook)

        If WB Is Nothing Then Exit Sub

        Dim Pane As CustomTaskPane

        With Globals.ThisAddIn.CustomTaskPanes
            'Check for existing pane
            If .Any(Function(X) CType(X.Window, Microsoft.Office.Interop.Excel.Window).Parent Is WB) Then
                'Pick out the existing pane
                Pane = .Where(Function(X) CType(X.Window, Microsoft.Office.Interop.Excel.Window).Parent Is WB).First

            Else
                'Create new pane
                Dim content_obj As New tp_TagContentExcel
                ' The hosted control receives WB before Initialize is called on it.
                With CType(content_obj.ElementHost1.Child, uc_TagContentExcel)
                    .wbTemplate = WB
                    .Initialize()
                End With
                ' Attaches the new pane to WB's first visible window; First throws if WB has none
                ' visible.
                Pane = .Add(content_obj, content_obj.Tag, WB.Windows.OfType(Of Microsoft.Office.Interop.Excel.Window).Where(Function(X) X.Visible).First)

            End If
        End With

        'Process Pane
        If Pane.Width < MIN_WIDTH Or Pane.Width > MAX_WIDTH Then Pane.Width = NORM_WIDTH
        Pane.Visible = True
        Pane.Control.Focus()

    End Sub

    ''' <summary>
    ''' The pane is added to the first window of wbEvrinix only on the first call for a control;
    ''' later calls find it by control.
    ''' </summary>
    Public Sub Load(TaskPane As UserControl)

        Dim Pane As CustomTaskPane

        With Globals.ThisAddIn.CustomTaskPanes
            'Check for existing pane
            If .Any(Function(X) X.Control Is TaskPane) Then
                'Pick out the existing pane
                Pane = .Where(Function(X) X.Control Is TaskPane).First

            Else
                'Create new pane
                Pane = .Add(TaskPane, "Docmo", wbEvrinix.Windows(1))

            End If
        End With

        'Process Pane
        If Pane.Width < MIN_WIDTH Or Pane.Width > MAX_WIDTH Then Pane.Width = NORM_WIDTH
        Pane.Visible = True
        Pane.Control.Focus()

        'Make sure user is not on multiple taskpanes
        If Globals.ThisAddIn.CustomTaskPanes.Any(Function(X) X.Control IsNot TaskPane And X.Visible) Then
            ' Hides only the first other visible pane found; the Any check inside re-tests the
            ' same condition.
            With Globals.ThisAddIn.CustomTaskPanes.Where(Function(X) X.Control IsNot TaskPane And X.Visible)
                If Not .Any Then Exit Sub
                .First.Visible = False
            End With
        End If

    End Sub

    ''' <summary>
    ''' With a sheet given, the pair is recorded only when the pane exists and
    ''' DisplayDocumentActionTaskPane is True; otherwise the entry is dropped only if no pane holds
    ''' the control.
    ''' </summary>
    Public Sub Unload(TaskPane As UserControl, Optional ByVal DeactivatedSheet As Worksheet = Nothing)
        ThisApplication.Application.StatusBar = "Hiding Task Pane"
        If DeactivatedSheet IsNot Nothing Then
            If Globals.ThisAddIn.CustomTaskPanes.Any(Function(X) X.Control Is TaskPane) = True AndAlso ThisApplication.DisplayDocumentActionTaskPane = True Then
                ' Remove first because Dictionary.Add throws on a duplicate key, while Remove on a
                ' missing key returns False.
                PanesUnloaded_OnSheetDeactivate.Remove(DeactivatedSheet)
                PanesUnloaded_OnSheetDeactivate.Add(DeactivatedSheet, TaskPane)
            Else
                If Globals.ThisAddIn.CustomTaskPanes.Any(Function(X) X.Control Is TaskPane) = False Then
                    PanesUnloaded_OnSheetDeactivate.Remove(DeactivatedSheet)
                End If
            End If
        End If

        If Globals.ThisAddIn.CustomTaskPanes.Any(Function(X) X.Control Is TaskPane) = True Then
            Globals.ThisAddIn.CustomTaskPanes.Where(Function(X) X.Control Is TaskPane).First.Visible = False
        End If
        ThisApplication.Application.StatusBar = "Ready"
    End Sub

End Module
