Imports Microsoft.Office.Interop
Imports System.Text.RegularExpressions

Public Class FileItem
    Implements ComponentModel.INotifyPropertyChanged

    'Generates rows that point to external Word pieces and other background info.

    'Encompass Items
    Event PropertyChanged As ComponentModel.PropertyChangedEventHandler _
           Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(<Runtime.CompilerServices.CallerMemberName> Optional ByVal propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

    Private isSelected As Boolean
    Public Property Selected As Boolean
        Get
            Return isSelected
        End Get
        Set(value As Boolean)
            ' Compares against the current value so that assigning the same value raises no
            ' PropertyChanged event.
            If value = Selected Then Exit Property
            isSelected = value
            NotifyPropertyChanged("Selected")
        End Set
    End Property

    'Data
    Property Title As String 'The final title given to the document
    Property TitleFormula As String
    Property FClass As String 'Template, File, Document, Folder, Delimited Group Template
    Property FClassFormula As String
    Property Family As String 'The grouping of files.  Saves to subfolder of rooted Dir and is also a filename option.
    Property FamilyFormula As String
    Private Property _Location As String 'Path to filename
    Public Property Location As String
    Get
            ' The raw text is kept only in _Location. Every read passes it through
            ' ActOnTagsIn_String.Go, so the result follows the current tag data.
            Return ActOnTagsIn_String.Go(_Location, False) 'Do not compile data.
        End Get
        Set(value As String)
            _Location = value
        End Set
    End Property
    Property FileConv As String 'Specified Filename
    Property FileConvFormula As String
    Property FolderConv As String 'Specified Foldername
    Property FolderConvFormula As String
    Property FileFormat As String
    Property FileFormatFormula As String
    Property Required As String
    Property RequiredFormula As String

    ''' <summary>
    ''' Matching ignores case, so "Required", "required", "Auto" and "True" all count as required.
    ''' </summary>
    ReadOnly Property IsRequired As String
        Get
            Return (Required.ToUpper = "REQUIRED") Or (Required.ToUpper = "AUTO") Or
                   (Required.ToUpper = "TRUE")
        End Get
    End Property

    ''' <summary>
    ''' Reads one worksheet row, finding each column through a named range. If a read fails, fields
    ''' already assigned keep their values and the rest stay Nothing. The error is logged and not
    ''' rethrown.
    ''' </summary>
    Sub New(intRow As Integer)
        Dim ws As Excel.Worksheet = wsFiles
        Try
            Family = ws.Cells(intRow, ws.Range("fFamily").Column).Text
            Title = ws.Cells(intRow, ws.Range("fTitle").Column).Text
            FClass = ws.Cells(intRow, ws.Range("fFileType").Column).Text
            Required = ws.Cells(intRow, ws.Range("fRequirement").Column).Text
            FileConv = ws.Cells(intRow, ws.Range("fFileName").Column).Text
            FolderConv = ws.Cells(intRow, ws.Range("fFolderName").Column).Text
            Location = ws.Cells(intRow, ws.Range("fLocation").Column).Text
            FileFormat = ws.Cells(intRow, ws.Range("fFormats").Column).Text
            isSelected = False
        Catch ex As Exception
            AddLog("Row " & intRow, "Error reading File data.")
        End Try
    End Sub

    ReadOnly Property DoesGenerate() As Boolean
        Get
            ' Exact, case-sensitive match. Any other class value does not generate.
            Return ((FClass = "File") Or (FClass = "Static") Or (FClass = "Document") Or (FClass = "Template") Or (FClass = "Folder") Or (FClass = "Batch Template"))
        End Get
    End Property

    'Batch Item Array Lengths
    ReadOnly Property BatchCount As Integer
        Get
            Return intGetBatchCount(Directory() & Filename())
        End Get
    End Property
    ''' <summary>
    ''' The batch count of a tagged string; EmailItem counts its fields with it too.
    ''' </summary>
    Shared Function intGetBatchCount(ltgFileString As String) As Integer
            'We need this for batch Export running.  Take the value of the longest run.
            Dim intRunCount As Integer = 1

            'Stop and return zero if tags are not balanced.
            Dim arrClosingBracketParts = ltgFileString.Split(">")
            Dim arrOpeningBracketParts = ltgFileString.Split("<")
            ' Compares only the counts of ">" and "<", not their order. For example, "<a>x<b"
            ' splits into 2 and 3 pieces, so the result is 0.
            If arrClosingBracketParts.Count <> arrOpeningBracketParts.Count Then Return 0

            'Otherwise, find the number of tags that are Details.  Access each tag using regex
            ltgFileString = ltgFileString.Replace("<root>", "")
            ' The lazy pattern matches each tag on its own. "<root>" is removed first, so it is
            ' never looked up as an action.
            Dim myMatches As MatchCollection = _
                Regex.Matches(ltgFileString, "<.*?>", RegexOptions.IgnoreCase)

            Dim objTag As Action
            For Each tag As Match In myMatches
                ' Only Text actions whose tag matches exactly and whose DetailRange holds a
                ' formula can raise the count. Otherwise the count stays at least 1.
                objTag = AC.List.Find(Function(X) "<" & X.TagID & ">" = tag.Value _
                                                                   AndAlso X.ActionType = "Text")
                If Not IsNothing(objTag) AndAlso
                    objTag.DetailRange.HasFormula Then
                    intRunCount = Math.Max(intRunCount, intGetDetailBatchCount(objTag.DetailRange))
                End If
            Next

            'We have a countable number of details
            Return intRunCount
    End Function

    'File Functions
    Function Extension() As String
        'Without the period
        Dim strExt As String = _
            Regex.Match(FileConv, "\..{1,4}$").Value 'Determine Extension
        ' The match keeps the period, and any dot within the last five characters counts. For
        ' example, "Report.docx" gives ".docx", and "Plan v1.2" gives ".2".
        If strExt = "" Then
            'If no extension, get from Location.
            strExt = _
                Regex.Match(Location, "\..{1,4}$").Value 'Determine Extension
        End If

        Return strExt
    End Function
    Function Directory() As String
        'Defines the path up to the filename
        Return If(FolderConv <> "", FolderConv, "<root>")
    End Function
    ''' <summary>
    ''' When FileConv is empty, Title is used and the extension comes from Location.
    ''' </summary>
    Function Filename() As String
        'Defines naming convention for the filename only (including extension)
        Return If(FileConv <> "", FileConv, Title) & 'Select the Display field on Document.  If null, use Title.
                If(Not Regex.IsMatch(FileConv, "\..{1,4}$"), Extension, "")  'Append extension if not included in the filename
    End Function
    Property FullSaveNameAttempt As String
    Function GetFullSaveName() As String
        Dim strPath As String = ActOnTagsIn_String.Go(Directory) 'Compile Path
        Dim strFilename As String = ActOnTagsIn_String.Go(Filename) 'Compile Filename

        ' The returned value is already joined with strPath. When that path is rooted,
        ' Path.Combine returns it unchanged.
        strFilename = AppendFilenameRevision(strPath, strFilename, " rev.")
        Return IO.Path.Combine(strPath, strFilename)
    End Function

    ReadOnly Property FindMostRecentSaveName() As String
        Get
            Dim FoundFile As String = Nothing
            Dim strPath As String = ActOnTagsIn_String.Go(Directory) 'Compile Path
            Dim strFilename As String = ActOnTagsIn_String.Go(Filename) 'Compile Filename

            'Prepare revision naming convention
            Dim strBaseFile As String = IO.Path.GetFileNameWithoutExtension(strFilename)
            Dim strExtension As String = Nothing
            ' The first true case wins, so "pdf" is checked first. Case is ignored and an empty
            ' format is saved under the file name's extension, as Save does. If nothing matches,
            ' the search uses the base name with no extension.
            Select Case True
                Case FileFormat.ToUpper.Contains("PDF") : strExtension = ".pdf"
                Case FileFormat.ToUpper.Contains("DOC") : strExtension = IO.Path.GetExtension(strFilename)
                Case FileFormat.ToUpper.Contains("XL"), FileFormat = "" : strExtension = IO.Path.GetExtension(strFilename)
            End Select

            Dim strDelimiter As String = " rev."

            ' The unnumbered file is only a fallback. Any revision from 100 down to 2 replaces it.
            ' Revisions above 100 are never seen, and the result is Nothing when no file exists.
            If IO.File.Exists(IO.Path.Combine(strPath, strBaseFile & strExtension)) Then
                FoundFile = IO.Path.Combine(strPath, strBaseFile & strExtension)
            End If

            'Check up to 100 iterations
            For i = 100 To 2 Step -1
                If IO.File.Exists(IO.Path.Combine(strPath, strBaseFile & strDelimiter & i & strExtension)) Then
                    FoundFile = IO.Path.Combine(strPath, strBaseFile & strDelimiter & i & strExtension)
                    Exit For
                End If
            Next

            Return FoundFile
        End Get
    End Property

    Private Function AppendFilenameRevision(Dirpath As String, Filename As String, Prefix As String) As String

        Dim strBaseFile As String = IO.Path.GetFileNameWithoutExtension(Filename)
        Dim strExtension As String = IO.Path.GetExtension(Filename)

        ' For example, if "A.docx" exists and "A rev.3.docx" is the highest revision, the result
        ' is "A rev.4.docx". With no revisions it gives " rev.2", and rev.100 leads to rev.101.
        ' Gaps below the highest revision are not reused.
        If IO.File.Exists(IO.Path.Combine(Dirpath, Filename)) = False Then
            Return IO.Path.Combine(Dirpath, Filename)
        Else
            'Cycle through all indexes looking for an empty one
            For i = 100 To 2 Step -1
                If IO.File.Exists(IO.Path.Combine(Dirpath, strBaseFile & Prefix & i & strExtension)) Then
                    Return IO.Path.Combine(Dirpath, strBaseFile & Prefix & (i + 1) & strExtension)
                End If
            Next
            Return IO.Path.Combine(Dirpath, strBaseFile & Prefix & 2 & strExtension)
        End If
    End Function

End Class
