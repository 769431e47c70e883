Imports System.ComponentModel
Imports Evrinix_Shared

''' <summary> NotifyPropertyChanged Implementation.</summary>
Public Class ActionRollbackManager
    Implements INotifyPropertyChanged

#Region "NotifyPropertyChanged Implementation"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged 'maintains INotifyPropertyChanged implementation
#End Region

#Region "Undo/Redo toggle codes"

    Const UndoText As String = "Undo changes. "

    Const RedoText As String = "Redo changes. "


#End Region

#Region "Undo/Redo toggle properties"
    Friend Property RestoreModifiedStateAction As WorkbookMethod

    Friend Property RestoreOriginalStateAction As WorkbookMethod

    Dim isUndoAllowed As Boolean

    Private _undoHeader As String
    ''' <summary>
    ''' This property stores the text shown in the ribbon UndoRedo control.
    ''' </summary>
    Public Property UndoHeader() As String
        Get
            Return _undoHeader
        End Get
        Set(ByVal value As String)
            _undoHeader = value
            ' Property names are passed as literals and must match exactly, or bound controls stop
            ' updating.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("UndoHeader"))
        End Set
    End Property

    Private _isChangeTrackingOn As Boolean
    ''' <summary>
    ''' This property indicates if an undo/redo operation is allowed
    ''' within the current scope.
    ''' </summary>
    Public Property IsChangeTrackingOn() As Boolean
        Get
            Return _isChangeTrackingOn
        End Get
        Set(ByVal value As Boolean)
            _isChangeTrackingOn = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("IsChangeTrackingOn"))
        End Set
    End Property

    Private _isUndoEnabled As Boolean
    ''' <summary>
    ''' This property indicates if it is allowed to toggle between
    ''' undo or redo change tracking.
    ''' </summary>
    Public Property IsUndoEnabled() As Boolean
        Get
            Return _isUndoEnabled
        End Get
        Set(ByVal value As Boolean)
            _isUndoEnabled = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("IsUndoEnabled"))
            ' The command's CanExecute reads this flag, so it must be re-queried on every change.
            ' This relies on the command created in New.
            ToggleUndoRedoCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    Private _toggleUndoRedoCommand As DelegateCommand(Of Object)
    Public Property ToggleUndoRedoCommand As DelegateCommand(Of Object)
        Get
            Return _toggleUndoRedoCommand
        End Get
        Private Set(ByVal value As DelegateCommand(Of Object))
            _toggleUndoRedoCommand = value
        End Set
    End Property
#End Region

    Public Sub New()
        ToggleUndoRedoCommand = New DelegateCommand(Of Object)(AddressOf ToggleUndoRedo, AddressOf CanUndoRedo)
    End Sub

    Public Sub Reset()
        'Clear fallback data without removing properties for bound reference.
        'This method is called when ending the undo/redo scope. It will clean up the change tracking
        'status and clear the fall back actions.

        isUndoAllowed = True
        ' Change tracking ends with the scope, so later changes don't re-enable the toggle; the
        ' next scope turns it on again.
        IsChangeTrackingOn = False
        UndoHeader = String.Empty
        IsUndoEnabled = False

    End Sub

    Public Sub OnUIUpdated()
        'To support Undo/Redo operation, we need to keep track of document changes.  Some
        'operations, like shape drages, sizing handles, etc. might trigger multiple changes
        'one after the other.  In reality, they should fall under one change tracking scope.
        'It should be grouped together as one action to the end-user. This event handler listens
        'for changes from interop and determines if the change should be tracked so that Undo
        'and Redo are enabled.
        If IsChangeTrackingOn Then
            IsUndoEnabled = True
            ' Setting True means the next toggle restores the original state again, so a new
            ' change made after an undo replaces the redo step.
            isUndoAllowed = True

            UndoHeader = UndoText
        End If
    End Sub

    Private Function CanUndoRedo(ByVal state As Object) As Boolean
        'This is called to test if we can switch between undo and redo change tracking
        'status.
        Return IsUndoEnabled
    End Function


    Private Sub ToggleUndoRedo(ByVal state As Object)
        'Undo/Redo toggle:

        'This turns on change tracking status for the next round and directs whether
        'to execute a fallback to restore a document change to its original, or current
        'change tracking status prior to the undo.
        isUndoAllowed = Not isUndoAllowed

        'This is intended to prevent the event handler from registering document changes
        'that are caused by the toggling.  This guards against multiple undo/redo
        'being created for one toggle.
        IsChangeTrackingOn = False

        ' Both delegates must be set before the command can run; Nothing fails when invoked.
        Dim UndoAction As WorkbookMethod = RestoreModifiedStateAction
        Dim RedoAction As WorkbookMethod = RestoreOriginalStateAction

        ' After Reset or a tracked change the flag is True. The first toggle flips it to False and
        ' runs RestoreOriginalStateAction, offering Redo. The next toggle runs
        ' RestoreModifiedStateAction, offering Undo.
        If isUndoAllowed Then
            UndoHeader = UndoText
            UndoAction()
        Else
            UndoHeader = RedoText
            RedoAction()
        End If

        'Restore change tracking since change triggered by the toggle operation has
        'been cleared.
        IsChangeTrackingOn = True
    End Sub

End Class
