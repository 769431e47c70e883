' Drives a WPF dialog that links Word content controls, called Tags, to action rows kept in an
' Excel worksheet. On the Word side it lists the open documents and the controls in every story of
' the active one. It also wraps the current selection, or each confirmed repeat of it, in a new
' locked rich-text control, and renames or removes the control holding the cursor. On the Excel
' side it reads the rows below the aTagID header into lstActions and writes new or edited rows
' back. The Word connection WApp is built only when keyboard focus enters the window from outside,
' so most Word-facing routines return quietly while it is missing. Both constructors show the
' window modally, so all work happens inside New, where intEditingRow is fixed and later decides
' whether saving appends a row or overwrites one.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Partial Public Class win_TagActionMgmt
    ''' <summary>
    ''' Word connection, rebuilt on every focus arrival from outside the window; the Unloaded
    ''' handler releases its App.
    ''' </summary>
    Dim WApp As WordApp
    Private Structure ActionDescription
        Dim Action As String
        Dim Description As String
        Dim Validity As String
    End Structure
    ''' <summary>
    ''' 0 means a new action is being defined; any other value is the worksheet row loaded by
    ''' New(intRow), which CreateAction then overwrites instead of appending.
    ''' </summary>
    Dim intEditingRow As Integer = 0

#Region "Collection and Dictionary"
    ''' <summary>
    ''' Content controls gathered by UpdateListOfTags; filters are set on viewTags, so this
    ''' collection itself always holds every listed control.
    ''' </summary>
    Private Property lstTags As New ObjectModel.ObservableCollection(Of Word.ContentControl)
    ''' <summary>
    ''' Property initializers run in declaration order, so lstTags already exists when this view is
    ''' built over it.
    ''' </summary>
    Public Property viewTags() As New ListCollectionView(lstTags)
    ''' <summary>
    ''' Actions read from the worksheet; FilterTagsWithoutActions checks Tag titles against this
    ''' list.
    ''' </summary>
    Private Property lstActions As New ObjectModel.ObservableCollection(Of Action)
    Public Property viewActions() As New ListCollectionView(lstActions)
    ''' <summary>
    ''' Key is the action type offered in cb_Action; value(0) is the description shown in
    ''' tbActionDescription and value(1) states what the Detail must contain, shown in the tooltip.
    ''' </summary>
    Public Property dicActionTypes() As New Dictionary(Of String, String()) From {
        {"Text", {"Populates the Tag with text.  This is the most common Tag Action.", "Any text."}},
        {"Font Size", {"Sets the font size of all text within the Tag.", "A whole number."}},
        {"Bold", {"Sets whether all text in the Tag is bold.", "Yes/No or On/Off."}},
        {"Italic", {"Sets whether all text in the Tag is italicized.", "Yes/No or On/Off."}},
        {"Underline", {"Sets whether all text in the Tag is underlined.", "Yes/No or On/Off."}},
        {"Strikethrough", {"Sets whether all text in the Tag is crossed out.", "Yes/No or On/Off."}},
        {"Highlight", {"Highlights all text content.", "The name of color in the ""WdColorIndex enumeration"" (search any browser for this term)."}},
        {"Style", {"Sets the style of all text in the Tag.  Uses styles native to the Word document.", "An exact match to a Style found in the template being populated."}},
        {"Range Image", {"Populates the Tag with a snapshot of a cell range (one or more cells).", "A reference to a range of cells."}},
        {"File Image", {"Populates the Tag with an image stored in a file.", "A complete path to an image file."}},
        {"Chart", {"Populates the Tag with an image of a chart.", "An exact name of a chart in this Workbook.  When in Excel, use Alt+F10 to manage chart names."}},
        {"Shape", {"Populates the Tag with an image of a shape.", "An exact name of an image or shape in this Workbook.  When in Excel, use Alt+F10 to manage image and shape names."}},
        {"Table", {"Populates the Tag with a table.  Formatting may vary with the Word document's styling.", "A reference to a range of cells.."}},
        {"List", {"Populates the Tag with a list from a range of cells.  Formatting may vary with the Word document's styling.", "A reference to a range of cells in one column or row."}},
        {"Document Content", {"Populates the Tag with all content from another Word document.  Tags in that document are also populated.", "A Title of a registered File, or the complete path to a Word document."}},
        {"Backspace", {"Removes the Tag contents.", """TRUE"""}},
        {"Backspace IfEmpty", {"Removes the Tag contents if it's empty.  This is useful for dynamically removing the space dedicated to an unpopulated Tag.", """TRUE"""}}
    }
