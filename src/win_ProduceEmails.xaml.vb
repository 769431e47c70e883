' A WPF dialog, owned by the Excel window, where the user picks email items (optionally filtered
' by family) and then produces them on a background worker while a progress panel reports status.
' The constructor builds the catalogs, fills both lists and shows the window modally. The Populate
' button authenticates, slides the selection grid away with SwitchMode and starts a fresh worker.
' The worker's DoWork, ProgressChanged and RunWorkerCompleted handlers share the catalog, the
' Outlook/Word objects and the progress bar, and the completion handler disposes the worker.
Imports System.ComponentModel

Imports Microsoft.Office.Tools.Excel
Imports Microsoft.Office.Interop.Excel

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Interop

Public Class win_ProduceEmails
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Derived from the window width: a 400-wide window gives 400*2-60 = 740. Change notification
    ''' is raised only when the width changes.
    ''' </summary>
    Public ReadOnly Property uc_ActualWidthDoubled As Double
        Get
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
    ''' These computed properties have no setters, so raising PropertyChanged here is the only way
    ''' bindings against the window (DataContext = Me) re-read them after a resize.
    ''' </summary>
    Private Sub win_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Half_ActualWidth)))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Half_ActualHeight)))
        If e.WidthChanged = True Then RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(uc_ActualWidthDoubled)))
    End Sub

    Private WithEvents BGWorker As BackgroundWorker

    Public Sub New(Optional OnlyRequired As Boolean = False, Optional SilentMode As Boolean = False)
        InitializeComponent()
        Me.DataContext = Me

        IsSilentMode = SilentMode

        Try
            IsAuthenticated = False
            ' A CurrentRegion of one row means nothing exists beyond the eTitle row itself. The
            ' thrown message reaches the Catch below, which shows it and closes the window.
            If wsEmails.Range("eTitle").CurrentRegion.Rows.Count = 1 Then Throw New Exception("Please register a email first!")
            boolSelectionMode = True
            ' Making Excel's window the owner lets CenterOwner position the dialog over Excel and
            ' keeps it in front of it.
            Dim helper As New WindowInteropHelper(Me) : helper.Owner = wbEvrinix.Application.Hwnd

            Me.WindowStartupLocation = WindowStartupLocation.CenterOwner

            'Set up catalogs
            EC = New EmailItem_Catalog
            ' Exit Sub returns before ShowDialog, so the window is never shown when either catalog
            ' has no range.
            If EC.Range Is Nothing Then MsgBox("No Emails found!", MsgBoxStyle.Information, "Evrinix") : Exit Sub
            FC = New FileCatalog()
            If FC.Range Is Nothing Then MsgBox("No Files found!", MsgBoxStyle.Information, "Evrinix") : Exit Sub

            'Fill Controls
            lbEmailFamilies.ItemsSource = strcGetUniques(ThisApplication.Intersect(wsEmails.Range("eFamily").EntireColumn, EC.Range.EntireRow), ";")
            lbEmails_Fill()
            ' Invoke runs synchronously on the UI thread: required items are selected and
            ' population starts before ShowDialog, so the dialog opens with production already
            ' running.
            If OnlyRequired Then Me.Dispatcher.Invoke(Sub()
                                                          For Each itm As EmailItem In lbEmails.Items : itm.Selected = itm.IsRequired : Next
                                                          btnPopulate_Click(btnPopulate, New RoutedEventArgs)
                                                      End Sub)
            ' ShowDialog blocks until the window closes, so the caller's New does not return until
            ' production and the dialog are finished.
            Me.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Cannot proceed.")
            Me.Close()
        End Try
    End Sub
#Region "Properties"
    ''' <summary>
    ''' True while the selection grid is the active panel; SwitchMode flips it and SetModeVisibility
    ''' reads it.
    ''' </summary>
    Dim boolSelectionMode As Boolean = True
    Dim WTemplate As WordTemplate
    Dim WApp As WordApp
    Dim OApp As OutlookApp
    Dim EC As EmailItem_Catalog
    Dim IsSilentMode As Boolean = False
#End Region

#Region "LB Mode"
    Private Sub btnCancelClose_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click, btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnPopulate_Click(sender As Object, e As RoutedEventArgs) Handles btnPopulate.Click
        ' A failed authentication stops here, before the mode switch, so the window stays in
        ' selection mode. 64 is the Information message style.
        Try : Server_Comms.Authenticate2021() : Catch ex As Exception : MsgBox("Issue(s) encountered while preparing for population: " + vbCr + ex.Message, 64, "Cannot proceed.") : Exit Sub : End Try
        Goto_ConfigSheet("Log")
        SwitchMode()
        ' A new worker is created for each run because WorkComplete disposes it and sets it to
        ' Nothing.
        BGWorker = New BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
        BGWorker.RunWorkerAsync()
    End Sub

    Private Sub btnCancelPopulation_Click(sender As Object, e As RoutedEventArgs) Handles btnCancelPopulation.Click
        BGWorker.CancelAsync()
        ' A progress value of 0 only replaces the status text; the bar does not move.
        BGWorker.ReportProgress(0, New Progress("Cancelling...", ""))
    End Sub

    Private Sub btnClearFamilies_Click(sender As Object, e As RoutedEventArgs) Handles btnClearFamilies.Click
        lbEmailFamilies.SelectedItems.Clear()
    End Sub


    Private Sub btnToggleEmails_Click(sender As Object, e As RoutedEventArgs) Handles btnToggleEmails.Click
        ' The button caption doubles as state; RefreshSelectionState sets it to Clear whenever
        ' something is selected.
        If btnToggleEmails.Content = "Clear" Then
            lbEmails.SelectedItems.Clear()
        Else
            For Each itm As EmailItem In lbEmails.Items
                itm.Selected = itm.IsRequired
            Next
            lbEmails.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the email list. With no family selected it shows every item. Otherwise it shows
    ''' items whose Family contains any selected family. The Contains check stops an item that
    ''' matches two selected families from being added twice.
    ''' </summary>
    Private Sub lbEmails_Fill()
        lbEmails.Items.Clear()
        For Each itm As EmailItem In EC.List
            If lbEmailFamilies.SelectedItems.Count = 0 Then
                lbEmails.Items.Add(itm)
            Else
                For Each s As String In lbEmailFamilies.SelectedItems
                    If itm.Family.Contains(s) And Not lbEmails.Items.Contains(itm) Then lbEmails.Items.Add(itm)
                Next
            End If
        Next
        ' A lone remaining item is selected automatically, which in turn fires
        ' lbEmails_SelectionChanged.
        If lbEmails.Items.Count = 1 Then lbEmails.SelectAll() : lbEmails.Focus()

        RefreshSelectionState()
    End Sub

    Private Sub lbEmailFamilies_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbEmailFamilies.SelectionChanged
        lbEmails_Fill()
    End Sub

    Private Sub lbEmails_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbEmails.SelectionChanged
        RefreshSelectionState()
    End Sub

