' Applies one template Action to an Excel cell per call. ActOnTag stores the Action and the target
' range in the module fields Ac and rngTag, then picks a private handler by the action type,
' lowercased and trimmed. The handlers read those fields instead of taking parameters. They write
' cell text, set font and fill formatting, delete rows or sheets, paste values or pictures through
' the clipboard, or fill a rectangle with an image file. Unsupported or unknown types throw, and
' only a call that finishes without throwing increments the shared gross execution counter.
Imports Excel = Microsoft.Office.Interop.Excel
Imports Office = Microsoft.Office.Core
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Module Population_Excel
    ''' <summary>
    ''' Overwritten at the start of every ActOnTag call, so a handler only sees the Action of the
    ''' call in progress.
    ''' </summary>
    Private Ac As Action
    Private rngTag As Excel.Range
    'MAIN
    Public Sub ActOnTag(A As Action, R As Excel.Range, Optional ByVal ActionOverride As String = "") 'select alternate Action Type if Link Action is present
        rngTag = R
        Ac = A
        Dim strActionType = If(ActionOverride = "", A.ActionType, ActionOverride).ToLower.Trim
        Select Case strActionType
            ' No-op types do nothing here, but they still fall through to the execution counter
            ' below.
            Case "", "-", "n/a", "no action.", "no action"
            Case "text"
                PopulateText()
            Case "bold"
                ' True only when DetailText ends in "yes", "on" or "true" in any case; any other text
                ' turns the font style off.
                R.Font.Bold = Regex.IsMatch(A.DetailText, "yes$|on$|true$", RegexOptions.IgnoreCase)
            Case "italic", "italics"
                R.Font.Italic = Regex.IsMatch(A.DetailText, "yes$|on$|true$", RegexOptions.IgnoreCase)
            Case "strike", "strikethrough", "strike through"
                R.Font.Strikethrough = Regex.IsMatch(A.DetailText, "yes$|on$|true$", RegexOptions.IgnoreCase)
            Case "underline"
                R.Font.Underline = Regex.IsMatch(A.DetailText, "yes$|on$|true$", RegexOptions.IgnoreCase)
            Case "fontsize", "font size"
                ' Takes the first run of digits from DetailText, so "12pt" gives 12 and "10.5"
                ' gives 10. Text with no digits makes Integer.Parse fail on an empty match.
                R.Font.Size = Integer.Parse(Regex.Match(VB.Trim(A.DetailText), "\d+").Value)
            Case "highlight"
                HighlightText()
            Case "style"
                R.Style = A.DetailText
            Case "empty", "backspace"
                ' Both names only clear the cell value here; no row or cell is removed.
                R.Value = ""
            Case "backspace ifempty"
                BackspaceIfEmpty()
            Case "remove"
                Throw New Exception("Action not relevant for Excel templates: " & A.ActionType)
            Case "range", "range image"
                InsertImageFromRange()
            Case "image", "file image", "asset image"
                InsertImageFromFile()
            Case "content", "document content"
                InsertFileContent()
            Case "chart", "chart image"
                InsertChart()
            Case "shape", "shape image"
                InsertChart(IsShape:=True)
            Case "image max width"
                Throw New Exception("Action not supported for Excel templates: " & A.ActionType)
            Case "table", "list"
                InsertTable()
            Case "activate worksheet"
                ActivateParentWorksheet()
            Case "delete worksheet"
                DeleteParentWorksheet()


            ' Any exception from this branch or a handler propagates to the caller and skips the
            ' counter increment.
            Case Else : Throw New Exception("Unrecognized Action: " & A.ActionType)
        End Select
        ' Reached only when the chosen branch completed without throwing.
        Action.IncrementGrossExecutions()
    End Sub
    'ACTIONS
    Private Sub DeleteParentWorksheet()
        ' Matches "TRUE" or "YES" in any case but without trimming. Any other value leaves the
        ' sheet in place.
        If Ac.BatchedDetailText.ToUpper = "TRUE" Or Ac.BatchedDetailText.ToUpper = "YES" Then
            ' Alerts are turned off so Delete does not ask for confirmation, and back on even if it fails.
            ThisApplication.DisplayAlerts = False
            Try
                ' Logged before Delete, while the parent worksheet is still available.
                AddLog("Deleting worksheet", rngTag.Parent.name)
                rngTag.Parent.Delete()
            Finally
                ThisApplication.DisplayAlerts = True
            End Try
        Else 'annotate error yes/no instructions
        End If
    End Sub
    'Am I N the right worksheet?
    Private Sub ActivateParentWorksheet()
        If Ac.BatchedDetailText.ToUpper = "TRUE" Or Ac.BatchedDetailText.ToUpper = "YES" Then
            Try 'attempt to activate sheet
                ' A failed activation is logged and swallowed, so processing of later tags
                ' continues.
                rngTag.Parent.activate()
                AddLog("Activating worksheet", rngTag.Parent.name)
            Catch ex As Exception
                AddLog("Failed to activate worksheet", rngTag.Parent.name & " " & ex.Message)
            End Try
        Else 'annotate error yes/no instructions
        End If
    End Sub
    Private Sub HighlightText()
        ' "NONE" anywhere in DetailText, in any case, removes the fill. Otherwise DetailText must
        ' hold three comma-separated components, e.g. "255, 255, 0" gives a solid yellow fill;
        ' fewer than three parts fails on indexing.
        If Ac.DetailText.ToUpper.Contains("NONE") Then
            rngTag.Interior.Pattern = Excel.XlPattern.xlPatternNone
        Else
            rngTag.Interior.Pattern = Excel.XlPattern.xlPatternSolid
            rngTag.Interior.Color = RGB(Trim(Split(Ac.DetailText, ",")(0)), Trim(Split(Ac.DetailText, ",")(1)), Trim(Split(Ac.DetailText, ",")(2)))
        End If
    End Sub
    Private Sub PopulateText()
        Try
            ' Plain assignment is tried first; the line-break rewrite below runs only if this
            ' throws.
            rngTag.Value = Ac.BatchedDetailText
        Catch ex As Exception 'apply workaround for inserting multi-line text into cell
            Dim s = Ac.BatchedDetailText
            ' The fallback applies only when the text contains a line break. Otherwise the
            ' original error is wrapped and rethrown.
            If s.Count(Function(C As Char) C = Environment.NewLine Or C = vbCrLf Or C = vbCr Or C = vbLf) > 0 Then
                ' Order matters: CRLF is replaced first so each pair becomes one vbVerticalTab.
                ' Replacing LF or CR first would leave two.
                s = Replace(s, vbCrLf, vbVerticalTab)
                s = Replace(s, vbLf, vbVerticalTab)
                s = Replace(s, vbCr, vbVerticalTab)
                s = Replace(s, Environment.NewLine, vbVerticalTab)
                rngTag.Value = Trim(s)
            Else
                Throw New Exception("General error populating Text Action with multi-line Detail:" & ex.Message)
            End If
        End Try
    End Sub
    'Remove empty Tags
    Private Sub BackspaceIfEmpty()
        ' The comparison is true when the cell shows no text. The whole row is then deleted,
        ' including any other cells on it.
        If rngTag.Text = Nothing Then 'if tagless and empty
            Try
                rngTag.EntireRow.Delete()
            Catch ex As Exception
                ' Outside dev mode a failed row deletion is ignored silently.
                If isDevMode Then AddLog("ERROR removing empty Tag.", rngTag.ID)
            End Try
        End If
    End Sub

    'Content
    Private Sub InsertTable() 'dependent on copy until we figure out shape manipulation and measuring
        Try
            Dim rngS As Excel.Range = rngGetFromDetail(Ac.DetailRange)
            ' A missing source range jumps to the Catch, which reports only the generic table
            ' error.
            If rngS Is Nothing Then Throw New Exception
            Dim wsS As Excel.Worksheet = Nothing
            rngS.Copy()
            ' Transposes only when the source sits on the wsTagActions sheet and the DetailRange
            ' formula contains TRANSPOSE.
            Dim booTransposed As Boolean = rngS.Parent.Name = wsTagActions.Name AndAlso Ac.DetailRange.Formula.ToString.Contains("TRANSPOSE")
            ' A 300 ms pause separates the copy from the paste; the image handlers use the same
            ' delay.
            System.Threading.Thread.Sleep(300)
            ' Pastes values only, without formats, starting at the tag cell.
            rngTag.PasteSpecial(Excel.XlPasteType.xlPasteValues, , , booTransposed)
            ' Ends copy mode so the copied source range is released after the paste.
            ThisApplication.Application.CutCopyMode = False
        Catch ex As Exception
            Throw New Exception("Error inserting table.")
        End Try
    End Sub
    'Images
    Private Sub InsertImageFromRange()
        Try
            ' DetailText is first read as an address on DetailRange's sheet. If that fails, the
            ' formula of DetailRange itself is tried.
            Dim rngS = Global_Functions.rngGet(Ac.DetailRange.Parent, Ac.DetailText.Trim)
            If rngS Is Nothing Then rngS = Global_Functions.rngGet(Ac.DetailRange.Parent, Ac.DetailRange.Formula) 'OK well only because sometimes its not the detail that needs to be converted into an address but the Range Source
            If rngS Is Nothing Then Throw New Exception
            rngS.CopyPicture(Excel.XlPictureAppearance.xlScreen, Excel.XlCopyPictureFormat.xlPicture) 'Appearance.xlScreen fixed offset by drawing in target sheet. Convertso xlScreen ... xlscreen makes image offset, xlprinter too small, 
        Catch ex As Exception
            Throw New Exception("Error coping image from range: " & Ac.DetailText.Trim)
        End Try

        Try
            System.Threading.Thread.Sleep(300)
            ' Worksheet.Paste with no destination places the picture at the sheet's current
            ' selection, not necessarily at rngTag.
            rngTag.Parent.paste()
        Catch ex As Exception

            Throw New Exception("Error pasting image from range: " & Ac.DetailText.Trim)
        End Try
    End Sub
    Private Sub InsertChart(Optional IsShape As Boolean = False)
        Dim booCopied As Boolean = False
        ' Worksheets are searched in workbook order, and the first sheet where the named item
        ' copies wins. Failures on each sheet are swallowed until none remain.
        For Each wsTemplate As Excel.Worksheet In wbEvrinix.Worksheets
            Try
                ' Shapes are copied as objects, while charts are copied as pictures.
                If IsShape Then wsTemplate.Shapes.Item(Ac.DetailText.Trim).Copy() Else wsTemplate.ChartObjects(Ac.DetailText.Trim).CopyPicture()
                booCopied = True
                Exit For
            Catch ex As Exception
            End Try
        Next
        ' Reached with booCopied False only when no worksheet had a copyable item by that name.
        If Not booCopied Then Throw New Exception("Error copying image: " & Ac.DetailText.Trim)

        Try
            System.Threading.Thread.Sleep(300)
            rngTag.Parent.paste()
        Catch ex As Exception
            Throw New Exception("Error pasting image from range: " & Ac.DetailText.Trim)
        End Try
    End Sub

    Private Sub InsertImageFromFile()
        Try
            ' DetailText may be a path resolved through Go, or a title in FC.List. If neither file
            ' exists, the sub returns without inserting anything or raising an error.
            Dim booExistsDirect As Boolean = File.Exists(Go(Ac.DetailText))
            Dim fiListed As FileItem = FC.List.Where(Function(FI As FileItem) FI.Title = Ac.DetailText).FirstOrDefault
            Dim booExistsListed As Boolean = fiListed IsNot Nothing AndAlso File.Exists(Go(fiListed.Location))
            If Not booExistsDirect And Not booExistsListed Then Exit Sub
            Dim strFilePath As String = Nothing
            Dim shp As Excel.Shape
            ' Case order makes a direct path win over a listed title when both exist.
            Select Case True
                Case booExistsDirect
                    strFilePath = Go(Ac.DetailText)
                Case booExistsListed
                    strFilePath = Go(fiListed.Location)
            End Select
            ' The picture fills a fixed 100 by 100 point rectangle placed at the tag cell's
            ' top-left corner, whatever the image's own size.
            shp = CType(rngTag.Parent, Excel.Worksheet).Shapes.AddShape(Office.MsoAutoShapeType.msoShapeRectangle, rngTag.Left, rngTag.Top, 100, 100)
            shp.Fill.UserPicture(strFilePath)
        Catch ex As Exception
            Throw New Exception("Error inserting image: " & Ac.DetailText)
        End Try
    End Sub

    Private Sub InsertFileContent()
        ' Always throws, so "content" actions fail for Excel templates.
        Throw New Exception("Action not supported for Excel templates. " & Ac.ActionType)
    End Sub

End Module