#End Region

    ''' <summary>
    ''' DataContext is the window itself so bindings can reach the views and the dictionary;
    ''' ShowDialog blocks inside the constructor until the window closes.
    ''' </summary>
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        intEditingRow = 0
        Me.Topmost = True
        Me.DataContext = Me
        Me.ShowDialog()
    End Sub
    Sub New(intRow As Integer)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Me
        btnRegisterAction.Content = "_Update"
        MainTabControl.SelectedIndex = 3
        intEditingRow = intRow
        ' Selects the edited row in Excel so the row being changed is visible there.
        CType(wsTagActions.Rows(intEditingRow), Excel.Range).EntireRow.Select()
        Dim Action_Edit As New Action(intEditingRow)
        Try
            ' Matches the stored action type case-insensitively, so "font size" selects "Font
            ' Size"; if no key matches, First throws and the catch leaves cb_Action unselected.
            cb_Action.SelectedItem = Me.dicActionTypes.Where(Function(KVP As KeyValuePair(Of String, String()))
                                                                 Return KVP.Key.ToUpper = Action_Edit.ActionType.ToUpper
                                                             End Function).First
        Catch ex As Exception
        End Try
        ' Formula is read rather than the value, so a formula detail reappears as a formula for
        ' editing.
        tbDetail.Text = Action_Edit.DetailRange.Formula
        cb_ActionTagID.Text = Action_Edit.TagID
        Me.ShowDialog()
    End Sub

