''' <summary>
''' Progress only pairs a main status with a sub status. OutlookApp attaches to an Outlook that is
''' already running when it is constructed, and throws a readable exception if none is found.
''' OpenSentFolder displays the default Sent Items folder through the MAPI namespace. Dispose quits
''' that Outlook and clears App, so OpenSentFolder must not be called after Dispose.
''' </summary>
Public Class Progress
    Property StatusMain As String
    Property StatusSub As String
    Sub New(StatusMain As String, StatusSub As String)
        Me.StatusMain = StatusMain
        Me.StatusSub = StatusSub
    End Sub
End Class

Public Class OutlookApp
    Property App As Microsoft.Office.Interop.Outlook.Application

    Sub New()
        FindApp()
        CheckAccessibility()
    End Sub

    Sub FindApp()
        ' If App is already set, the existing instance is kept.
        If IsNothing(App) Then
            Try
                App = TryCast(Runtime.InteropServices.Marshal.GetActiveObject("Outlook.Application"), Microsoft.Office.Interop.Outlook.Application)
            Catch ex As Exception
                'Throws an expected error when Outlook is not opened.
                Throw New Exception("Outlook Application not found.  Please start Outlook.")
            End Try
        End If
    End Sub

    Sub CheckAccessibility()

    End Sub
    Sub OpenSentFolder()
        ' Get the sent items folder using Namespace and GetDefaultFolder
        App.GetNamespace("MAPI").GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail).Display()
    End Sub


    Sub Dispose()
        If App IsNot Nothing Then
            ' Close
            App.Quit()
        End If

        App = Nothing
    End Sub


End Class
