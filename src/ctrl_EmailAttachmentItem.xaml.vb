Imports System.Windows
Imports System.Windows.Controls

Imports Microsoft.Office.Interop

''' <summary>
''' Interaction logic for emailAttachmentItem.xaml
''' </summary>
Partial Public Class ctrl_EmailAttachmentItem
    Inherits UserControl



#Region "Initialize"
    ''' <summary>
    ''' The empty filter lists every catalogue entry, and the dropdown is editable so a browsed path
    ''' can be shown as free text.
    ''' </summary>
    Public Sub New(strAttachment As String)

        ' Initialize control.
        InitializeComponent()


        ' Initialize Controls.
        ctrl_Attachment.Initialize(strAttachment, "", True)

    End Sub
#End Region



#Region "Event Publishers"
    Public Event AttachmentChanged(sender As Object, e As EventArgs)
#End Region


#Region "Event Subscribers"

    Private Sub ctrl_Attachment_SelectionChanged(sender As Object, e As EventArgs) Handles ctrl_Attachment.SelectionChanged

        ' Publish response.
        RaiseEvent AttachmentChanged(sender, e)
    End Sub

    ''' <summary>
    ''' The parent must be a StackPanel or the cast fails. The event is raised after removal so the
    ''' owner's rebuild leaves this entry out.
    ''' </summary>
    Private Sub btn_Delete_Click(sender As Object, e As RoutedEventArgs) Handles btn_Delete.Click
        ' Remove Thyself.
        CType(Me.Parent, StackPanel).Children.Remove(Me)

        ' Publish response.
        RaiseEvent AttachmentChanged(sender, e)
    End Sub

    Private Sub btn_Browse_Click(sender As Object, e As RoutedEventArgs) Handles btn_Browse.Click
        Dim ofdAttachment As New Forms.OpenFileDialog

        ' Define Browse Parameters.
        ofdAttachment.InitialDirectory = GetLocalPath(Global_Assets.wbEvrinix.Path)


        ' Display Browse Dialog
        ofdAttachment.ShowDialog()

        ' User Aborted.
        If ofdAttachment.FileName = "" Then Exit Sub


        ' The dropdown reacts to text changes only while it has keyboard focus, so the change is
        ' published here.
        ctrl_Attachment.cb_Files.Text = ofdAttachment.FileName

        ' Publish response.
        RaiseEvent AttachmentChanged(sender, e)

    End Sub
#End Region

End Class
