Imports Microsoft.Office.Interop.Excel

Public Class Task_Throttle

    Private Shared GlobalThrottle As Task
    Private Shared Throttle2 As Task
    ''' <summary>
    ''' Keyed by object equality. Entries are never removed, and access is not locked.
    ''' </summary>
    Private Shared LocalThrottles As New Dictionary(Of Object, Task)

    ''' <summary>This type of throttle is designed to indicate the value of the action rather than the need for multiple instances to be prevented.  That's a different function altogether (LocalCooldown).</summary>
    Public Shared Sub QueueCalculate(Delay As Integer)
        Try
            ' While a delay is pending, further calls are dropped, so only the first call's Delay
            ' counts.
            If Not IsNothing(GlobalThrottle) AndAlso Not GlobalThrottle.IsCompleted Then Exit Sub
            GlobalThrottle = Task.Delay(Delay)
            GlobalThrottle.ContinueWith(Sub() ThisApplication.Calculation = XlCalculation.xlCalculationAutomatic)
        Catch ex As Exception
            ' If scheduling fails, calculation is switched back at once rather than left in its
            ' current mode.
            ThisApplication.Calculation = XlCalculation.xlCalculationAutomatic
        End Try
    End Sub

    ''' <summary>Do not give critical instruction from action (use for updating dispatcher status)</summary>
    ''' <param name="Delay">Amount of time to wait after method has been called; does not prevent other tasking or actions</param>
    ''' <param name="D">Give the security clearance required to enact the action</param>
    ''' <param name="A">Provide a sub() to invoke</param>
    Public Shared Sub QueueAction(Delay As Integer, D As Windows.Threading.Dispatcher, A As System.Action)
        ' Each call schedules its own invocation, and repeated calls are not merged.
        Task.Delay(Delay).ContinueWith(Sub() D.InvokeAsync(A))
    End Sub

    ''' <summary>Local Throttles are sub-routine specific (use for starting or stoping critical ops based on lingering states)</summary>
    ''' <param name="Jurisdiction">Any object (logs entries in dictionary as unique)</param>
    ''' <param name="Cooldown">Minimum gap between action calls</param>
    ''' <param name="A">Provide an action sub() for the method to call</param>
    Public Shared Sub LocalCooldown(Jurisdiction As Object, Cooldown As Integer, A As System.Action)
        ' Calls inside the cooldown are dropped, not deferred. The delay starts only after the
        ' action returns. If the action throws, no new delay is recorded, so the next call runs it
        ' again.
        If LocalThrottles.ContainsKey(Jurisdiction) Then
            If LocalThrottles(Jurisdiction).IsCompleted Then
                A.Invoke
                LocalThrottles(Jurisdiction) = Task.Delay(Cooldown)
            End If
        Else
            A.Invoke
            LocalThrottles.Add(Jurisdiction, Task.Delay(Cooldown))
        End If
    End Sub
End Class
