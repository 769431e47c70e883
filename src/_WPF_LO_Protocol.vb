' Copies values between the rows of an Excel table (ListObject) and WPF controls whose element
' names match the table's column headers. Loading reads a row found by its "ID" value or by its
' row index, or fills a ListView or ListBox with one dynamic record per row. Writing back turns a
' control's state into a string and queues it in a dictionary keyed by cell. A 300 ms WinForms
' timer drains that dictionary into the cells. Initialize must be called once so that the timer's
' ticks run the flush.
Imports System.Dynamic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports Excel = Microsoft.Office.Interop.Excel


Module _WPF_LO_Protocol

#Region "FIELDS"
    ''' <summary>
    ''' Placeholder text shown in TextBox, TextBlock and ComboBox elements when no row matches the
    ''' requested ID.
    ''' </summary>
    Private Const TEXT_VALUE_NA As String = "--"
    ''' <summary>
    ''' Pending cell writes keyed by range. The comparer matches keys by their full address, so a
    ''' second edit to the same cell replaces the pending value instead of adding a second entry.
    ''' </summary>
    Private Queue_CellValues As New Dictionary(Of Excel.Range, String)(New MyRangeComparer)
    ''' <summary>
    ''' A Forms.Timer raises Tick through the UI message loop. With a 300 ms interval, edits queued
    ''' within that window are written together.
    ''' </summary>
    Private Timer_CellValues As New Forms.Timer With {.Interval = 300}
    ''' <summary>
    ''' Guards Initialize so the Tick handler is attached only once; a second handler would run the
    ''' flush twice per tick.
    ''' </summary>
    Private Property Initialized As Boolean = False
#End Region


#Region "INITIALIZATION"
    Public Sub Initialize()
        If Not Initialized Then : AddHandler Timer_CellValues.Tick, AddressOf Dump_CellValues : Initialized = True : End If
    End Sub
#End Region


