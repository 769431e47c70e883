' Edits one row of the wsEmails sheet through range-bound controls, a body text box with a
' template file chooser, and an attachments control, with undo and redo handled by an
' ActionRollbackManager. PointToSelection must run first. It binds every control to the chosen
' row, records the row as OriginalState and only then turns change tracking on. Edits from the UI
' reach the manager through OnUIUpdated. The manager calls back RestoreOriginalState and
' RestoreModifiedState, and both write the stored state to the sheet and the controls through
' LoadUIFromEmailState.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Office.Interop

Public Class uc_EmailManagement
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Set on each PointToSelection; ModifiedState stays empty, with a Nothing EmailItem, until
    ''' RestoreOriginalState first runs.
    ''' </summary>
    Private OriginalState As EmailManagementState
    Private ModifiedState As EmailManagementState

    ''' <summary>
    ''' One snapshot of the edited row: the EmailItem plus the template index, where -1 means the
    ''' body is typed text rather than a chosen file.
    ''' </summary>
    Private Structure EmailManagementState
        Property EmailItem As EmailItem
        Property FileIndex As Integer
    End Structure

    Public ReadOnly Property uc_ActualWidthDoubled As Double
        Get
            ' Twice the width less a fixed 60; for an ActualWidth of 300 this gives 600 - 60 =
            ' 540.
            Return Me.ActualWidth * 2.0 - (40.0 + 20.0)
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
    ''' These properties are computed, so bindings only refresh when told; both half sizes are
    ''' raised on any resize, the doubled width only when the width changed.
    ''' </summary>
    Private Sub uc_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualWidth"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualHeight"))

        If e.WidthChanged Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("uc_ActualWidthDoubled"))
        End If
    End Sub

    ''' <summary>
    ''' The setter is private, and ConfigureRollbackManager is the only place that sets it.
    ''' </summary>
    Public Property ActionRollbackManager As ActionRollbackManager
        Get
            Return _actionRollbackManager
        End Get
        Private Set(value As ActionRollbackManager)
            _actionRollbackManager = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(ActionRollbackManager)))
        End Set
    End Property
    Private _actionRollbackManager As ActionRollbackManager

