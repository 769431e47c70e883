' Backs a WPF panel that checks and builds four configuration worksheets, Log, Files, Actions and
' Emails, in the workbook held by wbEvrinix. The control is its own DataContext, so XAML bindings
' reach the two-argument default indexer, which forwards a sheet name to CreateVis, LocateVis,
' RegisteredText or DetectedText; each of these reads Config_Sheet_Mgmt.IsHealthy and its
' diagnosis byte. A Create button carries its sheet name in Tag, adds a blank sheet and hands it
' to the matching Build routine, while the automated path builds every sheet that is not healthy.
' After a build, a PropertyChanged with an empty name makes the bindings re-read each sheet's
' state.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Excel = Microsoft.Office.Interop.Excel

Public Class uc_WorkbookConfiguration
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Font applied to the A1 title cell of every built sheet; the italic hint text in A1 keeps
    ''' this font and changes only its style, size and colour.
    ''' </summary>
    Private Const FONT_HEADER As String = "Segoe UI"

    ''' <summary>
    ''' Raised by the size handler for the three size-derived properties, and with an empty name by
    ''' NotifyAllProperties.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public ReadOnly Property uc_ContentWidthDoubled As Double
        Get
            ' Content width minus a 40 margin, doubled, plus a 20 gap; for an ActualWidth of 300
            ' this gives (300 - 40) * 2 + 20 = 540.
            Return (ActualWidth - 40) * 2 + 20
        End Get
    End Property

    Public ReadOnly Property Half_ActualHeight As Double
        Get
            Return ActualHeight / 2
        End Get
    End Property
    Public ReadOnly Property Half_ActualWidth As Double
        Get
            Return ActualWidth / 2
        End Get
    End Property
    Private Sub uc_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' The two half sizes are announced on every resize, whether width or height changed.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Half_ActualWidth)))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Half_ActualHeight)))
        ' A change in height alone leaves the doubled width as it was, so only a change in width
        ' announces it.
        If e.WidthChanged = False Then Return
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(uc_ContentWidthDoubled)))

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DataContext = Me
    End Sub

    Private Sub NotifyAllProperties()
        ' Raised on a thread-pool task, so the caller does not wait for the bindings to re-read.
        ' An empty name means every property changed, so every binding re-reads, the rows' indexer
        ' bindings too.
        Task.Run(Sub() RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Empty)))
    End Sub
    Private Sub LocateSheet(sender As Button, e As RoutedEventArgs)
        ' Only refreshes the bindings so each row shows the sheets' current state; it creates and
        ' changes no sheet.
        NotifyAllProperties()

    End Sub
    ''' <summary>
    ''' This is the class's Default property, so a WPF indexer binding such as [Log,CreateVis]
    ''' (written [Log\,CreateVis] in the XAML, as a bare comma ends a markup extension's argument)
    ''' resolves here, to that property for that sheet. WPF cannot pass an argument to a named
    ''' parameterised property itself.
    ''' </summary>
    Default ReadOnly Property Item(ConfigSheet As String, Member As String) As Object
        Get
            ' A late-bound read of the property named by Member, passing the sheet name as its
            ' argument. Member must name a readable property that takes a single argument,
            ' otherwise the call fails at run time.
            Return CallByName(Me, Member, vbGet, ConfigSheet)
        End Get
    End Property
    ''' <summary>
    ''' Create shows only for diagnosis 2 or 3, never for a healthy sheet.
    ''' </summary>
    ReadOnly Property CreateVis(ConfigSheet As String) As Visibility
        Get
            ' Filled by IsHealthy and read only when the sheet is not healthy. Across these four
            ' properties, 2 shows Registered ✓ and Detected ✗, 3 shows both ✗, and any other
            ' unhealthy value shows both ✓ with no button.
            Dim Diagnosis As Byte
            If Config_Sheet_Mgmt.IsHealthy(ConfigSheet, Diagnosis) Then Return Visibility.Collapsed
            Select Case Diagnosis
                Case 2, 3 : Return Visibility.Visible
                Case Else : Return Visibility.Collapsed
            End Select
        End Get
    End Property
    ReadOnly Property LocateVis(ConfigSheet As String) As Visibility
        Get
            Dim Diagnosis As Byte
            If Config_Sheet_Mgmt.IsHealthy(ConfigSheet, Diagnosis) Then Return Visibility.Collapsed
            Select Case Diagnosis
                Case 2, 3 : Return Visibility.Visible
                Case Else : Return Visibility.Collapsed
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Only diagnosis 3 marks the sheet as unregistered; a healthy sheet or any other diagnosis
    ''' shows the tick.
    ''' </summary>
    ReadOnly Property RegisteredText(ConfigSheet As String) As String
        Get
            Dim Diagnosis As Byte
            If Config_Sheet_Mgmt.IsHealthy(ConfigSheet, Diagnosis) Then Return "Registered [✓]"
            Select Case Diagnosis
                Case 3 : Return "Registered [✗]"
                Case Else : Return "Registered [✓]"
            End Select

        End Get
    End Property
    ReadOnly Property DetectedText(ConfigSheet As String) As String
        Get
            Dim Diagnosis As Byte
            If Config_Sheet_Mgmt.IsHealthy(ConfigSheet, Diagnosis) Then Return "Detected [✓]"
            Select Case Diagnosis
                Case 2, 3 : Return "Detected [✗]"
                Case Else : Return "Detected [✓]"
            End Select
        End Get
    End Property
    Private Sub CreateSheet(sender As Button, e As RoutedEventArgs)
        ' The first argument of Worksheets.Add is Before, so the new sheet is placed ahead of the
        ' current first sheet. Excel refuses a sheet name already in the workbook, so the Tag must
        ' not match an existing sheet.
        Dim WS As Excel.Worksheet = wbEvrinix.Worksheets.Add(wbEvrinix.Sheets(1))
        WS.Name = sender.Tag
        ' Records the sheet under its Tag key, giving the name read back from Excel, the same
        ' record that BuildSheet writes.
        SetPropertyValue("ConfigSheet", sender.Tag, WS.Name)

        ' The new sheet is passed in, so the builder formats it without adding a second one. A Tag
        ' that matches no case leaves a registered sheet with no layout.
        Select Case sender.Tag
            Case "Log" : BuildLogSheet(WS)
            Case "Files" : BuildFilesSheet(WS)
            Case "Actions" : BuildTagActionsSheet(WS)
            Case "Emails" : BuildEmailsSheet(WS)
        End Select
        ' Refresh first so the rows leave the Create state, then run the worksheet lookup against
        ' the workbook that now holds the new sheet.
        NotifyAllProperties()
        FindEvrinixWorksheetsInNewWorkbook()
        ' Activating the new sheet hid every pane (SheetDeactivate): this one is shown again.
        Pane_Control.Load(Pane_Control.sidepanel_WorkbookConfiguration)
    End Sub

    Private Function BuildSheet(strName As String) As Excel.Worksheet
        ' Used when a builder is called without a sheet, as on the automated path; each call adds
        ' a new first sheet.
        Dim WS As Excel.Worksheet = wbEvrinix.Worksheets.Add(wbEvrinix.Sheets(1))
        WS.Name = strName
        SetPropertyValue("ConfigSheet", strName, WS.Name)
        Return WS
    End Function
    Private Sub BuildLogSheet(Optional WS As Excel.Worksheet = Nothing)
        ' With no sheet given, one is created and registered as Log; otherwise the sheet supplied
        ' by CreateSheet is formatted.
        If WS Is Nothing Then WS = BuildSheet("Log")

        ''''''''Config Styles''''''''
        WS.Cells.ClearFormats()
        ' Rows 1 and 2 across the four used columns form the green title and header band;
        ' ClearFormats above resets any earlier formatting on a reused sheet first.
        WS("A1:D2").Interior.Color = RGB(39, 170, 79)
        WS("A1:D2").Font.Color = RGB(255, 255, 255)

        WS("A1").Value = "Activity Log"
        WS("A1").Font.Name = FONT_HEADER
        WS("1:1").Font.Size = 36

        WS("2:2").Font.Size = 13

        ' XFD is the last column of the grid, so every column to the right of the header block is
        ' hidden.
        WS("E:XFD").EntireColumn.Hidden = True
        ' The Log tab colour differs from the green tab used by the other three sheets.
        WS.Tab.Color = RGB(41, 128, 185)

        ''''''''Config Data Entry Area''''''''
        With WS.Range("A2")
            .Value = "Date and Time"
            ' Address with its default arguments gives the absolute A1 form, so the name refers to
            ' =$A$2. The name is added through WS.Names, which scopes it to this sheet.
            WS.Names.Add("lDate", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 20
        End With

        With WS.Range("B2")
            .Value = "User"
            WS.Names.Add("lUser", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 16
        End With

        With WS.Range("C2")
            .Value = "Activity"
            WS.Names.Add("lSubject", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 35
        End With

        With WS.Range("D2")
            .Value = "Note"
            WS.Names.Add("lNote", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 60
        End With
    End Sub
    Private Sub BuildFilesSheet(Optional WS As Excel.Worksheet = Nothing)
        ' With no sheet given, one is created and registered as Files.
        If WS Is Nothing Then WS = BuildSheet("Files")

        ''''''''Config Styles''''''''
        WS.Cells.ClearFormats()
        WS("A1:H2").Interior.Color = RGB(39, 170, 79)
        WS("A1:H2").Font.Color = RGB(255, 255, 255)

        WS("A1").Value = "Files Double-click a cell to edit."
        WS("A1").Font.Name = FONT_HEADER
        WS("A1").Font.Size = 36
        ' The first 6 characters are "Files " and the text is 34 characters long, so the range
        ' starts at character 7 and runs 34 - 7 + 1 = 28 characters, covering the whole hint from
        ' "Double-click" to the end.
        With WS("A1").Characters(7, WS("A1").Text.ToString.Length - 7 + 1).Font
            .FontStyle = "Italic"
            .Size = 12
            .Color = RGB(117, 117, 117)
        End With

        WS("2:2").Font.Size = 13

        WS("I:XFD").EntireColumn.Hidden = True
        WS.Tab.Color = RGB(39, 170, 79)

        ''''''''Config Data Entry Area''''''''
        With WS.Range("A2")
            .Value = "Family"
            WS.Names.Add("fFamily", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            ' A width of 0.1 keeps the Family column on the sheet and named while leaving it
            ' barely visible.
            .EntireColumn.ColumnWidth = 0.1
        End With

        With WS.Range("B2")
            .Value = "Title"
            WS.Names.Add("fTitle", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 25
        End With

        With WS.Range("C2")
            .Value = "File Type"
            WS.Names.Add("fFileType", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 16
        End With
        With WS.Range("D2")
            .Value = "Requirement"
            WS.Names.Add("fRequirement", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 16
        End With
        With WS.Range("E2")
            .Value = "Produced Formats"
            WS.Names.Add("fFormats", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 18.5
        End With

        With WS.Range("F2")
            .Value = "Folder Naming Convention"
            WS.Names.Add("fFolderName", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 34
        End With

        With WS.Range("G2")
            .Value = "File Naming Convention"
            WS.Names.Add("fFileName", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 34
        End With
        With WS.Range("H2")
            .Value = "File Location"
            WS.Names.Add("fLocation", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 34
        End With


    End Sub
    Private Sub BuildTagActionsSheet(Optional WS As Excel.Worksheet = Nothing)
        ' With no sheet given, one is created and registered as Actions.
        If WS Is Nothing Then WS = BuildSheet("Actions")

        ''''''''Config Styles''''''''
        WS.Cells.ClearFormats()
        WS("A1:D2").Interior.Color = RGB(39, 170, 79)
        WS("A1:D2").Font.Color = RGB(255, 255, 255)

        WS("A1").Value = "Tag Actions Double-click a cell to edit."
        WS("A1").Font.Name = FONT_HEADER
        WS("A1").Font.Size = 36
        ' "Tag Actions " takes 12 characters, so the italic hint begins at character 13 and runs
        ' to the end of the text.
        With WS("A1").Characters(13, WS("A1").Text.ToString.Length - 13 + 1).Font
            .FontStyle = "Italic"
            .Size = 12
            .Color = RGB(117, 117, 117)
        End With

        WS("2:2").Font.Size = 13

        ' Columns A to C hold the headers, so hiding starts at column D.
        WS("D:XFD").EntireColumn.Hidden = True
        WS.Tab.Color = RGB(39, 170, 79)

        ''''''''Config Data Entry Area''''''''
        With WS.Range("A2")
            .Value = "Tag ID"
            WS.Names.Add("aTagID", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 35
        End With

        With WS.Range("B2")
            .Value = "Action Type"
            WS.Names.Add("aActionType", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 20
        End With

        With WS.Range("C2")
            .Value = "Detail"
            WS.Names.Add("aDetail", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 60
        End With
    End Sub
    Private Sub BuildEmailsSheet(Optional WS As Excel.Worksheet = Nothing)
        ' With no sheet given, one is created and registered as Emails.
        If WS Is Nothing Then WS = BuildSheet("Emails")

        ''''''''Config Styles''''''''
        WS.Cells.ClearFormats()
        WS("A1:I2").Interior.Color = RGB(39, 170, 79)
        WS("A1:I2").Font.Color = RGB(255, 255, 255)

        WS("A1").Value = "Emails"
        WS("A1").Font.Name = FONT_HEADER
        WS("1:1").Font.Size = 36

        WS("2:2").Font.Size = 13

        ' Nine headers fill A to I, so hiding starts at column J.
        WS("J:XFD").EntireColumn.Hidden = True
        WS.Tab.Color = RGB(39, 170, 79)

        ''''''''Config Data Entry Area''''''''
        With WS.Range("A2")
            .Value = "Family"
            WS.Names.Add("eFamily", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            ' Kept nearly invisible in the same way as the Files sheet's Family column.
            .EntireColumn.ColumnWidth = 0.1
        End With

        With WS.Range("B2")
            .Value = "Title"
            WS.Names.Add("eTitle", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 20
        End With

        With WS.Range("C2")
            .Value = "Requirement"
            WS.Names.Add("eRequirement", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 16
        End With

        With WS.Range("D2")
            .Value = "Subject"
            WS.Names.Add("eSubject", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 20
        End With

        With WS.Range("E2")
            .Value = "Body"
            WS.Names.Add("eBody", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 25
        End With

        With WS.Range("F2")
            .Value = "Attachments"
            WS.Names.Add("eAttachments", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 25
        End With

        With WS.Range("G2")
            .Value = "To:"
            WS.Names.Add("eAddresses", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 20
        End With
        With WS.Range("H2")
            .Value = "Cc:"
            WS.Names.Add("eCC", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 5
        End With
        With WS.Range("I2")
            .Value = "Bcc:"
            WS.Names.Add("eBCC", "=" & .Address(, , ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            .EntireColumn.ColumnWidth = 5
        End With
    End Sub

    Private Sub btn_Manual_Click(sender As Object, e As RoutedEventArgs) Handles btn_GotoManual.Click
        ' Slides the panel grid, then refreshes the bindings so the manual rows show the current
        ' diagnosis.
        Grid_HorizontalSlide(gridSlider, 0)
        NotifyAllProperties()
    End Sub

    Private Sub btn_GotoAutomatic_Click(sender As Object, e As RoutedEventArgs) Handles btn_GotoAutomatic.Click
        Grid_HorizontalSlide(gridSlider, 0)
    End Sub

    Sub AutomatedWorkbookConfiguration()

        ' Screen updating stays off while the sheets are added and formatted, then is switched
        ' back on before the success guide is shown.
        ThisApplication.ScreenUpdating = False
        ' A sheet that isn't healthy, 2 (registered, not detected) or 3 (neither), is built, as the
        ' manual panel offers Create for both; the build registers the new sheet.
        If Not Config_Sheet_Mgmt.IsHealthy("Log") Then BuildLogSheet()
        ' Each build inserts its sheet first, so when all four are built the tabs end up as Files,
        ' Actions, Emails, Log from the left.
        If Not Config_Sheet_Mgmt.IsHealthy("Emails") Then BuildEmailsSheet()
        If Not Config_Sheet_Mgmt.IsHealthy("Actions") Then BuildTagActionsSheet()
        If Not Config_Sheet_Mgmt.IsHealthy("Files") Then BuildFilesSheet()

        ' The lookup runs after every build so that wsFiles is activated only once the new sheets
        ' exist.
        FindEvrinixWorksheetsInNewWorkbook()
        wsFiles.Activate()
        ThisApplication.ScreenUpdating = True
        Config_Success()
    End Sub
    Private Sub btn_Automated_Click(sender As Object, e As RoutedEventArgs) Handles btn_Automated.Click
        AutomatedWorkbookConfiguration()
        ' As in CreateSheet, the panel is loaded again after the builds so that it shows once the
        ' sheets are in place.
        Pane_Control.Load(Pane_Control.sidepanel_WorkbookConfiguration)
    End Sub


    Private Sub Config_Success()
        ' The image is a pack resource path inside the ZenviNix assembly.
        DynamicGuide_Load(Me, "You're Ready!", "Now, let's register your first template.  Click Files inside the Docmo ribbon at the top.",
                          Nothing, "/ZenviNix;component/Resources/Ribbon Config - Files.png", Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub
End Class
