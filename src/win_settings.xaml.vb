' Modal settings window that loads the stored Account_ID into its text box, writes edits back
' under the "Settings" group through Document_Property_Controls, and shows registration and
' authentication results in tbFeedback. The constructor calls ShowDialog itself, so creating the
' window blocks until it closes.
Imports System.Collections.ObjectModel
Imports System.Configuration
Imports System.Windows
Imports System.Windows.Controls

Public Class win_Settings
    Public Property lstSettings As ObservableCollection(Of SettingsProperty) = New ObservableCollection(Of SettingsProperty)

    Public Sub New()
        InitializeComponent()
        ' Assigning Text here raises TextChanged, which writes the loaded value straight back
        ' through SetPropertyValue.
        Account_ID.Text = Document_Property_Controls.FindPropertyValue("Settings", "Account_ID")
        ShowDialog()
    End Sub

    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Account_ID.TextChanged
        ' The control's Name, read late-bound, becomes the property key, so it must match the
        ' stored property name.
        Document_Property_Controls.SetPropertyValue("Settings", sender.name, sender.text)
    End Sub

    Private Sub ComboBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Stores the Content of the first newly selected item, which assumes AddedItems holds at
        ' least one entry.
        Document_Property_Controls.SetPropertyValue("Settings", sender.name, e.AddedItems(0).content)
    End Sub

    Private Sub btnRegister_Click(sender As Object, e As RoutedEventArgs) Handles btnRegister.Click
        Dim WebRegistrationPage As String = "https://evrinix.example/device-management"

        tbFeedback.Text = ""

        Try
            tbFeedback.Text = "This device is now registered!" & vbCr & vbCr & "It must be approved by your account owner to gain access to all features.Ask them to visit the following link to approve this device."
        Catch ex As Exception
            tbFeedback.Text = "Device Registration aborted: " & vbCr & ex.Message
        End Try
    End Sub

    Private Sub btnAuthenticate_Click(sender As Object, e As RoutedEventArgs) Handles btnAuthenticate.Click
        Dispatcher.Invoke(Sub() tbFeedback.Text = "...")
        Try
            ' Any exception from authentication ends up as the feedback text instead of the
            ' success message.
            Server_Comms.Authenticate2021()
            tbFeedback.Text = "Authentication successful! Evrinix is installed and this device is approved!"
        Catch ex As Exception
            tbFeedback.Text = ex.Message
        End Try
    End Sub
End Class
