' A WPF user control for editing one row of the tag-actions worksheet, binding its tag ID, action
' type and detail cells through three range controls. PointToSelection binds the controls to a
' row, records the row's formulas as the original state, picks the detail editor from the action
' type and shows that type's behavior text. The control is its own DataContext, so XAML bindings
' read the editor type, behavior, option lists and size-derived properties, and are refreshed by
' PropertyChanged. A rollback manager calls RestoreOriginalState and RestoreModifiedState to swap
' the row's cells between the recorded original and the edited state.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Markup
Imports Excel = Microsoft.Office.Interop.Excel
Imports Word = Microsoft.Office.Interop.Word

Public Class uc_ActionManagement
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Worksheet row being edited. It stays 0 until PointToSelection runs, and every cell address
    ''' built in this class uses it.
    ''' </summary>
    Private intEditingRow As Integer = 0
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' OriginalState is recorded in PointToSelection. ModifiedState is captured only by
    ''' RestoreOriginalState, just before the original is written back.
    ''' </summary>
    Private OriginalState As Action
    Private ModifiedState As Action

    ''' <summary>
    ''' Raises PropertyChanged on every set so bound views swap editors. Values set in this class
    ''' are "", Text, RadioSelect, NumberSelect, ComboSelect, FileSelect and ShapeSelect.
    ''' </summary>
    Public Property DetailControlType As String
        Get
            Return _detailControlType
        End Get
        Set(value As String)
            _detailControlType = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(DetailControlType)))
        End Set
    End Property
    Private _detailControlType As String

    ''' <summary>
    ''' Holds the Behavior text of the ActionInfo whose Type matches the current action type.
    ''' </summary>
    Public Property SelectedBehavior As String
        Get
            Return _selectedBehavior
        End Get
        Set(value As String)
            _selectedBehavior = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(SelectedBehavior)))
        End Set
    End Property
    Private _selectedBehavior As String
    ''' <summary>
    ''' These backing fields are overwritten on each read of the matching property, so the lists are
    ''' never cached.
    ''' </summary>
    Private chartList As List(Of String)
    Private shapeList As List(Of String)
    Private assetList As List(Of String)
    Private tableList As List(Of String)
    ''' <summary>
    ''' Each read walks every worksheet of wbEvrinix and collects chart object names. A name used on
    ''' two sheets appears twice.
    ''' </summary>
    Public ReadOnly Property Charts As List(Of String)
        Get
            chartList = New List(Of String)
            For Each ws As Excel.Worksheet In wbEvrinix.Worksheets
                For Each co As Excel.ChartObject In ws.ChartObjects
                    chartList.Add(co.Name)
                Next
            Next
            Return chartList
        End Get
    End Property
    Public ReadOnly Property Shapes As List(Of String)
        Get
            shapeList = New List(Of String)
            For Each ws As Excel.Worksheet In wbEvrinix.Worksheets
                For Each sh As Excel.Shape In ws.Shapes
                    ' Shapes of type msoChart are skipped, so chart objects are offered only
                    ' through Charts.
                    If sh.Type <> Microsoft.Office.Core.MsoShapeType.msoChart Then shapeList.Add(sh.Name)
                Next
            Next
            Return shapeList
        End Get
    End Property
    Public ReadOnly Property Assets As List(Of String)
        Get
            ' A new FileCatalog is read on each call, and only entries whose FClass is exactly
            ' "Asset" are kept. A catalog with a null List yields an empty list.
            assetList = New List(Of String)
            Dim fc As New FileCatalog
            If fc.List IsNot Nothing Then
                fc.List.Where(Function(X) X.FClass = "Asset").ToList.ForEach(Sub(Y) assetList.Add(Y.Title))
            End If
            Return assetList
        End Get
    End Property
    Public ReadOnly Property Tables As List(Of String)
        Get
            ' Collects the names of list objects (Excel tables) across all worksheets, in sheet
            ' order.
            tableList = New List(Of String)
            For Each ws As Excel.Worksheet In wbEvrinix.Worksheets
                For Each lo As Excel.ListObject In ws.ListObjects
                    tableList.Add(lo.Name)
                Next
            Next
            Return tableList
        End Get
    End Property
    ''' <summary>
    ''' A fixed list of built-in Word style names. Custom styles in a template are not discovered
    ''' here.
    ''' </summary>
    Public ReadOnly Property Styles As List(Of String) = New List(Of String) From {"Normal", "No Spacing", "Heading 1", "Heading 2", "Heading 3", "Heading 4", "Heading 5", "Heading 6", "Heading 7", "Heading 8", "Heading 9", "Title", "Subtitle", "Subtle Emphasis", "Emphasis", "Intense Emphasis", "Strong", "Quote", "Intense Quote", "Subtle Reference", "Reference", "Intense Reference", "Book Title", "List Paragraph"}
    Public ReadOnly Property ActionOptions As List(Of String)
        Get
            ' Type names are returned in the order they are declared in lstActionInfo.
            Return lstActionInfo.Select(Function(x) x.Type).ToList
        End Get
    End Property
    Private colorList As List(Of String)
    Public ReadOnly Property Colors As List(Of String)
        Get
            ' Built once from the WdColorIndex enum names and then cached, unlike the
            ' workbook-derived lists.
            If colorList Is Nothing Then
                colorList = New List(Of String)
                System.Enum.GetValues(GetType(Word.WdColorIndex)).Cast(Of Word.WdColorIndex).ToList.ForEach(Sub(X) colorList.Add(X.ToString))
            End If
            Return colorList
        End Get
    End Property
    Public ReadOnly Property SelectedActionDetailCell As Excel.Range
        Get
            ' The row comes from intEditingRow and the column from the named range aDetail. For
            ' example, row 7 with aDetail in column D gives cell D7.
            Return wsTagActions.Cells(intEditingRow, wsTagActions.Range("aDetail").Column)
        End Get
    End Property
    Public Property ActionRollbackManager As ActionRollbackManager
        Get
            Return _actionRollbackManager
        End Get
        Private Set
            ' Set only by ConfigureRollbackManager. The notification lets bindings to the manager
            ' pick up the new instance.
            _actionRollbackManager = Value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(ActionRollbackManager)))
        End Set
    End Property
    Private _actionRollbackManager As ActionRollbackManager
    ''' <summary>
    ''' Each entry's Type must match a Case label in PopulateDetailUserControl to get an editor.
    ''' SetSelectedBehavior matches it against the cell's action type without regard to case.
    ''' </summary>
    Public Property lstActionInfo As List(Of ActionInfo) = New List(Of ActionInfo) From {
        New ActionInfo("Text", "Populates the Tag with the Detail's text.  This is the most common Action.", "Any text."),
        New ActionInfo("Font Size", "Sets the font size of all text within the Tag.", "A whole integer number."),
        New ActionInfo("Bold", "Sets whether all text in the Tag is bold.", "YES or ON or TRUE for bold."),
        New ActionInfo("Italic", "Sets whether all text in the Tag is italicized.", "YES or ON or TRUE for italic."),
        New ActionInfo("Underline", "Sets whether all text in the Tag is underlined.", "YES or ON or TRUE for underline."),
        New ActionInfo("Strikethrough", "Sets whether all text in the Tag is crossed out.", "YES or ON or TRUE for strike through."),
        New ActionInfo("Highlight", "Highlights all text content.", "Any color in the WdColorIndex enumeration."),
        New ActionInfo("Style", "Sets the style of all text in the Tag.", "Any Style native to the Word document being populated.  Only default Styles are listed here."),
        New ActionInfo("Checkbox", "Sets the checked state of a checkbox.", "TRUE or CHECKED for a checked box."),
        New ActionInfo("Table", "Populates a table.  Formatting may vary with the Word document's styling.", "A reference to a range of cells."),
        New ActionInfo("List", "Populates a list.  Formatting may vary with the Word document's styling.", "A reference to a range of cells (one column or row)."),
        New ActionInfo("Asset Image", "Populates an image from a File registered as an Asset (on the Files worksheet).", "The Title of a registered File."),
        New ActionInfo("File Image", "Populates an image stored on your filesystem.", "The complete path to an image file."),
        New ActionInfo("Range Image", "Populates a snapshot of a cell range (one or more cells).", "A reference to a range of cells."),
        New ActionInfo("Chart Image", "Populates an image of a chart.", "The name of a chart object in this Workbook.  Use Alt+F10 to manage chart names."),
        New ActionInfo("Shape Image", "Populates an image of a shape.", "The name of an image or shape in this Workbook.  Use Alt+F10 to manage image and shape names."),
        New ActionInfo("Image Max Width", "Resizes an image if its width is greater than the maximum.  Applicable only to Tags containing an (inline) image.", "Maximum allowable width (measured in points)."),
        New ActionInfo("Document Content", "Populates the Tag with another Word document's content.  Tags in that document are also populated.", "A Title of a registered File."),
        New ActionInfo("Exclude", "Completely removes the content. Also removes the Tag (repopulating or updating this Tag in a produced file will no longer be possible).  Useful for removing content which is only sometimes necessary.", """TRUE"""),
        New ActionInfo("RichText", "Advanced Action Type for populating richtext values.  Ask our development team for help.", "FlowDocument markup."),
        New ActionInfo("TableRTF", "Populates a table with RTF formatting.  Colors and styling may vary.", "A reference to a range of cells."),
        New ActionInfo("Repeat Table Rows", "Sets this property of a table.  Useful if a table may span multiple pages.", "The count of rows to repeat.  Often just 1."),
        New ActionInfo("Backspace", "Empties the Tag contents.", """TRUE""")
        }
    ''' <summary>
    ''' Points the detail control at the current row's detail cell first, then chooses the editor
    ''' and its options. The Select Case match is case-sensitive, so an unmatched type keeps the
    ''' previous editor. A Nothing type compares equal to "" in VB and takes the first case.
    ''' </summary>
    Private Sub PopulateDetailUserControl(ByVal actionType As String)
        ctrl_Detail.RangeSource = SelectedActionDetailCell
        Select Case actionType
            Case ""
                DetailControlType = ""
            Case "Text"
                DetailControlType = "Text"
            Case "RichText"
                DetailControlType = "Text"
            ' Yes/No types share a two-option radio editor. The chosen option text is what the
            ' control writes to the detail cell.
            Case "Bold", "Italic", "Underline", "Strikethrough", "Exclude", "Backspace"
                DetailControlType = "RadioSelect"
                ctrl_Detail.Options = New List(Of String) From {"Yes", "No"}
            Case "Checkbox"
                DetailControlType = "RadioSelect"
                ctrl_Detail.Options = New List(Of String) From {"Checked", "Unchecked"}
            Case "Font Size"
                ' Font sizes from 6 to 72, moving 1 per small step and 4 per large step.
                DetailControlType = "NumberSelect"
                ctrl_Detail.NumericRangeMinimum = 6
                ctrl_Detail.NumericRangeMaximum = 72
                ctrl_Detail.NumericRangeSmallStep = 1
                ctrl_Detail.NumericRangeLargeStep = 4
            Case "Repeat Table Rows"
                DetailControlType = "NumberSelect"
                ' Rows to repeat range from 1 to 10.
                ctrl_Detail.NumericRangeMinimum = 1
                ctrl_Detail.NumericRangeMaximum = 10
                ctrl_Detail.NumericRangeSmallStep = 1
                ctrl_Detail.NumericRangeLargeStep = 2
            Case "Highlight"
                DetailControlType = "ComboSelect"
                ' A fresh list, so the options are rebuilt from this row's cell.
                ctrl_Detail.Options = Colors.ToList
            Case "Style"
                DetailControlType = "ComboSelect"
                ctrl_Detail.Options = Styles.ToList
            Case "Range Image"
                DetailControlType = "Text"
            Case "File Image"
                DetailControlType = "FileSelect"
            Case "Asset Image"
                DetailControlType = "ComboSelect"
                ' Asset Image offers titles of catalog files whose class is Asset, read fresh each
                ' time.
                ctrl_Detail.Options = Assets
            Case "Chart Image"
                DetailControlType = "ShapeSelect"
                ' Chart and shape names are re-read from the workbook each time a row is pointed
                ' at, so renamed objects appear.
                ctrl_Detail.Options = Charts
            Case "Shape Image"
                DetailControlType = "ShapeSelect"
                ctrl_Detail.Options = Shapes
            Case "Image Max Width"
                DetailControlType = "NumberSelect"
                ' Image Max Width in points, from 128 to 1024, stepping by 8 or 32.
                ctrl_Detail.NumericRangeMinimum = 128
                ctrl_Detail.NumericRangeMaximum = 1024
                ctrl_Detail.NumericRangeSmallStep = 8
                ctrl_Detail.NumericRangeLargeStep = 32
            Case "Table", "List", "TableRTF"
                DetailControlType = "ComboSelect"
                ' Table, List and TableRTF offer existing table names. Range Image above stays
                ' free text so any address can be typed.
                ctrl_Detail.Options = Tables
            Case "Document Content"
                DetailControlType = "ComboSelect"
                ' Document Content reuses the Asset title list.
                ctrl_Detail.Options = Assets
        End Select
    End Sub
    Public ReadOnly Property uc_ActualWidthDoubled As Double
        Get
            ' Twice the width less 60; for example, a width of 400 gives 740.
            Return ActualWidth * 2 - 60
        End Get
    End Property

    Public ReadOnly Property Half_ActualHeight As Double
        Get
            Return ActualHeight / 2
        End Get
    End Property
    Public ReadOnly Property Half_ActualWidth As Double
        Get
            Return ActualWidth / 2
        End Get
    End Property
    ''' <summary>
    ''' These size properties are plain CLR properties, so changes must be announced by hand. The
    ''' halves are raised on every resize, the doubled width only when the width changed.
    ''' </summary>
    Private Sub uc_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Half_ActualWidth)))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Half_ActualHeight)))
        If e.WidthChanged Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(uc_ActualWidthDoubled)))
        End If
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first so the named controls exist. DataContext is set last,
    ''' once the rollback manager is in place.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ConfigureRollbackManager()
        Me.DataContext = Me
    End Sub
    Private Sub ConfigureRollbackManager()
        ActionRollbackManager = New ActionRollbackManager
        ' The manager calls back into this control to write cells, so the two restore delegates
        ' are wired before any tracking starts.
        ActionRollbackManager.RestoreModifiedStateAction = AddressOf RestoreModifiedState
        ActionRollbackManager.RestoreOriginalStateAction = AddressOf RestoreOriginalState
    End Sub
    Private Sub btn_GoInformation_Click(sender As Object, e As RoutedEventArgs) Handles btn_GoInformation.Click, btn_GoBack.Click
        ' Both buttons slide the grid back to position 0.
        _WPF_Methods.Grid_HorizontalSlide(grid_Slide, 0)
    End Sub

    ''' <summary>
    ''' Template is late-bound, so Template.Name is resolved at run time. The registration button is
    ''' shown and highlighted, and a queued action hides it again after the 120000 delay.
    ''' </summary>
    Public Sub Initialize_ActionQuickRegistration(ByVal Template As Object)
        Action_AutoRegistration.InitializeForQuickRegistration(Template)
        btn_QuickRegisterActions.Visibility = Visibility.Visible
        btn_QuickRegisterActions.Content = "Auto-Register Actions from '" & Template.Name & "'"
        _WPF_Methods.CallAttentionTo(btn_QuickRegisterActions, Nothing, Nothing, 2, 10000)
        Task_Throttle.QueueAction(120000, Dispatcher, New System.Action(Sub() btn_QuickRegisterActions.Visibility = Visibility.Hidden))
    End Sub
    Public Sub PointToSelection(ByVal intRow As Integer)
        ' Tracking is reset and switched off so the programmatic cell and control updates below
        ' are not recorded as user edits. It is switched back on only at the end.
        ActionRollbackManager.Reset()
        ActionRollbackManager.IsChangeTrackingOn = False

        intEditingRow = intRow
        tb_EditingRow.Text = intEditingRow
        Dim ai As New Action(intEditingRow)

        ' Must precede SaveRangeFormulasInAction, which reads formulas from the controls. Those
        ' controls, including the detail control set by PopulateDetailUserControl, must already
        ' point at this row.
        SetRangeControlsForSelectedRow(intRow)
        PopulateDetailUserControl(ai.ActionType)
        SaveRangeFormulasInAction(ai)
        OriginalState = ai
        SetSelectedBehavior(ai.ActionType)
        SetGuideVisibility()
        ' Selects the entire row in Excel so the sheet follows the edited row.
        wsTagActions.Rows(intEditingRow).EntireRow.Select()

        ActionRollbackManager.IsChangeTrackingOn = True
    End Sub
    Private Sub SetSelectedBehavior(ByVal actionType As String)
        ' A Nothing type leaves the previous behavior text. A type with no match yields the
        ' default ActionInfo structure, whose Behavior is Nothing.
        If actionType IsNot Nothing Then
            Dim selectedactioninfo = lstActionInfo.Where(Function(x) x.Type.ToUpper() = actionType.ToUpper()).FirstOrDefault
            SelectedBehavior = selectedactioninfo.Behavior
        End If
    End Sub
    Private Sub SetRangeControlsForSelectedRow(ByVal intRow As Integer)
        ' One callback shared by all three controls forwards every UI edit to the rollback
        ' manager. Cells are addressed by intEditingRow, which PointToSelection sets before this
        ' runs.
        Dim ActionManagementUICallback As New WorkbookMethod(AddressOf OnUIUpdated)
        ctrl_TagID.RangeSource = wsTagActions.Cells(intEditingRow, wsTagActions.Range("aTagID").Column)
        ctrl_TagID.RangeControlUpdateCallback = ActionManagementUICallback
        ctrl_Action.RangeSource = wsTagActions.Cells(intEditingRow, wsTagActions.Range("aActionType").Column)
        ctrl_Action.SetSelectedKeys(Nothing)
        ' Choosing a new type in the action control rebuilds the detail editor and the behavior
        ' text.
        Dim AfterActionTypeSelectionUpdatedCallback As New SelectionUpdatedCallback(AddressOf OnActionTypeSelectionUpdated)
        ctrl_Action.SelectedOptionUpdateCallback = AfterActionTypeSelectionUpdatedCallback
        ctrl_Action.RangeControlUpdateCallback = ActionManagementUICallback
        ctrl_Detail.RangeControlUpdateCallback = ActionManagementUICallback
    End Sub
    ''' <summary>
    ''' Runs SetGuideVisibility and reports any exception in a message box. An
    ''' ArgumentOutOfRangeException gets a specific message.
    ''' </summary>
    Private Sub CreateAction()
        Try
            SetGuideVisibility()
        Catch e As ArgumentOutOfRangeException
            MsgBox("This Action Type's Detail usercontrol still in development.  You can manually update the cell values.", MsgBoxStyle.Exclamation, "Cannot Proceed")
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Cannot Proceed")
        End Try
    End Sub
    Private Sub OnActionTypeSelectionUpdated(ByVal selectedKey As String)
        ' An empty or Nothing key is ignored, so clearing the type keeps the current editor.
        If Not String.IsNullOrEmpty(selectedKey) Then
            PopulateDetailUserControl(selectedKey)
            SetSelectedBehavior(selectedKey)
        End If
    End Sub
    Private Sub btn_QuickRegisterActions_Click(sender As Object, e As RoutedEventArgs) Handles btn_QuickRegisterActions.Click
        btn_QuickRegisterActions.Visibility = Visibility.Hidden
        Action_AutoRegistration.AutoRegisterActions()
        ' After auto-registration, editing moves to the row returned by row_GetNextEmpty.
        PointToSelection(row_GetNextEmpty(wsTagActions))
    End Sub
    Private Sub SetGuideVisibility()
        ' Counts non-blank cells in the 10000 rows under the aTagID and aDetail headers and keeps
        ' the smaller count. For example, 5 tag IDs and 3 details give 3, so the guide loads; a
        ' count of 1 unloads it.
        Dim intTagCount As Integer = Math.Min(ThisApplication.WorksheetFunction.CountA(wsTagActions.Range("aTagID").Offset(1, 0).Resize(10000)),
                                              ThisApplication.WorksheetFunction.CountA(wsTagActions.Range("aDetail").Offset(1, 0).Resize(10000)))
        If intTagCount > 1 Then
            DynamicGuide_Load(Me, "Ready?", "Template registered? Template Tagged? Actions (and Details) defined? Click Produce Files inside the Evrinix Ribbon.", $"Actions Registered: {intTagCount}", "/ZenviNix;component/Resources/Operations Ribbon - Produce Files.png")
        Else
            DynamicGuide_Unload(Me)
        End If
    End Sub
    Private Sub OnUIUpdated()
        ' The null check guards callbacks that arrive while no manager is assigned.
        If Me.ActionRollbackManager IsNot Nothing Then Me.ActionRollbackManager.OnUIUpdated()
    End Sub
    Private Sub RestoreOriginalState()
        ' The current cells are recorded as ModifiedState before the original is written back, so
        ' RestoreModifiedState can later reapply the edits.
        Dim ai As New Action(intEditingRow)
        SaveRangeFormulasInAction(ai)
        ModifiedState = ai
        RestoreRangeSourceFromAction(OriginalState)
        LoadUIFromAction(OriginalState)
    End Sub
    Private Sub RestoreModifiedState()
        ' Does nothing until RestoreOriginalState has captured a modified state.
        If ModifiedState IsNot Nothing Then
            RestoreRangeSourceFromAction(ModifiedState)
            LoadUIFromAction(ModifiedState)
        End If
    End Sub

    ''' <summary>
    ''' Copies each control's current cell formula into the action. It is only meaningful after the
    ''' controls' RangeSource points at the edited row.
    ''' </summary>
    Private Sub SaveRangeFormulasInAction(ByVal ai As Action)
        ai.TagIdFormula = ctrl_TagID.RangeFormula
        ai.ActionTypeFormula = ctrl_Action.RangeFormula
        ai.DetailFormula = ctrl_Detail.RangeFormula
    End Sub

    ''' <summary>
    ''' Writes both value and formula back through each control, in the order tag ID, action type,
    ''' detail.
    ''' </summary>
    Private Sub RestoreRangeSourceFromAction(ByVal ai As Action)
        ctrl_TagID.SetRangeValueAndFormula(ai.TagID, ai.TagIdFormula)
        ctrl_Action.SetRangeValueAndFormula(ai.ActionType, ai.ActionTypeFormula)
        ctrl_Detail.SetRangeValueAndFormula(ai.DetailValue, ai.DetailFormula)
    End Sub

    ''' <summary>
    ''' Runs after cells are restored so the detail editor and behavior text match the restored
    ''' action type.
    ''' </summary>
    Private Sub LoadUIFromAction(ByVal ai As Action)
        ' The type box is rebuilt from the restored cell, as when a row is pointed at, so an empty
        ' cell leaves it empty.
        ctrl_Action.SetSelectedKeys(Nothing)
        PopulateDetailUserControl(ai.ActionType)
        SetSelectedBehavior(ai.ActionType)
    End Sub

    ''' <summary>
    ''' A value type, so a failed FirstOrDefault lookup yields an instance with all three fields set
    ''' to Nothing rather than a null reference. DetailValidity defaults to "" when omitted.
    ''' </summary>
    Public Structure ActionInfo
        Public Sub New(Type As String, Behavior As String, Optional DetailValidity As String = "")
            Me.Type = Type
            Me.Behavior = Behavior
            Me.DetailValidity = DetailValidity
        End Sub
        Public Property Type As String
        Public Property Behavior As String
        Public Property DetailValidity As String
    End Structure

End Class
