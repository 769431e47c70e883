' Wraps a Word application reached through COM interop, either by starting a hidden new instance
' or by attaching to one already running. The constructor chooses between Launch and GetApp, and
' the other methods all work through the App property, so one of those must have set it first.
' CheckAccessibility probes the instance by writing its status bar, and Dispose quits it without
' saving.
Imports Word = Microsoft.Office.Interop.Word

Public Class WordApp

    Public Property App As Word.Application

#Region "Constructors"

    Public Sub New(Optional boolLaunchNew As Boolean = False, Optional boolForceInitialization As Boolean = False)
        If boolLaunchNew Then
            Me.Launch()
        Else
            Me.GetApp(boolForceInitialization)
        End If
    End Sub

#End Region

    Public Sub Launch()
        Dim NewApp As New Word.Application
        NewApp.Visible = False
        Me.App = NewApp
    End Sub

    Public Sub GetApp(Optional boolForceInitialization As Boolean = False)
        If IsNothing(Me.App) Then
            Try
                ' GetActiveObject throws when no Word instance is registered as running; with
                ' forced initialization that failure leaves App as Nothing instead of throwing.
                Me.App = TryCast(Runtime.InteropServices.Marshal.GetActiveObject("Word.Application"), Word.Application)
            Catch ex As Exception
                If boolForceInitialization Then
                    Me.App = Nothing
                Else
                    Throw New Exception("Word Application not found.")
                End If
            End Try
        Else
            Try
                CheckAccessibility()
                If Not App.Visible Then
                    Dim strMsg As String
                    Dim strTitle As String
                    strMsg = "An active document was not found because the primary Word Application is not visible." & vbCr & vbCr & "Would you like to make the application visible?."
                    strTitle = "Document Not Visible"
                    If MsgBox(strMsg, vbYesNo + vbQuestion, strTitle) = vbYes Then
                        App.Visible = True
                        App.Activate()
                    End If
                End If
            Catch ex As Exception
                ' Clearing App makes the next GetApp call try to attach again rather than reuse
                ' the unreachable instance.
                Me.App = Nothing
                Throw New Exception("Word Application was closed or is unavailable.")
            End Try
        End If
    End Sub

    Public Function ActiveDocument() As Word.Document
        Try
            Return App.ActiveDocument
        Catch ex As Exception
            ' Returns Nothing both when no document is open and when App itself is Nothing.
            Return Nothing
        End Try
    End Function

    Public Function Open(strPath As String) As Word.Document
        ' Opens read-only, without conversion prompts or a recent-files entry, and isDevMode sets
        ' whether the document window is visible.
        Return Me.App.Documents.Open(strPath, False, True, False, , , False, , , , , isDevMode, True, , True)
    End Function

    Public Sub CheckAccessibility()
        Try
            App.StatusBar = "Checking accessibility."
            App.StatusBar = "Ready"
        Catch ex As Exception
            Throw New Exception("The Word Application is not accessible.  Close prompts, open a document, or restart the application.")
        End Try
    End Sub

    Public Sub Dispose()
        If Not App Is Nothing Then App.Quit(False)
        App = Nothing
    End Sub

End Class
