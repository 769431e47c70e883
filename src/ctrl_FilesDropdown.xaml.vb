Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core

''' <summary>
''' Interaction logic for FilesDropdown.xaml
''' </summary>
Partial Public Class ctrl_FilesDropdown
    Inherits Controls.UserControl
    Implements ComponentModel.INotifyPropertyChanged


#Region "Declarations"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


    Private Property rngSource As Excel.Range

    Public Property list_Files As New List(Of String)

    Private _files As ObservableCollection(Of String)
    ''' <summary>
    ''' The setter raises PropertyChanged so the ItemsSource binding picks up the new collection.
    ''' Changing _files directly would not refresh the dropdown.
    ''' </summary>
    Public Property Files As ObservableCollection(Of String)
        Get
            Return _files
        End Get
        Set(value As ObservableCollection(Of String))
            _files = value
            ' Raise Event.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Files"))
        End Set
    End Property



    Private Property ListFilterConstraint As String

#End Region

#Region "Initialize"
    Public Sub New()

        ' Initialize control.
        InitializeComponent()

    End Sub


    Public Sub Initialize(rngRange As Excel.Range, FileTypeFilter As String, Optional IsEditable As Boolean = False)
        rngSource = rngRange
        ListFilterConstraint = FileTypeFilter

        ' This only turns editing on and never turns it off.
        If IsEditable Then cb_Files.IsEditable = IsEditable

        PopulateList()

        Try
            ' FindIndex returns -1 when no title matches the cell text, which leaves nothing
            ' selected.
            cb_Files.SelectedIndex = list_Files.FindIndex(Function(X) X = rngSource.Text)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' This overload never sets rngSource, so user changes write to no cell and only raise
    ''' SelectionChanged.
    ''' </summary>
    Public Sub Initialize(RegisteredTitle As String, FileTypeFilter As String, Optional IsEditable As Boolean = False)
        ListFilterConstraint = FileTypeFilter

        cb_Files.IsEditable = IsEditable

        PopulateList()

        Try
            cb_Files.SelectedIndex = list_Files.FindIndex(Function(X) X = RegisteredTitle)

            ' An entry that isn't a registered title (a browsed path) shows as free text.
            If IsEditable AndAlso cb_Files.SelectedIndex = -1 Then cb_Files.Text = RegisteredTitle
        Catch ex As Exception

        End Try
    End Sub


    Private Sub PopulateList()
        Dim FileDB As New FileCatalog

        ' Wipe List.
        list_Files.Clear()


        ' When the catalogue has no list, Files is emptied along with list_Files.
        If FileDB.List Is Nothing Then Files = New ObservableCollection(Of String) : Exit Sub


        ' ReBuild List.
        FileDB.List.Where(Function(X) If(ListFilterConstraint <> "", X.FClass = ListFilterConstraint, True)).ToList.ForEach(Sub(Y)
                                                                                                                                list_Files.Add(Y.Title)
                                                                                                                            End Sub)


        ' Issue Update Notification.
        Files = New ObservableCollection(Of String)(list_Files)
    End Sub
#End Region

#Region "Event Publishers"
    Public Event SelectionChanged(sender As Object, e As EventArgs)
#End Region


#Region "Event Subscribers"

#Region "Window Events"
    ''' <summary>
    ''' A right-click reloads the catalogue, so new files appear without reopening the panel.
    ''' </summary>
    Private Sub ctrl_FilesDropdown_MouseRightButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles Me.MouseRightButtonUp
        ' Rebuild List.
        PopulateList()
    End Sub
#End Region

#Region "Control Events"
    Private Sub cb_Files_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb_Files.SelectionChanged

        ' Prevent Programatic updates from triggering event response. Only react to user interactions.
        If Not cb_Files.IsKeyboardFocusWithin Then Exit Sub

        ' Update Excel Cell from WPF Element.
        If rngSource IsNot Nothing Then _WPF_LO_Protocol.update_Cell_from_WPFElement(sender, rngSource, False, Nothing)


        ' Publish Events.
        RaiseEvent SelectionChanged(sender, e)
    End Sub

    ''' <summary>
    ''' This handler is attached in XAML to the TextChanged event that bubbles up from the
    ''' ComboBox's inner text box, so it fires only when the dropdown is editable.
    ''' </summary>
    Private Sub cb_Files_TextChanged(sender As Object, e As TextChangedEventArgs)

        ' Prevent Programatic updates from triggering event response. Only react to user interactions.
        If Not cb_Files.IsKeyboardFocusWithin Then Exit Sub

        ' Update Excel Cell from WPF Element.
        If rngSource IsNot Nothing Then _WPF_LO_Protocol.update_Cell_from_WPFElement(sender, rngSource, False, Nothing)

        ' Publish Response.
        RaiseEvent SelectionChanged(sender, e)
    End Sub
#End Region

#End Region

End Class