#Region "Tag/Content Related Code"
    Property lstOpenDocuments As New ObjectModel.ObservableCollection(Of String)
    Private Sub TargetActiveDocument()
        ' WApp stays Nothing until focus first arrives from outside (WindowRegainedFocus).
        If IsNothing(WApp) OrElse IsNothing(WApp.App) OrElse IsNothing(WApp.ActiveDocument) Then Exit Sub
        ' Only acts when Word's active document differs from the one named in the combo box.
        If Not WApp.ActiveDocument Is Nothing AndAlso Not WApp.ActiveDocument.Name = cb_TargetDocument.Text Then
            Try
                ' An empty list is sent to the catch so it gets filled from Word, which also
                ' selects the active document.
                If lstOpenDocuments.Count = 0 Then Throw New Exception
                ' Setting SelectedItem raises SelectionChanged while the handler is attached,
                ' which activates that document and refreshes the tag list.
                cb_TargetDocument.SelectedItem = WApp.ActiveDocument.Name
            Catch ex As Exception
                UpdateListOfDocuments()
            End Try
        End If
    End Sub
    Private Sub UpdateListOfDocuments()
        If IsNothing(WApp) OrElse IsNothing(WApp.App) Then Exit Sub
        ' The handler is detached while the list is rebuilt so that clearing it and reselecting do
        ' not activate documents or reload tags; it is reattached at the end.
        RemoveHandler cb_TargetDocument.SelectionChanged, AddressOf cb_TargetDocument_SelectionChanged
        lstOpenDocuments.Clear()
        For Each wd As Word.Document In WApp.App.Documents
            lstOpenDocuments.Add(wd.Name)
        Next
        If Not WApp.ActiveDocument Is Nothing Then cb_TargetDocument.SelectedItem = WApp.ActiveDocument.Name
        AddHandler cb_TargetDocument.SelectionChanged, AddressOf cb_TargetDocument_SelectionChanged
    End Sub
    Private Sub cb_TargetDocument_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If cb_TargetDocument.SelectedItem Is Nothing Then Exit Sub
        ' First throws if no open document has the selected name.
        WApp.App.Documents.OfType(Of Word.Document).First(Function(D) D.Name = cb_TargetDocument.SelectedItem).Activate()
        UpdateListOfTags()
    End Sub
    Private Sub cb_Action_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb_Action.SelectionChanged
        ' SelectedItem is a KeyValuePair from dicActionTypes, read late-bound.
        tbActionDescription.Text = cb_Action.SelectedItem.value(0)
        Info_ActionDetail.ToolTip = "For a " & cb_Action.SelectedItem.key & " action, the Detail must be: " & vbCr & vbCr & cb_Action.SelectedItem.value(1)
    End Sub
    Private Sub TabItem_TagContent_Selected(sender As Object, e As RoutedEventArgs)
        TargetActiveDocument()
        UpdateListOfTags()
        ' Queued at Input priority so the actions are reread after the current handler returns
        ' rather than during tab selection.
        Dispatcher.InvokeAsync(AddressOf UpdateListOfActions, System.Windows.Threading.DispatcherPriority.Input)
        ' Brings Word forward, since tagging acts on its current selection.
        If Not WApp Is Nothing AndAlso Not WApp.App Is Nothing Then WApp.App.Activate()
    End Sub
    Private Sub TabItem_DefineAction_Selected(sender As Object, e As RoutedEventArgs)
        UpdateListOfTags()
        Dispatcher.InvokeAsync(AddressOf UpdateListOfActions, System.Windows.Threading.DispatcherPriority.Input)
        wbEvrinix.Activate()
    End Sub
    Private Sub cb_TargetDocument_DropDownOpened(sender As Object, e As EventArgs) Handles cb_TargetDocument.DropDownOpened
        Dispatcher.InvokeAsync(AddressOf UpdateListOfDocuments, System.Windows.Threading.DispatcherPriority.Input)
    End Sub
    Private Sub Template_Tagging_Unloaded(sender As Object, e As RoutedEventArgs) Handles MyClass.Unloaded
        Try
            ' Drops every runtime-callable-wrapper reference to Word's application object;
            ' failures, such as WApp never having been built, are swallowed.
            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(WApp.App)
            System.Runtime.InteropServices.Marshal.CleanupUnusedObjectsInCurrentContext()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub lbTagsForContent_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbTagsForContent.SelectionChanged
        ' Any new list selection collapses the rename/delete panel and restores the tagging grid.
        If Not lbTagsForContent.SelectedItem Is Nothing Then ToggleTagEditingVisibility(False)
    End Sub
    Private Sub btnTagContent_Click(sender As Object, e As RoutedEventArgs) Handles btnTagContent.Click
        TagContent()
    End Sub
    Private Sub btnTagSimilarContent_Click(sender As Object, e As RoutedEventArgs) Handles btnTagSimilarContent.Click
        TagSimilarContent()
    End Sub
    Private Sub WindowRegainedFocus(sender As Object, e As Input.KeyboardFocusChangedEventArgs) Handles MyClass.GotKeyboardFocus
        ' OldFocus is Nothing only when focus arrives from outside the window; moves between
        ' controls inside it are ignored here.
        If Not e.OldFocus Is Nothing Then Exit Sub
        WApp = New WordApp(False, True)
        If MainTabControl.SelectedItem Is Tab_TagContent Then
            TargetActiveDocument()
            DisplaySelectedContent()
        End If
    End Sub
    Private Sub UpdateListOfTags()
        If IsNothing(WApp) OrElse IsNothing(WApp.App) Then Exit Sub
        If IsNothing(WApp.ActiveDocument) Then Exit Sub
        CheckCompatibility(WApp.App.ActiveDocument)

        lstTags.Clear()
        ' Every story range is walked, so controls outside the main text story are collected too.
        For Each storyRange As Word.Range In WApp.ActiveDocument.StoryRanges
            For Each bcc As Word.ContentControl In storyRange.ContentControls
                ' A control is listed if it has either a Title or a Tag; controls with neither are
                ' skipped.
                If bcc.Title Is Nothing AndAlso bcc.Tag Is Nothing Then Continue For
                lstTags.Add(bcc)
            Next
        Next
    End Sub
    Private Sub UpdateListOfActions()
        Dim rgeTagActions As Excel.Range = wsTagActions.Range("aTagID").CurrentRegion
        ' Drops the header row: a region of 5 rows becomes 4 rows starting one row lower. With
        ' only the header present, Max still keeps one row, the empty one below it.
        rgeTagActions = rgeTagActions.Resize(Math.Max(rgeTagActions.Rows.Count - 1, 1)).Offset(1, 0)
        lstActions.Clear()
        For Each rge As Excel.Range In rgeTagActions.Rows
            ' Each field is the cell where that header's column crosses the row; Tag ID and type
            ' use displayed text, while the detail is passed as a range.
            lstActions.Add(New Action(CStr(ThisApplication.Intersect(wsTagActions.Range("aTagID").EntireColumn, rge).Text),
                                CStr(ThisApplication.Intersect(wsTagActions.Range("aActionType").EntireColumn, rge).Text),
                                ThisApplication.Intersect(wsTagActions.Range("aDetail").EntireColumn, rge)))
        Next
    End Sub
    Private Sub TagContent()
        If IsNothing(WApp) OrElse IsNothing(WApp.App) OrElse IsNothing(WApp.ActiveDocument) Then Exit Sub
        ' Refuses when the selection is already inside a content control, so Tags are never
        ' nested.
        If WApp.App.Selection.Information(WdInformation.wdInContentControl) Then Exit Sub
        Dim bccNewTag As Word.ContentControl = WApp.ActiveDocument.ContentControls.Add(Word.WdContentControlType.wdContentControlRichText, WApp.App.Selection)
        If IsNothing(bccNewTag) Then
            MsgBox("Error creating new Tag " & cb_TagsForContent.Text & ".", MsgBoxStyle.Critical)
        Else
            ' Title comes from the combo text, and the fixed Tag value marks the control as one
            ' created here.
            bccNewTag.Title = cb_TagsForContent.Text
            bccNewTag.Tag = "Docmo"
            ' Locking blocks deleting the control from Word; btnTagDelete clears this lock before
            ' removing it.
            bccNewTag.LockContentControl = True
            ' Packs the colour as R + G·256 + B·65536; for example R 10, G 20, B 30 gives 10 +
            ' 5120 + 1966080 = 1971210.
            bccNewTag.Color = colorEvrinix.R + (colorEvrinix.G * 256) + (colorEvrinix.B * 65536)
            bccNewTag.SetPlaceholderText(, , "Docmo content.")
            ' Deferred so the tag list is reloaded after this routine finishes.
            Dispatcher.InvokeAsync(Sub() UpdateListOfTags())
        End If
    End Sub
    Private Sub CreateAction()
        Try
            Dim intTargetRow As Integer
            If intEditingRow = 0 Then
                ' Appends just below the current region: with aTagID in row 3 and a 4-row region
                ' starting there, the new row is 7.
                intTargetRow = wsTagActions.Range("aTagID").Row + wsTagActions.Range("aTagID").CurrentRegion.Rows.Count
            Else
                intTargetRow = intEditingRow
            End If
            wsTagActions.Cells(intTargetRow, wsTagActions.Range("aTagID").Column).value = cb_ActionTagID.Text
            wsTagActions.Cells(intTargetRow, wsTagActions.Range("aDetail").Column).value = tbDetail.Text
            wsTagActions.Cells(intTargetRow, wsTagActions.Range("aActionType").Column).value = cb_Action.Text
            ThisApplication.ScreenUpdating = True
            ' An updated row is already listed, so the list is read again instead of growing.
            If intEditingRow = 0 Then lstActions.Add(New Action(intTargetRow)) Else UpdateListOfActions()
            wsTagActions.Rows(intTargetRow).select()
        Catch ex As Exception
            ' Any failure writing the sheet is reported in full, and nothing is rolled back.
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Cannot Proceed")
        End Try
    End Sub
    Private Sub TagSimilarContent()
        If IsNothing(WApp) OrElse IsNothing(WApp.App) OrElse IsNothing(WApp.ActiveDocument) Then Exit Sub
        ' Trim removes surrounding spaces and paragraph marks so the bare word is searched.
        Dim strContent As String = WApp.App.Selection.Text.Trim
        ' None means the "other occurrences" question has not been asked yet; once any answer is
        ' stored, it never returns to None, so that question comes up at most once per call.
        Dim mbResponse As MessageBoxResult = MessageBoxResult.None
        For Each storyRange As Word.Range In WApp.ActiveDocument.StoryRanges
            With storyRange.Find
                .MatchWholeWord = True
                .MatchCase = False
                .Text = strContent

