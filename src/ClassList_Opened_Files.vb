' Builds an observable list of the documents open in a running Word instance and the workbooks
' open in the host Excel, wrapping each one in an Opened_File. The constructor fills the list, and
' RefreshList clears and rebuilds it. Word is fetched from the running COM objects first. If Word
' is not running, appWord stays Nothing and only workbooks are listed. Opened_File keeps the
' application and the document late-bound, infers its type from the application name, and
' GetListOfTags gathers that file's tags.
Imports Microsoft.Office.Interop

Public Class Opened_Files
    Property List As New ObjectModel.ObservableCollection(Of Opened_File)
    Sub New()
        RefreshList()
    End Sub
    Sub RefreshList()

        appWord_Get()
        List.Clear()
        If appWord IsNot Nothing Then
            For Each File As Word.Document In appWord.Documents
                List.Add(New Opened_File(File))
            Next
        End If

        For Each File As Microsoft.Office.Interop.Excel.Workbook In Globals.ThisAddIn.Application.Workbooks
            ' The workbook held in wbEvrinix is skipped by reference, not by name.
            If File Is wbEvrinix Then
                'Do not add a record for Docmo    
            Else
                List.Add(New Opened_File(File))
            End If
        Next

    End Sub
    Dim appWord As Word.Application
    Private Sub appWord_Get()
        Try
            appWord = TryCast(Runtime.InteropServices.Marshal.GetActiveObject("Word.Application"), Word.Application)
        Catch ex As Exception
            appWord = Nothing
        End Try
    End Sub
End Class

Public Class Opened_File
    Sub New(Document As Word.Document)
        App = Document.Application
        File = Document
    End Sub

    Sub New(Workbook As Excel.Workbook)
        App = Workbook.Application
        File = Workbook
    End Sub
    Enum FileTypes
        Word
        Excel
    End Enum
    ReadOnly Property FileType As FileTypes
        Get
            ' "Excel" is tested first. A name containing neither "Excel" nor "Word" is treated as
            ' Word.
            If App.name.Contains("Excel") Then
                Return FileTypes.Excel
            ElseIf App.name.Contains("Word") Then
                Return FileTypes.Word
            Else
                'Default to Word
                Return FileTypes.Word
            End If
        End Get
    End Property
    ReadOnly Property Name As String
        Get
            Return File.name
        End Get
    End Property
    ReadOnly Property FullName As String
        Get
            Return File.fullname
        End Get
    End Property
    Public App As Object
    Public File As Object

    Function GetListOfTags() As List(Of Object)
        Dim output As New List(Of Object)

        Select Case FileType
            'Gather all Docmo Tags from the Document
            Case FileTypes.Word
                For Each ContentControl As Word.ContentControl In CType(File, Word.Document).SelectContentControlsByTag("Docmo")
                    output.Add(ContentControl)
                Next
                ' Sorting by range start returns the controls in document order, so a control at
                ' character 40 comes before one at 120.
                output = output.OrderBy(Function(X) X.range.start).ToList
            Case FileTypes.Excel
                'Gather all Tags from the Worksheets
                For Each ws As Excel.Worksheet In File.Worksheets
                    ' Only sheet names whose Comment is exactly "Docmo Tag" are collected. They
                    ' are gathered sheet by sheet.
                    For Each tag As Excel.Name In From X As Excel.Name In ws.Names.OfType(Of Excel.Name) Where X.Comment = "Docmo Tag"
                        output.Add(tag)
                    Next
                Next
        End Select

        Return output
    End Function
End Class
