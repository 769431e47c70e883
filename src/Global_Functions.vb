' Shared helpers for an Excel add-in: recognising tagged ranges and marked workbooks, appending
' entries to a log sheet, testing whether Excel accepts calls, resolving a cell's formula into a
' range or an element count, opening files, cycling list-validation values, collecting unique
' delimited values, and mapping OneDrive web paths to local folders. The formula helpers share one
' pattern. They normalise the leading "=", strip implicit-intersection "@" signs, and resolve
' against a worksheet or the Application. On any failure they return Nothing or 1 instead of
' throwing. AddLog is the one helper that can raise an error to its caller: when ExposeError is
' set, or when the user chooses Abort.
Imports System.Windows.Forms
Imports System.Windows.Input
Imports System.Net.Security
Imports Evrinix_Shared
Imports Microsoft.Win32
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Security
Imports Microsoft.Office.Tools
Imports System.Text.RegularExpressions
Imports System.Collections.Specialized
Imports System.Threading
Imports System.Xaml
Module Global_Functions
    Public Delegate Sub WorkbookMethod()
    Public Delegate Sub SelectionUpdatedCallback(key As String)
#Region "Docmo specific"
    ''' <summary>
    ''' Reading R.Name throws when the range has no defined name, so the Catch turns that case into
    ''' False. Only a name whose Comment is exactly "Docmo Tag" counts.
    ''' </summary>
    Public Function boolSelectionIsTagged(R As Excel.Range) As Boolean
        Try
            boolSelectionIsTagged = False
            If R.Name.Comment = "Docmo Tag" Then boolSelectionIsTagged = True
        Catch ex As Exception
            boolSelectionIsTagged = False
        End Try
    End Function
    ''' <summary>
    ''' VB does not escape "\\", so it is two literal backslashes. For example, "Sheet1!My_Tag" has
    ''' no "\\" and keeps its whole text, takes the part after the last "!" ("My_Tag"), and becomes
    ''' "My Tag".
    ''' </summary>
    Public Function GetTagFromName(N As Excel.Name) As String
        GetTagFromName = Split(Split(N.Name, "\\")(0), "!").Last.Replace("_", " ")
    End Function
    ''' <summary>
    ''' Inserts a fresh row directly under the header cell named lDate, so the newest entry is
    ''' always on top. Date, note, subject and user go into the columns found by the lDate, lNote,
    ''' lSubject and lUser names.
    ''' </summary>
    Public Sub AddLog(strSubject As String, strNote As String, Optional ExposeError As Boolean = False)
        Try
            ' Clearing copy mode first makes Insert add a blank row instead of inserting the
            ' copied cells.
            ThisApplication.CutCopyMode = 0
            wsLog.Range("lDate").Offset(1).EntireRow.Insert(Shift:=Excel.XlInsertShiftDirection.xlShiftDown,
                                          CopyOrigin:=Excel.XlInsertFormatOrigin.xlFormatFromRightOrBelow)
            wsLog.Range("lDate").Offset(1).Value = Date.Now.ToString("yyyy/MM/dd HH:mm:ss")
            wsLog.Range("lNote").Offset(1).Value = strNote
            ' Wrapping is turned off for notes over 250 characters or with three or more line
            ' feeds ("a", vbLf, "b", vbLf, "c", vbLf, "d" splits into 4 parts), so such a row does
            ' not grow very tall.
            If Not strNote Is Nothing AndAlso (strNote.Length > 250 Or Split(strNote, vbLf).Length > 3) Then wsLog.Range("lNote").Offset(1).WrapText = False
            wsLog.Range("lSubject").Offset(1).Value = strSubject

            wsLog.Range("lUser").Offset(1).Value = Environment.UserName
        Catch ex As Exception
            If ExposeError Then
                Throw ex
            Else
                ' resultLogError outlives the call. Once the user picks Ignore, later logging
                ' failures pass silently. Retry and Ignore both return without writing the entry,
                ' and Abort throws.
                If Not resultLogError = MsgBoxResult.Ignore Then
                    resultLogError = MsgBox("Error logging activity. " & vbCr & vbCr & "Abort, try again, or try again (and suppress this prompt)?", vbAbortRetryIgnore + vbCritical + vbQuestion, "Error Logging")
                    Select Case resultLogError
                        Case MsgBoxResult.Retry, MsgBoxResult.Ignore
                        Case Else
                            Throw New Exception("Error logging activity.")
                    End Select
                End If
            End If
        End Try
    End Sub
    Public Function Is_Workbook_a_DocmoWorkbook(WB As Excel.Workbook) As Boolean
        ' A missing property yields Nothing, and If() turns that into False before CBool converts
        ' any stored value, such as the text "True".
        Is_Workbook_a_DocmoWorkbook = CBool(If(FindPropertyValue(WB, "Settings", "Is Evrinix Workbook"), False))
    End Function
    Public Function strWBExcelRootDir() As String
        'retrieves the local path of the current Excel (Workbook)
        strWBExcelRootDir = GetLocalPath(wbEvrinix.Path)
    End Function
    ''' <summary>
    ''' Turns the exception from CheckAccessibility into a False result.
    ''' </summary>
    Public Function IsExcelAccessible() As Boolean
        Try
            CheckAccessibility()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' A status-bar write is used as a cheap probe. If Excel refuses the call, the failure is
    ''' reported as an exception with advice for the user.
    ''' </summary>
    Public Sub CheckAccessibility()
        Try
            ThisApplication.StatusBar = "Checking accessibility."
            ThisApplication.StatusBar = "Ready"
        Catch
            Throw New Exception("Excel is not accessible.  Close prompts, open a workbook, or restart the application.")
        End Try

    End Sub
    ''' <summary>
    ''' Evaluates the cell's formula text on wsTagActions. A Range yields its cell count, and an
    ''' array yields its total element count (a 3x2 array gives 6). Anything else, including an
    ''' error value returned by Evaluate, or any exception, yields 1.
    ''' </summary>
    Public Function intGetDetailBatchCount(rngDetail As Excel.Range) As Integer

        Try
            Dim strToken As String = rngDetail.Formula.ToString.TrimStart("=")

            'remove volatile wildcards as they can screw up simple parsing attempts
            strToken = Regex.Replace(strToken, "(?<!\[)@", "")
            Dim objEvaluated As Object = wsTagActions.Evaluate(strToken)
            Select Case Microsoft.VisualBasic.TypeName(objEvaluated)
                Case "Range"
                    intGetDetailBatchCount = objEvaluated.count
                Case "Object(,)", "Object()"
                    intGetDetailBatchCount = objEvaluated.length
                Case Else 'a scalar can't be recounted, so it counts as one
                    intGetDetailBatchCount = 1
            End Select

        Catch ax As Exception
            If isDevMode Then MsgBox("errored in intGetDetailBatchCount" & rngDetail.Formula & vbCr & ax.Message)
            intGetDetailBatchCount = 1
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Uses the same evaluation as intGetDetailBatchCount but only returns a result when it is a
    ''' Range. Arrays, numbers and other scalars give Nothing.
    ''' </summary>
    Public Function rngGetFromDetail(rngDetail As Excel.Range) As Excel.Range

        Try
            Dim strToken As String = rngDetail.Formula.ToString.TrimStart("=")
            'remove volatile wildcards as they can screw up simple parsing attempts
            strToken = Regex.Replace(strToken, "(?<!\[)@", "")
            Dim objEvaluated As Object = wsTagActions.Evaluate(strToken)

            Select Case Microsoft.VisualBasic.TypeName(objEvaluated)
                Case "Range"
                    rngGetFromDetail = objEvaluated
                Case "Object(,)", "Object()"
                    ' When the detail cell holds the specific error value tested here, a log entry
                    ' explaining the spill requirement is written before returning Nothing.
                    If rngDetail.Text.ToString.Length <= 255 AndAlso ThisApplication.WorksheetFunction.IsError(rngDetail) AndAlso rngDetail.Value2 = -2146826243 Then _
                    AddLog("'" & rngDetail.Formula, "Dynamic Array Formulas erroring with #SPILL! cannot be evaluated.  They must successfully spill to be evaluated.  Consider using the TRANSPOSE() function to allow a column of data to spill horizontally.")
                    rngGetFromDetail = Nothing
                Case "Integer", "Double"
                    rngGetFromDetail = Nothing
                Case Else 'a scalar has no range to return
                    rngGetFromDetail = Nothing
            End Select

        Catch ax As Exception
            If isDevMode Then MsgBox("errored in rngget" & rngDetail.Formula & vbCr & ax.Message)
            rngGetFromDetail = Nothing
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Tries several sources in order: the formula text indexed on the detail cell's own worksheet,
    ''' then on the Application, then the detail cell's own spill range. The first that succeeds
    ''' wins; otherwise it returns Nothing.
    ''' </summary>
    Public Function rngGetFromDetailStable(rngDetail As Excel.Range) As Excel.Range

        Try
            Dim strRange As String = rngDetail.Formula
            If Not strRange.StartsWith("=") Then strRange = "=" + strRange
            'remove volatile wildcards as they can screw up simple parsing attempts
            strRange = Regex.Replace(strRange, "(?<!\[)@", "")
            Try
                Return TryCast(rngDetail.Parent, Excel.Worksheet)(strRange)
            Catch ex As Exception
            End Try
            Try
                Return ThisApplication(strRange)
            Catch ex As Exception
                ' Only the spill-error case stops here. Other lookup failures fall through to the
                ' spill check below.
                If rngDetail.Text.ToString.Length <= 255 AndAlso ThisApplication.WorksheetFunction.IsError(rngDetail) AndAlso rngDetail.Value2 = -2146826243 Then
                    AddLog("'" & rngDetail.Formula, "Dynamic Array Formulas erroring with #SPILL! cannot be evaluated.  They must successfully spill to be evaluated.  Consider using the TRANSPOSE() function to allow a column of data to spill horizontally.")
                    Return Nothing
                End If
            End Try
            ' HasSpill and SpillingToRange are reached late-bound through CObj. This covers a
            ' detail cell that is itself the anchor of a spilled dynamic array.
            If CObj(rngDetail).HasSpill Then
                Try
                    Return TryCast(rngDetail.Parent, Excel.Worksheet)(CObj(rngDetail).SpillingToRange.Address)
                Catch ex As Exception
                    Return ThisApplication(CObj(rngDetail).SpillingToRange.Address)
                End Try
            End If


            Return Nothing

        Catch ex As Exception
            If isDevMode Then MsgBox("errored in rngget" & rngDetail.Formula & vbCr & ex.Message)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Unlike rngGetFromDetailStable, "=" is added only when no "=" appears anywhere in the text.
    ''' </summary>
    Public Function rngGet(WS As Excel.Worksheet, strRangeAddress As String) As Excel.Range

        Try
            If Not strRangeAddress.Contains("=") Then strRangeAddress = "=" & strRangeAddress
            'remove volatile wildcards as they can screw up simple parsing attempts
            strRangeAddress = Regex.Replace(strRangeAddress, "(?<!\[)@", "")
            Try
                ' A missing worksheet jumps straight to the Application lookup. Nothing is
                ' returned only when both lookups fail.
                If WS Is Nothing Then Throw New Exception
                rngGet = WS(strRangeAddress)
            Catch ex As Exception
                Try
                    rngGet = ThisApplication(strRangeAddress)
                Catch ex2 As Exception
                    rngGet = Nothing
                End Try
            End Try

        Catch ex As Exception
            If isDevMode Then MsgBox("errored in rngget" & strRangeAddress)
            rngGet = Nothing
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Scope is late-bound, so any object with a Names collection works, such as a workbook or
    ''' worksheet. Matching is an exact, case-sensitive comparison of Name.Name, so sheet-level
    ''' names must include their "Sheet!" prefix.
    ''' </summary>
    Public Function GetNameOrNothing(Scope As Object, Name As String) As Excel.Name
        Try
            For Each N As Excel.Name In Scope.Names
                If N.Name = Name Then Return N
            Next
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region "General"

#Region "File and Folder Tasks"
    ''' <summary>
    ''' Holds the process most recently started by boolOpenFile so P_Exited fires when it ends. Each
    ''' call replaces the previous one.
    ''' </summary>
    Private WithEvents P As System.Diagnostics.Process
    ''' <summary>
    ''' Resolves tags in the path through ActOnTagsIn_String.Go, then asks for confirmation unless
    ''' OverridePrompt is set. It checks the file can be opened exclusively, then launches it
    ''' through its shell association.
    ''' </summary>
    Function boolOpenFile(Filepath As String, Optional OverridePrompt As Boolean = False) As Boolean
        Dim strFilepath As String = ActOnTagsIn_String.Go(Filepath, False)
        If Not OverridePrompt Then
            Dim result As MsgBoxResult = MsgBox("Would you like to open this file?" & vbCr & strFilepath, vbYesNo + vbQuestion, "Open File")
            If Not result = vbYes Then Return False
        End If
        If boolFileIsFree(strFilepath, False) Then
            Dim SI As New ProcessStartInfo
            SI.FileName = strFilepath
            P = Process.Start(SI)
            ' A file handed to an application already running starts no process: it is open.
            If P Is Nothing Then Return True
            P.EnableRaisingEvents = True
            ' Waits at most 10 seconds for the started process before checking it responds; a
            ' process without a window is not waited for.
            Try
                P.WaitForInputIdle(10000)
            Catch ex As InvalidOperationException
            End Try
            ' True only if the started process's window is answering messages after the wait.
            If P.Responding Then
                Return True
            Else
                Return False
            End If
        Else
            MsgBox("File doesn't exist or is not accessible!" & vbCr & vbCr & Filepath, vbOKOnly + vbInformation, "File not found.")
            Return False
        End If
    End Function
    ''' <summary>
    ''' Brings the workbook back to the front once the launched application closes. Failures are
    ''' ignored.
    ''' </summary>
    Private Sub P_Exited(sender As Object, e As EventArgs) Handles P.Exited
        Try
            ActivateWorkbook_FromAnotherApp(wbEvrinix)
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Uses the cell's value as the path, with the confirmation prompt.
    ''' </summary>
    Function boolOpenFile(ByRef R As Excel.Range) As Boolean
        Return boolOpenFile(R.Value.ToString)
    End Function
    ''' <summary>
    ''' Unlike boolOpenFile: no tag resolution, no prompt, and the process is not tracked.
    ''' </summary>
    Public Sub OpenFile(FullPath As String)
        If boolFileIsFree(FullPath) Then
            Process.Start(FullPath)
        Else
            MsgBox("File doesn't exist or is not accessible!" & vbCr & vbCr & FullPath, vbOKOnly + vbInformation, "File not found.")
        End If
    End Sub
    ''' <summary>
    ''' Intersect compares characters, so "a|b" returns False because "|" is in the invalid list.
    ''' The return type is left implicit, so the Boolean is returned as Object.
    ''' </summary>
    Function boolDirectoryIsPermitted(strPath As String)
        Return Not strPath.Intersect(IO.Path.GetInvalidPathChars).Any
    End Function
    Function boolFilenameIsPermitted(strFilename As String)
        Return Not strFilename.Intersect(IO.Path.GetInvalidFileNameChars).Any
    End Function


    ''' <summary>
    ''' FileShare.None makes the open fail whenever another process has the file open. A locked file
    ''' and a missing file both give False.
    ''' </summary>
    Function boolFileIsFree(strFilePath As String, Optional boolWrite As Boolean = False) As Boolean
        Try
            Using FS As IO.FileStream = IO.File.Open(strFilePath, IO.FileMode.Open, If(boolWrite, IO.FileAccess.ReadWrite, IO.FileAccess.Read), IO.FileShare.None)
                FS.Close()
                FS.Dispose()
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function
#End Region

