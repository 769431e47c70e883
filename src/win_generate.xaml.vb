' A WPF dialog lets the user pick document families and catalog files, then produces the chosen
' items on a BackgroundWorker. The constructor fills the family list from worksheet ranges and the
' document list from a FileCatalog, then blocks in ShowDialog. With OnlyRequired it preselects the
' required items and starts production on its own. btnPopulate_Click runs the pre-checks, flips
' boolSelectionMode through SwitchMode and starts BGWorker, whose DoWork handler copies files,
' creates folders or populates Excel and Word templates once per batch index. Progress reports add
' up in Bar in thousandths, and WorkComplete restores the buttons and, in silent mode, closes the
' window.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports Microsoft.Office.Interop.Word
Imports Evrinix_Shared

Public Class win_Generate
    Implements INotifyPropertyChanged
    'INotifyPropertyChanged was implemented so event would be available.(Resize)

    Public ReadOnly Property uc_ActualWidthDoubled As Double
        Get
            ' The value is twice the window width minus 60; for example, a width of 400 gives 740.
            Return 2 * Me.ActualWidth - 60
        End Get

    End Property

    ''' <summary>
    ''' These getters recompute on every read, so bindings only learn of a change through
    ''' win_SizeChanged.
    ''' </summary>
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
    ''' Bindings against DataContext = Me re-read the derived size properties only when
    ''' PropertyChanged names them. The halves are announced on every resize, but the doubled width
    ''' only when the width itself changed.
    ''' </summary>
    Private Sub win_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualWidth"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualHeight"))
        If e.WidthChanged Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("uc_ActualWidthDoubled"))
        End If
    End Sub


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach DoWork, ProgressChanged and
    ''' RunWorkerCompleted. A new worker is created for each run and set to Nothing in WorkComplete.
    ''' </summary>
    Private WithEvents BGWorker As BackgroundWorker

    ''' <summary>
    ''' True while the selection grid is shown. SwitchMode flips it before animating, and the
    ''' animation values and SetModeVisibility read the new value.
    ''' </summary>
    Private boolSelectionMode As Boolean = True

    Private WTemplate As WordTemplate
    Private WApp As WordApp
    Private IsSilentMode As Boolean = False
    Public Sub New(Optional OnlyRequired As Boolean = False, Optional SilentMode As Boolean = False)
        InitializeComponent()
        ' The XAML bindings to the size properties resolve against this window.
        DataContext = Me
        IsSilentMode = SilentMode
        Try
            IsAuthenticated = False
            ' A CurrentRegion of one row around fTitle means only the header row exists. The
            ' exception goes to the Catch, which shows the message and closes the window.
            If wsFiles.Range("fTitle").CurrentRegion.Rows.Count = 1 Then
                Throw New Exception("Please register a file first!")
            End If
            boolSelectionMode = True
            Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
            FC = New FileCatalog()
            ' Exit Sub leaves before ShowDialog, so the window is never shown when the catalog has
            ' no range.
            If FC.Range Is Nothing Then
                MsgBox("No Files found!", MsgBoxStyle.Information, "Evrinix")
                Exit Sub
            End If
            ' The fFamily column is intersected with the rows of FC.Range, so only catalog rows
            ' feed the family list, which goes through strcGetUniques with ";" as the separator
            ' argument.
            lbDocumentFamilies.ItemsSource = strcGetUniques(ThisApplication.Intersect(wsFiles.Range("fFamily").EntireColumn, FC.Range.EntireRow), ";")
            lbDocuments_Fill()
            If OnlyRequired Then
                ' The call runs synchronously on the current UI thread. It preselects the required
                ' items, falls back to a lone template when none is selected, and calls the
                ' Populate handler directly, so the worker may start before the window is shown.
                Me.Dispatcher.Invoke(Sub()
                                         For Each FI As FileItem In lbDocuments.Items : FI.Selected = FI.IsRequired : Next
                                         SelectDefaultTemplateFile()
                                         btnPopulate_Click(btnPopulate, New RoutedEventArgs())
                                     End Sub)

            End If
            ' In silent required-only mode the window is shown only while a worker is still busy.
            ' If population failed or already finished, the window closes unseen; otherwise
            ' WorkComplete closes it later.
            If IsSilentMode AndAlso OnlyRequired Then
                If BGWorker Is Nothing OrElse Not BGWorker.IsBusy Then
                    Me.Close()
                Else
                    Me.ShowDialog()
                End If
            Else
                Me.ShowDialog()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Cannot proceed.")
            Me.Close()
        End Try
    End Sub


    Private Sub btnCancelClose_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click, btnClose.Click
        Me.Close()
    End Sub