SearchIterator:
                ' On success Execute redefines storyRange as the match, and later calls continue
                ' forward; the loop ends when this story has no more matches.
                While .Execute()
                    ' Occurrences already inside a content control are passed over without asking.
                    If Not storyRange.Information(WdInformation.wdInContentControl) Then
                        ' Selecting the match and activating Word shows it to the user and makes
                        ' it the Selection that TagContent wraps.
                        storyRange.Select()
                        WApp.App.Activate()
                        If mbResponse = MessageBoxResult.None Then
                            ' MsgBox returns MsgBoxResult; comparing it with MessageBoxResult
                            ' works because both use Yes 6, No 7 and Cancel 2.
                            mbResponse = MsgBox("Tag other occurrences of " & strContent & " in this document?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Tag Other Occurrences?")
                            ' No to the first question ends the search before any occurrence
                            ' is offered.
                            If mbResponse = MessageBoxResult.No Then Exit Sub
                        End If
                        ' Answering No leaves this occurrence untagged and the search continues.
                        mbResponse = MsgBox("Tag this occurrence?", MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, "Tag?")
                        If mbResponse = MessageBoxResult.Yes Then
                            TagContent()
                            ' Collapsing to the end moves the search past the newly tagged text.
                            storyRange.Collapse(WdCollapseDirection.wdCollapseEnd)
                            ' Re-enters the While loop to search for the next occurrence.
                            GoTo SearchIterator
                        ElseIf mbResponse = MessageBoxResult.Cancel Then
                            Exit Sub
                        End If
                    End If
                End While
            End With
        Next
    End Sub
