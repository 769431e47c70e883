' Edits one worksheet row that describes a file: its location, title, file and folder naming
' conventions, family, requirement, output formats and action. PointToSelection binds each range
' control to a cell of the chosen row, loads the UI, and snapshots the row into OriginalState with
' change tracking switched off. Picking a file from the dialog, the opened-files list or a new
' Word document goes through ChooseFile, which sets the location and fills defaults from the
' extension, and then OnUIUpdated reports the change to the rollback manager. The manager is given
' RestoreOriginalState and RestoreModifiedState as delegates; the first saves the current row into
' ModifiedState before reverting, so the second can put it back. The control is its own
' DataContext, so each computed property raises PropertyChanged by hand.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Public Class uc_FileManagement
    Inherits UserControl
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Snapshot of one row's editing: the row's FileItem, which also holds the range formulas, plus
    ''' the relative-to-root checkbox and the opened-files selection index. Assigning the structure
    ''' copies these three fields, but the FileItem it points to is shared.
    ''' </summary>
    Private Structure FileManagementState
        Property FileItem As FileItem
        Property RelativeToRoot As Boolean
        Property FileSelectionIndex As Integer
    End Structure
    ''' <summary>
    ''' Worksheet row being edited. It stays 0 until PointToSelection runs, and the FileLocation
    ''' setter writes to the sheet only when it is above 0.
    ''' </summary>
    Private intEditingRow As Integer
    Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged


    ''' <summary>
    ''' Example: an ActualWidth of 400 gives 400 * 2 - 60 = 740.
    ''' </summary>
    Public ReadOnly Property uc_ActualWidthDoubled As Double
        Get
            Return Me.ActualWidth * 2 - 60
        End Get
    End Property

    Public ReadOnly Property Half_ActualHeight As Double
        Get
            Return Me.ActualHeight / 2
        End Get
    End Property
    Public ReadOnly Property Half_ActualWidth As Double
        Get
            Return Me.ActualWidth / 2
        End Get
    End Property
    ''' <summary>
    ''' Bindings on these computed properties are not told when ActualWidth or ActualHeight change,
    ''' so they are raised here. The half sizes are raised on every resize, the doubled width only
    ''' when the width changed.
    ''' </summary>
    Private Sub uc_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualWidth"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualHeight"))

        If e.WidthChanged Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("uc_ActualWidthDoubled"))

        End If
    End Sub

    ''' <summary>
    ''' In VB, comparing a string with Nothing using = treats Nothing as "", so an empty location
    ''' also collapses the details panel.
    ''' </summary>
    Public ReadOnly Property FileDetails_Visibility As Visibility
        Get
            If _FileLocation = Nothing Then
                Return Visibility.Collapsed
            Else
                Return Visibility.Visible
            End If
        End Get
    End Property
    ''' <summary>
    ''' The chooser shows when no location is set, or when the user revealed it with
    ''' btn_ShowChooseFile.
    ''' </summary>
    Public ReadOnly Property ChooseFile_Visibility As Visibility
        Get
            If _FileLocation = Nothing Or ChooseFile_ManuallyRevealed = True Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

    ''' <summary>
    ''' Set by btn_ShowChooseFile_Click and cleared by PointToSelection. Setting it raises nothing,
    ''' so those callers raise ChooseFile_Visibility themselves.
    ''' </summary>
    Public Property ChooseFile_ManuallyRevealed As Boolean = False
    Private ModifiedState As FileManagementState
    ''' <summary>
    ''' CurateOpenedFiles replaces this with a new instance, which bindings learn about only through
    ''' the PropertyChanged it raises.
    ''' </summary>
    Public Property lstOpenedFiles As New ObservableCollection(Of Opened_File)

    'Custom types
    Private OriginalState As FileManagementState

    'Module-level vars
    Dim dicFileActionTypes As New Dictionary(Of String, String) From {
        {"Template", "Most common selection.  Dynamically fill and format Tagged contents. Save As according to naming conventions."},
        {"Asset", "For content within a Template.  Use with Actions like 'Image File.'"},
        {"Static", "For including standard files in a package. Duplicate and rename the file according to naming conventions."}
    }
    'Module-level collections
    Public lstPertinenceOptions As New List(Of String) From {"Optional", "Auto"}
    ''' <summary>
    ''' Copied into a new list each time it is handed to ctrl_FileFormats.
    ''' SetDisabledKeysFromFileExtension disables these same three formats for unrecognized
    ''' extensions.
    ''' </summary>
    Private fileFormats As New List(Of String) From {".docx", ".pdf", ".xlsx"}
    ''' <summary>
    ''' Created once in ConfigureRollbackManager. The private setter raises PropertyChanged so
    ''' bindings pick up the instance.
    ''' </summary>
    Public Property ActionRollbackManager As ActionRollbackManager
        Get
            Return _actionRollbackManager
        End Get
        Private Set(value As ActionRollbackManager)
            _actionRollbackManager = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ActionRollbackManager"))
        End Set
    End Property
    Dim _actionRollbackManager As ActionRollbackManager

    ''' <summary>
    ''' The getter is for display. An empty location shows placeholder text. With the checkbox
    ''' ticked, the workbook's local root is swapped for "&lt;root&gt;": a root of C:\Work and a
    ''' stored C:\Work\a.docx show as &lt;root&gt;\a.docx. Because the result depends on the
    ''' checkbox, its handlers raise FileLocation again.
    ''' </summary>
    Public Property FileLocation As String
        Get
            If _FileLocation = "" Then
                Return "C:\etc..."
            ElseIf cbRelativeToRoot.IsChecked = True Then
                Return Replace(_FileLocation, GetLocalPath(wbEvrinix.Path), "<root>")
            Else
                Return _FileLocation
            End If

        End Get
        Set(value As String)
            _FileLocation = value

            ' Before any row is selected, the value is kept only in the control and not written to
            ' the sheet.
            If intEditingRow > 0 Then
                wsFiles.Cells(intEditingRow, wsFiles.Range("fLocation").Column).Value = value
            End If

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("FileLocation"))
            ' The file panel and the chooser follow the location, an undone one included.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("FileDetails_Visibility"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ChooseFile_Visibility"))


        End Set
    End Property
    ''' <summary>
    ''' Starts as "", so the getter shows the placeholder until a location is set.
    ''' </summary>
    Private Property _FileLocation As String = ""

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Runs after InitializeComponent, so any handler fired during InitializeComponent finds no
        ' manager; OnUIUpdated checks for that.
        ConfigureRollbackManager()
        ' Add any initialization after the InitializeComponent() call.
        DataContext = Me

    End Sub

    Private Sub ConfigureRollbackManager()
        ' The property setter raises PropertyChanged, so bindings see the new manager.
        ActionRollbackManager = New ActionRollbackManager
        ' Set the workbook method functions...
        ActionRollbackManager.RestoreModifiedStateAction = AddressOf RestoreModifiedState
        ' The manager calls back into these two methods to move the row between its original and
        ' modified snapshots.
        ActionRollbackManager.RestoreOriginalStateAction = AddressOf RestoreOriginalState

    End Sub

    Private Sub btnFindFile_Click(sender As Object, e As RoutedEventArgs) Handles btnFindFile.Click
        'find a file on the system
        'update the selected file details

        Dim ofdChooseFile As New System.Windows.Forms.OpenFileDialog
        ' The dialog opens in the workbook's local root folder.
        ofdChooseFile.InitialDirectory = GetLocalPath(wbEvrinix.Path)


        ' The dialog's result is not checked; an empty FileName below is what marks a cancel.
        ofdChooseFile.ShowDialog()

        If ofdChooseFile.FileName = "" Then
            'abandon if user breaks
            'gracefully
        Else
            ' Setting -1 fires SelectionChanged, but that handler ignores negative indexes. The
            ' stale opened-file choice is dropped without being applied, and a snapshot taken
            ' later records -1.
            cb_OpenedFiles.SelectedIndex = -1
            ChooseFile(ofdChooseFile.FileName)
            ' Reported after ChooseFile has set every derived value, so the manager sees the whole
            ' change at once.
            OnUIUpdated()

        End If

    End Sub

    Private Sub btnFindFile_MouseRightButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles btnFindFile.MouseRightButtonUp
        If e.ClickCount = 1 Then
            ' A single right-click offers to create a blank Word document instead of browsing.
            CreateNewWordFile()
        End If
    End Sub

    ''' <summary>
    ''' Sets the location first, then derives defaults from the name. For "Invoice Template.docx",
    ''' the title becomes "Invoice Template" and the file naming convention "Invoice " ("template"
    ''' is removed case-insensitively, leaving the trailing space). The folder convention gets a
    ''' default only when it is empty.
    ''' </summary>
    Private Sub ChooseFile(strChosenFilePath As String)

        ' The FileLocation setter also refreshes the file panel and the chooser.
        FileLocation = strChosenFilePath

        ' GetExtension keeps the dot, so "A.DOCX" gives ".docx". A name with no extension gives
        ' "".
        Dim ext As String = IO.Path.GetExtension(strChosenFilePath).ToLower
        SetSelectedActionsFromFileExtension(ext)
        SetSelectedFileFormatsFromFileExtension(ext)
        SetDisabledKeysFromFileExtension(ext)
        ctrl_Title.RangeValue = IO.Path.GetFileNameWithoutExtension(strChosenFilePath)
        ctrl_File_Naming_Convention.RangeValue = Replace(IO.Path.GetFileNameWithoutExtension(strChosenFilePath), "template", "", , , vbTextCompare)
        If String.IsNullOrEmpty(ctrl_Folder_Naming_Convention.ReturnValue) Then
            ctrl_Folder_Naming_Convention.RangeValue = "<root>\Produced Files\"
        End If
    End Sub

    Private Sub SetSelectedActionsFromFileExtension(ext As String)
        ' The first matching case wins. Matching is by substring of the lower-case extension, so
        ' ".docx", ".docm" and the template ".dotx" all match "do", and ".xls" and ".xlsx" match
        ' "xl". A file with no extension gives "" and falls to Case Else.
        Select Case True
            Case ext.Contains("do")
                ' Keys(0) and Keys(1) take "Template" and "Asset" by the order the dictionary's
                ' keys enumerate, which is the order they were written. Both Word and spreadsheet
                ' files become Template; anything else, such as ".png", becomes Asset.
                ctrl_Action.SetSelectedKeys(New List(Of String) From {dicFileActionTypes.Keys(0)})
            Case ext.Contains("xl")
                ctrl_Action.SetSelectedKeys(New List(Of String) From {dicFileActionTypes.Keys(0)})
            Case Else
                ctrl_Action.SetSelectedKeys(New List(Of String) From {dicFileActionTypes.Keys(1)})
        End Select
    End Sub

    ''' <summary>
    ''' Same matching as above. ".dotx" selects only ".docx", ".xlsm" selects only ".xlsx", and
    ''' ".png" leaves nothing selected.
    ''' </summary>
    Private Sub SetSelectedFileFormatsFromFileExtension(ext As String)
        Select Case True
            Case ext.Contains("do")
                ctrl_FileFormats.SetSelectedKeys(New List(Of String) From {".docx"})
            Case ext.Contains("xl")
                ctrl_FileFormats.SetSelectedKeys(New List(Of String) From {".xlsx"})
            Case Else
                ctrl_FileFormats.SetSelectedKeys(New List(Of String))
        End Select
    End Sub

    ''' <summary>
    ''' Word files may still choose ".pdf" but not ".xlsx", and spreadsheets may not choose ".docx".
    ''' Any other extension, ".pdf" included (it contains neither "do" nor "xl"), disables all three
    ''' formats.
    ''' </summary>
    Private Sub SetDisabledKeysFromFileExtension(ext As String)
        Select Case True
            Case ext.Contains("do")
                ctrl_FileFormats.SetDisabledKeys(New List(Of String) From {".xlsx"})
            Case ext.Contains("xl")
                ctrl_FileFormats.SetDisabledKeys(New List(Of String) From {".docx"})
            Case Else
                ctrl_FileFormats.SetDisabledKeys(New List(Of String) From {".docx", ".pdf", ".xlsx"})
        End Select
    End Sub


    ''' <summary>
    ''' The order matters. The manager is reset and tracking switched off, so writes made while
    ''' loading are not recorded as user edits. The controls are bound to the row before the UI
    ''' loads and before the formulas are read from them. OriginalState is taken after loading, so
    ''' it holds the checkbox value derived from the location. Tracking comes back on only at the
    ''' end.
    ''' </summary>
    Public Sub PointToSelection(intRow As Integer)
        ' Selects a file item from the file tree based on the row
        ActionRollbackManager.Reset()
        ActionRollbackManager.IsChangeTrackingOn = False

        intEditingRow = intRow 'keep track of which row is selected at any time
        ' The row number is converted to text for display.
        tb_EditingRow.Text = intEditingRow
        SetRangeControlsForSelectedRow(intRow)
        Dim FI As FileItem = New FileItem(intRow)
        LoadUIFromFileItem(FI)
        SaveRangeFormulasInFileItem(FI)
        OriginalState = New FileManagementState With {.FileItem = FI, .RelativeToRoot = cbRelativeToRoot.IsChecked, .FileSelectionIndex = cb_OpenedFiles.SelectedIndex}
        ChooseFile_ManuallyRevealed = False 'if fLocation is nothing:  by definition "ChooseFile_ManuallyRevealed" is true.  Moreover, all file types point to a nonempty file location.  So pointing to selections will abandon ChooseFile_ManuallyRevealed

        ' ChooseFile_ManuallyRevealed was just cleared, so the button that reveals the chooser is
        ' offered again.
        btn_ShowChooseFile.Visibility = Visibility.Visible

        ' Selects the same row in the worksheet so the sheet follows the control.
        wsFiles.Rows(intEditingRow).EntireRow.Select()
        ' The FileLocation setter raised these earlier, but before the flag was cleared, so they
        ' are raised again to pick up its new value.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("FileDetails_Visibility"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ChooseFile_Visibility"))
        SetGuideVisibility()
        ActionRollbackManager.IsChangeTrackingOn = True

    End Sub

    ''' <summary>
    ''' Each control is bound to the cell in row intRow under the column of a named range: if
    ''' "fTitle" is in column C and intRow is 7, ctrl_Title edits C7. Every control reports edits
    ''' through OnUIUpdated. ctrl_Action also reports its selection, so the action description
    ''' follows it.
    ''' </summary>
    Private Sub SetRangeControlsForSelectedRow(intRow As Integer)
        Dim layerUpdateCallback As WorkbookMethod = AddressOf OnUIUpdated

        ctrl_Title.RangeControlUpdateCallback = layerUpdateCallback
        ctrl_Title.RangeSource = wsFiles.Cells(intRow, wsFiles.Range("fTitle").Column)
        ctrl_File_Naming_Convention.RangeSource = wsFiles.Cells(intRow, wsFiles.Range("fFileName").Column)
        ctrl_File_Naming_Convention.RangeControlUpdateCallback = layerUpdateCallback
        ctrl_Folder_Naming_Convention.RangeSource = wsFiles.Cells(intRow, wsFiles.Range("fFolderName").Column)
        ctrl_Folder_Naming_Convention.RangeControlUpdateCallback = layerUpdateCallback
        ctrl_Family.RangeSource = wsFiles.Cells(intRow, wsFiles.Range("fFamily").Column)
        ctrl_Family.RangeControlUpdateCallback = layerUpdateCallback
        ctrl_Requirement.RangeSource = wsFiles.Cells(intRow, wsFiles.Range("fRequirement").Column)
        ctrl_Requirement.Options = (New List(Of String)(lstPertinenceOptions))
        ctrl_Requirement.RangeControlUpdateCallback = layerUpdateCallback
        ctrl_FileFormats.RangeSource = wsFiles.Cells(intRow, wsFiles.Range("fFormats").Column)
        ctrl_FileFormats.Options = (New List(Of String)(fileFormats))
        ctrl_FileFormats.RangeControlUpdateCallback = layerUpdateCallback
        ctrl_Action.RangeSource = wsFiles.Cells(intRow, wsFiles.Range("fFileType").Column)
        ctrl_Action.Options = dicFileActionTypes.Keys.ToList
        Dim FileActionSelectionUpdateCallback As SelectionUpdatedCallback = AddressOf OnFileTypeSelectionUpdated
        ctrl_Action.SelectedOptionUpdateCallback = FileActionSelectionUpdateCallback
        ctrl_Action.RangeControlUpdateCallback = layerUpdateCallback


    End Sub

    Private Sub LoadUIFromFileItem(FI As FileItem)

        ' Goes through the FileLocation setter, so the location is written back to the row's cell
        ' and the visibility properties are raised.
        FileLocation = FI.Location
        If Not String.IsNullOrEmpty(FI.Location) Then
            Dim ext As String = IO.Path.GetExtension(FI.Location).ToLower
            SetDisabledKeysFromFileExtension(ext)
            ' Formats are picked from the extension only when the formats control reports an empty
            ' RangeFormula, so formats already in the cell are left as they are.
            If String.IsNullOrEmpty(ctrl_FileFormats.RangeFormula) AndAlso ctrl_FileFormats.RangeFormula <> "<No formula.>" Then
                SetSelectedFileFormatsFromFileExtension(ext)
            End If
        End If

        ' Reads the display form of the location: a stored path that already contains "<root>", or
        ' one the ticked checkbox rewrote, keeps the box ticked.
        cbRelativeToRoot.IsChecked = FileLocation.Contains("<root>")

        Try
            ' Matches the row's stored action case-insensitively, so "template" selects
            ' "Template". If nothing matches, the default pair's Key is Nothing. If FClass is
            ' Nothing, ToUpper throws and the empty Catch leaves the selection as it was.
            Dim matchKVP = dicFileActionTypes.Where(Function(KVP) KVP.Key.ToUpper = FI.FClass.ToUpper).FirstOrDefault
            Dim selectionList As New List(Of String) From {
                matchKVP.Key
            }
            ctrl_Action.SetSelectedKeys(selectionList)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Records each control's formula next to the row's values, so RestoreRangeSourceFromFileItem
    ''' can write formulas back and not only their results.
    ''' </summary>
    Private Sub SaveRangeFormulasInFileItem(FI As FileItem)
        FI.TitleFormula = ctrl_Title.RangeFormula
        FI.FileConvFormula = ctrl_File_Naming_Convention.RangeFormula
        FI.FolderConvFormula = ctrl_Folder_Naming_Convention.RangeFormula
        FI.FamilyFormula = ctrl_Family.RangeFormula
        FI.RequiredFormula = ctrl_Requirement.RangeFormula
        FI.FileFormatFormula = ctrl_FileFormats.RangeFormula
        FI.FClassFormula = ctrl_Action.RangeFormula
    End Sub

    ''' <summary>
    ''' The location is not handled here; the LoadUIFromFileItem call that follows restores it
    ''' through the FileLocation setter. The option lists are supplied again, as in
    ''' SetRangeControlsForSelectedRow.
    ''' </summary>
    Private Sub RestoreRangeSourceFromFileItem(FI As FileItem)
        ' Set workbook values from FileItem
        ctrl_Title.SetRangeValueAndFormula(FI.Title, FI.TitleFormula)
        ctrl_File_Naming_Convention.SetRangeValueAndFormula(FI.FileConv, FI.FileConvFormula)
        ctrl_Folder_Naming_Convention.SetRangeValueAndFormula(FI.FolderConv, FI.FolderConvFormula)
        ctrl_Family.SetRangeValueAndFormula(FI.Family, FI.FamilyFormula)
        ctrl_Requirement.SetRangeValueAndFormula(FI.Required, FI.RequiredFormula)
        ctrl_Requirement.Options = (New List(Of String)(lstPertinenceOptions))
        ctrl_FileFormats.SetRangeValueAndFormula(FI.FileFormat, FI.FileFormatFormula)
        ctrl_FileFormats.Options = (New List(Of String)(fileFormats))
        ctrl_Action.SetRangeValueAndFormula(FI.FClass, FI.FClassFormula)
        ctrl_Action.Options = dicFileActionTypes.Keys.ToList
    End Sub

    Private Sub btnFileTags_Click(sender As Object, e As RoutedEventArgs) Handles btnFileTags.Click
        ' The dialog opens on the current convention. True marks the file convention; the folder
        ' handler passes False.
        Dim win_FileTag As New win_NamingConventions(True, ctrl_File_Naming_Convention.ReturnValue)
        ' ShowDialog returns a nullable Boolean, so a cancel or Nothing leaves the convention
        ' unchanged.
        If win_FileTag.ShowDialog = True Then
            ctrl_File_Naming_Convention.RangeValue = win_FileTag.NamingConvention
        End If
    End Sub
    Private Sub btnFolderTags_Click(sender As Object, e As RoutedEventArgs) Handles btnFolderTags.Click
        Dim win_FileTag As New win_NamingConventions(False, ctrl_Folder_Naming_Convention.ReturnValue)
        If win_FileTag.ShowDialog = True Then
            ctrl_Folder_Naming_Convention.RangeValue = win_FileTag.NamingConvention
        End If
    End Sub
    Private Sub btnOpenFile_Click(sender As Object, e As RoutedEventArgs)
        ' Passes the text box content as shown, which may be the "<root>" display form.
        OpenFile(File_Location.Text)

    End Sub

    Private Sub cbRelativeToRoot_Checked(sender As Object, e As RoutedEventArgs) Handles cbRelativeToRoot.Checked
        ' The FileLocation getter depends on the checkbox, so the binding is refreshed before the
        ' change is reported.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("FileLocation"))

        OnUIUpdated()
    End Sub

    Private Sub cbRelativeToRoot_Unchecked(sender As Object, e As RoutedEventArgs) Handles cbRelativeToRoot.Unchecked
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("FileLocation"))
        OnUIUpdated()
    End Sub

    Private Sub cb_OpenedFiles_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb_OpenedFiles.SelectionChanged


        ' -1 comes from the file dialog or a restore, and it is ignored so that no file is chosen.
        If cb_OpenedFiles.SelectedIndex >= 0 Then
            Dim strFilePath As String = CType(cb_OpenedFiles.SelectedItem, Opened_File).File.FullName
            ChooseFile(strFilePath)
            OnUIUpdated()
        End If
    End Sub

    Private Sub btn_GotoFileSelection_Click(sender As Object, e As RoutedEventArgs) Handles btn_GotoFileSelection.Click
        Grid_HorizontalSlide(grid_Slide, 0) 'slide back out to file selection

    End Sub

    Private Sub btn_GotoDetails_Click(sender As Object, e As RoutedEventArgs) Handles btn_GotoDetails.Click
        Grid_HorizontalSlide(grid_Slide, 0) 'slide over to the file details

    End Sub

    Private Sub SetGuideVisibility()
        With ThisApplication
            ' Counts the non-blank cells in the three rows just below the fTitle cell, and in the
            ' whole editing row.
            Dim intTitleEntries_FirstThreeRows As Integer = .WorksheetFunction.CountA(wsFiles.Range("fTitle").Offset(1, 0).Resize(3))
            Dim intEditingRowEntries = Global_Assets.ThisApplication.WorksheetFunction.CountA(wsFiles.Rows(intEditingRow).EntireRow)
            ' The guide appears when the editing row has at least two entries or any of those
            ' three title cells is filled. Its wording uses "a" when more than one title is filled
            ' and "the" otherwise: two titles give "Tag a template".
            If intEditingRowEntries >= 2 Or intTitleEntries_FirstThreeRows >= 1 Then
                DynamicGuide_Load(Me, "Perfect!", "Now, let's Tag " & If(intTitleEntries_FirstThreeRows > 1, "a", "the") & " template.  Click Tags inside the Evrinix ribbon at the top.", Nothing, "/ZenviNix;component/Resources/Ribbon Config - Tags.png", Nothing, New uc_DynamicGuide.DynamicButton("Open Tags Dialog", AddressOf Globals.Ribbons.rbn_Main.StartTagging), Nothing, Nothing, Nothing)

            Else
                DynamicGuide_Unload(Me)
            End If
        End With
    End Sub

    Private Sub btn_OpenFile_Click(sender As Object, e As RoutedEventArgs) Handles btn_OpenFile.Click
        ' The location, possibly in its "<root>" form, is passed through ActOnTagsIn_String.Go
        ' before it is opened.
        OpenFile(ActOnTagsIn_String.Go(Me.FileLocation, False))

    End Sub

    Private Sub cbRelativeToRoot_MouseRightButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles cbRelativeToRoot.MouseRightButtonUp
        Dim strRootDir As String
        Dim strLocalRoot As String = GetLocalPath(wbEvrinix.Path)
        ' A path without a backslash is treated as no usable root and shown as a placeholder
        ' instead.
        If strLocalRoot.Contains("\") = True Then
            strRootDir = strLocalRoot
        Else
            strRootDir = "<invalid workbook root path>"
        End If

        Select Case MsgBox("Root is: " & vbCr & strRootDir & vbCr & vbCr & "Open directory?", vbYesNo + vbQuestion, "Evrinix, Root Directory")
            Case MsgBoxResult.Yes
                ' The placeholder for an invalid root is no folder to open.
                If strLocalRoot.Contains("\") Then Process.Start(strRootDir)
        End Select

    End Sub

    Private Sub CurateOpenedFiles()
        Dim Opened_Files = New Opened_Files
        ' A new Opened_Files object rereads the open files, and its list replaces the old
        ' collection.
        lstOpenedFiles = Opened_Files.List
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(lstOpenedFiles)))
    End Sub

    Private Sub cb_OpenedFiles_PreviewMouseRightButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles cb_OpenedFiles.PreviewMouseRightButtonUp
        If e.ClickCount = 1 Then
            'total refresh of list of opened files by creating a new object and reading the open objects
            CurateOpenedFiles()
        End If
    End Sub

    Private Sub cb_OpenedFiles_DropDownOpened(sender As Object, e As EventArgs) Handles cb_OpenedFiles.DropDownOpened
        ' The list is refreshed on open only when nothing is selected, so a chosen item is not
        ' swapped out from under the combo box.
        If cb_OpenedFiles.SelectedIndex = -1 Then
            'total refresh of list of opened files by creating a new object and reading the open objects
            CurateOpenedFiles()

        End If


    End Sub

    Private Sub CreateNewWordFile()
        Select Case MsgBox("Start with a new, blank Word document?" & vbCr & vbCr & "You will be prompted to save the new file.", vbQuestion + vbYesNo, "Create new Word document?")

            Case MsgBoxResult.Yes
                ' Word is made visible so the user can see the new document and its Save As
                ' dialog.
                Dim WordApp As New WordApp(True, False)
                WordApp.App.Visible = True
                Try
                    With WordApp.App
                        Dim WordDoc As Microsoft.Office.Interop.Word.Document = .Documents.Add()
                        With WordDoc.Application.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogSaveAs)
                            ' The dialog proposes a fixed file name in the workbook's root folder.
                            ' Execute saves under whatever name the user confirmed.
                            .InitialFileName = strWBExcelRootDir() & "\New Evrinix Template.docx"

                            .Show()
                            .Execute()

                        End With
                        ' Waits half a second before the open files are read again.
                        System.Threading.Thread.Sleep(500)

                        CurateOpenedFiles()

                        ' Finds the new document by its saved name. Selecting it fires
                        ' SelectionChanged, which runs ChooseFile. If no item matches, First
                        ' throws, and the error is shown only in dev mode.
                        cb_OpenedFiles.SelectedItem = cb_OpenedFiles.Items.Cast(Of Opened_File).Where(Function(X) X.File.Name = WordDoc.Name).First
                        OnUIUpdated()
                        ' Brings the workbook back to the front after working in Word.
                        ActivateWorkbook_FromAnotherApp(wbEvrinix)
                    End With
                Catch ex As Exception
                    If isDevMode Then
                        MsgBox("err adding new word doc " & ex.Message)
                    End If
                End Try
        End Select
    End Sub
    Private Sub OnFileTypeSelectionUpdated(selectedKey As String)
        ' An empty or unknown key falls back to a general description.
        If Not String.IsNullOrEmpty(selectedKey) AndAlso dicFileActionTypes.ContainsKey(selectedKey) Then
            tbActionDescription.Text = dicFileActionTypes(selectedKey)
        Else
            tbActionDescription.Text = "Action determines how Evrinix treats the file."
        End If
    End Sub

    Private Sub OnUIUpdated()
        ' Events raised while InitializeComponent runs arrive before the manager exists.
        If ActionRollbackManager IsNot Nothing Then
            ActionRollbackManager.OnUIUpdated()
        End If
    End Sub

    ''' <summary>
    ''' Saves the row's current values and formulas into ModifiedState before anything is
    ''' overwritten. Then it writes the original values and formulas back to the cells and reloads
    ''' the UI. The checkbox is set after LoadUIFromFileItem, so the stored value wins over the one
    ''' derived from the location.
    ''' </summary>
    Private Sub RestoreOriginalState()
        Dim FI As FileItem = New FileItem(intEditingRow)
        SaveRangeFormulasInFileItem(FI)
        ModifiedState = New FileManagementState With {.FileItem = FI, .FileSelectionIndex = cb_OpenedFiles.SelectedIndex, .RelativeToRoot = cbRelativeToRoot.IsChecked}
        RestoreRangeSourceFromFileItem(OriginalState.FileItem)
        LoadUIFromFileItem(OriginalState.FileItem)
        cbRelativeToRoot.IsChecked = OriginalState.RelativeToRoot
        cb_OpenedFiles.SelectedIndex = OriginalState.FileSelectionIndex

    End Sub

    Private Sub RestoreModifiedState()
        ' FileItem is Nothing until RestoreOriginalState has run once; then the cells and UI are
        ' left alone, and only the selection and checkbox are set.
        If Not ModifiedState.FileItem Is Nothing Then
            RestoreRangeSourceFromFileItem(ModifiedState.FileItem)
            LoadUIFromFileItem(ModifiedState.FileItem)

        End If

        cb_OpenedFiles.SelectedIndex = ModifiedState.FileSelectionIndex
        cbRelativeToRoot.IsChecked = ModifiedState.RelativeToRoot
    End Sub

    Private Sub btn_ShowChooseFile_Click(sender As Object, e As RoutedEventArgs) Handles btn_ShowChooseFile.Click
        ' The details panel stays as it is; only the chooser is added.
        ChooseFile_ManuallyRevealed = True
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("FileDetails_Visibility"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ChooseFile_Visibility"))
        ' The button stays hidden until PointToSelection shows it again.
        btn_ShowChooseFile.Visibility = Visibility.Collapsed
    End Sub

    Private Sub ctrl_File_Naming_Convention_GotFocus(sender As Object, e As RoutedEventArgs) Handles ctrl_File_Naming_Convention.GotFocus
        ' Activates the bound cell so the worksheet follows the field being edited.
        ctrl_File_Naming_Convention.RangeSource.Activate()
    End Sub

End Class