#Region "Selection stage"
    ''' <summary>
    ''' Authenticate2021 and PrePopulationRoutine must both succeed before the mode switch. Any
    ''' exception leaves the window in selection mode, logs and shows the message unless in silent
    ''' mode, and starts no worker.
    ''' </summary>
    Private Sub btnPopulate_Click(sender As Object, e As RoutedEventArgs) Handles btnPopulate.Click
        Try
            Authenticate2021()
            PrePopulationRoutine()
        Catch ex As Exception
            If Not IsSilentMode Then
                AddLog("Producing no files.", ex.Message, False)
                MsgBox("Issue(s) encountered while preparing for population: " & vbCr & ex.Message, MsgBoxStyle.Information, "Cannot proceed.")
            End If
            Exit Sub
        End Try
        Goto_ConfigSheet("Log")
        SwitchMode()
        ' Each run gets a fresh worker with progress reporting and cancellation enabled, because
        ' WorkComplete disposes the previous one.
        BGWorker = New BackgroundWorker
        BGWorker.WorkerReportsProgress = True
        BGWorker.WorkerSupportsCancellation = True
        BGWorker.RunWorkerAsync()
    End Sub

#End Region

#Region "Production stage"

    Private Sub btnOpenDirectory_Click(sender As Object, e As RoutedEventArgs) Handles btnOpenDirectory.Click
        Try
            Dim strLocation As String = "explorer.exe"
            ' The path is wrapped in double quotes after "/select, " so Explorer treats a path
            ' with spaces as one argument and highlights the first selected item's save target.
            Dim strAttributes As String = ("/select, " & Chr(34))
            Process.Start(strLocation, strAttributes & FC.List.First(Function(FI) FI.Selected).FullSaveNameAttempt & Chr(34))
        Catch ex As Exception
            AddLog(FC.List.First(Function(FI) FI.Selected).FullSaveNameAttempt, "Unable to open directory.", False)
        End Try
        Me.Close()
    End Sub

    ''' <summary>
    ''' CancelAsync only sets CancellationPending. The worker checks it after each batch pass, so
    ''' the current item still finishes. A report of 0 adds nothing to Bar but replaces the status
    ''' text.
    ''' </summary>
    Private Sub btnCancelPopulation_Click(sender As Object, e As RoutedEventArgs) Handles btnCancelPopulation.Click
        BGWorker.CancelAsync()
        BGWorker.ReportProgress(0, New Progress("Cancelling...", ""))
    End Sub
