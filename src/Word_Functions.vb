' Runs the checks done before a population run and offers helpers for Word documents and their
' content controls. PrePopulationRoutine checks accessibility, builds a fresh ActionCatalog in
' Global_Assets and then CheckTemplateResources, which goes through every selected FileItem in
' Global_Assets.FC. Problems are gathered into one message and thrown together, so the user sees
' them all at once. TryRemoveCC and RemoveCC clear a content control's contents and delete it,
' with TryRemoveCC writing any error to the log.
Imports Evrinix_Control_Panel
Imports Evrinix_Shared.Shared_Utilities.Cell
Imports Word = Microsoft.Office.Interop.Word

Module Word_Functions

    Public Sub PrePopulationRoutine()

        Try
            Global_Functions.CheckAccessibility()
            ' Replaced on every run, so no catalog survives from an earlier run.
            Global_Assets.AC = New ActionCatalog(False)

            CheckTemplateResources()

        Catch ex As Exception
            ' Rethrown as a plain Exception with only the message, so callers see the text and not
            ' the original type.
            Throw New Exception(ex.Message)
        End Try

    End Sub

    Public Sub CheckTemplateResources()
        Dim strErrorAddress As String = ""

        '========## Confirm that at least one template is selected ##========
        If Not Global_Assets.FC.List.Any(Function(FI) FI.Selected) _
            Then Throw New Exception("No documents selected!")

        '=============================================
        '========## Confirm file access ##========
        '=============================================
        For Each FI As FileItem In Global_Assets.FC.List.FindAll(Function(x) x.Selected)

            '========## Directory and Filename compliance ##========
            If Not (boolFilenameIsPermitted(ActOnTagsIn_String.Go(FI.Filename, True))) Then strErrorAddress &= ControlChars.Cr & "Invalid filename (" & FI.Title & "): " & ActOnTagsIn_String.Go(FI.Filename, False) & ControlChars.Cr
            ' Both the file name and the directory are tested for every selected item, so one item
            ' can add two error lines.
            If Not (boolDirectoryIsPermitted(ActOnTagsIn_String.Go(FI.Directory, True))) Then strErrorAddress &= ControlChars.Cr & "Invalid path (" & FI.Title & "): " & ActOnTagsIn_String.Go(FI.Directory, False) & ControlChars.Cr

            '========## File existence and permissions ##========
            If Not FI.FClass = "Folder" Then
                ' Folders skip both checks. A missing file is reported as not found and not tested
                ' for a lock, so each file adds at most one of these two lines.
                If Not IO.File.Exists(FI.Location) _
                    Then strErrorAddress &= ControlChars.Cr & "Template not found (" & FI.Title & "): " & FI.Location & ControlChars.Cr _
                    Else If Not Global_Functions.boolFileIsFree(FI.Location, False) _
                    Then strErrorAddress &= ControlChars.Cr & "File is locked (" & FI.Title & "): " & FI.Location & ControlChars.Cr
            End If

        Next

        ' Example: of three selected templates, one is missing and one is locked, so the message
        ' holds two lines, each headed by a blank line.
        If strErrorAddress.Length > 0 Then Throw New Exception(strErrorAddress)

    End Sub

    Public Sub CheckCompatibility(ByVal WD As Word.Document)

        ' Files in any mode older than Word 2013 are caught here; declining leaves the document
        ' unchanged.
        If WD.CompatibilityMode < Word.WdCompatibilityMode.wdWord2013 Then
            Dim Result = MsgBox("""" & WD.Name & """" & " is using an old file format and cannot function correctly with Evrinix." & ControlChars.Cr & ControlChars.Cr & "Convert to today's format?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Legacy Format")

            If Result = MsgBoxResult.Yes Then WD.Convert()
        End If

    End Sub

    Public Sub TryRemoveCC(ByVal CC As Word.ContentControl, ByVal fTitle As String, ByVal boolCCIsUsed As Boolean)

        Try
            Dim cc_type As String = ""

            Select Case cc_type
                Case "REMOVE ALL", ""
                    RemoveCC(CC)

                Case "REMOVE UNUSED"
                    If Not boolCCIsUsed Then
                        AddLog(String.Join("/", New String() {fTitle, CC.Title}), "Removing unused Tag.", False)
                        RemoveCC(CC)
                    End If

                Case Else
                    RemoveCC(CC)

            End Select
        Catch ex As Exception
            ' Errors are logged under "file title/control title" and not rethrown, so the caller
            ' goes on to the next control.
            AddLog(String.Join("/", New String() {fTitle, CC.Title}), "Error checking Tag removal: " & ex.Message, False)
        End Try
    End Sub

    Public Sub RemoveCC(ByVal CC As Word.ContentControl)

        Try
            ' Temporary and the lock are cleared before the text is set, since a locked control
            ' cannot have its contents changed.
            CC.Temporary = False
            CC.LockContentControl = False
            CC.Range.Text = Nothing
            ' Delete(False) keeps the contents, which is why the text is emptied first. Any error
            ' here goes on to the caller.
            CC.Delete(False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

End Module
