Imports Xunit

''' <summary>
''' The Undo/Redo button of the management panes: ActionRollbackManager's toggle command.
''' </summary>
Public Class UndoRedoTests
    ''' <summary>
    ''' Tests the undo/redo toggle on ActionRollbackManager. The command stays disabled until change
    ''' tracking is on and a UI update has been reported. After that, each Execute alternates
    ''' between the original-state and modified-state callbacks, and UndoHeader changes to match.
    ''' Reset ends the tracked scope, so a later update does not enable the toggle again.
    ''' </summary>
    <Fact>
    Public Sub TheToggleUndoesThenRedoesATrackedChange()
        Dim Calls As New List(Of String)
        Dim Manager As New ZenviNix.ActionRollbackManager With {
            .RestoreOriginalStateAction = Sub() Calls.Add("original"),
            .RestoreModifiedStateAction = Sub() Calls.Add("modified")}
        Manager.Reset()
        Assert.False(Manager.ToggleUndoRedoCommand.CanExecute(Nothing))

        Manager.IsChangeTrackingOn = True
        Manager.OnUIUpdated()
        Assert.True(Manager.ToggleUndoRedoCommand.CanExecute(Nothing))
        Assert.Equal("Undo changes. ", Manager.UndoHeader)

        Manager.ToggleUndoRedoCommand.Execute(Nothing)
        Assert.Equal("Redo changes. ", Manager.UndoHeader)
        Manager.ToggleUndoRedoCommand.Execute(Nothing)
        Assert.Equal("Undo changes. ", Manager.UndoHeader)
        ' The first toggle restores the original state and the second restores the modified state,
        ' and tracking stays on throughout.
        Assert.Equal({"original", "modified"}, Calls)
        Assert.True(Manager.IsChangeTrackingOn)
    End Sub

    <Fact>
    Public Sub ResetEndsTheScopeSoLaterChangesLeaveTheToggleOff()
        Dim Manager As New ZenviNix.ActionRollbackManager
        Manager.IsChangeTrackingOn = True
        Manager.OnUIUpdated()
        Manager.Reset()
        Manager.OnUIUpdated()
        Assert.False(Manager.ToggleUndoRedoCommand.CanExecute(Nothing))
    End Sub
End Class