#Region "Init"
    Sub New()
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        ConfigureRollbackManager()
        ' The control is its own binding source, so the XAML can bind to the size properties and
        ' ActionRollbackManager.
        Me.DataContext = Me
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Utilities"

    Private Sub ConfigureRollbackManager()
        ' Both callbacks must be attached before tracking is switched on, since the manager uses
        ' them to undo and redo.
        Me.ActionRollbackManager = New ActionRollbackManager
        Me.ActionRollbackManager.RestoreModifiedStateAction = AddressOf RestoreModifiedState
        Me.ActionRollbackManager.RestoreOriginalStateAction = AddressOf RestoreOriginalState
    End Sub


    ''' <summary>
    ''' Worksheet row under edit; it stays 0 until PointToSelection runs, and every cell write below
    ''' uses it.
    ''' </summary>
    Dim intEditingRow As Integer = 0
    Public Sub PointToSelection(intRow As Integer)
        _WPF_LO_Protocol.Initialize()
        ActionRollbackManager.Reset()
        ' Tracking stays off while the controls are loaded from the row and is turned back on only
        ' after OriginalState is recorded.
        Me.ActionRollbackManager.IsChangeTrackingOn = False

        intEditingRow = intRow
        tb_EditingRow.Text = intEditingRow
        SetRangeControlsForSelectedRow(intRow)

        ctrl_Body.Initialize(
                    wsEmails.Cells(intRow, wsEmails.Range("eBody").Column),
                    "Template")

        ctrl_Attachments.Initialize(wsEmails.Cells(intRow, wsEmails.Range("eAttachments").Column))

        ' An index of -1 means no template file is selected, so the cell text is shown as a typed
        ' body. Otherwise the box is emptied with its handler detached: a box that kept the focus
        ' would else clear the template choice and the cell.
        If ctrl_Body.cb_Files.SelectedIndex = -1 Then
            tb_Body.Text = wsEmails.Cells(intEditingRow, wsEmails.Range("eBody").Column).Text
        Else
            RemoveHandler tb_Body.TextChanged, AddressOf tb_Body_TextChanged
            tb_Body.Text = String.Empty
            AddHandler tb_Body.TextChanged, AddressOf tb_Body_TextChanged
        End If

        ' The baseline for undo is the row as loaded, plus the formulas read from the range
        ' controls just bound above.
        Dim ei = New EmailItem(intEditingRow)
        SaveRangeFormulasInEmailItem(ei)
        OriginalState = New EmailManagementState With {.EmailItem = ei, .FileIndex = ctrl_Body.cb_Files.SelectedIndex}
        wsEmails.Rows(intEditingRow).EntireRow.Select()
        Me.ActionRollbackManager.IsChangeTrackingOn = True
    End Sub

    Private Sub SetRangeControlsForSelectedRow(intRow As Integer)
        Dim callback As New Global_Functions.WorkbookMethod(AddressOf OnUIUpdated)
        ctrl_Title.RangeSource = wsEmails.Cells(intRow, wsEmails.Range("eTitle").Column)
        ctrl_Title.RangeControlUpdateCallback = callback

        ctrl_To.RangeSource = wsEmails.Cells(intRow, wsEmails.Range("eAddresses").Column)
        ctrl_To.RangeControlUpdateCallback = callback

        ctrl_CC.RangeSource = wsEmails.Cells(intRow, wsEmails.Range("eCC").Column)
        ctrl_CC.RangeControlUpdateCallback = callback

        ctrl_BCC.RangeSource = wsEmails.Cells(intRow, wsEmails.Range("eBCC").Column)
        ctrl_BCC.RangeControlUpdateCallback = callback

        ctrl_Subject.RangeSource = wsEmails.Cells(intRow, wsEmails.Range("eSubject").Column)
        ctrl_Subject.RangeControlUpdateCallback = callback

    End Sub

    Private Sub btn_AddBCC_Click(sender As Object, e As RoutedEventArgs) Handles btn_AddBCC.Click
        card_BCC.Visibility = Visibility.Visible
        ' The clicked button hides itself once its card is shown, and nothing here shows it again.
        sender.visibility = Visibility.Collapsed
    End Sub

    Private Sub btn_AddCC_Click(sender As Object, e As RoutedEventArgs) Handles btn_AddCC.Click
        card_CC.Visibility = Visibility.Visible
        sender.visibility = Visibility.Collapsed
    End Sub

    Private Sub tb_Body_TextChanged(sender As Object, e As TextChangedEventArgs) Handles tb_Body.TextChanged
        ' The focus check lets code that sets tb_Body.Text, as PointToSelection and
        ' LoadUIFromEmailState do, run without writing the cell or dropping the template.
        If tb_Body.IsFocused Then
        update_Cell_from_WPFElement(sender, wsEmails.Cells(intEditingRow, wsEmails.Range("eBody").Column), False, Nothing)

        ' A typed body replaces any chosen template file.
        ctrl_Body.cb_Files.SelectedIndex = -1
        OnUIUpdated()
        End If
    End Sub


    Private Sub ctrl_Body_SelectionChanged(sender As Object, e As EventArgs) Handles ctrl_Body.SelectionChanged
        ' Only a selection made while the chooser has keyboard focus clears the typed body;
        ' selections set in code leave it alone.
        If ctrl_Body.cb_Files.IsKeyboardFocusWithin Then
            tb_Body.Text = ""
            OnUIUpdated()
        End If
    End Sub

    Private Sub ctrl_Attachment_AttachmentUpdated(sender As Object, e As EventArgs) Handles ctrl_Attachments.AttachmentUpdated
        OnUIUpdated()
    End Sub

    Private Sub OnUIUpdated()
        ' Guards against calls that arrive before ConfigureRollbackManager has set the manager.
        If Me.ActionRollbackManager IsNot Nothing Then
            Me.ActionRollbackManager.OnUIUpdated()
        End If
    End Sub

    ''' <summary>
    ''' Copies only the formula strings of the five range controls; body and attachments are not
    ''' touched here.
    ''' </summary>
    Private Sub SaveRangeFormulasInEmailItem(ei As EmailItem)
        ei.TitleFormula = ctrl_Title.RangeFormula
        ei.SubjectFormula = ctrl_Subject.RangeFormula
        ei.AddressesFormula = ctrl_To.RangeFormula
        ei.CCFormula = ctrl_CC.RangeFormula
        ei.BCCFormula = ctrl_BCC.RangeFormula
    End Sub

    ''' <summary>
    ''' Writes value and formula back for each of the five range controls, mirroring
    ''' SaveRangeFormulasInEmailItem.
    ''' </summary>
    Private Sub RestoreRangeSourceFromEmailItem(ei As EmailItem)
        ctrl_Title.SetRangeValueAndFormula(ei.Title, ei.TitleFormula)
        ctrl_Subject.SetRangeValueAndFormula(ei.Subject, ei.SubjectFormula)
        ctrl_To.SetRangeValueAndFormula(ei.Addresses, ei.AddressesFormula)
        ctrl_CC.SetRangeValueAndFormula(ei.CC, ei.CCFormula)
        ctrl_BCC.SetRangeValueAndFormula(ei.BCC, ei.BCCFormula)
    End Sub

