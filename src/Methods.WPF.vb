' Helpers for WPF controls. The first briefly recolours control borders and restores them later
' through Task_Throttle.QueueAction on the control's dispatcher. Two storyboard animations slide a
' Grid to the opposite side or collapse and expand its height. A pair of routines adds and removes
' a uc_DynamicGuide in a UserControl whose content panel holds the existing element at index 0 and
' the guide at index 1, adjusting that element's bottom margin. Grid_SmoothCollapse stores the
' grid's full height in Tag after the first call made while the grid has nonzero height, so Tag
' carries that height afterwards.
Imports System.Windows
Imports System.Windows.Controls

Public Module _WPF_Methods

#Region "Highlighting"
    ''' <summary>
    ''' Allows feedback to the user that the control has been set to their expectations.
    ''' </summary>
    ''' <param name="C1">Source Control</param>
    ''' <param name="C2">Target Control (8ish)</param>
    ''' <param name="HighlightColor">1 = Red, 2 = Purple</param>
    ''' <param name="HighlightDuration">Milliseconds</param>
    Public Sub CallAttentionTo(C1 As Object, Optional ByVal C2 As System.Windows.Controls.Control = Nothing, Optional ByVal C3 As System.Windows.Controls.Control = Nothing, Optional ByVal HighlightColor As Byte = 1, Optional ByVal HighlightDuration As Integer = 3000)
        ' For any HighlightColor other than 1 or 2 this stays Nothing, so the borders lose their
        ' brush for the duration.
        Dim HighlightBrush As Media.SolidColorBrush = Nothing
        Select Case HighlightColor
            Case 1
                HighlightBrush = Media.Brushes.Red
            Case 2
                ' The converter returns Object, which is narrowed to SolidColorBrush implicitly.
                HighlightBrush = New System.Windows.Media.BrushConverter().ConvertFrom("#7850F0")
        End Select
        ' C1 is Object, so BorderBrush is late-bound. Each original brush is saved before it is
        ' overwritten so the queued lambda can put it back.
        Dim C1_Brush As Media.Brush = C1.BorderBrush
        C1.BorderBrush = HighlightBrush
        Dim C2_Brush As Media.Brush = Nothing
        Dim C3_Brush As Media.Brush = Nothing
        If C2 IsNot Nothing Then
            C2_Brush = C2.BorderBrush
            C2.BorderBrush = HighlightBrush
        End If
        If C3 IsNot Nothing Then
            C3_Brush = C3.BorderBrush
            C3.BorderBrush = HighlightBrush
        End If
        ' The restore lambda is handed to Task_Throttle.QueueAction with the duration and C1's
        ' Dispatcher. It closes over the saved brushes and the optional controls.
        Task_Throttle.QueueAction(HighlightDuration, C1.Dispatcher, Sub()
                                                                        C1.BorderBrush = C1_Brush
                                                                        If C2 IsNot Nothing Then
                                                                            C2.BorderBrush = C2_Brush
                                                                        End If
                                                                        If C3 IsNot Nothing Then
                                                                            C3.BorderBrush = C3_Brush
                                                                        End If
                                                                    End Sub)
    End Sub
#End Region

#Region "Animations"
    ''' <summary>
    ''' Allows a Grid container to slide out the left or right
    ''' </summary>
    ''' <param name="G">Grid object that should be re-positioned</param>
    ''' <param name="ForceDestination">0 = use Alignment of object, 1 = force left, 2 = force right</param>
    Public Sub Grid_HorizontalSlide(G As Controls.Grid, Optional ForceDestination As Byte = 0)
        ' Forcing a side makes the call a no-op when the grid is already aligned there. Otherwise
        ' the grid always moves to the side opposite its current alignment.
        If ForceDestination = 1 And G.HorizontalAlignment = HorizontalAlignment.Left Then Exit Sub
        If ForceDestination = 2 And G.HorizontalAlignment = HorizontalAlignment.Right Then Exit Sub

        ' Needs at least two column definitions; ColumnDefinitions(1) throws otherwise.
        Dim C2w As Double = G.ColumnDefinitions(1).Width.Value
        ' The smaller absolute horizontal margin is kept as the resting offset on both sides.
        Dim baseMargin As Double = Math.Min(Math.Abs(G.Margin.Left), Math.Abs(G.Margin.Right))
        ' True converts to -1, so only the aligned side gets minus half of ActualWidth plus that
        ' column. For example, width 300, column 100, Left-aligned and baseMargin 0 give Left -200
        ' and Right 0.
        Dim marginAnimation As New Media.Animation.ThicknessAnimation(
                New Thickness(((G.ActualWidth + C2w) / 2) * (G.HorizontalAlignment = HorizontalAlignment.Left) + baseMargin,
                G.Margin.Top,
                ((G.ActualWidth + C2w) / 2) * (G.HorizontalAlignment = HorizontalAlignment.Right) + baseMargin,
                G.Margin.Bottom), New Duration(TimeSpan.FromSeconds(0.6)))
        ' With Stop, the animated margin is dropped on completion and Margin returns to its base
        ' value. The alignment flip in Completed then places the grid on the other side.
        marginAnimation.FillBehavior = Media.Animation.FillBehavior.Stop
        Media.Animation.Storyboard.SetTarget(marginAnimation, G)
        Media.Animation.Storyboard.SetTargetProperty(marginAnimation, New PropertyPath(FrameworkElement.MarginProperty))
        ' Over the 0.6 s run, the first 0.12 s accelerates and the last 0.36 s decelerates.
        marginAnimation.DecelerationRatio = 0.6
        marginAnimation.AccelerationRatio = 0.2

        Dim S As New Media.Animation.Storyboard()
        S.FillBehavior = Media.Animation.FillBehavior.Stop
        S.Children.Add(marginAnimation)
        ' Left becomes Right; any other alignment (Right, Center, Stretch) becomes Left.
        AddHandler marginAnimation.Completed, Sub()
                                               G.HorizontalAlignment = If(G.HorizontalAlignment = HorizontalAlignment.Left, HorizontalAlignment.Right, HorizontalAlignment.Left)
                                               S = Nothing
                                           End Sub
        S.Begin()
    End Sub

    ''' <summary>
    ''' Allows a Grid container to smoothly collapse or expand itself
    ''' </summary>
    ''' <param name="G">Grid object that should be collapsed or expanded</param>
    '''<param name="ForcePosition">0 = use IsVisible of object, 1 = force collapse, 2 = force expand, 3 = force none</param>
    Public Sub Grid_SmoothCollapse(G As Controls.Grid, Optional ForcePosition As Byte = 0)
        ' Force 2 only skips a Visible grid, so a Hidden grid is still animated.
        If ForcePosition = 1 And G.Visibility = Visibility.Collapsed Then Exit Sub
        If ForcePosition = 2 And G.Visibility = Visibility.Visible Then Exit Sub

        ' A cached height in Tag wins. Otherwise the current ActualHeight is the reference.
        Dim OriginalHeight As Double = If(G.Tag = Nothing, G.ActualHeight, G.Tag)
        ' Caches the first nonzero height so a later expand from zero knows its target.
        If G.ActualHeight <> 0 And G.Tag = Nothing Then G.Tag = G.ActualHeight

        ' Hides at once without animation; Hidden keeps the grid's layout space.
        If ForcePosition = 3 Then
            G.Visibility = Visibility.Hidden
        Else
            Dim doubleAnimation = New Media.Animation.DoubleAnimation()
            ' Negating True gives 1. With Tag 150: ActualHeight 0 gives To 150 (expand), and
            ' ActualHeight 150 gives To 0 (collapse).
            doubleAnimation.To = OriginalHeight * -(G.ActualHeight = 0)
            doubleAnimation.From = G.ActualHeight
            doubleAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.6))
            Media.Animation.Storyboard.SetTarget(doubleAnimation, G)
            ' Height, not ActualHeight, is animated. The storyboard's default HoldEnd keeps the
            ' final Height, so the next call sees ActualHeight 0 after a collapse.
            Media.Animation.Storyboard.SetTargetProperty(doubleAnimation, New PropertyPath(FrameworkElement.HeightProperty))
            doubleAnimation.DecelerationRatio = 0.6
            doubleAnimation.AccelerationRatio = 0.2
            AddHandler doubleAnimation.Completed, Sub()
                                                      ' A target of 0 ends Collapsed; any other target
                                                      ' ends Visible.
                                                      G.Visibility = If(doubleAnimation.To = 0, Visibility.Collapsed, Visibility.Visible)
                                                  End Sub

            ' A Collapsed grid has ActualHeight 0 and so reached the expand branch. It must be
            ' visible for the growing height to be shown.
            If G.Visibility = Visibility.Collapsed Then
                G.Visibility = Visibility.Visible
            End If
            Dim S = New System.Windows.Media.Animation.Storyboard()
            S.Children.Add(doubleAnimation)
            S.Begin()
        End If
    End Sub
#End Region

#Region "DynamicGuide"
    ''' <summary>
    ''' Checks to see if the DynamicGuide UserControl is already loaded
    ''' </summary>
    Public Function IsDynamicGuideLoaded(UC As UserControl) As Boolean
        ' UC.Content is accessed late-bound as a panel. The guide is recognised by its type name
        ' string, not by reference.
        For Each C In UC.Content.children
            If TypeName(C) = "uc_DynamicGuide" Then Return True
        Next
        Return False
    End Function
    Public Sub DynamicGuide_Load(UC As UserControl, OpenedTitle As String, Message As String, Optional Subtitle As String = Nothing, Optional ImageSource As String = Nothing,
                                 Optional DataObject As Object = Nothing, Optional DynamicButton1 As uc_DynamicGuide.DynamicButton = Nothing,
                                 Optional DynamicButton2 As uc_DynamicGuide.DynamicButton = Nothing, Optional DynamicButton3 As uc_DynamicGuide.DynamicButton = Nothing,
                                 Optional DynamicButton4 As uc_DynamicGuide.DynamicButton = Nothing)
        ' For an existing guide, only title, message and subtitle are updated. Image, data object
        ' and buttons passed in are not applied, and the guide is assumed to be child 1.
        If IsDynamicGuideLoaded(UC) Then
            CType(UC.Content.children(1), uc_DynamicGuide).OpenedTitle = OpenedTitle
            CType(UC.Content.children(1), uc_DynamicGuide).tb_Message.Text = Message
            CType(UC.Content.children(1), uc_DynamicGuide).tb_Subtitle.Text = Subtitle
        Else
            ' Child 0 is the element the guide must not cover.
            Dim ExistingObject = UC.Content.children(0)
            ' Only supplied buttons are kept, in order, so passing buttons 1 and 3 yields a
            ' two-item list.
            Dim DynamicButtons As New List(Of uc_DynamicGuide.DynamicButton)
            If DynamicButton1 IsNot Nothing Then DynamicButtons.Add(DynamicButton1)
            If DynamicButton2 IsNot Nothing Then DynamicButtons.Add(DynamicButton2)
            If DynamicButton3 IsNot Nothing Then DynamicButtons.Add(DynamicButton3)
            If DynamicButton4 IsNot Nothing Then DynamicButtons.Add(DynamicButton4)
            Dim indexedDynamicGuide As New uc_DynamicGuide(OpenedTitle, Message, Subtitle, ImageSource, DataObject, DynamicButtons)
            ' Bottom margin becomes 10 plus the height of the guide's first content child: a
            ' height of 120 gives 130.
            ExistingObject.SetValue(FrameworkElement.MarginProperty, New Thickness(ExistingObject.GetValue(FrameworkElement.MarginProperty).Left,
                                                    ExistingObject.GetValue(FrameworkElement.MarginProperty).Top,
                                                    ExistingObject.GetValue(FrameworkElement.MarginProperty).Right, 10 + indexedDynamicGuide.Content.children(0).height))
            ' Appended after child 0, which makes it index 1 as the other routines expect.
            UC.Content.Children.Add(indexedDynamicGuide)
        End If
    End Sub
    Public Sub DynamicGuide_Unload(UC As UserControl)
        ' With no guide present there is nothing to undo.
        If IsDynamicGuideLoaded(UC) = False Then
            Exit Sub
        Else
            Dim ExistingObject As UIElement = UC.Content.children(0)
            ' Child 0's bottom margin, raised on load to make room for the guide, goes back to 0:
            ' the callers' content has no bottom margin of its own.
            ExistingObject.SetValue(FrameworkElement.MarginProperty, New Thickness(ExistingObject.GetValue(FrameworkElement.MarginProperty).Left,
                                                    ExistingObject.GetValue(FrameworkElement.MarginProperty).Top,
                                                    ExistingObject.GetValue(FrameworkElement.MarginProperty).Right, 0))
            ' Content is cast to Grid here, so content of another panel type throws
            ' InvalidCastException.
            CType(UC.Content, Grid).Children.RemoveAt(1)
        End If
    End Sub
#End Region

End Module
