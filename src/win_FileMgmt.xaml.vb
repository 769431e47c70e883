' Registers a file in the wsFiles worksheet, or edits an existing entry there, through a WPF
' dialog. The user picks a file either from a file dialog or from documents open in Word.
' ChooseFile then fills in the title, the naming conventions, the action and the format check
' boxes from the file's path. RegisterFile writes the form fields into the columns of the named
' ranges, either appending a new row or overwriting the row being edited. Both constructors call
' ShowDialog themselves, so creating the window blocks until it closes. The window is its own
' DataContext, so bindings read FileLocation and the other properties from it.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports LANVANO.Code
Imports ZenviNix.Global_Assets
Imports ZenviNix.Global_Functions
Imports Word = Microsoft.Office.Interop.Word

Public Class win_FileMgmt : Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' CallerMemberName supplies the property name when a caller omits it; every caller in this
    ''' class passes "FileLocation" explicitly.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub


    Private Property WApp As WordApp
    Private isSelected As Boolean
    ''' <summary>
    ''' Filled only when the locate tab is selected while the list is empty, so an open Word
    ''' instance is enumerated just once per window.
    ''' </summary>
    Property lstOpenedDocs As New List(Of OpenedDoc)
    ''' <summary>
    ''' A value of 0 means a new entry, which is the default when the parameterless constructor
    ''' runs; the editing constructor sets it so that RegisterFile overwrites that row instead of
    ''' appending.
    ''' </summary>
    Private intEditingRow As Integer
    ''' <summary>
    ''' The keys are what RegisterFile stores in the fFileType column and what the editing
    ''' constructor matches, ignoring case, against FClass; the values are shown as descriptions.
    ''' </summary>
    Public Property dicFileActionTypes As New Dictionary(Of String, String) From
    {{"Template", "Most common selection.  Dynamically generate the contents, and save according to file and folder naming conventions."},
     {"Static", "For including standard files in a document package. Save (duplicates the file) according to file and folder naming conventions."},
     {"Asset", "For content within a Template.  Use with Actions like 'Image File.'"}}

    Public Class OpenedDoc
        Property Doc As Word.Document
        Private ReadOnly Property IsTemplate As Boolean
            Get
                ' A document never saved has no extension in FullName (for example "Document1"),
                ' so its name and location come from its attached template instead.
                Return Not Path.HasExtension(Doc.FullName)
            End Get
        End Property

        ReadOnly Property Name As String
            Get
                If IsTemplate Then
                    Return Doc.AttachedTemplate.Name
                Else
                    Return Doc.Name
                End If
            End Get
        End Property
        ReadOnly Property FullLocation As String
            Get
                If IsTemplate Then
                    Return Doc.AttachedTemplate.FullName
                Else
                    Return Doc.FullName
                End If
            End Get
        End Property
        Sub New(Doc As Word.Document)
            Me.Doc = Doc
        End Sub
    End Class

    ''' <summary>
    ''' New-entry constructor: intEditingRow stays 0, so registering appends a row.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        Me.DataContext = Me
        ShowDialog()
    End Sub

    Private Property _FileLocation As String = ""
    ''' <summary>
    ''' Only the full path is stored; the root-relative form is computed on every read, so toggling
    ''' cbRelativeToRoot only needs a change notification. For example, with the workbook at
    ''' C:\Work, "C:\Work\Tpl\A.docx" reads as "&lt;root&gt;\Tpl\A.docx".
    ''' </summary>
    Public Property FileLocation As String
        Get
            If _FileLocation = "" Then
                Return ("C:\etc...")
            Else
                If cbRelativeToRoot.IsChecked Then
                    Return Replace(_FileLocation, GetLocalPath(wbEvrinix.Path), "<root>")
                Else
                    Return _FileLocation
                End If
            End If
        End Get
        Set(value As String)
            _FileLocation = value
            NotifyPropertyChanged("FileLocation")
        End Set
    End Property

    Public Sub New(intRow As Integer)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Me

        Dim Item As New FileItem(intRow)
        btnRegister1.Content = "_Update"
        btnRegister2.Content = "_Update"

        ' These are case-insensitive substring tests, so a stored value such as "Docx; Pdf" checks
        ' the Word and PDF boxes and clears the Excel box.
        If Item.FileFormat.ToUpper.Contains("XL") Then cbFileFormatXlsx.IsChecked = True Else cbFileFormatXlsx.IsChecked = False
        If Item.FileFormat.ToUpper.Contains("PD") Then cbFileFormatPdf.IsChecked = True Else cbFileFormatPdf.IsChecked = False
        If Item.FileFormat.ToUpper.Contains("DOC") Then cbFileFormatDocx.IsChecked = True Else cbFileFormatDocx.IsChecked = False
        File_Location.Text = Item.Location
        tbTitle.Text = Item.Title
        'button action
        Try
            ' First throws when no key matches FClass; the exception is swallowed, so the action
            ' simply stays unselected.
            cb_Action.SelectedItem = dicFileActionTypes.Where(Function(KVP) KVP.Key.ToUpper = Item.FClass.ToUpper).First
        Catch ex As Exception

        End Try
        File_Naming_Convention.Text = Item.FileConv
        Folder_Naming_Convention.Text = Item.FolderConv
        Family.Text = Item.Family
        Requirement.Text = Item.Required
        ' Jumps straight to the third tab, and the worksheet row is selected so the entry being
        ' edited is visible in Excel.
        MainTabControl.SelectedIndex = 2
        intEditingRow = intRow
        CType(wsFiles.Rows(intEditingRow), Microsoft.Office.Interop.Excel.Range).EntireRow.Select()

        ShowDialog()
    End Sub


#Region "SetFile"

    ''' <summary>
    ''' An empty list reruns this on each selection. A failure to create WordApp shows the
    ''' no-documents message, while success hides it even if no documents are open.
    ''' </summary>
    Private Sub TabItem_LocateFile_Selected(sender As Object, e As RoutedEventArgs)
        If lstOpenedDocs.Count <> 0 Then Exit Sub
        Try
            WApp = New WordApp(False, False)
        Catch ex As Exception
            tbNoOpenedDocs.Visibility = Visibility.Visible
        End Try
        If Not IsNothing(WApp) Then
            tbNoOpenedDocs.Visibility = Visibility.Collapsed
            For Each Doc As Word.Document In WApp.App.Documents
                lstOpenedDocs.Add(New OpenedDoc(Doc))
            Next
        End If
    End Sub

    Private Sub btnFindFile_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnFindFile.Click
        ' The dialog starts in the workbook's local folder. Cancelling leaves FileName empty, so
        ' nothing changes.
        Using objDialog As New System.Windows.Forms.OpenFileDialog()
            objDialog.InitialDirectory = GetLocalPath(wbEvrinix.Path)
            objDialog.ShowDialog()
            If objDialog.FileName = "" Then Exit Sub
            ' Clearing the list selection first makes its SelectionChanged handler exit early, so
            ' the previously chosen opened document is not re-applied.
            lbDocuments.SelectedIndex = -1
            ChooseFile(objDialog.FileName)
        End Using
    End Sub
    Private Sub ChooseFile(strChosenFilePath As String)
        ' Called only by control (mouse) selection events
        FileLocation = strChosenFilePath

        Select Case True
            ' The lower-case extension is tested, so ".DOCX" and the templates ".dotx" (an unsaved
            ' document's attached template) and ".xltx" match too. The "do" test runs before the
            ' "xl" test.
            Case (Path.GetExtension(strChosenFilePath).ToLower.Contains("do"))
                cb_Action.SelectedIndex = 0
                cbFileFormatDocx.IsEnabled = True
                cbFileFormatDocx.IsChecked = True
                cbFileFormatXlsx.IsChecked = False
                cbFileFormatXlsx.IsEnabled = False
                cbFileFormatPdf.IsEnabled = True
            Case (Path.GetExtension(strChosenFilePath).ToLower.Contains("xl"))
                cb_Action.SelectedIndex = 0
                cbFileFormatDocx.IsChecked = False
                cbFileFormatDocx.IsEnabled = False
                cbFileFormatXlsx.IsEnabled = True
                cbFileFormatXlsx.IsChecked = True
                cbFileFormatPdf.IsEnabled = True
            ' Any other extension, such as ".pdf" or ".png", clears and disables every format box,
            ' so RegisterFile then writes an empty format list. In the two cases above, the PDF
            ' box is enabled but keeps its checked state.
            Case Else
                cb_Action.SelectedIndex = 1
                cbFileFormatDocx.IsChecked = False
                cbFileFormatDocx.IsEnabled = False
                cbFileFormatXlsx.IsEnabled = False
                cbFileFormatXlsx.IsChecked = False
                cbFileFormatPdf.IsEnabled = False
                cbFileFormatPdf.IsChecked = False
        End Select

        tbTitle.Text = Path.GetFileNameWithoutExtension(strChosenFilePath)
        ' Removes "template" in any letter case, so "Invoice Template" becomes "Invoice " with its
        ' trailing space kept.
        File_Naming_Convention.Text = Replace(Path.GetFileNameWithoutExtension(strChosenFilePath), "template", "", , , vbTextCompare)
        ' The default folder is applied only when the box is empty, so choosing another file keeps
        ' a folder convention already entered.
        If Folder_Naming_Convention.Text = "" Then Folder_Naming_Convention.Text = "<root>\Generated Files\"
    End Sub
    Private Sub btnRegister_Click() Handles btnRegister1.Click, btnRegister2.Click
        RegisterFile()
    End Sub

    Private Sub RegisterFile()
        Dim intRow As Integer
        ' A new entry goes to the first row below the contiguous block around fLocation. For
        ' example, if the region starts at fLocation's row 5 and spans 10 rows, the new row is 15.
        If intEditingRow = 0 Then
            intRow = wsFiles.Range("fLocation").Row + wsFiles.Range("fLocation").CurrentRegion.Rows.Count
        Else
            intRow = intEditingRow
        End If

        wsFiles.Cells(intRow, wsFiles.Range("fLocation").Column).Value = File_Location.Text
        wsFiles.Cells(intRow, wsFiles.Range("fTitle").Column).Value = tbTitle.Text
        wsFiles.Cells(intRow, wsFiles.Range("fFileName").Column).Value = File_Naming_Convention.Text
        wsFiles.Cells(intRow, wsFiles.Range("fFolderName").Column).Value = Folder_Naming_Convention.Text
        wsFiles.Cells(intRow, wsFiles.Range("fFamily").Column).Value = Family.Text
        ' Requires an action to be selected; the key, not its description, is stored.
        wsFiles.Cells(intRow, wsFiles.Range("fFileType").Column).Value = CType(cb_Action.SelectedItem, KeyValuePair(Of String, String)).Key
        wsFiles.Cells(intRow, wsFiles.Range("fRequirement").Column).Value = Requirement.Text
        ' Takes the Content of each checked box in spFileFormats, in panel order, joined by "; ".
        ' This is the format the editing constructor later parses.
        wsFiles.Cells(intRow, wsFiles.Range("fFormats").Column).Value = Join((From CB In spFileFormats.Children.OfType(Of CheckBox)() Where CB.IsChecked).Select(Function(CB) CB.Content).ToArray, "; ")
        ThisApplication.ScreenUpdating = True
        wsFiles.Rows(intRow).select
    End Sub

    Private Sub Action_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb_Action.SelectionChanged
        ' SelectedItem is a dictionary entry, and its late-bound value is the description text.
        tbActionDescription.Text = cb_Action.SelectedItem.value
    End Sub

    Private Sub lbDocuments_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbDocuments.SelectionChanged
        If lbDocuments.SelectedIndex < 0 Then Exit Sub
        ' The same path as cb_TargetDocument below: an opened document's location, or its
        ' template's location, is fed to ChooseFile.
        ChooseFile(CType(lbDocuments.SelectedItem, OpenedDoc).FullLocation)
    End Sub

#End Region

    Private Sub btnEditFileNC_Click(sender As Object, e As RoutedEventArgs) Handles btnEditFileNC.Click
        ' True edits a file-name convention and False a folder convention; the text is replaced
        ' only when the dialog returns True.
        Dim win_NC As New win_NamingConventions(True, File_Naming_Convention.Text)
        If win_NC.ShowDialog Then
            File_Naming_Convention.Text = win_NC.NamingConvention
        End If
    End Sub
    Private Sub btnEditFolderNC_Click(sender As Object, e As RoutedEventArgs) Handles btnEditFolderNC.Click
        Dim win_NC As New win_NamingConventions(False, Folder_Naming_Convention.Text)
        If win_NC.ShowDialog Then
            Folder_Naming_Convention.Text = win_NC.NamingConvention
        End If
    End Sub

    Private Sub btnOpenFile_Click(sender As Object, e As RoutedEventArgs)
        OpenFile(File_Location.Text)
    End Sub


    ''' <summary>
    ''' Raises the notification so bindings re-read FileLocation in its root-relative form;
    ''' unchecking does the same to restore the full path.
    ''' </summary>
    Private Sub cbRelativeToRoot_Checked(sender As Object, e As RoutedEventArgs) Handles cbRelativeToRoot.Checked
        NotifyPropertyChanged("FileLocation")
    End Sub

    Private Sub cbRelativeToRoot_Unchecked(sender As Object, e As RoutedEventArgs) Handles cbRelativeToRoot.Unchecked
        NotifyPropertyChanged("FileLocation")
    End Sub

    Private Sub cb_TargetDocument_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb_TargetDocument.SelectionChanged
        If cb_TargetDocument.SelectedIndex < 0 Then Exit Sub
        ChooseFile(CType(cb_TargetDocument.SelectedItem, OpenedDoc).FullLocation)
    End Sub



End Class
