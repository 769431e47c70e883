' Wraps one open Word document so it can be filled from workbook-driven actions, saved in one or
' more formats and checked for an outdated format. Populate expands each tagged repeating section
' item by item. It writes the item number into a workbook name and recalculates, so formula-driven
' actions give per-item values. It then fills the tagged controls outside those sections and hides
' all tag markings. Save closes the document on success and on failure, so an instance is finished
' after saving.
Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.Office.Interop.Word

Public Class WordTemplate
    Public Property Doc As Document               'Tied both to a Microsoft Document
    ''' <summary>
    ''' Doc is fixed to whichever document is active at construction, and later activation changes
    ''' do not affect it.
    ''' </summary>
    Public Sub New(ActiveDocInApp As Microsoft.Office.Interop.Word.Application)
        Doc = ActiveDocInApp.ActiveDocument
    End Sub
    Public Sub New(OpenedDoc As Microsoft.Office.Interop.Word.Document)
        Doc = OpenedDoc
    End Sub


    '-------------------------------------- Save
    Public Function Save(FI As FileItem, Optional Format As String = "") As String
        ' Format is matched by substring, so one string can trigger several saves. For example,
        ' "DOCX PDF" writes a .docx and then a .pdf, and the PDF path is returned because it was
        ' assigned last. An empty format falls back to FileFormat, and if that is empty too, a
        ' .docx is saved.
        FI.FullSaveNameAttempt = FI.GetFullSaveName()
        If Format = "" Then Format = FI.FileFormat
        Try
            If Format.ToUpper.Contains("HTML") Then
                FI.FullSaveNameAttempt = strWBExcelRootDir() & System.IO.Path.DirectorySeparatorChar & "EmailBody_temp.htm"
                ' The temp HTML path stays in FullSaveNameAttempt, so a format that also contains
                ' DOC or PDF derives those files from the temp path rather than from the item's
                ' save name.
                Doc.SaveAs2(FileName:=FI.FullSaveNameAttempt,
                       FileFormat:=WdSaveFormat.wdFormatFilteredHTML, AddToRecentFiles:=False, AllowSubstitutions:=True)
            End If

            If Format.ToUpper.Contains("DOC") Or Format = "" Then
                ' ChangeExtension replaces whatever extension the save name had, and
                ' CreateDirectory creates any missing folders before SaveAs2 writes there.
                FI.FullSaveNameAttempt = System.IO.Path.ChangeExtension(FI.FullSaveNameAttempt, "docx")
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(FI.FullSaveNameAttempt))
                Doc.SaveAs2(FileName:=FI.FullSaveNameAttempt)
                AddLog("Saving", FI.FullSaveNameAttempt, False)
            End If

            If Format.ToUpper.Contains("PDF") Then
                FI.FullSaveNameAttempt = System.IO.Path.ChangeExtension(FI.FullSaveNameAttempt, "pdf")
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(FI.FullSaveNameAttempt))
                Doc.ExportAsFixedFormat(FI.FullSaveNameAttempt, WdExportFormat.wdExportFormatPDF, OptimizeFor:=WdExportOptimizeFor.wdExportOptimizeForOnScreen)
                AddLog("Saving", FI.FullSaveNameAttempt, False)
            End If

            Doc.Close(SaveChanges:=False)
            Return FI.FullSaveNameAttempt

        Catch ex As Exception
            ' The new exception carries only the attempted path, not the original error.
            Doc.Close(SaveChanges:=False)
            Throw (New Exception("Unable to save document: " & FI.FullSaveNameAttempt))
        End Try

    End Function

    '-------------------------------------- Check Compatibility
    Public Sub CheckCompatibility()
        'Purpose:   Check Document Compatibility

        If Doc.CompatibilityMode < WdCompatibilityMode.wdWord2013 Then
            ' The prompt appears only below the wdWord2013 compatibility mode, and Convert
            ' upgrades the document in place only on Yes.
            Dim ans As MsgBoxResult
            ans = MsgBox(Prompt:=Chr(34) & Doc.Name & Chr(34) & " is using an old file format and cannot function correctly with Docmo." & vbCr & vbCr & "Convert to today's format?", Buttons:=MsgBoxStyle.Question + MsgBoxStyle.YesNo, Title:="Legacy Format")
            If ans = MsgBoxResult.Yes Then
                Doc.Convert()
            End If
        End If

    End Sub

    '-------------------------------------- Get Repeating Section Batch Count
    Private Function GetRepeatingSection_BatchCount(ccRepeatingSection As ContentControl) As Integer
        ' The count starts at 1, so every section gets at least one item. A Text action whose
        ' TagID equals a contained control's Title and whose detail range holds a formula may
        ' raise it; counts of 3 and 5 give 5. An error from one action is ignored and leaves the
        ' maximum unchanged.
        Dim dblMaxBatchIndex As Integer = 1
        For Each CC As ContentControl In ccRepeatingSection.Range.ContentControls
            For Each act As Action In AC.List.FindAll(Function(X As Action) X.TagID = CC.Title And X.ActionType = "Text")  'Action instead of Element to support dialog inputs in map
                If act.DetailRange.HasFormula Then
                    Try
                        dblMaxBatchIndex = Math.Max(intGetDetailBatchCount(act.DetailRange), dblMaxBatchIndex)
                    Catch ex As Exception
                    End Try
                End If
            Next
        Next
        Return dblMaxBatchIndex
    End Function

    '-------------------------------------- Populate
    Public Sub Populate(fTitle As String)

        Doc.Activate()
        'Repeating Section with Views ONLY works by copy oldest content to a new item (to the end of the list), then delete the oldest.

        'Loop through each repeat section and add items to accommodate the number of Detail Actions
        Dim lstRepeatSections As List(Of ContentControl) = Nothing

        ' If no tagged repeating section exists, lstRepeatSections stays Nothing, and
        ' IsNotInsideRepeatingSection then treats every control as outside a section.
        If Doc.SelectContentControlsByTag("Docmo").OfType(Of ContentControl).Any(Function(X) X.Type = WdContentControlType.wdContentControlRepeatingSection) Then
            lstRepeatSections = New List(Of ContentControl)
            lstRepeatSections.AddRange(Doc.SelectContentControlsByTag("Docmo").OfType(Of ContentControl).Where(Function(X) X.Type = WdContentControlType.wdContentControlRepeatingSection).ToList)

            Dim wnRepeatIndex As Microsoft.Office.Interop.Excel.Name = GetNameOrNothing(wbEvrinix, "docmo_RepeatSectionIndex")

            For Each ccRepeatSection As ContentControl In lstRepeatSections
                Dim intDetailCount As Integer = GetRepeatingSection_BatchCount(ccRepeatSection)  'Each image ID to replace in each detail range
                ' BatchIndex_RepeatingSection is a shared member of Action, reset here for each
                ' section and raised once per item.
                Action.BatchIndex_RepeatingSection = 0  'Repeating section tags can contain more than one Action (i.e. ID and Name of employee)

                Do
                    Action.BatchIndex_RepeatingSection += 1

                    If wnRepeatIndex IsNot Nothing Then
                        'Update incremental value in DocVar name (used in formulas)
                        wnRepeatIndex.RefersToRange.Value(Reflection.Missing.Value) = Action.BatchIndex_RepeatingSection               'Mark next repeating section value
                        wnRepeatIndex.RefersToRange.Parent.calculate()
                    End If

                    Dim ct1 As ActOnTagsIn_Word
                    ' Each pass adds exactly one item after filling, so a section that starts with
                    ' one item has k items on pass k. A section that starts with any other count
                    ' never matches, and each pass logs instead of filling. Tracing a count of 3:
                    ' pass 1 fills item 1 and adds item 2, pass 2 fills item 2 and adds item 3,
                    ' pass 3 fills item 3, and the loop ends at 3.
                    If ccRepeatSection.RepeatingSectionItems.Count = Action.BatchIndex_RepeatingSection Then
                        ct1 = New ActOnTagsIn_Word(ccRepeatSection.RepeatingSectionItems.Item(Action.BatchIndex_RepeatingSection).Range.ContentControls, fTitle, True)
                    Else
                        AddLog("Repeat Section Error", "There's a problem with the Repeating Section Tag (expect to see unpopulated Tags).  Please delete and re-Tag this Repeating Section.", False)
                    End If

                    If (Action.BatchIndex_RepeatingSection < intDetailCount) Then
                        ' Insertion is enabled only around this call, so the section is left
                        ' locked against adding or deleting items.
                        ccRepeatSection.AllowInsertDeleteSection = True
                        ccRepeatSection.RepeatingSectionItems.Item(ccRepeatSection.RepeatingSectionItems.Count).InsertItemAfter()
                        ccRepeatSection.AllowInsertDeleteSection = False
                    End If
                Loop Until Action.BatchIndex_RepeatingSection = intDetailCount
            Next
        End If

        'Populate All Tags
        'lstRepeatSections not null if has repeating sections; skips those in later function tag(oc).isnotinside..()
        Dim ct As New ActOnTagsIn_Word(Doc.SelectContentControlsByTag("Docmo").OfType(Of ContentControl).Where(Function(X) X.Type <> WdContentControlType.wdContentControlRepeatingSection And IsNotInsideRepeatingSection(X, lstRepeatSections)).ToList, fTitle, False)

        'Remove tag markings
        For Each ccX As ContentControl In Doc.SelectContentControlsByTag("Docmo").OfType(Of ContentControl).Reverse
            ' Hidden appearance removes the visible control boundary, and the empty placeholder
            ' leaves no prompt text in controls that got no value.
            ccX.Appearance = WdContentControlAppearance.wdContentControlHidden
            ccX.SetPlaceholderText(Text:="")
        Next
    End Sub

    '-------------------------------------- IsNotInsideRepeatingSection
    Private Function IsNotInsideRepeatingSection(ccX As ContentControl, lstRepeatSections As List(Of ContentControl)) As Boolean

        ' Only the immediate parent is compared with the sections, so a control nested inside
        ' another control within a section counts as outside and joins the general pass.
        If lstRepeatSections Is Nothing Then Return True
        If ccX.ParentContentControl Is Nothing Then Return True
        If Not lstRepeatSections.Any(Function(ccP) ccP.ID = ccX.ParentContentControl.ID) Then Return True

        Return False

    End Function
End Class
