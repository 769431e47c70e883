Imports System.IO
Imports System.Windows.Markup
Imports System.Windows.Documents
Imports System.Xml
Imports System.Windows.Forms

Public Class ActOnTagsIn_Word

    Public Property Ac As Action
    Public Property ccTag As Microsoft.Office.Interop.Word.ContentControl

#Region "CC/Tag Handling"
    'This class is instantiated with a collection of Tags.  
    'For each Tag, this code gets the Tag ID and when found, passes the match to a routine that parses the TagType to execute the appropriate action.
    Public ReadOnly Property IsRepeatingSection As Boolean
    Public Sub New(CCs As Microsoft.Office.Interop.Word.ContentControls, fTitle As String, IsRepeatingSection As Boolean)
        Me.IsRepeatingSection = IsRepeatingSection
        Me.ActOnCollection(CCs, fTitle)
    End Sub
    Public Sub New(CCs As List(Of Microsoft.Office.Interop.Word.ContentControl), fTitle As String, IsRepeatingSection As Boolean)
        Me.IsRepeatingSection = IsRepeatingSection
        Me.ActOnCollection(CCs, fTitle)
    End Sub
    Public Sub ActOnCollection(CCs As Object, fTitle As String)
        For Each ccTagItem As Microsoft.Office.Interop.Word.ContentControl In CCs
            If ccTagItem Is Nothing Then Continue For
            If ccTagItem.Tag Is Nothing Then Continue For

            If ccTagItem.Type = Microsoft.Office.Interop.Word.WdContentControlType.wdContentControlRepeatingSection Then
                Debug.Print("Skipping nested? repeating section within ActOnCollection loop through CCs...")
                Continue For
            End If

            If Not Global_Assets.AC.List.Exists(Function(T) T.TagID = ccTagItem.Title) Then
                AddLog(fTitle & "/" & ccTagItem.Title, "No Action found for this Tag ID.", False)
                Continue For
            End If

            For Each a In Global_Assets.AC.List.FindAll(Function(X) X.TagID = ccTagItem.Title)
                Try
                    ActOnTag(a, ccTagItem)
                Catch ex As UnauthorizedAccessException
                    AddLog(String.Join("/", {fTitle, ccTagItem.Title}), ex.Message, False)
                    Exit Sub
                Catch ex As Exception
                    AddLog(String.Join("/", {fTitle, ccTagItem.Title}), "Error executing Tag " & ccTagItem.Title & " " & ex.Message, False)
                End Try
            Next
        Next
    End Sub
    'Sets Ac and ccTag, which the routines below read, then runs the routine for the Action Type.
    Private Sub ActOnTag(A As Action, CC As Microsoft.Office.Interop.Word.ContentControl)
        Ac = A
        ccTag = CC
        Select Case A.ActionType.ToLower.Trim
            Case "", "-", "n/a", "no action.", "no action"
            Case "text" : PopulateText()
            Case "richtext" : PopulateRichText()
            Case "bold" : ccTag.Range.Font.Bold = IsOn()
            Case "italic", "italics" : ccTag.Range.Font.Italic = IsOn()
            Case "strike", "strikethrough", "strike through" : ccTag.Range.Font.StrikeThrough = IsOn()
            Case "underline"
                ccTag.Range.Font.Underline = If(IsOn(), Microsoft.Office.Interop.Word.WdUnderline.wdUnderlineSingle, Microsoft.Office.Interop.Word.WdUnderline.wdUnderlineNone)
            Case "fontsize", "font size"
                ccTag.Range.Font.Size = Integer.Parse(Text.RegularExpressions.Regex.Match(Trim(Ac.BatchedDetailText(IsRepeatingSection)), "\d+").Value)
            Case "highlight" : HighlightText()
            Case "style" : ccTag.Range.Style = Ac.BatchedDetailText(IsRepeatingSection)
            Case "checkbox" : PopulateCheckBox()
            Case "table" : InsertTable()
            Case "tablertf" : InsertTable(True)
            Case "list" : InsertList()
            Case "repeat table rows" : RepeatHeaderRows(Ac.BatchedDetailText(IsRepeatingSection))
            Case "asset image"
                Dim StrAsset As String = Ac.BatchedDetailText(IsRepeatingSection)
                ccTag.Range.Text = ""
                ccTag.Range.InlineShapes.AddPicture(FC.List.First(Function(FI) FI.FClass = "Asset" AndAlso FI.Title = StrAsset).Location.Trim, False, True)
            Case "image", "file image" : InsertImageFromFile()
            Case "range", "range image" : InsertImageFromRange()
            Case "chart", "chart image" : InsertChart()
            Case "shape", "shape image" : InsertShape()
            Case "image max width"
                Dim SngMaxWidth As Single = Ac.BatchedDetailText(IsRepeatingSection)
                For Each ils As Microsoft.Office.Interop.Word.InlineShape In ccTag.Range.InlineShapes
                    If ils.Width > SngMaxWidth Then
                        ils.Height = ils.Height * SngMaxWidth / ils.Width
                        ils.Width = SngMaxWidth
                    End If
                Next
            Case "content", "document content" : InsertFileContent()
            Case "exclude" : DeleteContent()
            Case "empty", "backspace" : ccTag.Range.Text = ""
            Case Else : Throw New Exception("Unrecognized Action: " & A.ActionType)
        End Select
        Action.IncrementGrossExecutions()
    End Sub
    'As in Population_Excel: YES, ON or TRUE (at the end of the Detail, in any case) turns a font setting or Exclude on.
    Private Function IsOn() As Boolean
        Return Text.RegularExpressions.Regex.IsMatch(Ac.BatchedDetailText(IsRepeatingSection), "yes$|on$|true$", Text.RegularExpressions.RegexOptions.IgnoreCase)
    End Function
    Private Sub DeleteContent()
        If Not IsOn() Then Exit Sub
        'Need to get rid of any/all related objects options such as possible images, tables, tags
        Try
            'Each collection is copied to a list first: deleting from Word's live collection while looping over it skips items.
            For Each cc As Microsoft.Office.Interop.Word.ContentControl In ccTag.Range.ContentControls.OfType(Of Microsoft.Office.Interop.Word.ContentControl).ToList
                cc.LockContentControl = False
                cc.Delete(False)
            Next
            For Each f As Microsoft.Office.Interop.Word.Field In ccTag.Range.Fields.OfType(Of Microsoft.Office.Interop.Word.Field).ToList
                f.Delete()
            Next
            For Each ils As Microsoft.Office.Interop.Word.InlineShape In ccTag.Range.InlineShapes.OfType(Of Microsoft.Office.Interop.Word.InlineShape).ToList
                ils.Delete()
            Next
            For Each t As Microsoft.Office.Interop.Word.Table In ccTag.Range.Tables.OfType(Of Microsoft.Office.Interop.Word.Table).ToList
                t.Delete()
            Next
        Catch ex As Exception
            Throw New Exception("Problem encountered while excluding objects in Tag.")
        End Try
        Try
            ccTag.Range.Text = ""
            ccTag.Range.Select()
            ccTag.Application.Selection.TypeBackspace()

            ccTag.LockContentControl = False
            ccTag.Delete(False)

        Catch ex As Exception
            Throw New Exception("Problem encountered while excluding text in Tag.")
        End Try
    End Sub
    Private Sub PopulateText()
        Dim StrText As String = Ac.BatchedDetailText(IsRepeatingSection)
        If StrText Is Nothing Then Exit Sub
        If StrText.Length = 0 Then Exit Sub
        Try
            ccTag.Range.Text = StrText
        Catch ex As Exception
            Dim tText As String = StrText
            If tText.Count(Function(C) C = Environment.NewLine Or C = vbCrLf Or C = vbCr Or C = vbLf) > 0 Then
                tText = Replace(tText, vbCrLf, vbVerticalTab)
                tText = Replace(tText, vbLf, vbVerticalTab)
                tText = Replace(tText, vbCr, vbVerticalTab)
                tText = Replace(tText, Environment.NewLine, vbVerticalTab)
                ccTag.Range.Text = Trim(tText)
                Exit Sub
            End If

            Throw New Exception("General error populating Text Action with multi-line Detail: " & ex.Message)
        End Try
    End Sub
    Private Sub PopulateRichText()
        Dim StrText As String = Ac.BatchedDetailText(IsRepeatingSection)
        If StrText Is Nothing Then Exit Sub
        If StrText.Length = 0 Then Exit Sub
        ' Create a string representing the text and formatting found in Richtext format
        Dim RtfText As String

        Try
            ' Convert the xaml to a string by writing the string into a XamlFormat
            Dim xamlStream As New System.IO.StringReader(StrText)

            ' Read the stream in an xml reader
            ' This will validate that the xaml string is "valid"
            Dim xmlreader As New System.Xml.XmlTextReader(xamlStream)

            ' Pass the Xml reader to the XAML stream 
            Dim FlowDocObject As System.Windows.Documents.FlowDocument = System.Windows.Markup.XamlReader.Load(xmlreader)

            ' load the flow document into a text range to be converted and ultimately saved as RTF
            Dim TxtFlowDoc As New System.Windows.Documents.TextRange(FlowDocObject.ContentStart, FlowDocObject.ContentEnd)

            ' Create a new memory stream. This essentially makes a copy of the loaded xaml string
            Dim RtfxamlMemstream As New System.IO.MemoryStream

            ' saves the flow document as a new xaml string into the memory stream
            TxtFlowDoc.Save(RtfxamlMemstream, System.Windows.Forms.DataFormats.Rtf)

            ' Reset the memory stream back to the beginning to get ready to read it into a new string
            RtfxamlMemstream.Seek(0, SeekOrigin.Begin)

            ' create a new streamreader and read the memory stream into it
            Dim RtfReader As StreamReader = New StreamReader(RtfxamlMemstream)

            ' xaml is the textstring we will save as a temp RTF file 
            RtfText = RtfReader.ReadToEnd
        Catch ex As Exception
            Throw New Exception("Error parsing RichText markup: " & ex.Message)
        End Try

        'Option 2: Save temp RTF to disk, then save file into object.
        Try
            Dim PathTempRTF As String = Global_Functions.strWBExcelRootDir() & Path.DirectorySeparatorChar & "RTF_temp.rtf"
            Dim wRTFtemp As New StreamWriter(PathTempRTF)
            wRTFtemp.Write(RtfText)
            wRTFtemp.Flush()
            wRTFtemp.Close()

            'Paste rich text formatted text.
            'Load the temp RTF file into rich textbox
            ccTag.Range.InsertFile(PathTempRTF)

            'Delete the temporary file now
            File.Delete(PathTempRTF)
        Catch ex As Exception
            Throw New Exception("Error populating RichText: " & ex.Message)
        End Try
    End Sub
    Private Sub PopulateCheckBox()
        If ccTag.Type = Microsoft.Office.Interop.Word.WdContentControlType.wdContentControlCheckBox Then
            ccTag.LockContentControl = False        'Add check marks to enable the Popup event to fire.
            Select Case Ac.BatchedDetailText(IsRepeatingSection).ToUpper
                Case "TRUE", "CHECKED"
                    ccTag.Checked = True
                Case Else
                    ccTag.Checked = False
            End Select
            Exit Sub
        End If
        Select Case Ac.BatchedDetailText(IsRepeatingSection).ToUpper
            Case "TRUE", "CHECKED"
                ccTag.Range.Text = ChrW(9746)
            Case Else
                ccTag.Range.Text = ChrW(9744)
        End Select
    End Sub
    Private Sub HighlightText()
        If Ac.BatchedDetailText(IsRepeatingSection).ToUpper.Contains("NONE") Then
            ccTag.Range.HighlightColorIndex = Microsoft.Office.Interop.Word.WdColorIndex.wdAuto
        Else
            ccTag.Range.HighlightColorIndex = System.Enum.Parse(GetType(Microsoft.Office.Interop.Word.WdColorIndex), (IIf(Left(Ac.BatchedDetailText(IsRepeatingSection), 2) = "wd", "", "wd") & Ac.BatchedDetailText(IsRepeatingSection)))
        End If
    End Sub
    Private Sub InsertList()
        Dim RngList As Microsoft.Office.Interop.Excel.Range
        Try
            RngList = Global_Functions.rngGetFromDetail(Ac.DetailRange)
            If RngList Is Nothing Then Throw New Exception
            Dim Wks As Microsoft.Office.Interop.Excel.Worksheet = Nothing
            Dim svis As Microsoft.Office.Interop.Excel.XlSheetVisibility
            If isDevMode Then
                Wks = RngList.Parent
                svis = Wks.Visible
                If Wks.Visible <> Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible Then
                    Wks.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible
                End If
            End If
            RngList.Copy()
            Threading.Thread.Sleep(300)
            'Paste list
            ccTag.Range.PasteAndFormat(Microsoft.Office.Interop.Word.WdRecoveryType.wdFormatPlainText)
            ccTag.Range.Paragraphs(1).KeepTogether = True
            If isDevMode Then
                If svis <> Wks.Visible Then Wks.Visible = svis
            End If
        Catch ex As Exception
            Throw New Exception("Error inserting list.")
        End Try
    End Sub
    Private Sub RepeatHeaderRows(RowsCount As Integer)
        For i As Integer = 1 To RowsCount
            'Repeat the top rows, in addition to the first, on subsequent pages.
            ccTag.Range.Tables(1).Rows(i).HeadingFormat = True
        Next
    End Sub
    Private Sub InsertTable(Optional boolRTF As Boolean = False)
        Try
            Dim RngTable As Microsoft.Office.Interop.Excel.Range
            RngTable = Global_Functions.rngGetFromDetail(Ac.DetailRange)
            If RngTable Is Nothing Then Throw New Exception
            Dim Wks As Microsoft.Office.Interop.Excel.Worksheet = Nothing
            Dim svis As Microsoft.Office.Interop.Excel.XlSheetVisibility
            If isDevMode Then
                Wks = RngTable.Parent
                svis = Wks.Visible
                If Wks.Visible <> Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible Then
                    Wks.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible
                End If
            End If
            RngTable.Copy()
            Threading.Thread.Sleep(300)
            'Paste table
            'Make sure the table is inserted into the ccTag, not after it.
            'Are we replacing a table in the tag?  This allows editing.
            Dim TagWasCentered As Boolean = False
            If ccTag.Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter Then TagWasCentered = True
            If ccTag.Range.Tables.Count > 0 Then
                ccTag.LockContents = False
                ccTag.LockContentControl = False
                ccTag.Range.Select()
                Dim app As Microsoft.Office.Interop.Word.Application = ccTag.Application
                ccTag.Range.Tables(1).Delete()
                ccTag.Range.PasteExcelTable(False, False, boolRTF)
            Else
                Select Case boolRTF
                    Case False : ccTag.Range.PasteExcelTable(False, False, False)
                    Case True : ccTag.Range.PasteExcelTable(False, False, True)
                End Select
            End If
            ccTag.Range.Paragraphs(1).KeepTogether = True
            If TagWasCentered Then
                ccTag.Range.Tables(1).Rows.Alignment = Microsoft.Office.Interop.Word.WdRowAlignment.wdAlignRowCenter
            End If
            ccTag.Range.Tables(1).AutoFitBehavior(Microsoft.Office.Interop.Word.WdAutoFitBehavior.wdAutoFitContent)
            ccTag.Range.ParagraphFormat.SpaceAfter = 0
            If isDevMode Then
                If svis <> Wks.Visible Then Wks.Visible = svis
            End If
        Catch ex As Exception
            Throw New Exception("Error inserting table.  Is the worksheet hidden?")
        End Try
    End Sub
    Private Sub InsertImageFromRange()
        Try
            Dim RngImage As Microsoft.Office.Interop.Excel.Range = Nothing
            RngImage = Global_Functions.rngGet(Nothing, Ac.BatchedDetailText(IsRepeatingSection))
            If RngImage Is Nothing Then RngImage = Global_Functions.rngGet(Ac.DetailRange.Parent, Ac.DetailRange.Formula)
            If RngImage Is Nothing Then Throw New Exception
            'Copy image from table/named range.
            RngImage.CopyPicture(Microsoft.Office.Interop.Excel.XlPictureAppearance.xlScreen, Microsoft.Office.Interop.Excel.XlCopyPictureFormat.xlPicture)
            Threading.Thread.Sleep(1000)
        Catch ex As Exception
            Throw New Exception("Error copying image from range.")
        End Try
        'Paste image 
        Try
            ccTag.Range.Paste()
        Catch ex As Exception
            Throw New Exception("Error pasting image from range.")
        End Try
    End Sub
    Private Sub InsertChart()
        Dim StrChart As String = Ac.BatchedDetailText(IsRepeatingSection)
        'Copy image from chart 
        'HACK to deal with chart.CopyPicture throwing an error if source range includes a chart's image that has been cut & paste (use CutCopyMode = False as a fix).
        ThisApplication.CutCopyMode = False
        Dim Wks As Microsoft.Office.Interop.Excel.Worksheet
        Dim BoolCopied As Boolean = False
        For Each Wks In wbEvrinix.Worksheets
            Try
                Wks.ChartObjects(StrChart.Trim).CopyPicture()
                BoolCopied = True
                Exit For
            Catch ex As Exception

            End Try
        Next
        If Not BoolCopied Then Throw New Exception("Error copying image from chart: " & StrChart.Trim)
        'Paste image 
        Try
            Threading.Thread.Sleep(300)
            ccTag.Range.Paste()
        Catch ex As Exception
            Throw New Exception("Error pasting image from chart: " & StrChart.Trim)
        End Try
    End Sub
    Private Sub InsertShape()
        Dim StrShape As String = Ac.BatchedDetailText(IsRepeatingSection)
        'Copy image from Shape
        'HACK to deal with shape.CopyPicture throwing an error if source range includes a shape's image that has been cut & paste (use CutCopyMode = False as a fix).
        ThisApplication.CutCopyMode = False
        Dim Wks As Microsoft.Office.Interop.Excel.Worksheet
        Dim BoolCopied As Boolean = False
        For Each Wks In wbEvrinix.Worksheets
            Try
                Wks.Shapes.Item(StrShape.Trim).Copy()
                BoolCopied = True
                Exit For
            Catch ex As Exception

            End Try
        Next
        If Not BoolCopied Then Throw New Exception("Error copying image from shape: " & StrShape.Trim)
        'Paste image 
        Try
            Threading.Thread.Sleep(300)
            ccTag.Range.Paste()
        Catch ex As Exception
            Throw New Exception("Error pasting image from shape: " & StrShape.Trim)
        End Try
    End Sub
    Private Sub InsertImageFromFile()
        Dim StrImage As String = Ac.BatchedDetailText(IsRepeatingSection)
        Try
            Dim BoolFileExists As Boolean = File.Exists(ActOnTagsIn_String.Go(StrImage, False))
            Dim BoolInLinkedFiles As Boolean = ActOnTagsIn_String.Go(FC.List.Any(Function(FI) FI.Title = StrImage), False)
            If Not (BoolFileExists Or BoolInLinkedFiles) Then Throw New Exception
            If BoolFileExists Then
                ccTag.Range.Text = ""
                ccTag.Range.InlineShapes.AddPicture(ActOnTagsIn_String.Go(StrImage.Trim, False), False, True)
            ElseIf BoolInLinkedFiles Then
                ccTag.Range.Text = ""
                ccTag.Range.InlineShapes.AddPicture(ActOnTagsIn_String.Go(FC.List.First(Function(FI) FI.Title = StrImage).Location.Trim, False), False, True)
            End If
        Catch ex As Exception
            Throw New Exception("Error inserting image: " & StrImage)
        End Try
    End Sub
    Private Sub InsertFileContent()
        Dim StrFile As String = Ac.BatchedDetailText(IsRepeatingSection)
        Try
            Dim BoolFileExists As Boolean = File.Exists(StrFile)
            Dim BoolInLinkedFiles As Boolean = FC.List.Any(Function(FI) FI.Title = StrFile)
            If Not (BoolFileExists Or BoolInLinkedFiles) Then Throw New Exception
            Dim strInsertedFileName As String = ""
            If BoolFileExists Then
                ccTag.Range.InsertFile(StrFile.Trim)
                strInsertedFileName = Right(StrFile.Trim, Len(StrFile.Trim) - InStrRev(StrFile.Trim, "\"))
            ElseIf BoolInLinkedFiles Then
                ccTag.Range.InsertFile(FC.List.First(Function(FI) FI.Title = StrFile).Location.Trim)
                strInsertedFileName = FC.List.First(Function(FI) FI.Title = StrFile).Title
            End If
            Dim RecurseNestedContentControls = New ActOnTagsIn_Word(CCs:=ccTag.Range.ContentControls, fTitle:=strInsertedFileName, IsRepeatingSection:=False)
        Catch ex As Exception
            Throw New Exception("Error inserting file content: " & StrFile)
        End Try
    End Sub
#End Region

End Class
