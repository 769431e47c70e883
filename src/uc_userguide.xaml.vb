Imports Evrinix_Shared
Imports System.Windows.Controls
Imports System.ComponentModel
Public Class uc_UserGuide
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler _
        Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The Width of the current actual usercontrol.  Must be Doubled as this reports back what it would be if full width eXcel pane was using
    '''  Subtract 60 to account for not being able to maximize the eXcel Task Pane to its maximum Width
    ''' </summary>
    Public ReadOnly Property uc_ActualWidthDoubled As Double
        Get
            ' For example, an ActualWidth of 300 yields 300 * 2 - 60 = 540.
            Return ActualWidth * 2 - 60
        End Get
    End Property
    Public ReadOnly Property Half_ActualHeight As Double
        Get
            Return ActualHeight / 2
        End Get
    End Property
    Public ReadOnly Property Half_ActualWidth As Double
        Get
            Return ActualWidth / 2
        End Get
    End Property
    Private Sub uc_SizeChanged(sender As Object, e As Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        'Signal Change for resizing Textboxes in ua_userguide
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualWidth"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualHeight"))

        ' uc_ActualWidthDoubled depends only on ActualWidth, so it is only raised when the width
        ' changes, while the halved values are raised on every resize.
        If e.WidthChanged Then RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("uc_ActualWidthDoubled"))
    End Sub

    Public Property TargettedFile As Opened_File = Nothing
    Public TargetAction As System.Action
    Private OpenFiles As Opened_Files
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DataContext = Me
    End Sub
    Public Sub FirstTime()
        ' Opens the walkthrough section for first-time users. Nothing here collapses it again.
        ex_Walkthrough.IsExpanded = True
    End Sub
End Class
