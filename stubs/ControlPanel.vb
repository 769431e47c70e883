' Stand-in for the maker's separate control-panel program Evrinix_Control_Panel, which isn't here:
' its settings, kept for the session, and a small WinForms dialog to edit them.
Imports System.Windows.Forms

Namespace Global.Evrinix_Control_Panel
    ''' <summary>
    ''' The account settings the add-in reads and writes, kept in memory for the session.
    ''' </summary>
    Public Class MySettings
        Public Shared ReadOnly Property [Default] As New MySettings

        Public Property Account_ID As String
        Public Property License_Free As Boolean
        Public Property License_Paid As Boolean
        Public Property Install_Method_Manual As Boolean
        Public Property Manual_Install_RootDir As String
    End Class

    ''' <summary>
    ''' The control panel: the settings in a property grid, with OK.
    ''' </summary>
    Public Class MainWindow
        Inherits Form

        Public Sub New()
            Text = "Evrinix Control Panel"
            Width = 420 : Height = 300
            Dim grid As New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = MySettings.Default}
            Dim btnOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            Controls.Add(grid)
            Controls.Add(btnOK)
            AcceptButton = btnOK
        End Sub
    End Class
End Namespace
