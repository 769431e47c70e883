Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Evrinix_Shared
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Panel that binds one input to a worksheet cell. It shows the cell's value and formula and writes
''' user changes back through a 300 ms timer on the UI thread.
''' </summary>
Public Class ctrl_RangeReference
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Delegates"
    ''' - Called when the Options combobox/selection indexchanges.  Passes the currently selected 'option'.
    Public SelectedOptionUpdateCallback As [Delegate]

    ''' - Called when the Text, Formula, or Option change.
    Public RangeControlUpdateCallback As [Delegate]

#End Region

#Region "Properties"


#Region "DependencyProperties"
    ''' <summary>
    ''' ControlType is Nothing until set, which matches none of the control types, so no input
    ''' writes to the cell.
    ''' </summary>
    Public Shared ReadOnly ControlTypeProperty As DependencyProperty = DependencyProperty.Register(NameOf(ControlType), GetType(String), GetType(ctrl_RangeReference), New FrameworkPropertyMetadata() With {.BindsTwoWayByDefault = False})
    Public Shared ReadOnly OptionsProperty As DependencyProperty = DependencyProperty.Register(NameOf(Options), GetType(List(Of String)), GetType(ctrl_RangeReference), New FrameworkPropertyMetadata() With {.BindsTwoWayByDefault = False, .PropertyChangedCallback = AddressOf OnOptionsChanged})
    ''' <summary>
    ''' No default is registered, so the separator is Nothing until it is set.
    ''' </summary>
    Public Shared ReadOnly MultiSelectOptionSeparatorProperty As DependencyProperty = DependencyProperty.Register(NameOf(MultiSelectOptionSeparator), GetType(String), GetType(ctrl_RangeReference), New FrameworkPropertyMetadata() With {.BindsTwoWayByDefault = False})
    Public Shared ReadOnly IgnoreFocusOnUpdateProperty As DependencyProperty = DependencyProperty.Register(NameOf(IgnoreFocusOnUpdate), GetType(Boolean), GetType(ctrl_RangeReference), New FrameworkPropertyMetadata() With {.BindsTwoWayByDefault = False})
    Public Shared ReadOnly HideFormulaOptionProperty As DependencyProperty = DependencyProperty.Register(NameOf(HideFormulaOption), GetType(Boolean), GetType(ctrl_RangeReference), New FrameworkPropertyMetadata() With {.BindsTwoWayByDefault = False})
    ''' <summary>
    ''' With no default in the metadata, the minimum, maximum and steps are 0 until set.
    ''' </summary>
    Public Shared ReadOnly NumericRangeMinimumProperty As DependencyProperty = DependencyProperty.Register(NameOf(NumericRangeMinimum), GetType(Integer), GetType(ctrl_RangeReference), New FrameworkPropertyMetadata() With {.BindsTwoWayByDefault = False})
    Public Shared ReadOnly NumericRangeMaximumProperty As DependencyProperty = DependencyProperty.Register(NameOf(NumericRangeMaximum), GetType(Integer), GetType(ctrl_RangeReference), New FrameworkPropertyMetadata() With {.BindsTwoWayByDefault = False})
    Public Shared ReadOnly NumericRangeSmallStepProperty As DependencyProperty = DependencyProperty.Register(NameOf(NumericRangeSmallStep), GetType(Integer), GetType(ctrl_RangeReference), New FrameworkPropertyMetadata() With {.BindsTwoWayByDefault = False})
    Public Shared ReadOnly NumericRangeLargeStepProperty As DependencyProperty = DependencyProperty.Register(NameOf(NumericRangeLargeStep), GetType(Integer), GetType(ctrl_RangeReference), New FrameworkPropertyMetadata() With {.BindsTwoWayByDefault = False})

    ''' - Dependency property.  Determines which type of control is displayed to the user.
    ''' - Values        : "Text", "FileSelect", "MultiSelect", "ComboSelect", "RadioSelect" "NumberSelect"
    Public Property ControlType As String
        Get
            Return GetValue(ControlTypeProperty)
        End Get
        Set(value As String)
            SetValue(ControlTypeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' - Dependency property.  A list of strings, each the displayed name of a selectable option.
    ''' - Fully Loaded when set.  (It scans the RangeSource and checks for matches.)
    ''' </summary>
    ''' <returns></returns>
    Public Property Options As List(Of String)
        Get
            Return GetValue(OptionsProperty)
        End Get
        Set(value As List(Of String))
            SetValue(OptionsProperty, value)
        End Set
    End Property

    ''' - Dependency property.  When using MultiSelect, separates each option in the RangeSource.
    ''' - If RangeSource has Option1.Option2.Option3, this property is used to determine that the Separator is a period.
    ''' - Default value is ; (Semicolon.)
    Public Property MultiSelectOptionSeparator As String
        Get
            Return GetValue(MultiSelectOptionSeparatorProperty)
        End Get
        Set(value As String)
            SetValue(MultiSelectOptionSeparatorProperty, value)
        End Set
    End Property

    ''' - Dependency property.  Determines if the input text box needs to be in focus before updating the RangeSource.
    ''' - In cases of slow responsiveness when updating the range used for display (like with cross-sheet dependencies)
    '''   setting this flag to 'True' will prevent that slow update from occurring while the user is editing (focused on)
    '''   the textbox that updates to RangeSource.  (Think "Batch formulate")
    ''' - Set to True to have Option_Changed Trigger a Process_UpdateCommands, False to require a focus shift to have the same outcome.
    Public Property IgnoreFocusOnUpdate As Boolean
        Get
            Return GetValue(IgnoreFocusOnUpdateProperty)
        End Get
        Set(value As Boolean)
            SetValue(IgnoreFocusOnUpdateProperty, value)
        End Set
    End Property

    ''' - Dependency property.  Determines if the user can select a formula via InputBox for the RangeSource.
    Public Property HideFormulaOption As Boolean
        Get
            Return GetValue(HideFormulaOptionProperty)
        End Get
        Set(value As Boolean)
            SetValue(HideFormulaOptionProperty, value)
        End Set
    End Property

    ''' - Dependency Property.  Min value for Spinner.
    Public Property NumericRangeMinimum As Integer
        Get
            Return GetValue(NumericRangeMinimumProperty)
        End Get
        Set(value As Integer)
            SetValue(NumericRangeMinimumProperty, value)
        End Set
    End Property

    ''' - Dependency Property.  Max value for Spinner.
    Public Property NumericRangeMaximum As Integer
        Get
            Return GetValue(NumericRangeMaximumProperty)
        End Get
        Set(value As Integer)
            SetValue(NumericRangeMaximumProperty, value)
        End Set
    End Property

    ''' - Dependency Property.  Small steps for Spinner.
    Public Property NumericRangeSmallStep As Integer
        Get
            Return GetValue(NumericRangeSmallStepProperty)
        End Get
        Set(value As Integer)
            SetValue(NumericRangeSmallStepProperty, value)
        End Set
    End Property

    ''' - Dependency Property.  Large steps for Spinner.
    Public Property NumericRangeLargeStep As Integer
        Get
            Return GetValue(NumericRangeLargeStepProperty)
        End Get
        Set(value As Integer)
            SetValue(NumericRangeLargeStepProperty, value)
        End Set
    End Property

#End Region


    ''' - The range that is being stored.
    ''' - THIS IS AN APP-TYPE RANGE
    ''' - Binding target. Set in XAMl.
    Private _rangeSource As Range


    ''' - The publicly viewable (and settable) control range.
    ''' - THIS IS AN APP-TYPE RANGE!
    ''' - e.g. a Name Reference is Names.Item(0) and not an actual range reference in A1 (Other) notation.
    Public Property RangeSource As Range
        Get
            Return _rangeSource
        End Get
        Set(value As Range)
            ' Refreshes only the displayed value and formula. Setting the source never writes to
            ' the new cell: a write still pending goes to the cell it was made for first.
            If Timer_CellUpdate.Enabled Then Deploy_CellUpdate(Nothing, EventArgs.Empty)
            _rangeSource = value
            SetRangeSource(value)
        End Set
    End Property

    ''' - Binding target. List of SelectionOption to display in the UI.
    Public Property SelectionOptions As ObservableCollection(Of SelectionOption)
        Get
            Return _selectionOptions
        End Get
        Set(value As ObservableCollection(Of SelectionOption))
            _selectionOptions = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(SelectionOptions)))
        End Set
    End Property
    Private _selectionOptions As ObservableCollection(Of SelectionOption)

    ''' - The _rangeSource's current value
    ''' - (I.E. no formula ocurring here.)
    ''' - Binding target. Read only @ Code.
    Public Property RangeValue As String
        Get
            Return _RangeValue
        End Get
        Set(value As String)
            _RangeValue = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(RangeValue)))
        End Set
    End Property
    Private _RangeValue As String


    ''' <summary>
    ''' A multi-cell range (batch) always shows the placeholder instead of a value. The 255 check
    ''' runs before IsError, so IsError is only called for an empty cell or a value of 255
    ''' characters or fewer; longer values are shown as they are.
    ''' </summary>
    Private Sub SetRangeValue_FromRange(R As Range)
        Select Case R.Count
            Case Is > 1
                RangeValue = "<Formula errors OK if batch.>"
            Case 1
                If ((R.Value()) Is Nothing OrElse R.Value().ToString.Length <= 255) AndAlso Global_Assets.ThisApplication.WorksheetFunction.IsError(R) Then
                    ''Oh, we have an error! Set the value to "OK, errors if batch" and move on with our lives.
                    RangeValue = "<Formula errors OK if batch.>"
                Else
                    If ControlType = "NumberSelect" AndAlso Not IsNumeric(R.Value()) Then
                        RangeValue = ""
                    Else
                        RangeValue = R.Value()
                    End If

                End If
        End Select
    End Sub

    ''' <summary>
    ''' - The _rangeSource's current Formula.
    ''' - Binding target. Read only @ Code.
    ''' </summary>
    ''' <returns></returns>
    Public Property RangeFormula As String
        Get
            ' Nothing reads as this placeholder. SetRangeValueAndFormula treats the placeholder as
            ' "no formula", so the getter's result can be passed straight back.
            If _RangeFormula Is Nothing Then
                Return "<No formula.>"
            Else
                Return _RangeFormula
            End If
        End Get
        Set(value As String)
            _RangeFormula = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(RangeFormula)))
        End Set
    End Property

    Private _RangeFormula As String


    Private Sub SetRangeFormula_FromRange(R As Range)
        If R.HasFormula Then
            RangeFormula = R.Formula
        Else
            RangeFormula = Nothing
        End If
    End Sub


    Private Sub SetRangeFormula_FromInput(input As Range)
        Try
            ' Range.Name throws when the range has no defined name. The fallback builds a
            ' sheet-qualified absolute A1 reference. For example, A1:B2 on sheet Data gives
            ' ='Data'!$A$1:$B$2.
            RangeFormula = "=" & input.Name.Name
        Catch ex As Exception
            RangeFormula = "='" & input.Parent.Name & "'!" & input.Address(ReferenceStyle:=XlReferenceStyle.xlA1)
        End Try
    End Sub

    ''' - Binding target; Read Only
    ''' - Returns the formula (if one exists) or the value (if one doesn't exist.)
    Public ReadOnly Property ReturnValue As Object
        Get
            ' Checks the backing field, because the RangeFormula getter never returns Nothing.
            If Not _RangeFormula Is Nothing Then
                Return RangeFormula
            Else
                Return RangeValue
            End If
        End Get
    End Property

    ''' - Binding target.
    ''' - Commands the OPtionSelected's parent 
    Public Property OptionSelectionUpdatedCommand As DelegateCommand(Of Object)
        Get
            Return _optionSelectionUpdatedCommand
        End Get
        Private Set(value As DelegateCommand(Of Object))
            _optionSelectionUpdatedCommand = value
        End Set
    End Property
    Private _optionSelectionUpdatedCommand As DelegateCommand(Of Object)

#End Region

#Region "Private/Friend"

    ''' - Applies a small Delay timer to the deployment of Cell Updates (when in TextBox update mode.)
    Private Timer_CellUpdate As New System.Windows.Forms.Timer With {.Interval = 300}
    Private Value_CellUpdate As String

#End Region


#Region "Constructor"

    Public Sub New()
        InitializeComponent()
        OptionSelectionUpdatedCommand = New DelegateCommand(Of Object)(AddressOf OnOptionSelectionUpdated)
    End Sub

    ''' <summary>
    ''' Writes one cell per cycle, then stops the timer. RangeSource must be set before any input
    ''' can start the timer.
    ''' </summary>
    Private Sub Deploy_CellUpdate(sender As Object, e As EventArgs)
        RangeSource.Value = Value_CellUpdate
        Timer_CellUpdate.Stop()
    End Sub

#End Region


    ''' <summary>
    ''' RemoveHandler before AddHandler keeps exactly one Tick handler, even when the source is set
    ''' repeatedly.
    ''' </summary>
    Private Sub SetRangeSource(rngRange As Range)
        ''This sets the delegate to the CellUpdate.  I use this as the Timer_CellUpdate.Tick event *can't* have arguments attached to it in any way I can find easily.
        RemoveHandler Timer_CellUpdate.Tick, AddressOf Deploy_CellUpdate
        AddHandler Timer_CellUpdate.Tick, AddressOf Deploy_CellUpdate
        ''This sets up the code to not honor the IgnoreFocusOnUpdate boolean; i.e. initialize only to cell values and formulas.
        Dim ignoreFocusAtTime As Boolean = IgnoreFocusOnUpdate
        ' While this is False, tb_Input_TextChanged only queues a write when the box has focus.
        ' Refreshing the displayed value from the cell therefore does not write it back. The
        ' caller's setting is restored afterwards.
        IgnoreFocusOnUpdate = False
        SetRangeValue_FromRange(rngRange)
        SetRangeFormula_FromRange(rngRange)
        IgnoreFocusOnUpdate = ignoreFocusAtTime


    End Sub

    ''' <summary>
    ''' The value is written first. A real formula then overwrites it in the cell. An empty formula
    ''' or the placeholder leaves only the value.
    ''' </summary>
    Public Sub SetRangeValueAndFormula(rangeValue As String, rangeFormula As String)
        RangeSource.Value = rangeValue
        ' The value is already in the cell: showing it doesn't queue a write that would overwrite
        ' the formula below.
        Dim ignoreFocusAtTime As Boolean = Me.IgnoreFocusOnUpdate
        Me.IgnoreFocusOnUpdate = False
        Me.RangeValue = rangeValue
        Me.IgnoreFocusOnUpdate = ignoreFocusAtTime
        If Not String.IsNullOrEmpty(rangeFormula) AndAlso rangeFormula <> "<No formula.>" Then
            RangeSource.Formula = rangeFormula
            Me.RangeFormula = rangeFormula
        Else
            Me.RangeFormula = Nothing
        End If
    End Sub

    Private Sub SetSelectionOptions(newOptions As List(Of String))
        ' The collection is always replaced first, so a Nothing or empty list leaves the UI with
        ' no options.
        SelectionOptions = New ObservableCollection(Of SelectionOption)
        If newOptions Is Nothing OrElse newOptions.Count <= 0 Then
            Exit Sub
        End If
        Dim currentOptions As New List(Of String)
        If Not RangeSource Is Nothing AndAlso Not String.IsNullOrEmpty(RangeSource.Value) Then
            If ControlType = "MultiSelect" Then
                ' Split takes only the first character of MultiSelectOptionSeparator. The join in
                ' OnOptionSelectionUpdated uses the whole string.
                currentOptions = RangeSource.Value.ToString.Split(New Char() {Me.MultiSelectOptionSeparator}, StringSplitOptions.RemoveEmptyEntries).ToList
            ElseIf ControlType = "ComboSelect" OrElse ControlType = "ShapeSelect" OrElse ControlType = "RadioSelect" Then
                currentOptions.Add(RangeSource.Value.ToString)
            End If

        End If
        For Each opt In newOptions
            Dim singleOption As New SelectionOption With {
                .OptionName = opt,
                .IsSelected = currentOptions.Any(Function(o) o.ToUpper.Trim = opt.ToUpper.Trim),
                .IsEnabled = True
            }
            SelectionOptions.Add(singleOption)
        Next
        ' Setting SelectedItem raises Option_SelectionChanged. That clears RangeFormula and queues
        ' a write of the same option name back to the cell.
        If ControlType = "ComboSelect" OrElse ControlType = "ShapeSelect" Then
            Dim selected = SelectionOptions.FirstOrDefault(Function(x) x.IsSelected)
            If Not selected Is Nothing Then
                Me.cbOptions.SelectedItem = selected
            End If
        End If
    End Sub


#Region "User Changes"

    Private Sub tb_Input_TextChanged(sender As Object, e As TextChangedEventArgs) Handles tb_Input.TextChanged
        ' Only the text-style inputs write from the text box. Typed text replaces any formula, so
        ' the formula is cleared first.
        If (ControlType = "Text" Or ControlType = "NumberSelect" Or ControlType = "FileSelect") AndAlso (sender.IsFocused Or IgnoreFocusOnUpdate) Then
            RangeFormula = Nothing
            If ControlType = "NumberSelect" Then
                ' A non-numeric entry in NumberSelect queues an empty string, which clears the
                ' cell.
                Value_CellUpdate = If(IsNumeric(tb_Input.Text), tb_Input.Text, "")
            Else
                Value_CellUpdate = tb_Input.Text
            End If
            If Not Timer_CellUpdate.Enabled Then Timer_CellUpdate.Start()
            ''If we want to, update the callback.
            DirectCast(RangeControlUpdateCallback, Global_Functions.WorkbookMethod)?.Invoke()
        End If
    End Sub


    ''' - Whenever the Options are updated, change the Value within the BoundRange to the appropriate value.
    Private Sub Option_SelectionChanged(sender As Object, e As Windows.Controls.SelectionChangedEventArgs) Handles cbOptions.SelectionChanged
        Dim selectedKey As String = Nothing
        ' When the selection is cleared, no write is queued. The callbacks below still fire, with
        ' a Nothing key.
        If Not cbOptions.SelectedItem Is Nothing Then
            RangeFormula = Nothing

            selectedKey = CType(cbOptions.SelectedItem, SelectionOption).OptionName
            Value_CellUpdate = selectedKey
            If Not Timer_CellUpdate.Enabled Then Timer_CellUpdate.Start()
        End If

        ''If we want to, update the callback.
        DirectCast(SelectedOptionUpdateCallback, Global_Functions.SelectionUpdatedCallback)?.Invoke(selectedKey)
        DirectCast(RangeControlUpdateCallback, Global_Functions.WorkbookMethod)?.Invoke()
    End Sub


    Private Sub btn_FormulaVisibility_Click(sender As Object, e As RoutedEventArgs) Handles btn_FormulaVisibility.Click
        If grid_Formula.Visibility = Visibility.Collapsed Then
            grid_Formula.Visibility = Visibility.Visible
        Else
            grid_Formula.Visibility = Visibility.Collapsed
        End If
    End Sub

    Private Sub btn_EditCellRef_Click(sender As Object, e As RoutedEventArgs) Handles btn_EditCellRef.Click
        ' Type 8 asks Excel for a range reference. On cancel a non-Range value comes back, so
        ' nothing below runs.
        Dim InputCell As Object = Global_Assets.ThisApplication.InputBox("Select a range.  Or press F3 to insert a Name.", "Range Reference", Type:=8)
        If TypeOf (InputCell) Is Range Then
            Dim ignoreFocusAtTime As Boolean = Me.IgnoreFocusOnUpdate
            Me.IgnoreFocusOnUpdate = False
            SetRangeValue_FromRange(DirectCast(InputCell, Range))
            SetRangeFormula_FromInput(DirectCast(InputCell, Range))
            ' Unlike typed input, the picked reference is written to the cell immediately rather
            ' than through the timer.
            RangeSource.Formula = ReturnValue
            Me.IgnoreFocusOnUpdate = ignoreFocusAtTime
            DirectCast(RangeControlUpdateCallback, Global_Functions.WorkbookMethod)?.Invoke()
        End If
    End Sub

    Private Sub btn_Browse_Click(sender As Object, e As RoutedEventArgs) Handles btn_Browse.Click
        Using opfd As New System.Windows.Forms.OpenFileDialog
            opfd.InitialDirectory = Global_Functions.strWBExcelRootDir()
            opfd.Filter = "Image Files(*.bmp;*.jpg;*.jpeg;*.png)|*.bmp;*.jpg;*.jpeg;*.png|All files (*.*)|*.*"
            ' Index 1 selects the image filter; the filter index is 1-based.
            opfd.FilterIndex = 1
            opfd.RestoreDirectory = True
            If opfd.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                ' The focus is on this button, so the browsed path is written as a typed one is.
                ''Update Value/Formula...
                SetRangeValue_FromUser(opfd.FileName)
                RangeFormula = Nothing
            End If
        End Using
    End Sub

    ''' <summary>
    ''' A value the user steps to with the slider is written as a typed one is; one coerced into a
    ''' new range, or read from the cell, is not (the mouse is captured only while the user moves it).
    ''' </summary>
    Private Sub sldr_Number_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldr_Number.ValueChanged
        If sldr_Number.IsMouseCaptureWithin Then SetRangeValue_FromUser(e.NewValue)
    End Sub

    ''' <summary>
    ''' A value the user sets outside the text box is shown with IgnoreFocusOnUpdate on, so
    ''' tb_Input_TextChanged queues its write and records it, whatever has the focus.
    ''' </summary>
    Private Sub SetRangeValue_FromUser(value As String)
        Dim ignoreFocusAtTime As Boolean = Me.IgnoreFocusOnUpdate
        Me.IgnoreFocusOnUpdate = True
        Me.RangeValue = value
        Me.IgnoreFocusOnUpdate = ignoreFocusAtTime
    End Sub

    Private Sub btn_OpenSelectionPane_Click(sender As Object, e As RoutedEventArgs) Handles btn_OpenSelectionPane.Click
        Global_Assets.ThisApplication.CommandBars.ExecuteMso("SelectionPane")
    End Sub

    Private Shared Sub OnRangeSourceChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim r As ctrl_RangeReference = CType(d, ctrl_RangeReference)
        If Not r Is Nothing Then
            r.SetRangeSource(CType(e.NewValue, Range))
        End If

    End Sub


    Private Shared Sub OnOptionsChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim r As ctrl_RangeReference = CType(d, ctrl_RangeReference)
        If Not r Is Nothing Then
            r.SetSelectionOptions(CType(e.NewValue, List(Of String)))
        End If

    End Sub


    Private Sub OnOptionSelectionUpdated(state As Object)
        RangeFormula = Nothing
        ''Get the list of selected options then join them into a string so we can update the cell on OnTick.  (Avoids massive workbook recalcs and the UI freeze that often comes with it.)
        Value_CellUpdate = Join(SelectionOptions.Where(Function(x) x.IsSelected).Select(Function(opt) opt.OptionName).ToArray, Me.MultiSelectOptionSeparator)
        If Not Timer_CellUpdate.Enabled Then Timer_CellUpdate.Start()
        DirectCast(RangeControlUpdateCallback, Global_Functions.WorkbookMethod)?.Invoke()
    End Sub

    ''' <summary>
    ''' Nothing rebuilds the options from Options and the current cell value. Keys here match by
    ''' exact case, unlike the case-insensitive match in SetSelectionOptions. Control types other
    ''' than MultiSelect and ComboSelect are ignored.
    ''' </summary>
    Public Sub SetSelectedKeys(Optional ByVal keys As List(Of String) = Nothing)

        ''Supply no new value, reset based on the Options.
        If keys Is Nothing Then
            SetSelectionOptions(Options)
            Exit Sub
        End If


        If ControlType = "MultiSelect" Then
            For Each opt In SelectionOptions
                opt.IsSelected = keys.Contains(opt.OptionName)
            Next
            ' Always queues a write, even if the selection did not change.
            OnOptionSelectionUpdated(Nothing)
        ElseIf ControlType = "ComboSelect" Then
            Dim o = SelectionOptions.FirstOrDefault(Function(x) keys.Contains(x.OptionName))
            ' With no matching key, the current combo selection is kept.
            If Not o Is Nothing Then
                cbOptions.SelectedItem = o
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only MultiSelect is affected, and keys must not be Nothing. A disabled option keeps its
    ''' IsSelected state.
    ''' </summary>
    Public Sub SetDisabledKeys(keys As List(Of String))
        If ControlType = "MultiSelect" Then
            For Each opt In SelectionOptions
                opt.IsEnabled = Not keys.Contains(opt.OptionName)
            Next
        End If
    End Sub

#End Region

End Class
