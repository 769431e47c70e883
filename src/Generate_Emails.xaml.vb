' Lists email rows read from an Excel sheet in a window and sends the selected ones on a
' BackgroundWorker while a progress bar and status texts follow along. The constructor turns each
' row below the "eTitle" cell into an EmailItem bound to lbEmails. Compose starts the worker, and
' its DoWork handler walks the list, sending each selected item and logging failures per email.
' ProgressChanged adds each report to the bar, and RunWorkerCompleted shows the result and
' disposes the worker. The size properties are bound from XAML and refreshed through
' PropertyChanged.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Excel = Microsoft.Office.Interop.Excel
Class win_GenerateEmails
    Implements INotifyPropertyChanged

    Dim WithEvents BGWorker As BackgroundWorker
    Dim lstEmails As ObservableCollection(Of EmailItem)
    Private Property O As OutlookApp = Nothing
    Private Property W As WordApp = Nothing
    ''' <summary>
    ''' A window 500 wide gives 500 * 2 - 60 = 940.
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
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub uc_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged 'For resizing usercontrol.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualWidth"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualHeight"))
        ' Only the doubled width depends on width alone, so it is re-raised only when the width
        ' actually changed.
        If e.WidthChanged Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("uc_ActualWidthDoubled"))

        End If
    End Sub
    Public Sub New(Optional OnlyRequired As Boolean = False)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Me
        Try
            ' A one-row region holds only the title row, so there are no emails; the Catch shows
            ' the message and closes the window.
            If wsEmails("eTitle").CurrentRegion.Rows.Count = 1 Then
                Throw New Exception("Please register a email first!")
            Else
                Dim cReg As Excel.Range = wsEmails("eTitle").CurrentRegion
                ' This counts rows from the region top through the title. With the region starting
                ' at row 3, the title at row 4 and 10 rows in all, it gives 4 + 1 - 3 = 2, so the
                ' region becomes 8 rows shifted down 2, covering rows 5 to 12.
                Dim intTitleRow As Integer = wsEmails("eTitle").Row + 1 - cReg.Row
                cReg = cReg.Resize(cReg.Rows.Count - intTitleRow).Offset(intTitleRow, 0)
                lstEmails = New ObservableCollection(Of EmailItem)
                lbEmails.ItemsSource = lstEmails
                For Each Mail_Row As Excel.Range In cReg.Rows
                    lstEmails.Add(New EmailItem(Mail_Row.Row))
                Next
                cReg = Nothing
                FC = New FileCatalog
                ' The window is shown only after the rows have loaded; on any failure it is closed
                ' instead.
                Me.Show()
            End If
        Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Cannot proceed.")
                Me.Close()
        End Try

    End Sub
    Private Sub Compose()
        spControlsCompleted.Visibility = Visibility.Collapsed
        ' A new worker is needed on every run because WorkComplete disposes and clears the
        ' previous one.
        BGWorker = New BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
        BGWorker.RunWorkerAsync()
    End Sub
    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
    Private Sub btnOpenFolder_Click(sender As Object, e As RoutedEventArgs) Handles btnOpenFolder.Click
        O.OpenSentFolder()

    End Sub
    Private Sub SendSelectedEmails() Handles BGWorker.DoWork
        BGWorker.ReportProgress(2000, New Progress("Initializing...", ""))
        Try
            O = New OutlookApp
            ' Each selected email adds this share of 98000 and the start adds 2000; the bar
            ' divides by 1000, so the total reaches 100. With 4 selected, each adds 24500, which
            ' is 24.5 on the bar. With none selected, the Infinity result cannot convert to
            ' Integer, and the outer Catch logs it and passes it on.
            Dim intOneEmailIncrement As Integer = 98000 / lstEmails.ToList.FindAll(Function(E) E.Selected).Count
            Dim nmBatchIndex As Excel.Name = GetNameOrNothing(wbEvrinix, "evrinix_BatchIndex")
            For Each E As EmailItem In lstEmails
                ' This reset runs before the selection check, so it happens for unselected items
                ' too.
                BatchIndex_Template = 0
                Dim intBatchCount As Integer = E.BatchCount
                If Not E.Selected Then Continue For
                ' One failing email is logged under its own title and the loop moves on to the
                ' next.
                Try
                    BGWorker.ReportProgress(intOneEmailIncrement, New Progress("Composing email.", E.Title))
                    AddLog(E.Title, "Generating email.", False)
                    E.CompileAndSend(W, O)
                Catch ex As Exception
                    AddLog(E.Title, ex.Message, False)
                End Try
                ' Cancellation is checked only after each selected email has finished.
                If BGWorker.CancellationPending Then Exit For
            Next
        Catch ex As Exception
            AddLog("Emailing", "Error: " & ex.Message, False)
            ' Rethrowing makes the error reach WorkComplete as e.Error.
            Throw
        Finally
            ' W is disposed whether the loop finished or failed.
            If W IsNot Nothing Then W.Dispose()
        End Try
    End Sub
    Private Sub UpdateProgress(sender As Object, e As ProgressChangedEventArgs) Handles BGWorker.ProgressChanged
        Dim p As Progress = e.UserState
        ' The status texts and bar are updated on the window's own thread.
        Me.Dispatcher.Invoke(Sub()
                                 tbStatusMain.Text = p.StatusMain
                                 tbStatusSub.Text = p.StatusSub
                                 ' Each report is added to the current value, so the bar's final
                                 ' position is the sum of all reports.
                                 Bar.Value = Bar.Value + (e.ProgressPercentage / 1000)
                             End Sub)
    End Sub
    Private Sub WorkComplete(sender As Object, e As RunWorkerCompletedEventArgs) Handles BGWorker.RunWorkerCompleted
        Me.Dispatcher.Invoke(Sub()
                                 spControlsCompleted.Visibility = Visibility.Visible
                                 ' An error takes precedence over cancellation; in both cases
                                 ' tbStatusMain keeps its last text.
                                 If e.Error IsNot Nothing Then
                                     tbStatusSub.Text = "Error: " & e.Error.Message
                                 ElseIf e.Cancelled Then
                                     tbStatusSub.Text = "Process Canceled!"
                                 Else
                                     tbStatusMain.Text = "Complete!"
                                     tbStatusSub.Text = ""
                                 End If
                                 ' Clearing the field lets the next Compose start from a fresh
                                 ' worker.
                                 BGWorker.Dispose()
                                 BGWorker = Nothing
                             End Sub)
    End Sub
End Class
