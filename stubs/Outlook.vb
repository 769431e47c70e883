' Stand-in for Outlook's object model (Microsoft.Office.Interop.Outlook): mail items kept in memory;
' an item sent goes into its application's Sent Mail folder, where it can be read back.
Namespace Global.Microsoft.Office.Interop.Outlook
    Public Class Application
        Private ReadOnly Session As New [NameSpace]
        ''' <summary>Makes a mail item, the only kind asked for (olMailItem).</summary>
        Public Function CreateItem(ItemType As OlItemType) As Object
            Return New MailItem(Me)
        End Function
        Public Function GetNamespace(Type As String) As [NameSpace]
            Return Session
        End Function
        Public Sub Quit()
        End Sub
    End Class

    Public Class [NameSpace]
        Private ReadOnly Folders As New Dictionary(Of OlDefaultFolders, MAPIFolder)
        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
            If Not Folders.ContainsKey(FolderType) Then Folders(FolderType) = New MAPIFolder
            Return Folders(FolderType)
        End Function
    End Class

    Public Class MAPIFolder
        Public ReadOnly Property Items As New Items
        ''' <summary>Showing the folder is the window's part; there is none here.</summary>
        Public Sub Display()
        End Sub
    End Class

    Public Class Items
        Inherits Microsoft.Office.Interop.Word.ItemList(Of Object)
        Friend Sub New()
            MyBase.New(Nothing)
        End Sub
    End Class

    Public Class MailItem
        Private ReadOnly App As Application
        Public Property [To] As String
        Public Property CC As String
        Public Property BCC As String
        Public Property Subject As String
        Public Property Body As String
        Public Property HTMLBody As String
        Public ReadOnly Property Attachments As New Attachments
        Friend Sub New(App As Application)
            Me.App = App
        End Sub
        Public Sub Send()
            App.GetNamespace("MAPI").GetDefaultFolder(OlDefaultFolders.olFolderSentMail).Items.List.Add(Me)
        End Sub
    End Class

    Public Class Attachments
        Inherits Microsoft.Office.Interop.Word.ItemList(Of Attachment)
        Friend Sub New()
            MyBase.New(Nothing)
        End Sub
        ''' <summary>Attaches the file at Source, which must exist, as Outlook requires.</summary>
        Public Function Add(Source As String) As Attachment
            If Not IO.File.Exists(Source) Then Throw New IO.FileNotFoundException("Cannot find this file. Verify the path and file name are correct.", Source)
            Dim A As New Attachment
            List.Add(A)
            Return A
        End Function
    End Class

    Public Class Attachment
    End Class

    Public Enum OlItemType
        olMailItem = 0
    End Enum
    Public Enum OlDefaultFolders
        olFolderSentMail = 5
    End Enum
End Namespace
