Imports System.Windows.Controls

''' <summary>
''' A guide shown below a pane's content, added and removed by DynamicGuide_Load and
''' DynamicGuide_Unload.
''' </summary>
Public Class uc_DynamicGuide

    ''' <summary>
    ''' A button of the guide: its text, and what a click runs.
    ''' </summary>
    Public Class DynamicButton
        Public Text As String
        Public Action As System.Action
        Public Sub New(Text As String, Action As System.Action)
            Me.Text = Text
            Me.Action = Action
        End Sub
    End Class

    Public Property OpenedTitle As String
        Get
            Return tb_Title.Text
        End Get
        Set(value As String)
            tb_Title.Text = value
        End Set
    End Property

    ''' <summary>
    ''' ImageSource is a path inside the assembly, such as "/ZenviNix;component/Resources/x.png".
    ''' DataObject is kept in Tag.
    ''' </summary>
    Public Sub New(OpenedTitle As String, Message As String, Subtitle As String, ImageSource As String, DataObject As Object, DynamicButtons As List(Of DynamicButton))
        InitializeComponent()
        Me.OpenedTitle = OpenedTitle
        tb_Message.Text = Message
        tb_Subtitle.Text = Subtitle
        If ImageSource IsNot Nothing Then
            img_Guide.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,," & ImageSource))
        End If
        Tag = DataObject
        For Each DB In DynamicButtons
            Dim B As New Button With {.Content = DB.Text, .Margin = New System.Windows.Thickness(0, 0, 5, 0)}
            AddHandler B.Click, Sub() DB.Action()
            sp_Buttons.Children.Add(B)
        Next
    End Sub

End Class
