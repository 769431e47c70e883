' Opens a FileItem's workbook hidden, fills its tagged named ranges, and writes it out as PDF,
' XLSX or both. Populate walks each worksheet's names whose comment is "Docmo Tag" and runs every
' action from AC.List whose TagID matches on the named range, logging failures per tag. Save works
' out the target path, exports and/or saves, then closes the workbook, so Populate must run before
' Save and the workbook cannot be used after it.
Imports Microsoft.Office.Tools.Excel
Imports Microsoft.Office.Interop
Public Class ExcelTemplate

    Property Workbook As Microsoft.Office.Interop.Excel.Workbook
    Dim FI As FileItem

    Sub New(FI As FileItem)

        Workbook = ThisApplication.Workbooks.Open(FI.Location)
        ' The window stays hidden while tags are filled; Save shows it again before writing.
        Workbook.Windows(1).Visible = False
        Me.FI = FI
        End Sub

    Public Sub Save(Optional Format As String = "")
        FI.FullSaveNameAttempt = FI.GetFullSaveName
        ' A non-empty FI.FileFormat overrides the argument; because of the Contains checks, a
        ' value like "PDF XLSX" produces both files, and an empty format saves only the XLSX.
        If FI.FileFormat <> "" Then Format = FI.FileFormat
        Workbook.Windows(1).Visible = True
        Try
            If Format.ToUpper.Contains("PDF") Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FI.FullSaveNameAttempt))
                Workbook.ExportAsFixedFormat(Microsoft.Office.Interop.Excel.XlFixedFormatType.xlTypePDF, IO.Path.ChangeExtension(FI.FullSaveNameAttempt, ".pdf"))
            End If
            If Format.ToUpper.Contains("XLSX") Or Format = "" Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FI.FullSaveNameAttempt))
                ' Alerts are turned off so SaveAs overwrites an existing file without a prompt;
                ' the catch turns them back on.
                ThisApplication.DisplayAlerts = False
                Workbook.SaveAs(FI.FullSaveNameAttempt)
                ThisApplication.DisplayAlerts = True
            End If
            Workbook.Close(False)
        Catch ex As Exception
            ThisApplication.DisplayAlerts = True
            ' On any failure the workbook is closed unsaved and a new exception carrying only the
            ' path is thrown.
            Workbook.Close(False)
            Throw New Exception("Unable to save workbook: " + FI.FullSaveNameAttempt)
        End Try
    End Sub

    Sub Populate()

        Workbook.Activate()

        For Each WS As Microsoft.Office.Interop.Excel.Worksheet In Workbook.Worksheets
            For Each TagAsName As Microsoft.Office.Interop.Excel.Name In WS.Names.OfType(Of Microsoft.Office.Interop.Excel.Name).Where(Function(X) X.Comment = "Docmo Tag")

                ' A tag with no matching action is logged once and skipped.
                If Not AC.List.Any(Function(T) T.TagID = GetTagFromName(TagAsName)) Then
                    AddLog(FI.Title + "/" + GetTagFromName(TagAsName), "No Action found for this Tag ID.", False)
                    Continue For
                End If
                For Each Action In AC.List.FindAll(Function(X) X.TagID = GetTagFromName(TagAsName))
                    Try
                        ActOnTag(Action, TagAsName.RefersToRange, "")
                    Catch uae As UnauthorizedAccessException
                        AddLog(String.Join("/", FI.Title, GetTagFromName(TagAsName)), uae.Message, False)
                        ' An access failure ends Populate at once, skipping the remaining tags and
                        ' the cover-page activation.
                        Return
                    Catch ex As Exception When ex.HResult = -2146827284
                        AddLog(String.Join("/", FI.Title, GetTagFromName(TagAsName)), "Error executing Tag. REF error?", False)
                    Catch ex As Exception
                        AddLog(String.Join("/", FI.Title, GetTagFromName(TagAsName)), "Error executing Tag: " & ex.Message, False)
                    End Try

                Next

            Next
        Next

        ' Makes "Cover Page" the active sheet when it exists.
        If Workbook.Worksheets.OfType(Of Microsoft.Office.Interop.Excel.Worksheet).Any(Function(WS) WS.Name = "Cover Page") Then _
            Workbook.Worksheets.OfType(Of Microsoft.Office.Interop.Excel.Worksheet).Where(Function(WS) WS.Name = "Cover Page").FirstOrDefault.Activate()

    End Sub

End Class
