Imports Microsoft.Office.Interop
''' <summary>
''' Class for tracking open Word Files
''' </summary>
Public Class OpenedDoc
    ''' <summary>The Word Document Obejct</summary>
    Public Property Doc As Microsoft.Office.Interop.Word.Document
    'Track if this is a template
    Private ReadOnly Property IsTemplate As Boolean
        Get
            ' An unsaved document has no extension in FullName, so Name and FullLocation report
            ' its attached template instead of the document itself.
            Return Not System.IO.Path.HasExtension(Doc.FullName)
        End Get
    End Property
    'Name of Document
    Public ReadOnly Property Name As String
        Get
            If IsTemplate Then Return Doc.AttachedTemplate.Name
            Return Doc.Name
        End Get
    End Property
    'Location of Document
    Public ReadOnly Property FullLocation As String
        Get
            If IsTemplate Then Return Doc.AttachedTemplate.FullName
            Return Doc.FullName
        End Get
    End Property
    'Constructor
    Public Sub New(ByVal Doc As Microsoft.Office.Interop.Word.Document)
        Me.Doc = Doc
    End Sub
End Class