#Region "Data Validation"
    ''' <summary>
    ''' Advances a literal comma list to its next item and wraps around. With Formula1 "Yes,No,N/A",
    ''' "N/A" becomes "Yes". A value not in the list is left unchanged.
    ''' </summary>
    Public Sub ToggleValidation(ByRef R As Excel.Range)
        If R.Validation.Type = Excel.XlDVType.xlValidateList Then
            Dim strList As String() = Split(R.Validation.Formula1, ",")
            If strList.Contains(CStr(R.Value)) Then
                Dim intIndex As Integer = Array.IndexOf(strList, CStr(R.Value))
                R.Value = strList(IIf(intIndex <> UBound(strList), intIndex + 1, 0))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits each cell's displayed text and keeps first-appearance order with a case-sensitive
    ''' check. Cells "a;b" and "b;c" with ";" give a, b, c. "a;;b" also adds an empty string. A
    ''' Nothing source gives an empty collection.
    ''' </summary>
    Public Function strcGetUniques(ByRef rngSource As Excel.Range, strDelimiter As String) As StringCollection
        strcGetUniques = New StringCollection
        Dim arr() As String
        If rngSource Is Nothing Then Exit Function
        For Each cel As Excel.Range In rngSource
            arr = Split(cel.Text, strDelimiter)
            For i As Integer = LBound(arr) To UBound(arr)
                If Not strcGetUniques.Contains(arr(i)) Then strcGetUniques.Add(arr(i))
            Next
            arr = Nothing
        Next
        arr = Nothing
        Return strcGetUniques
    End Function

#End Region

#Region "Local Paths"
    ''' <summary>
    ''' Reads each OneDrive sync-provider subkey through WMI's StdRegProv. When the path contains a
    ''' provider's UrlNamespace, that namespace is replaced by the provider's MountPoint.
    ''' </summary>
    Public Function GetLocalPath(path As String) As String
        Try
            Dim strLocalPath As String = path
            Dim strKey As String = "Software\SyncEngines\Providers\OneDrive\"
            Static strSeparator As String = "\"
            Dim objRegistry As Object
            Dim arrSubKeys As Object()
            Dim strUrlNamespace As String
            Dim strMountPoint As String
            Dim strSubPath As String
            objRegistry = GetObject("winmgmts:{impersonationLevel=impersonate}!\\.\root\default:StdRegProv")
            objRegistry.EnumKey(&H80000001, strKey, arrSubKeys)
            For Each objSubKey As Object In arrSubKeys
                objRegistry.GetStringValue(&H80000001, strKey & objSubKey, "UrlNamespace", strUrlNamespace)
                If path.Contains(strUrlNamespace) Then
                    objRegistry.getStringValue(&H80000001, strKey & objSubKey, "MountPoint", strMountPoint)
                    ' Mid starts at the namespace's last character. When the namespace ends in
                    ' "/", the subpath keeps a leading separator, and the remaining "/" become
                    ' "\".
                    strSubPath = Replace(Mid(path, Len(strUrlNamespace)), "/", strSeparator)
                    strLocalPath = strMountPoint & strSubPath
                    ' Drops leading folder segments until the local path exists or one segment is
                    ' left, for example "\Shared\A\B" to "\A\B" to "\B". Each cut keeps the
                    ' separator.
                    Do Until Dir(strLocalPath, vbDirectory) <> "" Or InStr(2, strSubPath, strSeparator) = 0
                        strSubPath = Mid(strSubPath, InStr(2, strSubPath, strSeparator))
                        strLocalPath = strMountPoint & strSubPath
                    Loop
                End If
            Next
            ' When no namespace matches, the input path is returned unchanged. When several match,
            ' the last one wins. Any registry or WMI error also returns the input path.
            GetLocalPath = strLocalPath
        Catch ex As Exception
            GetLocalPath = path
        End Try
    End Function
#End Region
#End Region

End Module