#End Region

#Region "Rollback Actions"

    Private Sub RestoreOriginalState()
        ' The current row is recorded as ModifiedState before the original is restored, which is
        ' what RestoreModifiedState later brings back.
        Dim ei = New EmailItem(intEditingRow)
        SaveRangeFormulasInEmailItem(ei)
        ModifiedState = New EmailManagementState With {.EmailItem = ei, .FileIndex = ctrl_Body.cb_Files.SelectedIndex}
        RestoreRangeSourceFromEmailItem(OriginalState.EmailItem)
        LoadUIFromEmailState(OriginalState)
    End Sub

    Private Sub RestoreModifiedState()
        ' Reads as "IsNot Nothing": a redo before any undo finds no EmailItem and does nothing.
        If ModifiedState.EmailItem Is Nothing = False Then
            RestoreRangeSourceFromEmailItem(ModifiedState.EmailItem)
            LoadUIFromEmailState(ModifiedState)
        End If
    End Sub

    Private Sub LoadUIFromEmailState(state As EmailManagementState)
        ' The previous tracking flag is saved and put back rather than forced on, so a restore
        ' made while tracking is off leaves it off.
        Dim modifiedChangeTrackingState = Me.ActionRollbackManager.IsChangeTrackingOn
        Me.ActionRollbackManager.IsChangeTrackingOn = False
        ctrl_Body.cb_Files.SelectedIndex = state.FileIndex

        ' A chosen file, index 0 or above, empties the text box and writes the cell from the
        ' chooser; an index of -1 writes the stored body text instead.
        If state.FileIndex >= 0 Then

            tb_Body.Text = String.Empty
            update_Cell_from_WPFElement(ctrl_Body.cb_Files, wsEmails.Cells(intEditingRow, wsEmails.Range("eBody").Column), False, Nothing)
        Else
            tb_Body.Text = state.EmailItem.Body
            update_Cell_from_WPFElement(tb_Body, wsEmails.Cells(intEditingRow, wsEmails.Range("eBody").Column), False, Nothing)
        End If
        ' Attachments are written straight to the cell, and the control is then reloaded from that
        ' cell so both agree.
        wsEmails.Cells(intEditingRow, wsEmails.Range("eAttachments").Column).Value = state.EmailItem.Attachments
        ctrl_Attachments.Initialize(wsEmails.Cells(intEditingRow, wsEmails.Range("eAttachments").Column))
        Me.ActionRollbackManager.IsChangeTrackingOn = modifiedChangeTrackingState
    End Sub

#End Region
End Class