#End Region


    Private Sub btnClearFamilies_Click(sender As Object, e As RoutedEventArgs) Handles btnClearFamilies.Click
        lbDocumentFamilies.SelectedItems.Clear()
    End Sub

    Private Sub btnToggleDocuments_Click(sender As Object, e As RoutedEventArgs) Handles btnToggleDocuments.Click
        ' The caption doubles as state: RefreshSelectionState sets "Clear" when anything is
        ' selected and "Required" when nothing is, so the button either empties the selection or
        ' selects the required items.
        If btnToggleDocuments.Content = "Clear" Then
            lbDocuments.SelectedItems.Clear()
        Else
            For Each FI As FileItem In lbDocuments.Items
                FI.Selected = FI.IsRequired
            Next
            lbDocuments.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The method only acts when no catalog item is selected. A single "Template" item in the whole
    ''' catalog gets selected; with zero or two or more templates nothing changes.
    ''' </summary>
    Private Sub SelectDefaultTemplateFile() 'Assert one document is selected.
        If Not FC.List.Any(Function(FI) FI.Selected) Then
            'No File attachments are selected. See if a Template is present that is not part of any family. If it is the only one present, choose it automatically.
            Dim lstTemplate = FC.List.Where(Function(x) x.FClass = "Template").ToList
            If lstTemplate.Count = 1 Then
                lstTemplate.First.Selected = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The list is rebuilt from the catalog items whose DoesGenerate is set. With no family
    ''' selected every such item is listed; otherwise an item is listed when its Family contains any
    ''' selected family. The Items.Contains check keeps an item that matches several families from
    ''' being added twice.
    ''' </summary>
    Private Sub lbDocuments_Fill()
        lbDocuments.Items.Clear()
        For Each FI As FileItem In FC.List.Where(Function(X) X.DoesGenerate)


            If lbDocumentFamilies.SelectedItems.Count = 0 Then
                'Take them all. there is no filter
                lbDocuments.Items.Add(FI)
            Else
                For Each sFamily As String In lbDocumentFamilies.SelectedItems
                    If FI.Family.Contains(sFamily) And
                        Not lbDocuments.Items.Contains(FI) Then
                        'Family is selected and FI is not aleady in list

                        lbDocuments.Items.Add(FI)
                    End If

                Next
            End If

        Next
        ' A lone listed item is selected automatically so production can start without a click.
        If lbDocuments.Items.Count = 1 Then
            lbDocuments.SelectAll()
            lbDocuments.Focus()

        End If
        ' The note text and toggle caption are recomputed after every rebuild because the
        ' selection may have changed.
        RefreshSelectionState()
    End Sub

    Private Sub lbDocumentFamilies_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbDocumentFamilies.SelectionChanged
        lbDocuments_Fill()
    End Sub

    Private Sub lbDocuments_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbDocuments.SelectionChanged
        RefreshSelectionState()
    End Sub


    ''' <summary>
    ''' The method animates both grids and the window height together over 0.6 seconds.
    ''' SetProgressVisibility(True) first makes both grids visible with top alignment so both can be
    ''' seen sliding.
    ''' </summary>
    Private Sub SwitchMode()
        boolSelectionMode = Not boolSelectionMode
        SetProgressVisibility(True)
        Dim AniMargin As New ThicknessAnimation
        With AniMargin
            ' Entering production (boolSelectionMode now False), GridPopulate's top margin moves
            ' from 0 to -480 and slides out upward; returning reverses this.
            .From = New Thickness(0, IIf(Not boolSelectionMode, 0, -480), 0, 0)
            .To = New Thickness(0, IIf(Not boolSelectionMode, -480, 0), 0, 0)
            .Duration = New Duration(TimeSpan.FromSeconds(0.6))
        End With


        Storyboard.SetTarget(AniMargin, Me.GridPopulate)
        AniMargin.SetValue(Storyboard.TargetPropertyProperty, New PropertyPath(Grid.MarginProperty))

        AniMargin.DecelerationRatio = 0.6
        AniMargin.AccelerationRatio = 0.2

        Dim AniMargin2 As New ThicknessAnimation
        With AniMargin2
            ' Entering production, GridProgress slides from the current window height up to 0
            ' while the window shrinks to 220. Returning, it moves from 0 to 480 and the window
            ' grows back to 480.
            .From = New Thickness(0, IIf(Not boolSelectionMode, Me.ActualHeight, 0), 0, 0)
            .To = New Thickness(0, IIf(Not boolSelectionMode, 0, 480), 0, 0)
            .Duration = New Duration(TimeSpan.FromSeconds(0.6))
        End With


        Storyboard.SetTarget(AniMargin2, Me.GridProgress)
        AniMargin2.SetValue(Storyboard.TargetPropertyProperty, New PropertyPath(Grid.MarginProperty))

        AniMargin2.DecelerationRatio = 0.6
        AniMargin2.AccelerationRatio = 0.2


        Dim AniHeight As New DoubleAnimation
        With AniHeight
            .From = Me.ActualHeight
            .To = CDbl(IIf(Not boolSelectionMode, 220, 480))
            .Duration = New Duration(TimeSpan.FromSeconds(0.6))
        End With


        Storyboard.SetTarget(AniHeight, Me)
        AniHeight.SetValue(Storyboard.TargetPropertyProperty, New PropertyPath(HeightProperty))

        AniHeight.DecelerationRatio = 0.6
        AniHeight.AccelerationRatio = 0.2


        ' The off-screen grid is collapsed only after the slide ends, so it stays visible during
        ' the animation.
        AddHandler AniMargin.Completed, Sub()
                                            SetModeVisibility()
                                        End Sub

        Dim SB As New Storyboard
        With SB
            .Children.Add(AniMargin)
            .Children.Add(AniMargin2)
            .Children.Add(AniHeight)
            .Begin()
        End With
    End Sub

    Private Sub RefreshSelectionState()
        ' The count shows the selected items, or every listed item when none is selected. For
        ' example, 5 listed and 0 selected shows 5.
        tbNote.Text = "Items selected for production: " & IIf(lbDocuments.SelectedItems.Count > 0, lbDocuments.SelectedItems.Count, lbDocuments.Items.Count)

        If lbDocuments.SelectedItems.Count = 0 Then
            btnToggleDocuments.Content = "Required"
        Else
            btnToggleDocuments.Content = "Clear"
        End If

    End Sub

    Private Sub SetModeVisibility()
        If Not boolSelectionMode Then 'Production Mode
            GridPopulate.Visibility = Visibility.Collapsed
            GridPopulate.VerticalAlignment = VerticalAlignment.Top
            GridProgress.Visibility = Visibility.Visible
            GridProgress.VerticalAlignment = VerticalAlignment.Stretch
        Else 'Selection Mode
            GridProgress.Visibility = Visibility.Collapsed
            GridProgress.VerticalAlignment = VerticalAlignment.Top
            GridPopulate.Visibility = Visibility.Visible
            GridPopulate.VerticalAlignment = VerticalAlignment.Stretch
        End If
    End Sub


#Region "Back Worker Routine"

    ''' <summary>
    ''' Passing True resets Bar to 0 and swaps Close and Open for Cancel. Passing False restores
    ''' them after the run.
    ''' </summary>
    Private Sub SetProgressVisibility(boolStart As Boolean)
        If boolStart Then
            'Halve visibility of tiles and buttons. Show progress control
            GridPopulate.Visibility = Visibility.Visible
            GridPopulate.VerticalAlignment = VerticalAlignment.Top
            GridProgress.Visibility = Visibility.Visible
            GridProgress.VerticalAlignment = VerticalAlignment.Top

            Bar.Value = 0

            btnCancelPopulation.Visibility = Visibility.Visible
            btnClose.Visibility = Visibility.Hidden
            btnOpenDirectory.Visibility = Visibility.Hidden
        Else
            btnCancelPopulation.Visibility = Visibility.Hidden
            btnClose.Visibility = Visibility.Visible
            btnOpenDirectory.Visibility = Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' The handler runs on a worker thread. Status reaches the UI only through ReportProgress,
    ''' whose value UpdateProgress divides by 1000.
    ''' </summary>
    Private Sub GenerateSelectedFiles(sender As Object, e As DoWorkEventArgs) Handles BGWorker.DoWork
        ' Adding 2000 advances Bar by 2; the per-file steps below share the remaining 98000, so a
        ' full run adds up to 100.
        BGWorker.ReportProgress(2000, New Progress("Initializing...", ""))

        Try
            Try
                WApp = New WordApp(True, False)
                Try
                    Action.appWord = WApp.App
                Catch ex As Exception
                    If isDevMode Then
                        MsgBox(ex.Message)
                    End If
                End Try

                ' The 98000 budget is split evenly over the selected items and then over each
                ' item's batch passes. For example, 4 selected items give 24500 each, and a
                ' BatchCount of 2 reports 12250 per pass.
                Dim AjustedStepPerFile As Integer = (98000 / FC.List.FindAll(Function(F) F.Selected).Count) 'strStepPerFile

                ' The evrinix_BatchIndex name is optional. When present, each pass writes the
                ' current index into it and recalculates its sheet so formulas see the index
                ' before population.
                Dim Name As Microsoft.Office.Interop.Excel.Name = GetNameOrNothing(wbEvrinix, "evrinix_BatchIndex")
                Dim s As String
                For Each FItem As FileItem In FC.List.Where(Function(X) X.Selected)
                    ' The index restarts for every item and rises by one at the top of each pass
                    ' until it equals BatchCount; a BatchCount of 3 gives passes 1, 2 and 3.
                    Action.BatchIndex_Template = 0
                    Dim BatchCount As Integer = FItem.BatchCount
                    Do
                        Action.GrossExecutions = 0
                        'Value of the BatchIndex to be set.
                        Action.BatchIndex_Template += 1

                        If Name IsNot Nothing Then
                            Name.RefersToRange.Value = Action.BatchIndex_Template
                            Name.RefersToRange.Parent.calculate()
                        End If

                        ' Multi-batch items get a suffix such as " (2 of 3)" in status and log
                        ' text; single-batch items get none.
                        s = IIf(BatchCount > 1, " (" & Action.BatchIndex_Template & " of " & BatchCount & ")", "")

                        Select Case FItem.FClass
                            Case "File", "Static", "Document" 'Distribute
                                BGWorker.ReportProgress(AjustedStepPerFile / BatchCount, New Progress("Distributing", FItem.Title))
                                AddLog(FItem.Title, "Distributing", False)
                                ' The source is copied to the item's save name, overwriting any
                                ' existing file.
                                FileIO.FileSystem.CopyFile(FItem.Location, FItem.GetFullSaveName(), True)


                            Case "Folder"
                                BGWorker.ReportProgress(AjustedStepPerFile / BatchCount, New Progress("Creating Folder", FItem.Title))
                                AddLog(FItem.Title, "Creating Folder", False)

                                ' The directory path goes through ActOnTagsIn_String.Go before the
                                ' folder is created.
                                IO.Directory.CreateDirectory(ActOnTagsIn_String.Go(FItem.Directory(), True))

                            Case "Template" 'Populate
                                ' Screen updating is turned on and the workbook window made
                                ' visible before population. The Excel branch turns updating off
                                ' only while it populates.
                                ThisApplication.ScreenUpdating = True
                                wbEvrinix.Windows(1).Visible = True
                                Try
                                    BGWorker.ReportProgress(AjustedStepPerFile / BatchCount, New Progress("Populating Template", FItem.Title & s))
                                    AddLog("Populating", FItem.Title & s, False)
                                    ' The branch is chosen by substring: ".xl" catches Excel
                                    ' extensions and ".do" Word ones. A location matching neither
                                    ' produces and logs nothing.
                                    Select Case True
                                        Case FItem.Location.Contains(".xl")
                                            ThisApplication.ScreenUpdating = False
                                            'Opening Excel File
                                            Dim WChild As New ExcelTemplate(FItem)

                                            WChild.Populate() 'That does it for the bookmarks.
                                            WChild.Save("")
                                            LogProduction2021(FItem.FullSaveNameAttempt, Action.GrossExecutions, Action.BatchIndex_RepeatingSection)
                                            AddLog("Saving", FItem.FullSaveNameAttempt, False)
                                            ThisApplication.ScreenUpdating = True
                                        Case FItem.Location.Contains(".do")

                                            ' The template opens in the shared WApp instance, and
                                            ' reading layout is switched off on the active window
                                            ' before population.
                                            WTemplate = New WordTemplate(WApp.Open(FItem.Location))

                                            With WApp.App.ActiveWindow.View
                                                If .ReadingLayout Then
                                                    .ReadingLayout = False
                                                End If
                                            End With

                                            WTemplate.Populate(FItem.Title)

                                            ' Only the first table of contents is updated, after
                                            ' population, so its entries reflect the filled text.
                                            If WTemplate.Doc.TablesOfContents.Count > 0 Then
                                                'Update ToC
                                                WTemplate.Doc.TablesOfContents(1).Update()
                                            End If
                                            WTemplate.Save(FItem, "")
                                            System.Diagnostics.Debug.Print("finished saving")
                                            LogProduction2021(FItem.FullSaveNameAttempt, Action.GrossExecutions, Action.BatchIndex_RepeatingSection)
                                    End Select
                                Catch ex As Exception
                                    ' Errors are logged per pass and the loop goes on, so one
                                    ' failing template does not stop the other items.
                                    ThisApplication.ScreenUpdating = True 'In case of error, return to default state.
                                    AddLog(FItem.Title, "Error populating" & s & ": " & ex.Message, False)
                                End Try
                            Case Else
                                AddLog(FItem.Title, "Unrecognized File Class.", False)
                        End Select

                        ' Cancellation is checked after each pass, and Exit For leaves both the Do
                        ' loop and the item loop.
                        If BGWorker.CancellationPending Then e.Cancel = True : Exit For

                    Loop Until Action.BatchIndex_Template = BatchCount
                Next
            Catch ex As Exception
                ' Adding 100000 advances Bar by 100, and the rethrow makes RunWorkerCompleted
                ' receive it in e.Error.
                BGWorker.ReportProgress(100000, New Progress("Aborted", ""))
                AddLog("Error encountered while initializing file generation.", If(isDevMode, ex.Message, ""), False)
                Throw
            End Try
        Finally
            If WApp IsNot Nothing Then WApp.Dispose()
        End Try
        If WApp IsNot Nothing Then WApp.Dispose()
    End Sub

    ''' <summary>
    ''' ProgressChanged runs on the UI thread. Bar accumulates each report instead of being set, so
    ''' the reports' sizes must add up to the full range.
    ''' </summary>
    Sub UpdateProgress(sender As Object, e As ProgressChangedEventArgs) Handles BGWorker.ProgressChanged
        Dim P As Progress = CType(e.UserState, Progress)
        tbStatusMain.Text = P.StatusMain
        tbStatusSub.Text = P.StatusSub
        Bar.Value = Bar.Value + (e.ProgressPercentage / 1000)
    End Sub

    ''' <summary>
    ''' An error takes precedence over cancellation in the status text. The worker is then disposed
    ''' and cleared, so the constructor's Nothing check treats it as finished.
    ''' </summary>
    Private Sub WorkComplete(sender As Object, e As RunWorkerCompletedEventArgs) Handles BGWorker.RunWorkerCompleted
        'stop Progress
        SetProgressVisibility(False)
        If e.Error IsNot Nothing Then
            tbStatusSub.Text = "Error: " & e.Error.Message
        ElseIf e.Cancelled Then
            tbStatusSub.Text = "Process Canceled!"
        Else
            tbStatusMain.Text = "Complete!"
            tbStatusSub.Text = ""

        End If
        BGWorker.Dispose()
        BGWorker = Nothing

        If IsSilentMode Then
            Me.Close()
        End If
    End Sub

#End Region

End Class
