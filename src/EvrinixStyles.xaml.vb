' Event handlers that XAML styles can wire to. Two buttons move a TabControl named MainTabControl
' forward or backward with wrap-around, finding it by name lookup from the clicked element.
' Expanders open while the pointer is over them and close when it leaves.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

''' <summary>
''' Evrinix.UI Styles for WPF (non-UserControl)
''' </summary>
Partial Public Class EvrinixStyles


    Private Sub ListViewItem_MouseDoubleClick_TypeA(sender As Object, e As MouseButtonEventArgs)
    End Sub
    Private Sub ListViewItem_Selected_TypeA(ByVal sender As Object, ByVal e As RoutedEventArgs)
    End Sub
    Private Sub ListViewItem_MouseDoubleClick_TypeB(sender As Object, e As MouseButtonEventArgs)
    End Sub
    Private Sub ListViewItem_Selected_TypeB(ByVal sender As Object, ByVal e As RoutedEventArgs)
    End Sub

    ''' <summary>
    ''' Navigate MainTabControl Forward
    ''' </summary>
    Sub btnNext_Click(sender As Button, e As RoutedEventArgs)
        ' Any exception is swallowed, so the click does nothing. This includes a
        ' NullReferenceException when no MainTabControl is found.
        Try
            Dim TC As TabControl = sender.FindName("MainTabControl")
            ' Wraps from the last tab to the first: with 4 items, index 3 goes to 0.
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
    Sub btnBack_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Sender is Object here, so FindName is late-bound and works on any element that
            ' exposes it.
            Dim TC As TabControl = sender.FindName("MainTabControl")
            ' Wraps from the first tab to the last: with 4 items, index 0 goes to 3.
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
End Class
