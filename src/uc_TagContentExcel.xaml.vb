' Hosts a WPF panel for marking cells of an Excel workbook as tags, which are stored as
' worksheet-scoped names whose Comment is "Docmo Tag". Once wbTemplate is set, Initialize fills
' lstTags from those names and lstActions from the actions sheet. It then follows the workbook's
' SheetSelectionChange so the panel shows the selected cell's address, its text and any tag on it.
' The tag, rename and delete buttons change names in the workbook and then rebuild lstTags through
' the dispatcher. SwitchMode slides gridButtonControls so that it ends right-aligned while the
' selection is tagged and left-aligned otherwise.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports Microsoft.Office.Interop.Excel
Imports Action = ZenviNix.Action

Public Class uc_TagContentExcel

    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raised by hand because WPF bindings cannot see changes to these computed width and height
    ''' properties.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public ReadOnly Property uc_ActualWidthDoubled As Double
        Get
            ' For a width of 300 this gives 540, which is the same value as uc_ContentWidthDoubled
            ' for any width.
            Return ActualWidth * 2 - 60
        End Get
    End Property

    Public ReadOnly Property Half_ActualHeight() As Double
        Get
            Return ActualHeight / 2
        End Get
    End Property
    Public ReadOnly Property Half_ActualWidth() As Double
        Get
            Return ActualWidth / 2
        End Get
    End Property

    ''' <summary>
    ''' The half properties are raised on every size change, but the doubled one only when the width
    ''' changed, since it depends only on the width.
    ''' </summary>
    Private Sub uc_SizeChanged(ByVal sender As Object, ByVal e As SizeChangedEventArgs) Handles Me.SizeChanged
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Half_ActualWidth)))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Half_ActualHeight)))
        If Not e.WidthChanged Then Return
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(uc_ActualWidthDoubled)))
    End Sub
    Public ReadOnly Property uc_ContentWidthDoubled As Double
        Get
            Return (ActualWidth - 40) * 2 + 20
        End Get
    End Property
    ''' <summary>
    ''' This is a second handler for the same SizeChanged event, so both handlers run.
    ''' </summary>
    Private Sub uc_TagContent_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        If Not e.WidthChanged Then Return
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(uc_ContentWidthDoubled)))
    End Sub

    ''' <summary>
    ''' Declared before its view because field initializers run in order; otherwise the view would
    ''' be built over Nothing.
    ''' </summary>
    Public Property lstActions As New ObservableCollection(Of Action)
    Public Property viewActions As New ListCollectionView(lstActions)

    Public Property lstTags As New ObservableCollection(Of DocmoTag)
    Public Property viewTags As New ListCollectionView(lstTags)

    ''' <summary>
    ''' Wraps an Excel Name so the list can show it and can still reach the underlying Name for
    ''' delete and navigation.
    ''' </summary>
    Public Structure DocmoTag
        Private ReadOnly _N As Name
        Public Sub New(N As Name)
            _N = N
        End Sub
        Public ReadOnly Property Name As Name
            Get
                Return _N
            End Get
        End Property
        Public ReadOnly Property TagID As String
            Get
                ' For "Sheet1!Total\\2", the text before "\\" is "Sheet1!Total", and the part
                ' after "!" leaves "Total", which drops both the sheet prefix and the duplicate
                ' suffix.
                Return Split(Split(_N.Name, "\\").First, "!").Last
            End Get
        End Property
    End Structure

    Public Property wbTemplate As Workbook
    ''' <summary>
    ''' Setting DataContext to Me makes the XAML bindings resolve against this control's own
    ''' properties and views.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        DataContext = Me
    End Sub
    ''' <summary>
    ''' Lists wbTemplate's tags and the registered actions, and follows its selection.
    ''' </summary>
    Public Sub Initialize()
        ' wbTemplate must be assigned before this call. The handler is added last, so both lists
        ' exist before the first selection event arrives.
        UpdateListOfTags()
        CurateRegisteredActions()
        AddHandler wbTemplate.SheetSelectionChange, AddressOf DocumentSelectionChanged
    End Sub
    Private Sub UpdateListOfTags()
        ' The list is cleared first so that each refresh rebuilds it instead of appending
        ' duplicates.
        lstTags.Clear()
        For Each WS As Worksheet In wbTemplate.Worksheets
            ' Only names in each sheet's Names collection with exactly this Comment are listed.
            For Each N As Name In WS.Names.OfType(Of Name) _
                    .Where(Function(X) X.Comment = "Docmo Tag")
                lstTags.Add(New DocmoTag(N))
            Next
        Next
    End Sub

    Private Sub CurateRegisteredActions()
        ' The actions sheet lists one action per row in the region around the cell named "aTagID".
        ' Each Action is built from its row number.
        ' The catalogue's rows below the sheet's title and headers; Nothing when there are none.
        Dim TempList As Range = rng_GetCatalogRange(wsTagActions)
        lstActions.Clear()
        ' The list stays empty when the catalogue has no rows.
        If TempList Is Nothing Then Exit Sub
        For Each R As Range In TempList.Rows
            lstActions.Add(New Action(R.Row))
        Next
    End Sub
    Private Sub DocumentSelectionChanged(SH As Object, Target As Range)
        If boolSelectionIsTagged(wbTemplate.Application.Selection) Then
            ' Selection.name is the Name covering the selection, and both boxes receive its bare
            ' tag ID.
            Dim StrTag As String = New DocmoTag(wbTemplate.Application.Selection.name).TagID
            text_TagID.Text = StrTag
            tbTagRename.Text = StrTag
        End If
        ' These two calls run whether or not the selection is tagged.
        EditTagMode() : AnnotateSelectedText()
    End Sub
    Private Sub EditTagMode()
        If boolSelectionIsTagged(wbTemplate.Application.Selection) Then
            SwitchMode(gridButtonControls, 2)
            ' The match compares full names, including the sheet prefix.
            lbTags.SelectedItem = lstTags.FirstOrDefault(Function(T) T.Name.Name = wbTemplate.Application.Selection.Name.Name)
        Else
            SwitchMode(gridButtonControls, 1)
        End If
    End Sub
    Private Sub AnnotateSelectedText()
        With wbTemplate.Application.Selection
            Target_Content_Position.Text = .Address
            Target_Content.Text = .Text
        End With
    End Sub
    Private Sub btnTagContent_Click(sender As Object, e As RoutedEventArgs) Handles btnTagContent.Click
        ' A selection that is already tagged is left alone.
        If boolSelectionIsTagged(wbTemplate.Application.Selection) Then Return

        Dim WS As Worksheet = wbTemplate.Application.Selection.parent
        Dim counter As Integer = 1, N As Name
        Dim NewName As String
        ' With the text "Total", the loop tries "Total", then "Total\\2", then "Total\\3", and
        ' stops at the first name the sheet does not already have.
        Do
            NewName = Replace(text_TagID.Text, " ", "_") & IIf(counter > 1, "\\" & counter, "")
            ' Each existing name is compared after its "Sheet1!"-style prefix is removed, because
            ' worksheet-scoped names report that prefix.
            N = WS.Names.OfType(Of Name).FirstOrDefault(Function(X) Split(X.Name, "!").Last = NewName)
            counter += 1
        Loop Until N Is Nothing

        With WS.Names.Add(NewName, "=" & wbTemplate.Application.Selection.address)
            .Comment = "Docmo Tag"
        End With
        ' The list is rebuilt later on the UI thread, not inside this handler.
        Dispatcher.InvokeAsync(Sub() UpdateListOfTags())
    End Sub

    Private Sub btnTagSimilarContent_Click(sender As Object, e As RoutedEventArgs) Handles btnTagSimilarContent.Click
        Dim C As Range
        Dim StrSearchCriteria As String = wbTemplate.Application.Selection.text
        ' The active cell's address is kept as the stopping point, because Find wraps around the
        ' sheet.
        Dim FirstAddress As Range = wbTemplate.Application.ActiveCell
        Dim Result As MessageBoxResult
        ' Application.Cells searches the active sheet for cells whose whole value equals the
        ' selection's text.
        C = wbTemplate.Application.Cells.Find(What:=StrSearchCriteria,
                                               Lookat:=XlLookAt.xlWhole,
                                               LookIn:=XlFindLookIn.xlValues,
                                               SearchOrder:=XlSearchOrder.xlByRows,
                                               SearchDirection:=XlSearchDirection.xlNext,
                                               After:=wbTemplate.Application.ActiveCell)

        Do Until (C Is Nothing) OrElse (C.Address = FirstAddress.Address)
            If Not boolSelectionIsTagged(C) Then
                ' Select, not Activate: a cell inside the current selection would only become the
                ' active cell, and the tagging below works on the selection.
                C.Select()
                Result = MsgBox("Tag this occurrence?", MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, "Tag?")
                If Result = MessageBoxResult.Yes Then
                    ' This reuses text_TagID, so every accepted occurrence gets the same ID with a
                    ' numbered suffix.
                    btnTagContent_Click(Nothing, Nothing)
                ElseIf Result = MessageBoxResult.Cancel Then
                    Return
                End If
            End If
            ' FindNext continues from the current match and eventually wraps back to the starting
            ' cell.
            C = wbTemplate.Application.Cells.FindNext(After:=C)
        Loop
    End Sub

    Private Sub btnTagRename_Click(sender As Object, e As RoutedEventArgs) Handles btnTagRename.Click
        ' This renames the Name covering the current selection, not the item chosen in the list.
        wbTemplate.Application.Selection.Name.Name = tbTagRename.Text
        Dispatcher.InvokeAsync(Sub() UpdateListOfTags())
        SwitchMode(gridButtonControls, 0)
    End Sub
    Private Sub btnTagDelete_Click(sender As Object, e As RoutedEventArgs) Handles btnTagDelete.Click
        ' With no tag selected in the list there is nothing to delete.
        If lbTags.SelectedIndex = -1 Then Return
        Dim SelectedDocmoTag As DocmoTag = lbTags.SelectedItem
        ' This deletes the Name behind the list's selected item.
        SelectedDocmoTag.Name.Delete()
        Dispatcher.InvokeAsync(Sub() UpdateListOfTags())
        SwitchMode(gridButtonControls, 0)
    End Sub

    Private Sub lbTags_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles lbTags.MouseDoubleClick
        If lbTags.SelectedIndex = -1 Then Return
        With CType(lbTags.SelectedItem, DocmoTag)
            ' Range.Activate works only on the active sheet, so the tag's worksheet is activated
            ' first.
            .Name.parent.activate
            CType(lbTags.SelectedItem, DocmoTag).Name.RefersToRange.Activate()
        End With
    End Sub
    Private Sub lbActions_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbActions.SelectionChanged
        If CType(sender, Controls.ListBox).SelectedIndex = -1 Then Return
        ' Title is read late-bound from the Action and prefills the tag ID box.
        text_TagID.Text = CType(sender, Controls.ListBox).SelectedItem.title
    End Sub

    Private Sub lbTags_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbTags.SelectionChanged
        If CType(sender, Controls.ListBox).SelectedIndex = -1 Then Return
        text_TagID.Text = CType(CType(sender, Controls.ListBox).SelectedItem, DocmoTag).TagID
    End Sub
    Private Sub CheckCompatibility()

    End Sub
    ''' <summary>
    ''' ForceDirection 1 ends left-aligned and 2 ends right-aligned; each does nothing when the grid
    ''' is already there. Because a Byte's Nothing is 0, both an omitted argument and an explicit 0
    ''' simply toggle the grid.
    ''' </summary>
    Private Sub SwitchMode(G As Grid, Optional ForceDirection As Byte = Nothing)
        If ForceDirection <> Nothing Then
            If ForceDirection = 1 And (G.HorizontalAlignment = HorizontalAlignment.Left) Then Return
            If ForceDirection = 2 And (G.HorizontalAlignment = HorizontalAlignment.Right) Then Return
        End If
        ' CInt(True) is -1 in VB, so only the side the grid is aligned to animates. With a width
        ' of 300, a left-aligned grid animates to a margin of (-280, 0, 0, 0).
        Dim SlideAnimation = New Media.Animation.ThicknessAnimation With {
            .To = New Thickness((ActualWidth - 20) * CInt(G.HorizontalAlignment = HorizontalAlignment.Left), 0, (ActualWidth - 20) * CInt(G.HorizontalAlignment = HorizontalAlignment.Right), 0)
        }
        SlideAnimation.Duration = TimeSpan.FromSeconds(0.6)
        Media.Animation.Storyboard.SetTarget(SlideAnimation, G)
        Media.Animation.Storyboard.SetTargetProperty(SlideAnimation, New PropertyPath(FrameworkElement.MarginProperty))
        ' The two ratios add up to 0.8, which keeps them within the limit of 1 that WPF allows.
        SlideAnimation.DecelerationRatio = 0.6
        SlideAnimation.AccelerationRatio = 0.2
        ' On completion the margin resets and the alignment flips, so the new alignment holds the
        ' position the slide ended at.
        AddHandler SlideAnimation.Completed, Sub()
                                              G.Margin = New Thickness(0)
                                              G.HorizontalAlignment = IIf(G.HorizontalAlignment = HorizontalAlignment.Left, HorizontalAlignment.Right, HorizontalAlignment.Left)
                                          End Sub

        Dim StoryBoard As New Media.Animation.Storyboard
        StoryBoard.Children.Add(SlideAnimation) : StoryBoard.Begin()
    End Sub

    ''' <summary>
    ''' Both swap buttons toggle the same grid in the same way.
    ''' </summary>
    Private Sub btn_SwapToLists_Click(sender As Object, e As RoutedEventArgs) Handles btn_SwapToLists.Click
        SwitchMode(grid_SpecifyTagID)
    End Sub
    Private Sub btn_SwapToEntry_Click(sender As Object, e As RoutedEventArgs) Handles btn_SwapToEntry.Click
        SwitchMode(grid_SpecifyTagID)
    End Sub

End Class