#End Region

    ''' <summary>
    ''' Both grids are made visible first so they can be seen sliding. Over 0.6 s, leaving selection
    ''' mode moves the populate grid up 480, slides the progress grid from the window bottom to the
    ''' top and shrinks the window to 220 high. Returning to selection mode reverses this toward a
    ''' height of 480. SetModeVisibility runs when the first animation completes and collapses
    ''' whichever grid is now off screen.
    ''' </summary>
    Private Sub SwitchMode()
        boolSelectionMode = Not boolSelectionMode
        SetProgressVisibility(True)

        Dim ani As New ThicknessAnimation(New Thickness(0, IIf(boolSelectionMode = False, 0, -480), 0, 0), New Thickness(0, IIf(boolSelectionMode = False, -480, 0), 0, 0), New Duration(TimeSpan.FromSeconds(0.6)))
        Storyboard.SetTarget(ani, GridPopulate)
        Storyboard.SetTargetProperty(ani, New PropertyPath(FrameworkElement.MarginProperty))
        ani.DecelerationRatio = 0.6 : ani.AccelerationRatio = 0.2

        Dim ani2 As New ThicknessAnimation(New Thickness(0, IIf(boolSelectionMode = False, ActualHeight, 0), 0, 0), New Thickness(0, IIf(boolSelectionMode = False, 0, 480), 0, 0), New Duration(TimeSpan.FromSeconds(0.6)))
        Storyboard.SetTarget(ani2, GridProgress)
        Storyboard.SetTargetProperty(ani2, New PropertyPath(FrameworkElement.MarginProperty))
        ani2.DecelerationRatio = 0.6 : ani2.AccelerationRatio = 0.2

        Dim ani3 As New DoubleAnimation(Me.ActualHeight, IIf(boolSelectionMode = False, 220, 480), New Duration(TimeSpan.FromSeconds(0.6)))
        Storyboard.SetTarget(ani3, Me)
        Storyboard.SetTargetProperty(ani3, New PropertyPath(FrameworkElement.HeightProperty))
        ani3.DecelerationRatio = 0.6 : ani3.AccelerationRatio = 0.2

        AddHandler ani.Completed, Sub() SetModeVisibility()

        Dim Story As New Storyboard
        Story.Children.Add(ani)
        Story.Children.Add(ani2)
        Story.Children.Add(ani3)
        Story.Begin()
    End Sub

    Private Sub RefreshSelectionState()
        ' When nothing is selected the count falls back to every listed item, so 0 selected out of
        ' 5 shows 5.
        tbNote.Text = "Items selected for production: " & IIf(lbEmails.SelectedItems.Count > 0, lbEmails.SelectedItems.Count, lbEmails.Items.Count)
        If lbEmails.SelectedItems.Count = 0 Then btnToggleEmails.Content = "Required" Else btnToggleEmails.Content = "Clear"
    End Sub
    Private Sub SetModeVisibility()
        If Not boolSelectionMode Then
            GridPopulate.Visibility = Visibility.Collapsed
            GridPopulate.VerticalAlignment = VerticalAlignment.Top

            GridProgress.Visibility = Visibility.Visible
            GridProgress.VerticalAlignment = VerticalAlignment.Stretch
        Else
            GridProgress.Visibility = Visibility.Collapsed
            GridProgress.VerticalAlignment = VerticalAlignment.Top

            GridPopulate.Visibility = Visibility.Visible
            GridPopulate.VerticalAlignment = VerticalAlignment.Stretch
        End If
    End Sub

    ''' <summary>
    ''' Before the slide, both grids sit at the top and the bar is reset to 0. After the run, only
    ''' Cancel is swapped back for Close.
    ''' </summary>
    Private Sub SetProgressVisibility(boolStart As Boolean)
        If boolStart Then
            GridPopulate.Visibility = Visibility.Visible
            GridPopulate.VerticalAlignment = VerticalAlignment.Top

            GridProgress.Visibility = Visibility.Visible
            GridProgress.VerticalAlignment = VerticalAlignment.Top

            Bar.Value = 0

            btnCancelPopulation.Visibility = Visibility.Visible
            btnClose.Visibility = Visibility.Hidden
        Else
            btnCancelPopulation.Visibility = Visibility.Hidden
            btnClose.Visibility = Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Progress values are in thousandths of a bar unit: 2000 adds 2 at start and 98000 is split
    ''' across selected items. With 4 selected, each report adds 24500, which is 24.5 on the bar.
    ''' </summary>
    Private Sub GenerateSelectedEmails(sender As Object, Args As DoWorkEventArgs) Handles BGWorker.DoWork
        BGWorker.ReportProgress(2000, New Progress("Initializing...", ""))
        Try
            OApp = New OutlookApp()
            AC = New ActionCatalog(False)

            Dim dblMaxProgress As Double = 98000
            ' The share is per selected item, but it is reported once per batch, so an item with
            ' three batches advances the bar three times.
            Dim MaxIncrement As Integer = dblMaxProgress / EC.List.FindAll(Function(E) E.Selected = True).Count, strTitleAddition As String
            ' When the optional evrinix_BatchIndex name exists, it receives the current batch
            ' number. Its sheet is then recalculated before composing, so formulas reflect that
            ' batch.
            Dim BIndex As Name = GetNameOrNothing(wbEvrinix, "evrinix_BatchIndex")

            For Each EIT As EmailItem In EC.List.Where(Function(X) X.Selected = True)
                BatchIndex_Template = 0
                Dim BatchCount As Integer = EIT.BatchCount

                ' Batches are numbered from 1 up to the item's BatchCount. The body runs at least
                ' once.
                Do
                    GrossExecutions = 0
                    BatchIndex_Template += 1
                    If BIndex IsNot Nothing Then BIndex.RefersToRange.Value = BatchIndex_Template : BIndex.RefersToRange.Parent.calculate

                    ' The suffix is added only for multi-batch items, for example " (2 of 3)".
                    strTitleAddition = IIf(BatchCount > 1, " (" & BatchIndex_Template & " of " & BatchCount & ")", "")

                    BGWorker.ReportProgress(MaxIncrement, New Progress("Composing email.", EIT.Title + strTitleAddition))
                    AddLog("Composing Email", EIT.Title + strTitleAddition, False)

                    EIT.CompileAndSend(WApp, OApp)

                    LogProduction2021(EIT.Title, GrossExecutions, BatchIndex_RepeatingSection)
                    ' Cancellation is checked only after a batch has been sent; Exit For leaves
                    ' both the batch loop and the item loop.
                    If BGWorker.CancellationPending Then Args.Cancel = True : Exit For
                Loop Until BatchIndex_Template = BatchCount
            Next

        Catch ex As Exception
            ' Rethrown after logging, so RunWorkerCompleted shows the Error instead of "Complete!".
            BGWorker.ReportProgress(100000, New Progress("Aborted", ""))
            ' The exception text is logged only in dev mode.
            AddLog("Error encountered while initializing email production.", If(isDevMode, ex.Message, ""), False)
            Throw
        Finally
            ' Word, started for a template body, is quit here; Outlook stays.
            If WApp IsNot Nothing Then WApp.Dispose() : WApp = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. Each report adds to the bar rather than setting it, so the bar's
    ''' value is the running total.
    ''' </summary>
    Public Sub UpdateProgress(sender As Object, e As ProgressChangedEventArgs) Handles BGWorker.ProgressChanged
        Dim P As Progress = e.UserState
        tbStatusMain.Text = P.StatusMain : tbStatusSub.Text = P.StatusSub
        Bar.Value = Bar.Value + e.ProgressPercentage / 1000
    End Sub

    Private Sub WorkComplete(sender As Object, e As RunWorkerCompletedEventArgs) Handles BGWorker.RunWorkerCompleted
        SetProgressVisibility(False)
        ' An error takes precedence over cancellation, and only a clean finish shows Complete!.
        If e.Error IsNot Nothing Then tbStatusSub.Text = "Error: " + e.Error.Message Else If e.Cancelled Then tbStatusSub.Text = "Process Canceled!" Else tbStatusMain.Text = "Complete!" : tbStatusSub.Text = ""
        BGWorker.Dispose() : BGWorker = Nothing
        ' In silent mode the window closes by itself once production ends, which lets the blocked
        ' constructor return.
        If IsSilentMode Then Me.Close()
    End Sub

End Class