#Region "Target Positions for Related Settings"
    Private Sub DisplaySelectedContent()
        If IsNothing(WApp.App) OrElse IsNothing(WApp.ActiveDocument) Then Exit Sub
        With WApp.App.Selection
            ' Only a normal text selection, an insertion point or an inline shape is described;
            ' any other selection type is reported as invalid.
            If Not .Type = WdSelectionType.wdSelectionNormal And _
                    Not .Type = WdSelectionType.wdSelectionIP And _
                    Not .Type = WdSelectionType.wdSelectionInlineShape Then
                Target_Content_Position.Text = ""
                Target_Content.Text = "Invalid selection."
            ' A cursor with no extent, say at 10 in a 200-character story, shows "Position: 10 of
            ' 200." and "Cursor position 10."
            ElseIf .End = .Start Then
                Target_Content_Position.Text = "Position: " & .Start & " of " & .StoryLength & "."
                Target_Content.Text = "Cursor position " & .Start & "."
            Else
                Target_Content_Position.Text = "Position: " & .Start & "-" & .End & " of " & .StoryLength & "."
                Target_Content.Text = """" & .Text & """"
            End If
        End With
    End Sub
#End Region
    Private Sub rbC_ShowTagsWithAction_Checked(sender As Object, e As RoutedEventArgs) Handles rbC_ShowTagsWithAction.Checked
        'Lists every Tag that has an Action set.
        UpdateListOfActions()
        ' In this mode both the list and the combo box show the worksheet actions instead of the
        ' document's controls.
        lbTagsForContent.ItemsSource = viewActions
        cb_TagsForContent.ItemsSource = viewActions
    End Sub
    Private Sub rbC_ShowTagsInDocument_Checked(sender As Object, e As RoutedEventArgs) Handles rbC_ShowTagsInDocument.Checked
        'Lists every Tag in the document.
        UpdateListOfTags()
        lbTagsForContent.ItemsSource = viewTags
        cb_TagsForContent.ItemsSource = viewTags
    End Sub
    Private Sub rbA_ShowTagsWithoutAction_Checked(sender As Object, e As RoutedEventArgs) Handles rbA_ShowTagsWithoutAction.Checked
        'Updates the list: giving only those Tags that do not have an Action set.
        UpdateListOfActions()
        ' Actions are reread first so the filter tests against the current sheet; assigning Filter
        ' makes the view re-evaluate every item.
        viewTags.Filter = AddressOf Me.FilterTagsWithoutActions
    End Sub
    Private Sub rbA_ShowTagsInDocument_Checked(sender As Object, e As RoutedEventArgs) Handles rbA_ShowTagsInDocument.Checked
        ' Clearing the filter shows every collected control again.
        viewTags.Filter = Nothing
    End Sub
    Public Function FilterTagsWithoutActions(sender As Word.ContentControl) As Boolean
        ' A control is kept only if no action's TagID equals its Title; the Tag property plays no
        ' part.
        Return Not lstActions.Any(Function(T As Action)
                                      Return T.TagID = sender.Title
                                  End Function)
    End Function
    Private Sub btnRegisterAction_Click(sender As Object, e As RoutedEventArgs) Handles btnRegisterAction.Click
        CreateAction()
    End Sub
    Private Sub btn_Build_Formula(sender As Object, e As RoutedEventArgs)
        ' Dropped from topmost so Excel's input box is not hidden behind this window.
        Me.Topmost = False
        Dim strFormula As String = ThisApplication.InputBox("Build formulas here or directly within Excel." & vbCr & vbCr _
                                                            & "Press [F3] to show a list of Names in this Workbook.",
                                                            "Select or type a cell reference or formula.",
                                                            "=", Type:=0)
        ' Excel's InputBox returns False on cancel, which arrives here as the text "False", and
        ' tbDetail is left unchanged.
        If strFormula = "False" Then Exit Sub
        tbDetail.Text = strFormula
    End Sub
    Private Sub ToggleTagEditingVisibility(boolShow As Boolean)
        If boolShow Then
            gridRenameDelete.Visibility = Visibility.Visible
            tbTagRename.Focus()
            tbTagRename.SelectAll()
            ' Makes Enter trigger the rename while the panel is open.
            btnTagRename.IsDefault = True
            gridTagContent.Visibility = Visibility.Collapsed
            ' Reads the title late-bound from the selected list item, so an item must be selected.
            tbTagRename.Text = lbTagsForContent.SelectedItem.title
        Else
            btnTagRename.IsDefault = False
            gridRenameDelete.Visibility = Visibility.Collapsed
            gridTagContent.Visibility = Visibility.Visible
        End If
    End Sub
    Private Sub btnTagRename_Click(sender As Object, e As RoutedEventArgs) Handles btnTagRename.Click 'Renames the Tag.
        ' Acts on the control that holds Word's cursor, not on the item chosen in the list.
        If IsNothing(WApp.App) OrElse IsNothing(WApp.ActiveDocument) Then Exit Sub
        If Not WApp.App.Selection.Information(WdInformation.wdInContentControl) Then Exit Sub
        If Not WApp.App.Selection.ParentContentControl Is Nothing Then WApp.App.Selection.ParentContentControl.Title = tbTagRename.Text
        Dispatcher.InvokeAsync(Sub() UpdateListOfTags())
        ToggleTagEditingVisibility(False)
    End Sub
    Private Sub btnTagDelete_Click(sender As Object, e As RoutedEventArgs) Handles btnTagDelete.Click 'Deletes the Tag, keeping the contents.
        If IsNothing(WApp.App) OrElse IsNothing(WApp.ActiveDocument) Then Exit Sub
        If Not WApp.App.Selection.Information(WdInformation.wdInContentControl) Then Exit Sub
        If Not WApp.App.Selection.ParentContentControl Is Nothing Then
            ' Both locks must be cleared, since TagContent sets LockContentControl; Delete(False)
            ' then removes the control but keeps its contents.
            WApp.App.Selection.ParentContentControl.LockContentControl = False
            WApp.App.Selection.ParentContentControl.LockContents = False
            WApp.App.Selection.ParentContentControl.Delete(False)
        End If
        Dispatcher.InvokeAsync(Sub() UpdateListOfTags())
        ToggleTagEditingVisibility(False)
    End Sub
#End Region

    ''' <summary>
    ''' TagContent takes the new title from cb_TagsForContent's text, not from the clicked item.
    ''' </summary>
    Private Sub lbTagsForContent_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles lbTagsForContent.MouseDoubleClick
        If Not lbTagsForContent.SelectedItem Is Nothing Then
            TagContent()
        End If
    End Sub
End Class
