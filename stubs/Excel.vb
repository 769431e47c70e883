' Stand-in for Excel's object model (Microsoft.Office.Interop.Excel): workbooks, sheets, cells and
' names kept in memory, enough for the add-in's code to run without Excel.
' Cells hold values and formulas. A formula that is a plain reference (a cell, a range or a name)
' shows the value it refers to; any other formula keeps the value last written to its cell, since
' there is no formula engine here. Files are written as plain text and opened empty.
Namespace Global.Microsoft.Office.Interop.Excel

    Public Class Application
        Public Event WorkbookActivate(Wb As Workbook)
        Public Event SheetActivate(Sh As Object)
        Public Event SheetDeactivate(Sh As Object)
        Public Event SheetBeforeDoubleClick(Sh As Object, Target As Range, ByRef Cancel As Boolean)

        Friend ActiveBook As Workbook
        ' The copied range, shape or chart, and whether it was copied as a picture: one clipboard
        ' for all the stand-ins, as Windows has one, so what Excel copies Word pastes.
        Friend Shared Clipboard As Object
        Friend Shared ClipboardPicture As Boolean
        ' The last Find, which FindNext repeats.
        Friend FindWhat As String, FindWhole As Boolean

        Public Sub New()
            Workbooks = New Workbooks(Me)
            WorksheetFunction = New WorksheetFunction()
        End Sub

        Friend Sub OnWorkbookActivate(Wb As Workbook)
            RaiseEvent WorkbookActivate(Wb)
        End Sub
        Friend Sub OnSheetActivate(Sh As Object)
            RaiseEvent SheetActivate(Sh)
        End Sub
        Friend Sub OnSheetDeactivate(Sh As Object)
            RaiseEvent SheetDeactivate(Sh)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property Name As String = "Microsoft Excel"
        Public ReadOnly Property Workbooks As Workbooks
        Public ReadOnly Property WorksheetFunction As WorksheetFunction
        Public ReadOnly Property COMAddIns As New Microsoft.Office.Core.COMAddIns()
        Public ReadOnly Property CommandBars As Microsoft.Office.Core.CommandBars
            Get
                Return New Microsoft.Office.Core.CommandBars()
            End Get
        End Property
        ' There is no Excel window here.
        Public ReadOnly Property Hwnd As Integer = 0

        Public Property StatusBar As Object = False
        Public Property ScreenUpdating As Boolean = True
        Public Property DisplayAlerts As Boolean = True
        Public Property DisplayDocumentActionTaskPane As Boolean
        Public Property Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic
        ''' <summary>1 while a copied range waits to be pasted, False otherwise; False or 0 clears it.</summary>
        Public Property CutCopyMode As Object
            Get
                Return If(Clipboard Is Nothing, CObj(False), 1)
            End Get
            Set(value As Object)
                If Not CBool(value) Then Clipboard = Nothing
            End Set
        End Property

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return ActiveBook
            End Get
        End Property
        Private ReadOnly Property Ws As Worksheet
            Get
                Return ActiveBook?.ActiveWs
            End Get
        End Property
        Public ReadOnly Property Selection As Object
            Get
                Return Ws?.Selected
            End Get
        End Property
        Public ReadOnly Property ActiveCell As Range
            Get
                Return Ws?.Active
            End Get
        End Property
        Public ReadOnly Property Cells As Range
            Get
                Return Ws.Cells
            End Get
        End Property

        ''' <summary>Evaluates on the active sheet of the active workbook.</summary>
        Default Public ReadOnly Property Evaluate(Name As Object) As Object
            Get
                Return Reference.Evaluate(CStr(Name), ActiveBook, Ws)
            End Get
        End Property

        Public Function Intersect(Arg1 As Range, Arg2 As Range) As Range
            If Arg1.Sheet IsNot Arg2.Sheet Then Throw Reference.Refused()
            Dim R1 = Math.Max(Arg1.R1, Arg2.R1), C1 = Math.Max(Arg1.C1, Arg2.C1)
            Dim R2 = Math.Min(Arg1.R2, Arg2.R2), C2 = Math.Min(Arg1.C2, Arg2.C2)
            If R1 > R2 OrElse C1 > C2 Then Return Nothing
            Return New Range(Arg1.Sheet, R1, C1, R2, C2)
        End Function

        ''' <summary>
        ''' Asks in a small window. Type 8 gives the range that the typed address or name refers to,
        ''' asking again until it refers to one; any other Type the typed text. False when cancelled.
        ''' </summary>
        Public Function InputBox(Prompt As String, Optional Title As Object = Nothing, Optional [Default] As Object = Nothing,
                                 Optional Left As Object = Nothing, Optional Top As Object = Nothing, Optional HelpFile As Object = Nothing,
                                 Optional HelpContextID As Object = Nothing, Optional Type As Object = Nothing) As Object
            Using Box As New System.Windows.Forms.Form With {.Text = CStr(Title), .ClientSize = New System.Drawing.Size(400, 130), .FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog}
                Dim Answer As New System.Windows.Forms.TextBox With {.Text = If(TypeOf [Default] Is System.Reflection.Missing, "", CStr([Default])), .Bounds = New System.Drawing.Rectangle(10, 65, 380, 20)}
                Dim OK As New System.Windows.Forms.Button With {.Text = "OK", .DialogResult = System.Windows.Forms.DialogResult.OK, .Bounds = New System.Drawing.Rectangle(230, 95, 75, 25)}
                Dim Cancel As New System.Windows.Forms.Button With {.Text = "Cancel", .DialogResult = System.Windows.Forms.DialogResult.Cancel, .Bounds = New System.Drawing.Rectangle(315, 95, 75, 25)}
                Box.Controls.AddRange({New System.Windows.Forms.Label With {.Text = Prompt, .Bounds = New System.Drawing.Rectangle(10, 10, 380, 50)}, Answer, OK, Cancel})
                Box.AcceptButton = OK : Box.CancelButton = Cancel
                Do
                    If Box.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return False
                    ' Type 1 (number) or 4 (logical) still gives the typed text here; Excel checks
                    ' such an entry and returns a Double or Boolean.
                    If CInt(Type) <> 8 Then Return Answer.Text
                    Dim Found = Reference.Find(Answer.Text, ActiveBook, Ws)
                    If Found IsNot Nothing Then Return Found
                Loop
            End Using
        End Function
    End Class

    ''' <summary>Excel's collections: items by 1-based index or by name, and For Each.</summary>
    Public Class ItemCollection(Of T)
        Implements IEnumerable(Of T)
        Friend ReadOnly List As New List(Of T)
        Protected Overridable Function Members() As List(Of T)
            Return List
        End Function
        Default Public ReadOnly Property Item(Index As Object) As T
            Get
                If TypeOf Index Is String Then
                    For Each X As Object In Members()
                        If String.Equals(X.Name, Index, StringComparison.OrdinalIgnoreCase) Then Return X
                    Next
                    Throw Reference.Refused()
                End If
                ' An index past either end throws .NET's ArgumentOutOfRangeException here; Excel
                ' raises a COMException for a bad index.
                Return Members()(CInt(Index) - 1)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return Members().Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return Members().ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Workbooks
        Inherits ItemCollection(Of Workbook)
        Private ReadOnly App As Application
        Private Counter As Integer
        Friend Sub New(App As Application)
            Me.App = App
        End Sub
        Public Function Add() As Workbook
            Counter += 1
            Return Opened(New WorkbookClass(App, "Book" & Counter, ""))
        End Function
        ''' <summary>Opens the file as a new, empty workbook named after it: its contents are not read.</summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing) As Workbook
            Dim WB = List.FirstOrDefault(Function(X) X.FullName = Filename)
            If WB IsNot Nothing Then Return WB
            If Not IO.File.Exists(Filename) Then Throw Reference.Refused()
            Return Opened(New WorkbookClass(App, IO.Path.GetFileName(Filename), IO.Path.GetDirectoryName(Filename)))
        End Function
        Private Function Opened(WB As Workbook) As Workbook
            List.Add(WB)
            WB.Activate()
            Return WB
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly AllNames As New List(Of Name)
        Friend SheetCounter As Integer
        Friend ActiveWs As Worksheet
        Private ReadOnly Props As New Microsoft.Office.Core.DocumentProperties()

        Friend Sub New(App As Application, Name As String, Path As String)
            Application = App
            Me.Name = Name
            Me.Path = Path
            Worksheets = New Sheets(Me)
            Windows.List.Add(New Window(Me))
            ActiveWs = Worksheets.Add()
        End Sub

        Public ReadOnly Property Application As Application
        Public Property Name As String
        ''' <summary>The folder, or "" while the workbook was never saved.</summary>
        Public Property Path As String
        Public ReadOnly Property FullName As String
            Get
                Return If(Path = "", Name, IO.Path.Combine(Path, Name))
            End Get
        End Property
        Public ReadOnly Property Worksheets As Sheets
        Public ReadOnly Property Sheets As Sheets
            Get
                Return Worksheets
            End Get
        End Property
        Public ReadOnly Property ActiveSheet As Object
            Get
                Return ActiveWs
            End Get
        End Property
        Public ReadOnly Property Names As Names
            Get
                Return New Names(Me, Nothing)
            End Get
        End Property
        Public ReadOnly Property Windows As New ItemCollection(Of Window)
        Public ReadOnly Property CustomDocumentProperties As Object
            Get
                Return Props
            End Get
        End Property
        Public ReadOnly Property CustomXMLParts As New Microsoft.Office.Core.CustomXMLParts()

        Public Sub Activate()
            Application.ActiveBook = Me
            Application.OnWorkbookActivate(Me)
        End Sub
        Public Event SheetSelectionChange(Sh As Object, Target As Range)
        Friend Sub OnSheetSelectionChange(Sh As Object, Target As Range)
            RaiseEvent SheetSelectionChange(Sh, Target)
        End Sub

        Public Sub Close(Optional SaveChanges As Object = Nothing)
            ' With SaveChanges left out, the workbook closes unsaved and without asking; Excel
            ' asks first when there are unsaved changes and DisplayAlerts is True.
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then SaveAs(FullName)
            Application.Workbooks.List.Remove(Me)
            If Application.ActiveBook Is Me Then
                Application.ActiveBook = Nothing
                Application.Workbooks.List.LastOrDefault()?.Activate()
            End If
        End Sub

        ''' <summary>Writes every sheet's cells as text: one line per cell, its address and its formula or value.</summary>
        Public Sub SaveAs(Filename As Object)
            WriteText(CStr(Filename))
            Name = IO.Path.GetFileName(CStr(Filename))
            Path = IO.Path.GetDirectoryName(CStr(Filename))
        End Sub
        Public Sub ExportAsFixedFormat(Type As XlFixedFormatType, Optional Filename As Object = Nothing)
            ' Whatever Type says, this writes the same text listing as SaveAs; Excel writes a PDF
            ' or XPS file.
            WriteText(CStr(Filename))
        End Sub
        Private Sub WriteText(Filename As String)
            Dim Text As New System.Text.StringBuilder()
            For Each WS In Worksheets
                Text.AppendLine("[" & WS.Name & "]")
                For Each K In WS.Store.Keys.OrderBy(Function(X) X)
                    Dim Cell = New Range(WS, CInt(K >> 16), CInt(K And &HFFFF))
                    Text.AppendLine(Cell.Address(False, False) & vbTab & CStr(Cell.Formula))
                Next
            Next
            IO.File.WriteAllText(Filename, Text.ToString())
        End Sub
    End Class

    ''' <summary>What TypeName gives for a workbook, as with Excel's COM objects.</summary>
    Public Class WorkbookClass
        Inherits Workbook
        Friend Sub New(App As Application, Name As String, Path As String)
            MyBase.New(App, Name, Path)
        End Sub
    End Class

    Public Class Window
        Friend Sub New(WB As Workbook)
            Parent = WB
        End Sub
        Public ReadOnly Property Parent As Object
        Public Property Visible As Boolean = True
        Public ReadOnly Property Caption As Object
            Get
                Return Parent.Name
            End Get
        End Property
    End Class

    Public Class Sheets
        Inherits ItemCollection(Of Worksheet)
        Private ReadOnly WB As Workbook
        Friend Sub New(WB As Workbook)
            Me.WB = WB
        End Sub
        ''' <summary>Adds a sheet before Before, or before the active sheet, and activates it.</summary>
        Public Function Add(Optional Before As Object = Nothing) As Worksheet
            WB.SheetCounter += 1
            Dim WS As New Worksheet(WB, "Sheet" & WB.SheetCounter)
            List.Insert(If(Before IsNot Nothing, List.IndexOf(Before), If(WB.ActiveWs Is Nothing, List.Count, List.IndexOf(WB.ActiveWs))), WS)
            ' The first sheet, made with the workbook, is just its active sheet.
            If WB.ActiveWs IsNot Nothing Then WS.Activate()
            Return WS
        End Function
    End Class

    Public Class Worksheet
        ' Cells that hold something, by Key(row, column).
        Friend ReadOnly Store As New Dictionary(Of Long, Cell)
        ' Formatting, by the address of the range it was set on.
        Friend ReadOnly Formats As New Dictionary(Of String, RangeFormat)
        Friend Selected As Range, Active As Range

        Friend Sub New(WB As Workbook, Name As String)
            Parent = WB
            Me.Name = Name
            CodeName = Name
            Selected = New Range(Me, 1, 1)
            Active = Selected
        End Sub

        Friend Function FormatOf(Address As String) As RangeFormat
            If Not Formats.ContainsKey(Address) Then Formats.Add(Address, New RangeFormat)
            Return Formats(Address)
        End Function
        Friend ReadOnly Property Book As Workbook
            Get
                Return Parent
            End Get
        End Property

        Public ReadOnly Property Parent As Object
        Private SheetName As String
        ''' <summary>Excel refuses a name another sheet of the workbook holds, in any case.</summary>
        Public Property Name As String
            Get
                Return SheetName
            End Get
            Set(value As String)
                ' Only a clash is checked: an empty name, one over 31 characters, or one holding :
                ' / ? * [ ] is accepted here, where Excel refuses it.
                If Book.Worksheets.Any(Function(X) X IsNot Me AndAlso String.Equals(X.Name, value, StringComparison.OrdinalIgnoreCase)) Then Throw Reference.Refused()
                SheetName = value
            End Set
        End Property
        Public ReadOnly Property CodeName As String
        Public Property Visible As XlSheetVisibility = XlSheetVisibility.xlSheetVisible
        Public ReadOnly Property Tab As New Tab
        Public ReadOnly Property Shapes As New Shapes
        Public ReadOnly Property ListObjects As New ItemCollection(Of ListObject)
        Private ReadOnly Charts As New ItemCollection(Of ChartObject)
        Public Function ChartObjects(Optional Index As Object = Nothing) As Object
            If Index Is Nothing Then Return Charts
            Return Charts(Index)
        End Function

        ''' <summary>The value of a reference, name, number or quoted string, with this sheet as the unqualified one.</summary>
        Default Public ReadOnly Property Evaluate(Name As Object) As Object
            Get
                Return Reference.Evaluate(CStr(Name), Book, Me)
            End Get
        End Property
        ''' <summary>A range of this sheet by address or name.</summary>
        Public ReadOnly Property Range(Cell1 As Object) As Range
            Get
                ' Only one argument is taken; Excel's Range also takes a second cell as the
                ' opposite corner.
                Dim R1 As Range = If(TypeOf Cell1 Is Range, Cell1, Reference.Find(CStr(Cell1), Book, Me))
                If R1 Is Nothing OrElse R1.Sheet IsNot Me Then Throw Reference.Refused()
                Return R1
            End Get
        End Property
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxColumn)
            End Get
        End Property
        Public ReadOnly Property Rows As Range
            Get
                Return Cells.Rows
            End Get
        End Property
        ''' <summary>From the first to the last row and column holding something; A1 on an empty sheet.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                ' Only cells holding a value or formula count; Excel's UsedRange also takes in
                ' cells that were only formatted.
                If Store.Count = 0 Then Return New Range(Me, 1, 1)
                Dim Rows = Store.Keys.Select(Function(K) CInt(K >> 16)), Cols = Store.Keys.Select(Function(K) CInt(K And &HFFFF))
                Return New Range(Me, Rows.Min, Cols.Min, Rows.Max, Cols.Max)
            End Get
        End Property
        Public ReadOnly Property Names As Names
            Get
                Return New Names(Book, Me)
            End Get
        End Property

        ''' <summary>Makes this the workbook's active sheet, raising SheetDeactivate for the one before and SheetActivate.</summary>
        Public Sub Activate()
            Dim Before = Book.ActiveWs
            Book.ActiveWs = Me
            ' A hidden sheet is activated like any other here; Excel refuses to activate a hidden
            ' sheet.
            If Before IsNot Nothing AndAlso Before IsNot Me Then Book.Application.OnSheetDeactivate(Before)
            Book.Application.OnSheetActivate(Me)
        End Sub
        ''' <summary>Removes the sheet with its own names; workbook names pointing into it become #REF!.</summary>
        Public Sub Delete()
            ' The workbook's only sheet can be deleted here, leaving ActiveWs Nothing; Excel
            ' refuses to delete the last visible sheet, and asks first while DisplayAlerts is
            ' True.
            Book.Worksheets.List.Remove(Me)
            Book.AllNames.RemoveAll(Function(N) N.Scope Is Me)
            For Each N In Book.AllNames.Where(Function(X) X.Target IsNot Nothing AndAlso X.Target.Sheet Is Me)
                N.Target = Nothing
            Next
            If Book.ActiveWs Is Me Then
                Book.ActiveWs = Nothing
                Book.Worksheets.List.FirstOrDefault()?.Activate()
            End If
        End Sub
        ''' <summary>Pastes what was copied: a picture becomes a shape; copied cells go to the selection.</summary>
        Public Sub Paste(Optional Destination As Object = Nothing)
            If Application.Clipboard Is Nothing Then Throw Reference.Refused()
            If TypeOf Application.Clipboard Is Range AndAlso Not Application.ClipboardPicture Then
                Dim Target As Range = If(Destination, Selected)
                Target.PasteSpecial(XlPasteType.xlPasteAll)
            Else
                Shapes.Add("Picture ", 13)
            End If
        End Sub
        ''' <summary>Formulas are worked out when read, so there is nothing to recalculate.</summary>
        Public Sub Calculate()
        End Sub

        ''' <summary>Moves rows down (Count > 0, inserting before First) or up (Count < 0, deleting from First), with the names.</summary>
        Friend Sub ShiftRows(First As Integer, Count As Integer)
            ' Only stored cells and names move: formatting, kept by address, stays at its old
            ' rows, and formulas referring to moved cells keep their text; Excel moves formats
            ' with their rows and adjusts references.
            Dim Moved As New Dictionary(Of Long, Cell)
            For Each KV In Store
                Dim Row = CInt(KV.Key >> 16)
                If Row >= First AndAlso Row < First - Count Then Continue For
                If Row >= First Then Row += Count
                ' Rows pushed past the last row are dropped without a word; Excel refuses an
                ' insert that would push filled cells off the sheet.
                If Row <= MaxRow Then Moved(Key(Row, CInt(KV.Key And &HFFFF))) = KV.Value
            Next
            Store.Clear()
            For Each KV In Moved
                Store.Add(KV.Key, KV.Value)
            Next
            For Each N In Book.AllNames.Where(Function(X) X.Target IsNot Nothing AndAlso X.Target.Sheet Is Me)
                Dim T = N.Target, R1 = T.R1, R2 = T.R2
                If Count > 0 Then
                    If R1 >= First Then R1 += Count
                    If R2 >= First Then R2 += Count
                Else
                    Dim Last = First - Count - 1
                    R1 = If(R1 < First, R1, If(R1 > Last, R1 + Count, First))
                    R2 = If(R2 < First, R2, If(R2 > Last, R2 + Count, First - 1))
                End If
                N.Target = If(R2 < R1, Nothing, New Range(Me, R1, T.C1, Math.Min(R2, MaxRow), T.C2))
            Next
        End Sub
    End Class

    Friend Class Cell
        Friend Value As Object
        ' Nothing when the cell holds a constant.
        Friend Formula As String
        ' Set while the cell's formula is being worked out, so a formula that refers to itself ends.
        Friend Busy As Boolean
    End Class

    Friend Class RangeFormat
        Friend Font As New Font, Interior As New Interior, Validation As New Validation
        Friend Style As Object = "Normal", NumberFormat As Object = "General", WrapText As Object = False
        Friend ColumnWidth As Object = 8.43, Hidden As Object = False, ID As String = ""
    End Class

    ' Item is the default member, as in Excel, with both indexes optional ("LR.Range(, 2)").
    <System.Reflection.DefaultMember("Item")>
    Public Class Range
        Implements IEnumerable
        Friend Enum Kinds
            Cells
            Rows
            Columns
        End Enum
        Friend ReadOnly Sheet As Worksheet, R1, C1, R2, C2 As Integer, Kind As Kinds

        Friend Sub New(Sheet As Worksheet, R1 As Integer, C1 As Integer, Optional R2 As Integer = 0, Optional C2 As Integer = 0, Optional Kind As Kinds = Kinds.Cells)
            Me.Sheet = Sheet : Me.R1 = R1 : Me.C1 = C1 : Me.Kind = Kind
            Me.R2 = If(R2 = 0, R1, R2) : Me.C2 = If(C2 = 0, C1, C2)
            If R1 < 1 OrElse C1 < 1 OrElse Me.R2 > MaxRow OrElse Me.C2 > MaxColumn Then Throw Reference.Refused()
        End Sub
        Private Function Cell(Row As Integer, Column As Integer) As Range
            Return New Range(Sheet, Row, Column)
        End Function
        Private ReadOnly Property IsCell As Boolean
            Get
                Return R1 = R2 AndAlso C1 = C2
            End Get
        End Property
        Private ReadOnly Property App As Application
            Get
                Return Sheet.Book.Application
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return Sheet
            End Get
        End Property
        Public ReadOnly Property Row As Integer
            Get
                Return R1
            End Get
        End Property
        Public ReadOnly Property Column As Integer
            Get
                Return C1
            End Get
        End Property
        ''' <summary>Cells, or rows or columns for a range got from Rows or Columns.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Select Case Kind
                    Case Kinds.Rows : Return R2 - R1 + 1
                    Case Kinds.Columns : Return C2 - C1 + 1
                    Case Else : Return CInt(CLng(R2 - R1 + 1) * (C2 - C1 + 1))
                End Select
            End Get
        End Property

        ''' <summary>Cells(row, column) counted from this range's corner; a single index counts cells across then down, or rows, or columns.</summary>
        Public ReadOnly Property Item(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Range
            Get
                If Omitted(ColumnIndex) Then
                    Dim I = CInt(RowIndex) - 1
                    Select Case Kind
                        Case Kinds.Rows : Return New Range(Sheet, R1 + I, C1, R1 + I, C2, Kinds.Rows)
                        Case Kinds.Columns : Return New Range(Sheet, R1, C1 + I, R2, C1 + I, Kinds.Columns)
                        Case Else
                            Dim W = C2 - C1 + 1
                            Return Cell(R1 + I \ W, C1 + I Mod W)
                    End Select
                End If
                Return Cell(R1 + If(Omitted(RowIndex), 1, CInt(RowIndex)) - 1, C1 + CInt(ColumnIndex) - 1)
            End Get
        End Property
        Private Shared Function Omitted(X As Object) As Boolean
            Return X Is Nothing OrElse TypeOf X Is System.Reflection.Missing
        End Function
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Sheet, R1, C1, R2, C2)
            End Get
        End Property
        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Sheet, R1, C1, R2, C2, Kinds.Rows)
            End Get
        End Property
        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(Sheet, R1, 1, R2, MaxColumn, Kinds.Rows)
            End Get
        End Property
        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Sheet, 1, C1, MaxRow, C2, Kinds.Columns)
            End Get
        End Property
        Public ReadOnly Property Offset(Optional RowOffset As Object = 0, Optional ColumnOffset As Object = 0) As Range
            Get
                Return New Range(Sheet, R1 + CInt(RowOffset), C1 + CInt(ColumnOffset), R2 + CInt(RowOffset), C2 + CInt(ColumnOffset))
            End Get
        End Property
        ''' <summary>
        ''' Only the row count can change; Excel's Resize also takes a ColumnSize.
        ''' </summary>
        Public ReadOnly Property Resize(Optional RowSize As Object = Nothing) As Range
            Get
                Return New Range(Sheet, R1, C1, If(Omitted(RowSize), R2, R1 + CInt(RowSize) - 1), C2)
            End Get
        End Property
        ''' <summary>The block around the first cell bounded by empty rows and columns.</summary>
        Public ReadOnly Property CurrentRegion As Range
            Get
                Dim T = R1, L = C1, B = R1, Rt = C1, Grown As Boolean
                Do
                    Grown = False
                    For Each K In Sheet.Store.Keys
                        Dim R = CInt(K >> 16), C = CInt(K And &HFFFF)
                        If R >= T - 1 AndAlso R <= B + 1 AndAlso C >= L - 1 AndAlso C <= Rt + 1 AndAlso Not (R >= T AndAlso R <= B AndAlso C >= L AndAlso C <= Rt) Then
                            T = Math.Min(T, R) : B = Math.Max(B, R) : L = Math.Min(L, C) : Rt = Math.Max(Rt, C) : Grown = True
                        End If
                    Next
                Loop While Grown
                Return New Range(Sheet, T, L, B, Rt)
            End Get
        End Property

        ''' <summary>
        ''' ReferenceStyle and RelativeTo are not read, so the text is always A1 style; Excel gives
        ''' R1C1 text for xlR1C1.
        ''' </summary>
        Public ReadOnly Property Address(Optional RowAbsolute As Object = True, Optional ColumnAbsolute As Object = True, Optional ReferenceStyle As Object = XlReferenceStyle.xlA1,
                                         Optional External As Object = False, Optional RelativeTo As Object = Nothing) As String
            Get
                Dim RA = If(Omitted(RowAbsolute), "$", If(CBool(RowAbsolute), "$", ""))
                Dim CA = If(Omitted(ColumnAbsolute), "$", If(CBool(ColumnAbsolute), "$", ""))
                Dim Text As String
                If C1 = 1 AndAlso C2 = MaxColumn Then
                    Text = RA & R1 & ":" & RA & R2
                ElseIf R1 = 1 AndAlso R2 = MaxRow Then
                    Text = CA & Letters(C1) & ":" & CA & Letters(C2)
                Else
                    Text = CA & Letters(C1) & RA & R1
                    If Not IsCell Then Text &= ":" & CA & Letters(C2) & RA & R2
                End If
                If Not Omitted(External) AndAlso CBool(External) Then Text = Reference.Quote("[" & Sheet.Book.Name & "]" & Sheet.Name) & "!" & Text
                Return Text
            End Get
        End Property
        Friend Shared Function Letters(Column As Integer) As String
            Letters = ""
            Do While Column > 0
                Letters = Chr(65 + (Column - 1) Mod 26) & Letters
                Column = (Column - 1) \ 26
            Loop
        End Function

        ' Each cell's value: what a reference formula refers to, otherwise what is stored.
        Private Function CellValue(Row As Integer, Column As Integer) As Object
            Dim C As Cell = Nothing
            If Not Sheet.Store.TryGetValue(Key(Row, Column), C) Then Return Nothing
            If C.Formula Is Nothing OrElse C.Busy Then Return C.Value
            C.Busy = True
            Try
                Dim Result = Reference.Evaluate(C.Formula, Sheet.Book, Sheet)
                If TypeOf Result Is Range Then Return CType(Result, Range).Value
                Return If(Reference.IsError(Result), C.Value, Result)
            Finally
                C.Busy = False
            End Try
        End Function
        Private Function CellFormula(Row As Integer, Column As Integer) As Object
            Dim C As Cell = Nothing
            If Not Sheet.Store.TryGetValue(Key(Row, Column), C) Then Return ""
            Return If(C.Formula, Display(C.Value))
        End Function
        ''' <summary>A string starting with "=" is a formula; Nothing or "" empties the cell; numbers are kept as Double.</summary>
        Private Sub SetCell(Row As Integer, Column As Integer, Value As Object)
            Dim K = Key(Row, Column)
            If Value Is Nothing OrElse (TypeOf Value Is String AndAlso CStr(Value) = "") Then
                Sheet.Store.Remove(K)
                Return
            End If
            Dim C As Cell = Nothing
            If Not Sheet.Store.TryGetValue(K, C) Then C = New Cell : Sheet.Store.Add(K, C)
            If TypeOf Value Is String AndAlso CStr(Value).StartsWith("=") Then
                C.Formula = Value
            Else
                C.Formula = Nothing
                ' A string such as "12" is kept as text; Excel reads a string written to Value as
                ' if typed, storing the number 12.
                C.Value = If(IsNumeric(Value) AndAlso Not TypeOf Value Is String AndAlso Not TypeOf Value Is Boolean, CDbl(Value), Value)
            End If
        End Sub
        Private Function Grid(Each_ As Func(Of Integer, Integer, Object)) As Object
            If IsCell Then Return Each_(R1, C1)
            Dim A = Array.CreateInstance(GetType(Object), {R2 - R1 + 1, C2 - C1 + 1}, {1, 1})
            For R = R1 To R2
                For C = C1 To C2
                    A.SetValue(Each_(R, C), R - R1 + 1, C - C1 + 1)
                Next
            Next
            Return A
        End Function
        Private Sub SetGrid(Value As Object)
            Dim A = TryCast(Value, Array)
            For R = R1 To R2
                For C = C1 To C2
                    If A IsNot Nothing AndAlso A.Rank = 2 Then
                        ' Cells beyond a smaller 2-D array keep what they held here; Excel fills
                        ' them with #N/A.
                        If R - R1 <= A.GetUpperBound(0) - A.GetLowerBound(0) AndAlso C - C1 <= A.GetUpperBound(1) - A.GetLowerBound(1) Then _
                            SetCell(R, C, A.GetValue(A.GetLowerBound(0) + R - R1, A.GetLowerBound(1) + C - C1))
                    Else
                        ' A 1-D array arrives here and is stored whole in every cell; Excel writes
                        ' it as a row, repeated on each row of the range.
                        SetCell(R, C, Value)
                    End If
                Next
            Next
        End Sub

        ''' <summary>One cell's value, or Object(,) from 1 for several cells.</summary>
        Public Property Value(Optional RangeValueDataType As Object = Nothing) As Object
            Get
                Return Grid(AddressOf CellValue)
            End Get
            Set(value As Object)
                SetGrid(value)
            End Set
        End Property
        Public ReadOnly Property Value2 As Object
            Get
                ' Value2 is Value unchanged, so a Date comes back as a Date; Excel's Value2 gives
                ' dates and currency as Double.
                Return Value
            End Get
        End Property
        Public Property Formula As Object
            Get
                Return Grid(AddressOf CellFormula)
            End Get
            Set(value As Object)
                SetGrid(value)
            End Set
        End Property
        Public ReadOnly Property FormulaArray As Object
            Get
                Return Formula
            End Get
        End Property
        ''' <summary>Of the first cell.</summary>
        Public ReadOnly Property HasFormula As Object
            Get
                Dim C As Cell = Nothing
                ' The first cell alone decides here; Excel gives True only when every cell has a
                ' formula, False when none has, and Null when some have.
                Return Sheet.Store.TryGetValue(Key(R1, C1), C) AndAlso C.Formula IsNot Nothing
            End Get
        End Property
        ''' <summary>Array formulas and spills come from a formula engine, which there is none of here.</summary>
        Public ReadOnly Property HasArray As Object = False
        Public ReadOnly Property HasSpill As Object = False
        ''' <summary>The displayed text; for several cells, their common text or Null.</summary>
        Public ReadOnly Property Text As Object
            Get
                ' NumberFormat and column width are not applied: 0.5 under "0%" shows as 0.5,
                ' where Excel shows 50%, or #### in a column too narrow.
                Dim First = Display(CellValue(R1, C1))
                For Each C As Range In Cells
                    If Display(C.Value) <> First Then Return DBNull.Value
                Next
                Return First
            End Get
        End Property
        Friend Shared Function Display(Value As Object) As String
            If TypeOf Value Is Boolean Then Return If(CBool(Value), "TRUE", "FALSE")
            If Reference.IsError(Value) Then Return Reference.ErrorText(Value)
            Return If(Value Is Nothing, "", CStr(Value))
        End Function

        ''' <summary>The name that refers to exactly this range; throws when there is none, as Excel does.</summary>
        Public ReadOnly Property Name As Object
            Get
                For Each N In Sheet.Book.AllNames
                    If N.Target IsNot Nothing AndAlso N.Target.Sheet Is Sheet AndAlso N.Target.Address = Address Then Return N
                Next
                Throw Reference.Refused()
            End Get
        End Property

        ' Formatting, kept by this range's address.
        Private ReadOnly Property Format As RangeFormat
            Get
                ' Formatting is found by exact address, so what was set on A1:B2 is not seen when
                ' A1 alone is read; in Excel each cell carries its own format.
                Return Sheet.FormatOf(Address)
            End Get
        End Property
        Public ReadOnly Property Font As Font
            Get
                Return Format.Font
            End Get
        End Property
        Public ReadOnly Property Interior As Interior
            Get
                Return Format.Interior
            End Get
        End Property
        Public ReadOnly Property Validation As Validation
            Get
                Return Format.Validation
            End Get
        End Property
        Public ReadOnly Property Characters(Optional Start As Object = 1, Optional Length As Object = Nothing) As Characters
            Get
                Return New Characters(Sheet.FormatOf(Address & "|" & CStr(Start) & "|" & CStr(Length)).Font)
            End Get
        End Property
        Public Property Style As Object
            Get
                Return Format.Style
            End Get
            Set(value As Object)
                Format.Style = value
            End Set
        End Property
        Public Property NumberFormat As Object
            Get
                Return Format.NumberFormat
            End Get
            Set(value As Object)
                Format.NumberFormat = value
            End Set
        End Property
        Public Property WrapText As Object
            Get
                Return Format.WrapText
            End Get
            Set(value As Object)
                Format.WrapText = value
            End Set
        End Property
        Public Property ColumnWidth As Object
            Get
                Return Format.ColumnWidth
            End Get
            Set(value As Object)
                Format.ColumnWidth = value
            End Set
        End Property
        Public Property Hidden As Object
            Get
                Return Format.Hidden
            End Get
            Set(value As Object)
                Format.Hidden = value
            End Set
        End Property
        Public Property ID As String
            Get
                Return Format.ID
            End Get
            Set(value As String)
                Format.ID = value
            End Set
        End Property
        ''' <summary>Forgets the formatting set on this range or on ranges inside it.</summary>
        Public Sub ClearFormats()
            For Each K In Sheet.Formats.Keys.ToList()
                Dim R = Reference.Find(Split(K, "|")(0), Sheet.Book, Sheet)
                If R IsNot Nothing AndAlso R.R1 >= R1 AndAlso R.R2 <= R2 AndAlso R.C1 >= C1 AndAlso R.C2 <= C2 Then Sheet.Formats.Remove(K)
            Next
        End Sub
        ''' <summary>Points from the sheet's corner, with Excel's standard column width (48) and row height (15).</summary>
        Public ReadOnly Property Left As Object
            Get
                ' A ColumnWidth set on a column does not move the columns to its right here, as it
                ' does in Excel.
                Return (C1 - 1) * 48.0
            End Get
        End Property
        Public ReadOnly Property Top As Object
            Get
                Return (R1 - 1) * 15.0
            End Get
        End Property

        ''' <summary>Inserts as many whole rows as this range has, above it.</summary>
        Public Function Insert(Optional Shift As Object = Nothing, Optional CopyOrigin As Object = Nothing) As Object
            ' Whole rows move whatever Shift says and however few columns the range spans; unless
            ' the range is whole rows, Excel inserts only its own cells, shifting them down or
            ' right.
            Sheet.ShiftRows(R1, R2 - R1 + 1)
            Return True
        End Function
        ''' <summary>Deletes this range's whole rows, moving the rows below up.</summary>
        Public Function Delete() As Object
            ' Whole rows go however few columns the range spans; unless the range is whole rows,
            ' Excel deletes only its own cells, shifting cells up or left.
            Sheet.ShiftRows(R1, -(R2 - R1 + 1))
            Return True
        End Function

        Public Function [Select]() As Object
            ' A range on any sheet can be selected here; Excel refuses Select on a sheet that is
            ' not active.
            Sheet.Selected = Cells
            Sheet.Active = Cell(R1, C1)
            Sheet.Book.OnSheetSelectionChange(Sheet, Sheet.Selected)
            Return True
        End Function
        Public Function Activate() As Object
            Dim S = Sheet.Selected
            If R1 < S.R1 OrElse R2 > S.R2 OrElse C1 < S.C1 OrElse C2 > S.C2 Then Sheet.Selected = Cells
            Sheet.Active = Cell(R1, C1)
            Return True
        End Function

        ''' <summary>
        ''' There is no Destination argument; Excel's Copy can also copy straight into a given
        ''' range.
        ''' </summary>
        Public Function Copy() As Object
            Application.Clipboard = Me : Application.ClipboardPicture = False
            Return True
        End Function
        Public Function CopyPicture(Optional Appearance As XlPictureAppearance = XlPictureAppearance.xlScreen, Optional Format As XlCopyPictureFormat = XlCopyPictureFormat.xlPicture) As Object
            Application.Clipboard = Me : Application.ClipboardPicture = True
            Return True
        End Function
        ''' <summary>Pastes the copied cells here: values only, or formulas and values; Transpose swaps rows and columns.</summary>
        Public Function PasteSpecial(Optional Paste As XlPasteType = XlPasteType.xlPasteAll, Optional Operation As Object = Nothing, Optional SkipBlanks As Object = Nothing, Optional Transpose As Object = Nothing) As Object
            Dim Source = TryCast(Application.Clipboard, Range)
            If Source Is Nothing OrElse Application.ClipboardPicture Then Throw Reference.Refused()
            Dim Swap = Not Omitted(Transpose) AndAlso CBool(Transpose)
            For R = Source.R1 To Source.R2
                For C = Source.C1 To Source.C2
                    Dim From = Source.Cell(R, C)
                    ' Formula text is copied unchanged and formats not at all; Excel shifts
                    ' relative references by the distance moved and pastes formats with
                    ' xlPasteAll. Here every type but xlPasteValues pastes formulas, and Operation
                    ' and SkipBlanks are not read.
                    SetCell(R1 + If(Swap, C - Source.C1, R - Source.R1), C1 + If(Swap, R - Source.R1, C - Source.C1),
                            If(Paste = XlPasteType.xlPasteValues OrElse Not From.HasFormula, From.Value, From.Formula))
                Next
            Next
            Return True
        End Function

        ''' <summary>The next cell after After (by rows, wrapping) whose text is What, whole or in part, ignoring case.</summary>
        Public Function Find(What As Object, Optional After As Object = Nothing, Optional LookIn As Object = Nothing, Optional LookAt As Object = Nothing,
                             Optional SearchOrder As Object = Nothing, Optional SearchDirection As Object = Nothing) As Range
            App.FindWhat = CStr(What)
            ' With LookAt left out, part of the text matches; Excel reuses the LookAt of the
            ' previous Find or of the Find dialog. LookIn, SearchOrder and SearchDirection are not
            ' read here.
            App.FindWhole = Not Omitted(LookAt) AndAlso LookAt = XlLookAt.xlWhole
            Return FindNext(After)
        End Function
        Public Function FindNext(Optional After As Object = Nothing) As Range
            Dim Start = If(Omitted(After), Key(R1, C1), Key(After.Row, After.Column))
            Dim Found = Sheet.Store.Keys.Where(
                Function(K)
                    Dim R = CInt(K >> 16), C = CInt(K And &HFFFF)
                    If R < R1 OrElse R > R2 OrElse C < C1 OrElse C > C2 Then Return False
                    Dim Text = Display(Cell(R, C).Value)
                    Return If(App.FindWhole, String.Equals(Text, App.FindWhat, StringComparison.OrdinalIgnoreCase),
                              Text.IndexOf(App.FindWhat, StringComparison.OrdinalIgnoreCase) >= 0)
                End Function).OrderBy(Function(K) If(K > Start, 0, 1)).ThenBy(Function(K) K).ToList()
            If Found.Count = 0 Then Return Nothing
            Return Cell(CInt(Found(0) >> 16), CInt(Found(0) And &HFFFF))
        End Function

        ''' <summary>Cells across then down, or rows, or columns.</summary>
        Public Iterator Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            For I = 1 To Count
                Yield Item(I)
            Next
        End Function
    End Class

    Public Class Name
        Friend ReadOnly Book As Workbook
        ' The sheet of a sheet-level name; Nothing for a workbook-level one.
        Friend ReadOnly Scope As Worksheet
        Friend LocalName As String
        ' The range the name refers to, or Nothing when it refers to a formula (or #REF!).
        Friend Target As Range

        Friend Sub New(Book As Workbook, Scope As Worksheet, LocalName As String, RefersTo As Object)
            Me.Book = Book : Me.Scope = Scope : Me.LocalName = LocalName
            Target = If(TryCast(RefersTo, Range), TryCast(Reference.Evaluate(CStr(RefersTo), Book, If(Scope, Book.ActiveWs)), Range))
        End Sub

        ''' <summary>"Sheet1!Local" for a sheet-level name, as Excel shows it.</summary>
        Public Property Name As String
            Get
                Return If(Scope Is Nothing, "", Reference.Quote(Scope.Name) & "!") & LocalName
            End Get
            Set(value As String)
                LocalName = Split(value, "!").Last
            End Set
        End Property
        Public Property Comment As String = ""
        Public ReadOnly Property Parent As Object
            Get
                Return If(Scope, CObj(Book))
            End Get
        End Property
        ''' <summary>Throws when the name does not refer to a range, as Excel does.</summary>
        Public ReadOnly Property RefersToRange As Range
            Get
                If Target Is Nothing Then Throw Reference.Refused()
                Return Target
            End Get
        End Property
        Public Sub Delete()
            Book.AllNames.Remove(Me)
        End Sub
    End Class

    ''' <summary>A workbook's names (all of them, as in Excel), or one sheet's.</summary>
    Public Class Names
        Inherits ItemCollection(Of Name)
        Private ReadOnly Book As Workbook, Scope As Worksheet
        Friend Sub New(Book As Workbook, Scope As Worksheet)
            Me.Book = Book : Me.Scope = Scope
        End Sub
        Protected Overrides Function Members() As List(Of Name)
            Return Book.AllNames.Where(Function(N) Scope Is Nothing OrElse N.Scope Is Scope).ToList()
        End Function
        ''' <summary>Adds the name here, replacing one of the same name and scope; "Sheet!Local" makes it that sheet's.</summary>
        Public Function Add(Name As String, RefersTo As Object) As Name
            Dim Owner = Scope
            If Name.Contains("!") Then
                Owner = Book.Worksheets(Reference.Unquote(Name.Substring(0, Name.LastIndexOf("!"))))
                Name = Name.Substring(Name.LastIndexOf("!") + 1)
            End If
            ' Name is not checked: one with a space, or one that reads as a cell such as A1, is
            ' added here, though Excel refuses both.
            Book.AllNames.RemoveAll(Function(N) N.Scope Is Owner AndAlso String.Equals(N.LocalName, Name, StringComparison.OrdinalIgnoreCase))
            Dim Added As New Name(Book, Owner, Name, RefersTo)
            Book.AllNames.Add(Added)
            Return Added
        End Function
    End Class

    ''' <summary>Reading references, names and constants, as Evaluate and Range(...) do.</summary>
    Friend Module Reference
        ' Excel's error values, as .NET receives them: those made here or compared by the add-in.
        Private ReadOnly Errors As New Dictionary(Of Integer, String) From {
            {-2146826246, "#N/A"}, {-2146826259, "#NAME?"}, {-2146826243, "#SPILL!"}}
        Friend Const ErrName As Integer = -2146826259, ErrNA As Integer = -2146826246
        Friend Const MaxRow As Integer = 1048576, MaxColumn As Integer = 16384

        ' A cell's place in Worksheet.Store.
        Friend Function Key(Row As Integer, Column As Integer) As Long
            Return (CLng(Row) << 16) Or Column
        End Function

        ''' <summary>Excel's "Exception from HRESULT: 0x800A03EC", for calls Excel refuses.</summary>
        Friend Function Refused() As Exception
            Return New System.Runtime.InteropServices.COMException("Exception from HRESULT: 0x800A03EC", -2146827284)
        End Function
        ''' <summary>
        ''' Only the three listed error values count; other Excel errors such as #DIV/0! or #REF!
        ''' are not recognised here.
        ''' </summary>
        Friend Function IsError(Value As Object) As Boolean
            Return TypeOf Value Is Integer AndAlso Errors.ContainsKey(CInt(Value))
        End Function
        Friend Function ErrorText(Value As Object) As String
            Return Errors(CInt(Value))
        End Function
        Friend Function Quote(SheetName As String) As String
            Return If(System.Text.RegularExpressions.Regex.IsMatch(SheetName, "^(\[[A-Za-z0-9_.]+\])?[A-Za-z_][A-Za-z0-9_.]*$"), SheetName, "'" & SheetName.Replace("'", "''") & "'")
        End Function
        Friend Function Unquote(SheetName As String) As String
            If SheetName.StartsWith("'") AndAlso SheetName.EndsWith("'") Then Return SheetName.Substring(1, SheetName.Length - 2).Replace("''", "'")
            Return SheetName
        End Function

        ''' <summary>A reference, a name, a number, TRUE/FALSE, a quoted string or an array constant; otherwise #NAME?.</summary>
        Friend Function Evaluate(Expression As String, Book As Workbook, Sheet As Worksheet) As Object
            Dim S = Expression.Trim()
            If S.StartsWith("=") Then S = S.Substring(1).Trim()
            If S.StartsWith("{") AndAlso S.EndsWith("}") Then
                Dim Rows = S.Substring(1, S.Length - 2).Split(";"c)
                Dim Cols = Rows(0).Split(","c).Length
                Dim A = Array.CreateInstance(GetType(Object), {Rows.Length, Cols}, {1, 1})
                For R = 0 To Rows.Length - 1
                    Dim Items = Rows(R).Split(","c)
                    For C = 0 To Math.Min(Cols, Items.Length) - 1
                        A.SetValue(Constant(Items(C)), R + 1, C + 1)
                    Next
                Next
                Return A
            End If
            ' Functions and operators are not worked out, so "A1+1" or "SUM(A1:A3)" gives #NAME?
            ' here, where Excel's Evaluate computes them.
            Dim Value = Constant(S)
            If Not IsError(Value) Then Return Value
            Return If(CObj(Find(S, Book, Sheet)), ErrName)
        End Function
        Private Function Constant(S As String) As Object
            Dim D As Double
            S = S.Trim()
            If Double.TryParse(S, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, D) Then Return D
            If S.Length >= 2 AndAlso S.StartsWith("""") AndAlso S.EndsWith("""") Then Return S.Substring(1, S.Length - 2).Replace("""""", """")
            If S.Equals("TRUE", StringComparison.OrdinalIgnoreCase) Then Return True
            If S.Equals("FALSE", StringComparison.OrdinalIgnoreCase) Then Return False
            Return ErrName
        End Function

        ''' <summary>
        ''' The range that Text names: [Book]Sheet!A1, Sheet!$A$1:$B$2, 'My Sheet'!A:A, 1:1, or a name of
        ''' the sheet or of the workbook. Unqualified parts are read on Sheet. Nothing when there is none.
        ''' </summary>
        Friend Function Find(Text As String, Book As Workbook, Sheet As Worksheet) As Range
            ' An unquoted sheet name may hold spaces here, as in My Sheet!A1; Excel needs such a
            ' name in single quotes.
            Dim M = System.Text.RegularExpressions.Regex.Match(Text.Trim(), "^(?:('(?:[^']|'')+'|[^'!]+)!)?(.+)$")
            If Not M.Success OrElse Book Is Nothing Then Return Nothing
            Dim Where = M.Groups(2).Value.Replace("$", "")
            If M.Groups(1).Success Then
                Dim Qualifier = Unquote(M.Groups(1).Value)
                Dim BookPart = System.Text.RegularExpressions.Regex.Match(Qualifier, "^\[(.+)\](.+)$")
                If BookPart.Success Then
                    Book = Book.Application.Workbooks.FirstOrDefault(Function(W) String.Equals(W.Name, BookPart.Groups(1).Value, StringComparison.OrdinalIgnoreCase))
                    Qualifier = BookPart.Groups(2).Value
                    If Book Is Nothing Then Return Nothing
                End If
                Sheet = Book.Worksheets.FirstOrDefault(Function(W) String.Equals(W.Name, Qualifier, StringComparison.OrdinalIgnoreCase))
            End If
            If Sheet Is Nothing Then Return Nothing

            Dim Part = "([A-Za-z]{1,3})(\d+)"
            M = System.Text.RegularExpressions.Regex.Match(Where, "^" & Part & "(?::" & Part & ")?$")
            Try
                If M.Success Then
                    Return New Range(Sheet, CInt(M.Groups(2).Value), Column(M.Groups(1).Value),
                                     CInt(If(M.Groups(4).Success, M.Groups(4).Value, M.Groups(2).Value)), Column(If(M.Groups(3).Success, M.Groups(3).Value, M.Groups(1).Value)))
                End If
                M = System.Text.RegularExpressions.Regex.Match(Where, "^([A-Za-z]{1,3}):([A-Za-z]{1,3})$")
                If M.Success Then Return New Range(Sheet, 1, Column(M.Groups(1).Value), MaxRow, Column(M.Groups(2).Value))
                M = System.Text.RegularExpressions.Regex.Match(Where, "^(\d+):(\d+)$")
                If M.Success Then Return New Range(Sheet, CInt(M.Groups(1).Value), 1, CInt(M.Groups(2).Value), MaxColumn)
            Catch ex As System.Runtime.InteropServices.COMException
                Return Nothing
            End Try

            Dim N = If(Book.AllNames.FirstOrDefault(Function(X) X.Scope Is Sheet AndAlso String.Equals(X.LocalName, Where, StringComparison.OrdinalIgnoreCase)),
                       Book.AllNames.FirstOrDefault(Function(X) X.Scope Is Nothing AndAlso String.Equals(X.LocalName, Where, StringComparison.OrdinalIgnoreCase)))
            Return N?.Target
        End Function
        Private Function Column(Letters As String) As Integer
            Dim Number = 0
            For Each Ch In Letters.ToUpperInvariant()
                Number = Number * 26 + AscW(Ch) - 64
            Next
            Return Number
        End Function
    End Module

    Public Class WorksheetFunction
        Friend Sub New()
        End Sub
        ' The cells of a range that hold something, without walking its empty cells.
        Private Shared Function Filled(R As Range) As IEnumerable(Of Range)
            Return R.Sheet.Store.Keys.Select(Function(K) New Range(R.Sheet, CInt(K >> 16), CInt(K And &HFFFF))) _
                .Where(Function(C) C.R1 >= R.R1 AndAlso C.R1 <= R.R2 AndAlso C.C1 >= R.C1 AndAlso C.C1 <= R.C2)
        End Function
        Public Function CountA(Arg1 As Object) As Double
            If TypeOf Arg1 Is Range Then Return Filled(Arg1).Count
            Return If(Arg1 Is Nothing, 0, 1)
        End Function
        ''' <summary>Cells equal to Arg2: text ignoring case, or the same number.</summary>
        Public Function CountIf(Arg1 As Range, Arg2 As Object) As Double
            ' Criteria are compared as plain text, so ">5" or "a*" match only cells holding
            ' exactly that; Excel's CountIf reads comparisons and wildcards.
            Return Filled(Arg1).Count(Function(C) String.Equals(Range.Display(C.Value), Range.Display(Arg2), StringComparison.OrdinalIgnoreCase))
        End Function
        Public Function IsError(Arg1 As Object) As Boolean
            Return Reference.IsError(If(TypeOf Arg1 Is Range, CType(Arg1, Range).Item(1).Value, Arg1))
        End Function
    End Class

    Public Class Font
        Public Property Name As Object = "Calibri"
        Public Property FontStyle As Object = "Regular"
        Public Property Size As Object = 11.0
        Public Property Color As Object = 0.0
        Public Property Bold As Object = False
        Public Property Italic As Object = False
        Public Property Underline As Object = False
        Public Property Strikethrough As Object = False
    End Class
    Public Class Characters
        Friend Sub New(Font As Font)
            Me.Font = Font
        End Sub
        Public ReadOnly Property Font As Font
    End Class
    Public Class Interior
        Public Property Color As Object = 16777215.0
        Public Property Pattern As Object = XlPattern.xlPatternNone
    End Class
    Public Class Validation
        Public Property Type As Integer = XlDVType.xlValidateInputOnly
        Public Property Formula1 As String = ""
    End Class
    Public Class Tab
        Public Property Color As Object = False
    End Class

    Public Class Shapes
        Inherits ItemCollection(Of Shape)
        Private Counter As Integer
        Friend Function Add(Kind As String, Type As Integer) As Shape
            Counter += 1
            Dim Added As New Shape(Kind & Counter, Type)
            List.Add(Added)
            Return Added
        End Function
        ''' <summary>An AutoShape (Office's MsoShapeType 1); Type 1 is a rectangle.</summary>
        Public Function AddShape(Type As Integer, Left As Single, Top As Single, Width As Single, Height As Single) As Shape
            ' Left, Top, Width and Height are dropped, and Shape keeps no position or size; Excel
            ' places and sizes the shape as given.
            Return Add(If(Type = 1, "Rectangle ", "AutoShape "), 1)
        End Function
    End Class
    Public Class Shape
        Friend Sub New(Name As String, Type As Integer)
            Me.Name = Name : Me.Type = Type
        End Sub
        Public Property Name As String
        ''' <summary>Office's MsoShapeType: 1 an AutoShape, 13 a picture.</summary>
        Public ReadOnly Property Type As Integer
        Public ReadOnly Property Fill As New FillFormat
        Public Sub Copy()
            Application.Clipboard = Me
            Application.ClipboardPicture = True
        End Sub
    End Class
    Public Class FillFormat
        Friend PictureFile As String
        Public Sub UserPicture(PictureFile As String)
            Me.PictureFile = PictureFile
        End Sub
    End Class
    Public Class ChartObject
        Public Property Name As String
        Public Function CopyPicture() As Object
            Application.Clipboard = Me
            Application.ClipboardPicture = True
            Return True
        End Function
    End Class

    ''' <summary>A table; nothing here makes one, so a sheet's ListObjects stay empty.</summary>
    Public Class ListObject
        Public Property Name As String
        Public Property DataBodyRange As Range
        Public ReadOnly Property ListColumns As New ItemCollection(Of ListColumn)
        Public ReadOnly Property ListRows As New ItemCollection(Of ListRow)
    End Class
    Public Class ListColumn
        Public Property Name As String
        Public Property Index As Integer
        Public Property DataBodyRange As Range
    End Class
    Public Class ListRow
        Public Property Range As Range
    End Class

    Public Enum XlReferenceStyle
        xlA1 = 1
    End Enum
    Public Enum XlSheetVisibility
        xlSheetVisible = -1
    End Enum
    Public Enum XlPictureAppearance
        xlScreen = 1
    End Enum
    Public Enum XlCopyPictureFormat
        xlPicture = -4147
    End Enum
    Public Enum XlPattern
        xlPatternNone = -4142
        xlPatternSolid = 1
    End Enum
    Public Enum XlPasteType
        xlPasteValues = -4163
        xlPasteAll = -4104
    End Enum
    Public Enum XlInsertShiftDirection
        xlShiftDown = -4121
    End Enum
    Public Enum XlInsertFormatOrigin
        xlFormatFromRightOrBelow = 1
    End Enum
    Public Enum XlFixedFormatType
        xlTypePDF = 0
    End Enum
    Public Enum XlDVType
        xlValidateInputOnly = 0
        xlValidateList = 3
    End Enum
    Public Enum XlCalculation
        xlCalculationAutomatic = -4105
    End Enum
    Public Enum XlLookAt
        xlWhole = 1
    End Enum
    Public Enum XlFindLookIn
        xlValues = -4163
    End Enum
    Public Enum XlSearchDirection
        xlNext = 1
    End Enum
    Public Enum XlSearchOrder
        xlByRows = 1
    End Enum
End Namespace
