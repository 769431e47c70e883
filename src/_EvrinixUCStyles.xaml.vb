' Handlers for user-control styles. Two buttons move a TabControl named MainTabControl forward or
' backward with wrap-around, and expanders open on pointer enter, close on leave, and toggle on
' mouse-up.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

''' <summary>
''' Evrinix.UI Styles for WPF (User Control)
''' </summary>
Partial Public Class _EvrinixUCStyles

    ''' <summary>
    ''' Navigate MainTabControl Forward
    ''' </summary>
    Public Sub btnNext_Click(sender As Button, e As RoutedEventArgs)
        Try
            Dim TC As TabControl = sender.FindName("MainTabControl")
            ' A failed name lookup returns quietly. Other exceptions are swallowed by the
            ' surrounding Catch.
            If TC Is Nothing Then Exit Sub

            ' Wraps from the last tab to the first: with 5 items, index 4 goes to 0.
            If TC.SelectedIndex = TC.Items.Count - 1 Then
                TC.SelectedIndex = 0
            Else
                TC.SelectedIndex += 1
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Navigate MainTabControl Backward
    ''' </summary>
    Public Sub btnBack_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Sender is Object, so FindName is late-bound here.
            Dim TC As TabControl = sender.FindName("MainTabControl")
            If TC Is Nothing Then Exit Sub

            ' Wraps from the first tab to the last: with 5 items, index 0 goes to 4.
            If TC.SelectedIndex = 0 Then
                TC.SelectedIndex = TC.Items.Count - 1
            Else
                TC.SelectedIndex -= 1
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Expander_MouseEnter(sender As Object, e As MouseEventArgs)
        CType(sender, Expander).IsExpanded = True
    End Sub

    Private Sub Expander_MouseLeave(sender As Object, e As MouseEventArgs)
        CType(sender, Expander).IsExpanded = False
    End Sub

    Private Sub Expander_MouseUp(sender As Object, e As MouseButtonEventArgs)
        ' Late-bound, so any sender exposing IsExpanded is flipped. An Expander open at mouse-up
        ' closes.
        sender.IsExpanded = Not sender.IsExpanded
    End Sub

    Private Sub ListViewItem_MouseDoubleClick_FunctionTypeA(sender As Object, e As MouseButtonEventArgs)
    End Sub
    Private Sub ListViewItem_Selected_FunctionTypeA(ByVal sender As Object, ByVal e As RoutedEventArgs)
    End Sub
    Private Sub ListViewItem_MouseDoubleClick_FunctionTypeB(sender As Object, e As MouseButtonEventArgs)
    End Sub
    Private Sub ListViewItem_Selected_FunctionTypeB(ByVal sender As Object, ByVal e As RoutedEventArgs)
    End Sub
End Class
