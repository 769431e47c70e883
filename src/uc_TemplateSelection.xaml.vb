' Lets the user pick a target file, either from the files already open or from catalog entries
' whose FClass is "Template", then hands that choice to a caller-supplied action and unloads the
' side panel. The control is its own DataContext, so the XAML binds straight to its properties.
' PropertyChanged is raised by hand for computed size values, selection flags and the replaced
' opened-files list. Call Initialize to fill both lists, and set TargetAction before either select
' button is used, since both paths call TargetAction.Invoke.
Imports Microsoft.Office.Interop

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.IO

Public Class uc_TemplateSelection
    Implements INotifyPropertyChanged
    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    'when new size is calculated also need to inform DataBinding

    Public ReadOnly Property uc_ActualWidthDoubled As Double
        Get
            ' Twice the width less a 60 margin, so an ActualWidth of 300 gives 540.
            Return (Me.ActualWidth * 2) - 60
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
    ''' These read-only properties have no setters to raise notifications, so this handler does it.
    ''' The half values are refreshed on every resize; the doubled width only when the width
    ''' changes.
    ''' </summary>
    Private Sub uc_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualWidth"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualHeight"))

        If e.WidthChanged Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("uc_ActualWidthDoubled"))
        End If
    End Sub

    'two ways propertyChanged propertys

    Public Property TargettedFile As Opened_File = Nothing
    ''' <summary>
    ''' Invoked right after TargettedFile is assigned, so the action can read the chosen file.
    ''' </summary>
    Public TargetAction As System.Action

    'one way propertyChanged Propertys

    Private OpenFiles As Opened_Files

    Public ReadOnly Property lbOpenedFiles_HasSelection As Boolean
        Get
            ' A SelectedIndex of -1 means no selection. The SelectionChanged handlers below keep
            ' the binding current.
            Return If(lbOpenedFiles.SelectedIndex <> -1, True, False)
        End Get
    End Property
    Public ReadOnly Property lbRegisteredTemplates_HasSelection As Boolean
        Get
            Return If(lbRegisteredTemplates.SelectedIndex <> -1, True, False)
        End Get
    End Property


    'one way binding  propertyChanged propertys

    Public Property lstRegisteredTemplates As ObjectModel.ObservableCollection(Of FileItem) = New ObjectModel.ObservableCollection(Of FileItem)
    ''' <summary>
    ''' CurateOpenedFiles replaces this collection outright and must notify. lstRegisteredTemplates
    ''' is instead cleared and refilled in place, so the collection's own events are enough.
    ''' </summary>
    Public Property lstOpenedFiles As ObjectModel.ObservableCollection(Of Opened_File) = New ObjectModel.ObservableCollection(Of Opened_File)

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Me 'bind me to enable funtions containing property changed events to work and update screen
    End Sub

    ''' <summary>
    ''' Fills both lists; nothing is shown until this is called after construction.
    ''' </summary>
    Public Sub Initialize()
        CurateOpenedFiles()
        CurateRegisteredTemplates()
    End Sub

    Dim FC As FileCatalog
    Private Sub CurateRegisteredTemplates()
        ' Exits before clearing, so any earlier list stays on screen. A Nothing catalog list exits
        ' after clearing, which leaves the list empty.
        If Global_Assets.wsFiles Is Nothing Then Exit Sub

        lstRegisteredTemplates.Clear()

        'source
        FC = New FileCatalog()
        If FC.List Is Nothing Then Exit Sub

        'filter
        FC.List.Where(Function(X) X.FClass = "Template").ToList.ForEach(
            Sub(X)
                lstRegisteredTemplates.Add(X)
            End Sub)

        'ensure something is selected in listbox
        If lbRegisteredTemplates.SelectedIndex = -1 Then lbRegisteredTemplates.SelectedIndex = 0
        lbRegisteredTemplates.Focus()
    End Sub

    Private Sub CurateOpenedFiles()
        If OpenFiles Is Nothing Then
            OpenFiles = New Opened_Files
        Else
            OpenFiles.RefreshList()
        End If
        lstOpenedFiles = OpenFiles.List
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("lstOpenedFiles")) 'to inform DB of new list
    End Sub

    ''' <summary>
    ''' SelectedItem is Nothing when no opened file is selected, and that becomes TargettedFile.
    ''' </summary>
    Private Sub btn_Select_Click(sender As Object, e As RoutedEventArgs) Handles btn_Select.Click
        Me.TargettedFile = lbOpenedFiles.SelectedItem
        TargetAction.Invoke()
        Pane_Control.Unload(Pane_Control.sidepanel_TemplateSelection, Nothing)
    End Sub

    Private Sub btn_OpenRegistered_Click(sender As Object, e As RoutedEventArgs) Handles btn_OpenRegistered.Click
        Dim SelectedTemplate = CType(lbRegisteredTemplates.SelectedItem, FileItem)
        Try
            'ensure template is opened before continuing
            If (OpenFiles.List.Any(Function(X) X.File.fullname = SelectedTemplate.Location)) = False Then
                'open
                Select Case True
                    Case SelectedTemplate.Extension.Contains("xl")
                        Global_Assets.ThisApplication.Workbooks.Open(ActOnTagsIn_String.Go(SelectedTemplate.Location, False), False)
                    Case SelectedTemplate.Extension.Contains("do")
                        If Global_Functions.boolOpenFile(SelectedTemplate.Location, True) = False Then Exit Sub
                End Select

                'wait for template to open before access
                Dim I As Integer = 0
                ' Polls every 100 ms and refreshes the list each time. After 100 failed checks,
                ' about ten seconds, it reports and throws.
                Do While OpenFiles.List.Where(Function(X) X.File.fullname = SelectedTemplate.Location).Any = False
                    System.Threading.Thread.Sleep(100)
                    OpenFiles.RefreshList()
                    I += 1
                    If I >= 100 Then
                        MsgBox("Auto-load of the Tag Management pane timed out.  You may manually load it from the ribbon.", MsgBoxStyle.Information, "Evrinix")
                        ' The Catch below shows this message too, naming the template.
                        Throw New Exception("Couldn't locate file being opened.  Try opening again, or refreshing opened files list. " + vbCr + vbCr + SelectedTemplate.Title)
                    End If
                Loop
            End If

            ' The loop above exits only once a match exists, so First finds one.
            TargettedFile = OpenFiles.List.Where(Function(X) X.File.fullname = SelectedTemplate.Location).First
            TargetAction.Invoke()
            Pane_Control.Unload(Pane_Control.sidepanel_TemplateSelection, Nothing)
        Catch ex As Exception
            ' The pane stays open, so the user can try again.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Evrinix")
        Finally
            ' Runs on success or failure, so the opened-files list always reflects whatever got
            ' opened.
            Me.Dispatcher.Invoke(Sub()
                                     CurateOpenedFiles()
                                 End Sub)
        End Try
    End Sub

    Private Sub btn_RegisterFile_Click(sender As Object, e As RoutedEventArgs) Handles btn_RegisterFile.Click
        ' Shows the "Files" config sheet, then calls the ribbon's Files button handler directly
        ' with no sender or args.
        Workbook_Accessibility.Goto_ConfigSheet("Files")
        Globals.Ribbons.rbn_Main.btn_Files_Click(Nothing, Nothing)
    End Sub

    Private Sub lbOpenedFiles_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbOpenedFiles.SelectionChanged
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("lbOpenedFiles_HasSelection"))
    End Sub

    Private Sub lbRegisteredTemplates_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbRegisteredTemplates.SelectionChanged
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("lbRegisteredTemplates_HasSelection"))
    End Sub

    Private Sub btn_SwapGrid(sender As Object, e As RoutedEventArgs)
        ' The slide flips the grid's alignment, and the check below reads the new side. Only the
        ' newly shown list is curated, and only if it has no selection.
        _WPF_Methods.Grid_HorizontalSlide(grid_FileSelection, 0)
        If grid_FileSelection.HorizontalAlignment = System.Windows.HorizontalAlignment.Left Then 'opened files setting if prior line has moved the opened files grid 
            If lbRegisteredTemplates.SelectedIndex = -1 Then CurateRegisteredTemplates()
        Else 'registered template setting if prior line has moved the opened files grid 
            If lbOpenedFiles.SelectedIndex = -1 Then CurateOpenedFiles()
        End If
    End Sub

    Private Sub btn_RefreshOpenedFiles_Click(sender As Object, e As RoutedEventArgs) Handles btn_RefreshOpenedFiles.Click
        CurateOpenedFiles()
    End Sub

    Private Sub btn_RefreshRegisteredTemplates_Click(sender As Object, e As RoutedEventArgs) Handles btn_RefreshRegisteredTemplates.Click
        CurateRegisteredTemplates()
    End Sub


End Class