#Region "UPDATE FROM LISTOBJECT TO WPF CONTROL"
    ''' <summary>
    ''' Finds the first row whose "ID" cell equals ID, then walks every column and pushes the cell
    ''' value into the element of the same name. Elements are disabled when no row was found. In
    ''' that case check boxes show checked and text elements show "--". If the table has no data
    ''' rows, a status bar message is shown and nothing is changed.
    ''' </summary>
    Public Sub load_WPF_from_ID(ByVal LO As Excel.ListObject, ID As Integer, ByVal wpfUserControl As Controls.UserControl)
        '' ONLY UPDATES FIRST LISTROW FOUND WITH MATCHIN ID
        If LO.DataBodyRange Is Nothing Then _
            : ThisApplication.StatusBar = "No data found to load into " & wpfUserControl.Name & "." _
            : Exit Sub : End If

        '' GET INDEX FOR Targeted LISTROW BY ID
        Dim TargetedListRow As Excel.ListRow = Nothing
        ' First throws when no row matches, and the lookup also fails when there is no "ID"
        ' column. Both errors are swallowed, so TargetedListRow stays Nothing and drives the "not
        ' found" branches below.
        Try : TargetedListRow = LO.ListRows.Cast(Of Excel.ListRow)().Where(Function(X) X.Range(, LO.ListColumns("ID").Index).value = ID).First : Catch ex As Exception : End Try

        '' UPDATE WPF
        For Each LC As Excel.ListColumn In LO.ListColumns
            ' Columns without an element of the same name in the control's namescope are skipped.
            Dim LinkedWPFElement As Object = wpfUserControl.FindName(LC.Name)
            If LinkedWPFElement Is Nothing Then : Else

                '' DELIMIT AVAILABLE INPUT SCENARIOS
                wpfUserControl.FindName(LC.Name).IsEnabled = TargetedListRow IsNot Nothing
                With LinkedWPFElement
                    '' GET DATA FROM WORKSHEET AND PUSH TO WPF ELEMENT
                    Select Case .GetType
                        ' When no row was found, Nothing is assigned, which leaves the radio
                        ' button in the null (indeterminate) state.
                        Case GetType(Controls.RadioButton) : DirectCast(LinkedWPFElement, Controls.RadioButton).IsChecked = If(TargetedListRow Is Nothing, Nothing, TargetedListRow.Range(, LC.Index).Value)
                        ' Select Case True idiom: the cases are tried in order and the first true
                        ' one wins. The row-is-Nothing test therefore runs before any case that
                        ' reads from the row.
                        Case GetType(Controls.CheckBox) : Dim ControlState = True
                            Select Case ControlState
                                Case Is = TargetedListRow Is Nothing : DirectCast(LinkedWPFElement, Controls.CheckBox).IsChecked = New Boolean?(True)
                                ' An empty cell maps to unchecked rather than to a null state.
                                Case Is = TargetedListRow.Range(, LC.Index).Value Is Nothing : DirectCast(LinkedWPFElement, System.Windows.Controls.CheckBox).IsChecked = New Boolean?(False)
                                Case Else : DirectCast(LinkedWPFElement, System.Windows.Controls.CheckBox).IsChecked = TargetedListRow.Range(, LC.Index).Value
                            End Select
                        Case GetType(Controls.TextBox) : Dim ControlState = True
                            Select Case ControlState
                                Case Is = TargetedListRow Is Nothing : DirectCast(LinkedWPFElement, System.Windows.Controls.TextBox).Text = TEXT_VALUE_NA
                                Case Is = TargetedListRow.Range(, LC.Index).Value Is Nothing : DirectCast(LinkedWPFElement, Controls.TextBox).Text = ""
                                ' Percent-formatted cells hold fractions, so a stored 0.25 is
                                ' shown as 25. The write-back methods divide by 100 to reverse
                                ' this.
                                Case Is = TargetedListRow.Range(, LC.Index).NumberFormat.contains("%") : DirectCast(LinkedWPFElement, Controls.TextBox).Text = TargetedListRow.Range(, LC.Index).Value * 100
                                Case Else : DirectCast(LinkedWPFElement, Controls.TextBox).Text = TargetedListRow.Range(, LC.Index).Value
                            End Select
                        ' TextBlock and ComboBox receive the raw cell value as text. For a
                        ' ComboBox this sets Text, not the selection.
                        Case GetType(TextBlock) : DirectCast(LinkedWPFElement, TextBlock).Text = If(TargetedListRow Is Nothing, TEXT_VALUE_NA, TargetedListRow.Range(, LC.Index).Value)
                        Case GetType(ComboBox) : DirectCast(LinkedWPFElement, ComboBox).Text = If(TargetedListRow Is Nothing, TEXT_VALUE_NA, TargetedListRow.Range(, LC.Index).Value)
                    End Select
                End With

            End If
        Next

    End Sub
    ''' <summary>
    ''' Same mapping as load_WPF_from_ID, but the row is taken by its ListRows index, which Excel
    ''' numbers from 1. Elements are not enabled or disabled here. There is no "not found" branch,
    ''' so an index outside the table raises an Excel error.
    ''' </summary>
    Public Sub load_WPF_from_ListRow(ByVal LO As Excel.ListObject, indexTargetListRow As Integer, ByVal wpfUserControl As Controls.UserControl)
        '' ONLY UPDATES FIRST LISTROW FOUND WITH MATCHIN ID
        If LO.DataBodyRange Is Nothing Then _
            : wbEvrinix.Application.StatusBar = "No data found to load into Action Pane " & wpfUserControl.Name & "." _
            : Exit Sub : End If


        '' UPDATE WPF
        For Each LC As Excel.ListColumn In LO.ListColumns
            Dim LinkedWPFElement As Object = wpfUserControl.FindName(LC.Name)
            If LinkedWPFElement Is Nothing Then : Else

                '' DELIMIT AVAILABLE INPUT SCENARIOS
                With LinkedWPFElement
                    '' GET DATA FROM WORKSHEET AND PUSH TO WPF ELEMENT
                    Select Case .GetType
                        Case GetType(Controls.RadioButton) : DirectCast(LinkedWPFElement, Controls.RadioButton).IsChecked = LO.ListRows(indexTargetListRow).Range(, LC.Index).value
                        Case GetType(Controls.CheckBox) : Dim ControlState = True
                            Select Case ControlState
                                ' An empty cell unchecks the box; any other value is assigned to
                                ' IsChecked through late binding.
                                Case Is = LO.ListRows(indexTargetListRow).Range(, LC.Index).value Is Nothing : DirectCast(LinkedWPFElement, Controls.CheckBox).IsChecked = New Boolean?(False)
                                Case Else : DirectCast(LinkedWPFElement, System.Windows.Controls.CheckBox).IsChecked = LO.ListRows(indexTargetListRow).Range(, LC.Index).value
                            End Select
                        Case GetType(Controls.TextBox) : Dim ControlState = True
                            Select Case ControlState
                                Case Is = LO.ListRows(indexTargetListRow).Range(, LC.Index).value Is Nothing : DirectCast(LinkedWPFElement, Controls.TextBox).Text = ""
                                ' Shows a percent cell as a whole number, for example 0.4 becomes
                                ' 40.
                                Case Is = LO.ListRows(indexTargetListRow).Range(, LC.Index).NumberFormat.contains("%") : DirectCast(LinkedWPFElement, Controls.TextBox).Text = LO.ListRows(indexTargetListRow).Range(, LC.Index).value * 100
                                Case Else : DirectCast(LinkedWPFElement, Controls.TextBox).Text = LO.ListRows(indexTargetListRow).Range(, LC.Index).value
                            End Select
                        Case GetType(Controls.TextBlock) : DirectCast(LinkedWPFElement, TextBlock).Text = LO.ListRows(indexTargetListRow).Range(, LC.Index).value
                        Case GetType(Controls.ComboBox) : DirectCast(LinkedWPFElement, ComboBox).Text = LO.ListRows(indexTargetListRow).Range(, LC.Index).value
                    End Select
                End With

            End If
        Next

    End Sub
    ''' <summary>
    ''' Builds one ExpandoObject per row with a member for every column, then shows only the
    ''' filtered columns. A column is shown when Inclusions is Nothing or contains its name, and
    ''' Exclusions is Nothing or does not contain it. Every record still carries all columns.
    ''' </summary>
    Public Sub populate_WPFList_from_ListObject(ByVal LO As Excel.ListObject, ByVal LV As ListView, Optional ByVal Inclusions As String() = Nothing, Optional ByVal Exclusions As String() = Nothing)
        '' HANDLE ListRows -- EACH DataRecord WILL NEED TO EB PROCESSED INDIVIDUALLY
        Dim RecordSet As New List(Of Object)
        For Each LR As Excel.ListRow In LO.ListRows
            Dim DataRecord As Object = New ExpandoObject
            For Each LC As Excel.ListColumn In LO.ListColumns
                ' CallByName with vbLet adds a member named after the column to the ExpandoObject.
                ' The member holds the cell's displayed Text, so number and date formatting appear
                ' exactly as in Excel.
                CallByName(DataRecord, LC.Name, vbLet, LR.Range(, LC.Index).text)
            Next
            RecordSet.Add(DataRecord)
        Next

        '' BUILD COLUMNS
        Dim GV_Columns As New GridView
        For Each LC As Excel.ListColumn In LO.ListColumns
            ' Each shown column binds to the record member of the same name and uses that name as
            ' its header.
            If (Inclusions Is Nothing OrElse Inclusions.Contains(LC.Name)) _
            AndAlso (Exclusions Is Nothing OrElse Not Exclusions.Contains(LC.Name)) _
            Then : Dim Column As New GridViewColumn _
                : Column.DisplayMemberBinding = New Binding(LC.Name) _
                : Column.Header = LC.Name _
                : GV_Columns.Columns.Add(Column) _
                : End If
        Next
        ' Assigning a new GridView replaces any columns from an earlier call.
        LV.View = GV_Columns

        '' SET DataSource TO TEMP LIST OBJECT
        LV.ItemsSource = RecordSet
    End Sub
    ''' <summary>
    ''' ListBox overload with the same records and filter. Each qualifying column overwrites
    ''' DisplayMemberPath, so the last qualifying column in table order is the one displayed. If no
    ''' column qualifies, DisplayMemberPath keeps its previous value.
    ''' </summary>
    Public Sub populate_WPFList_from_ListObject(ByVal LO As Excel.ListObject, ByVal LB As ListBox, Optional ByVal Inclusions As String() = Nothing, Optional ByVal Exclusions As String() = Nothing)
        '' HANDLE ListRows -- EACH DataRecord WILL NEED TO EB PROCESSED INDIVIDUALLY
        Dim RecordSet As New List(Of Object)
        For Each LR As Excel.ListRow In LO.ListRows
            Dim DataRecord As Object = New ExpandoObject
            For Each LC As Excel.ListColumn In LO.ListColumns
                CallByName(DataRecord, LC.Name, vbLet, LR.Range(, LC.Index).text)
            Next
            RecordSet.Add(DataRecord)
        Next

        '' BUILD COLUMNS
        Dim GV_Columns As New GridView
        For Each LC As Excel.ListColumn In LO.ListColumns
            ' With both filters Nothing, this loop ends with the table's last column as the
            ' display member.
            If (Inclusions Is Nothing OrElse Inclusions.Contains(LC.Name)) _
            AndAlso (Exclusions Is Nothing OrElse Not Exclusions.Contains(LC.Name)) _
            Then : LB.DisplayMemberPath = LC.Name _
                : End If
        Next

        '' SET DataSource TO TEMP LIST OBJECT
        LB.ItemsSource = RecordSet
    End Sub
#End Region


#Region "UPDATE FROM WPF CONTROL TO LISTOBJECT"
    ''' <summary>
    ''' Queues the sender's value for the cell in row indexTargetListRow, in the column named like
    ''' the sender. It also queues "Unsaved" into that row's Record_State cell and starts the flush
    ''' timer.
    ''' </summary>
    Public Sub update_ListObject_from_WPFElement(ByRef sender As Object, ByVal LO As Excel.ListObject, ByVal indexTargetListRow As Integer, Optional ByVal IgnoreFocus As Boolean = False, Optional ByVal FocusControl As Object = Nothing)
        Dim sw As New Stopwatch : sw.Start()
        ' Looking up a column name that does not exist throws. The catch turns this into a message
        ' box and leaves before anything is queued.
        Try : If LO.ListColumns(sender.name) Is Nothing Then
            End If
        Catch ex As Exception : MsgBox("Corresponding ListColumn not found.  Development required.", MsgBoxStyle.Information, sender.name) : Exit Sub : End Try

        '' QUEUE CHANGES
        Dim formatted As String = Nothing
        Select Case sender.GetType
            ' The checked state is stored as its string form, for example "True".
            Case GetType(Controls.RadioButton) : formatted = DirectCast(sender, Controls.RadioButton).IsChecked
            Case GetType(Controls.CheckBox) : formatted = DirectCast(sender, Controls.CheckBox).IsChecked
            ' Percent cells store text / 100, so "25" becomes 0.25. Empty or non-numeric text is
            ' queued as typed.
            Case GetType(Controls.TextBox) : formatted =
                    If(LO.ListRows(indexTargetListRow).Range(, LO.ListColumns(sender.name).Index).numberformat.contains("%") AndAlso IsNumeric(DirectCast(sender, Controls.TextBox).Text),
                    CDec(DirectCast(sender, Controls.TextBox).Text) / 100,
                    DirectCast(sender, Controls.TextBox).Text)
            Case GetType(TextBlock) : formatted = DirectCast(sender, TextBlock).Text
            ' With no selection, formatted stays Nothing and that is what gets queued. Otherwise a
            ' string item is used directly, and a ComboBoxItem gives its Content. Any other item
            ' is read through the property named by DisplayMemberPath.
            Case GetType(ComboBox) : If DirectCast(sender, System.Windows.Controls.ComboBox).SelectedIndex <> -1 Then
                    '' handles WPFcboBxType where ONLY STRINGS ARE PASSED -- BY DEV's CHOICE!!!
                    If sender.selecteditem.GetType Is GetType(String) Then : formatted = DirectCast(sender, Controls.ComboBox).SelectedItem
                    ElseIf sender.selecteditem.GetType Is GetType(ComboBoxItem) Then : formatted = DirectCast(sender, Controls.ComboBox).SelectedItem.content
                    Else : formatted = CallByName(sender.SelectedItem, sender.DisplayMemberPath, vbGet) : End If
                End If
            ' Unsupported control types only set a status bar message; nothing is queued and the
            ' timer is not started.
            Case Else : wbEvrinix.Application.StatusBar = "Unable to parse unsupported control type " & sender.GetType.ToString : Exit Sub
        End Select
        ' The dictionary indexer adds the entry, or replaces the pending value for the same
        ' address.
        Queue_CellValues(LO.ListRows(indexTargetListRow).Range(, LO.ListColumns(sender.name).Index)) = formatted

        '' FLAG RECORD AS UNSAVED
        Queue_CellValues(LO.ListColumns("Record_State").DataBodyRange(indexTargetListRow)) = "Unsaved"
        ' The timer is started only when it is stopped, so an existing countdown is not reset. The
        ' flush runs about 300 ms after the first edit of a batch.
        If Not Timer_CellValues.Enabled Then : Timer_CellValues.Start() : End If

    End Sub
    ''' <summary>
    ''' Same conversion as update_ListObject_from_WPFElement, but it writes to the given range. No
    ''' column lookup or Record_State flag is involved.
    ''' </summary>
    Public Sub update_Cell_from_WPFElement(ByRef sender As Object, ByVal R As Excel.Range, Optional ByVal IgnoreFocus As Boolean = False, Optional ByVal FocusControl As Object = Nothing)
        '' QUEUE CHANGES
        Dim formatted As String = Nothing
        Select Case sender.GetType
            Case GetType(Controls.RadioButton) : formatted = DirectCast(sender, Controls.RadioButton).IsChecked
            Case GetType(Controls.CheckBox) : formatted = DirectCast(sender, Controls.CheckBox).IsChecked
            Case GetType(Controls.TextBox) : formatted =
                    If(R.NumberFormat.contains("%") AndAlso IsNumeric(DirectCast(sender, Controls.TextBox).Text),
                    CDec(DirectCast(sender, Controls.TextBox).Text) / 100,
                    DirectCast(sender, Controls.TextBox).Text)
            Case GetType(TextBlock) : formatted = DirectCast(sender, TextBlock).Text
            Case GetType(ComboBox) : If DirectCast(sender, System.Windows.Controls.ComboBox).SelectedIndex <> -1 Then
                    '' handles WPFcboBxType where ONLY STRINGS ARE PASSED -- BY DEV's CHOICE!!!
                    If sender.selecteditem.GetType Is GetType(String) Then : formatted = DirectCast(sender, Controls.ComboBox).SelectedItem
                    ElseIf sender.selecteditem.GetType Is GetType(ComboBoxItem) Then : formatted = DirectCast(sender, Controls.ComboBox).SelectedItem.content
                    Else : formatted = CallByName(sender.SelectedItem, sender.DisplayMemberPath, vbGet) : End If
                End If
            Case Else : wbEvrinix.Application.StatusBar = "Unable to parse unsupported control type " & sender.GetType.ToString : Exit Sub
        End Select
        Queue_CellValues(R) = formatted

        '' START TIMER
        If Not Timer_CellValues.Enabled Then : Timer_CellValues.Start() : End If

    End Sub
    ''' <summary>
    ''' Tick handler: writes every pending value to its cell, starting from the last key, and
    ''' removes each entry as it goes. When the dictionary is empty it stops the timer, so the next
    ''' queued edit starts a new batch.
    ''' </summary>
    Private Sub Dump_CellValues()
        Dim cell As Excel.Range
        Do Until Queue_CellValues.Count = 0
            '' Dump Value
            cell = Queue_CellValues.Keys.Last
            cell.Value = Queue_CellValues(cell)
            Queue_CellValues.Keys.Last.Value = Queue_CellValues.Values.Last

            '' Release to Next
            Queue_CellValues.Remove(cell)
        Loop
        Timer_CellValues.Stop()
    End Sub
    ''' <summary>
    ''' Treats two Range objects as the same key when they point to the same cells, even if they are
    ''' different COM wrappers.
    ''' </summary>
    Private Class MyRangeComparer : Implements IEqualityComparer(Of Excel.Range)

        Public Overloads Function Equals(ByVal x As Excel.Range,
                         ByVal y As Excel.Range) As Boolean _
                     Implements IEqualityComparer(Of Excel.Range).Equals
            ' The external argument True yields a workbook- and sheet-qualified address. The same
            ' A1 address on different sheets therefore counts as different keys.
            If x.Address(Type.Missing, Type.Missing, Excel.XlReferenceStyle.xlA1, True, Type.Missing) _
                = y.Address(Type.Missing, Type.Missing, Excel.XlReferenceStyle.xlA1, True, Type.Missing) _
                    Then
                Return True
            Else
                Return False
            End If

        End Function
        Public Overloads Function GetHashCode(ByVal obj As Excel.Range) _
            As Integer Implements IEqualityComparer(Of Excel.Range).GetHashCode

            ' Equal addresses imply equal cell counts, so this hash agrees with Equals.
            ' Single-cell keys all hash alike and are told apart only by Equals.
            Return obj.Count.GetHashCode()
        End Function
    End Class
#End Region

End Module
