' Stand-in for Word's object model (Microsoft.Office.Interop.Word): documents held in memory as
' plain text, with content controls, tables, pictures and fields anchored to spans of that text.
' Files are written as the document's text (filtered HTML as a minimal page); opening a file reads
' its text back, and a binary file (a real .docx) opens empty.
Namespace Global.Microsoft.Office.Interop.Word
    Public Class Application
        Friend Active As Document, Sel As Selection
        Public ReadOnly Property Name As String = "Microsoft Word"
        Public ReadOnly Property Documents As Documents
        Public ReadOnly Property COMAddIns As New Office.Core.COMAddIns()
        Public ReadOnly Property ActiveWindow As New Window
        Public Property Visible As Boolean
        Public Property WindowState As WdWindowState
        Public Property StatusBar As String
        Public Sub New()
            Documents = New Documents(Me)
        End Sub
        Public ReadOnly Property ActiveDocument As Document
            Get
                If Active Is Nothing Then Throw New System.Runtime.InteropServices.COMException("This command is not available because no document is open.")
                Return Active
            End Get
        End Property
        Public ReadOnly Property Selection As Selection
            Get
                ' In this stub, the selection resets to an empty point at the start of the active
                ' document whenever a different document becomes active, whereas Word keeps each
                ' window's own selection.
                If Sel Is Nothing OrElse Sel.Sp.Doc IsNot ActiveDocument Then Sel = New Selection(New Span(Active, 0, 0))
                Return Sel
            End Get
        End Property
        ''' <summary>
        ''' This does nothing in this stub, whereas Word brings its window to the front.
        ''' </summary>
        Public Sub Activate()
        End Sub
        ''' <summary>
        ''' SaveChanges defaults to False here, so each document closes unsaved, whereas Word's
        ''' default asks the user whether to save changes.
        ''' </summary>
        Public Sub Quit(Optional SaveChanges As Object = False)
            For Each D In Documents.List.ToList
                D.Close(SaveChanges)
            Next
        End Sub
        ''' <summary>The Save As dialog, the only one asked for: its Execute saves the active document under the chosen name.</summary>
        Public Function FileDialog(FileDialogType As Office.Core.MsoFileDialogType) As Office.Core.FileDialog
            Return New Office.Core.FileDialog With {.Action = Sub(Name) ActiveDocument.SaveAs2(Name)}
        End Function
    End Class

    ''' <summary>A collection read from Word, indexed from 1.</summary>
    Public Class ItemList(Of T)
        Implements IEnumerable(Of T)
        Friend ReadOnly List As New List(Of T)
        Friend Sub New(Items As IEnumerable(Of T))
            If Items IsNot Nothing Then List.AddRange(Items)
        End Sub
        Default Public ReadOnly Property Item(Index As Integer) As T
            Get
                Return List(Index - 1)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return List.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class Documents
        Inherits ItemList(Of Document)
        Private ReadOnly App As Application
        Private Made As Integer
        Friend Sub New(App As Application)
            MyBase.New(Nothing)
            Me.App = App
        End Sub
        Public Function Add() As Document
            Made += 1
            ' The attached template's FullName is the bare name Normal.dotm in this stub, whereas
            ' Word gives the template's full path.
            Return Adopt(New DocumentClass(App, "Document" & Made, "Normal.dotm"))
        End Function
        Public Function Open(FileName As String, Optional ConfirmConversions As Object = Nothing, Optional [ReadOnly] As Object = Nothing,
                             Optional AddToRecentFiles As Object = Nothing, Optional PasswordDocument As Object = Nothing, Optional PasswordTemplate As Object = Nothing,
                             Optional Revert As Object = Nothing, Optional WritePasswordDocument As Object = Nothing, Optional WritePasswordTemplate As Object = Nothing,
                             Optional Format As Object = Nothing, Optional Encoding As Object = Nothing, Optional Visible As Object = Nothing,
                             Optional OpenAndRepair As Object = Nothing, Optional DocumentDirection As Object = Nothing, Optional NoEncodingDialog As Object = Nothing) As Document
            ' Every optional argument (read-only, passwords, format, visibility and the rest) is
            ' ignored here, unlike Word. A missing file raises .NET's FileNotFoundException rather
            ' than Word's COMException.
            Dim Text = IO.File.ReadAllText(FileName)
            Dim D = New DocumentClass(App, IO.Path.GetFullPath(FileName), "Normal.dotm") With {.Body = If(Text.Contains(vbNullChar), "", Text)}
            ' A .doc file opens in Word 2003's compatibility mode (11).
            If IO.Path.GetExtension(FileName).ToLower = ".doc" Then D.Compatibility = 11
            Return Adopt(D)
        End Function
        Private Function Adopt(D As Document) As Document
            List.Add(D)
            D.Activate()
            Return D
        End Function
    End Class

    Public Class Document
        Friend FilePath As String, Body As String = "", Format As Object, Compatibility As Integer = 15
        Friend ReadOnly Spans As New List(Of Span)
        Public ReadOnly Property Application As Application
        Public ReadOnly Property AttachedTemplate As Template
        ''' <summary>
        ''' This is always empty in this stub, since nothing adds to it, whereas Word lists each
        ''' table of contents in the document.
        ''' </summary>
        Public ReadOnly Property TablesOfContents As New ItemList(Of TableOfContents)(Nothing)
        Friend Sub New(App As Application, FilePath As String, Template As String)
            Application = App
            Me.FilePath = FilePath
            AttachedTemplate = New Template(Template)
        End Sub
        Public ReadOnly Property CompatibilityMode As Integer
            Get
                Return Compatibility
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(FilePath)
            End Get
        End Property
        Public ReadOnly Property FullName As String
            Get
                Return FilePath
            End Get
        End Property
        Public ReadOnly Property Content As Word.Range
            Get
                Return Range()
            End Get
        End Property
        Public Function Range() As Word.Range
            Return New Word.Range(New Span(Me, 0, Body.Length))
        End Function
        Public ReadOnly Property StoryRanges As ItemList(Of Word.Range)
            Get
                ' Only the main text story is given here, whereas Word also lists the headers,
                ' footers, footnotes and other stories the document has.
                Return New ItemList(Of Word.Range)({Content})
            End Get
        End Property
        Public ReadOnly Property ContentControls As ContentControls
            Get
                Return New ContentControls(Me, Items(Of ContentControl)(Nothing))
            End Get
        End Property
        Public Function SelectContentControlsByTag(Tag As String) As ContentControls
            Return New ContentControls(Me, Items(Of ContentControl)(Nothing).Where(Function(CC) CC.Tag = Tag))
        End Function
        Public Sub Activate()
            Application.Active = Me
        End Sub
        Public Sub Convert()
            Compatibility = 15
        End Sub
        Public Sub Save()
            ' A document that was never saved throws here, whereas Word shows the Save As dialog
            ' instead.
            If Not IO.Path.IsPathRooted(FilePath) Then Throw New System.Runtime.InteropServices.COMException("The document has never been saved.")
            SaveAs2(FilePath, Format)
        End Sub
        Public Sub SaveAs2(FileName As String, Optional FileFormat As Object = Nothing, Optional AddToRecentFiles As Object = Nothing, Optional AllowSubstitutions As Object = Nothing)
            Dim Text = Body
            If FileFormat = WdSaveFormat.wdFormatFilteredHTML Then Text = "<html><body>" & String.Concat(Body.Split(ChrW(13)).Select(Function(P) "<p>" & System.Net.WebUtility.HtmlEncode(P) & "</p>")) & "</body></html>"
            IO.File.WriteAllText(FileName, Text)
            FilePath = IO.Path.GetFullPath(FileName)
            Format = FileFormat
        End Sub
        Public Sub ExportAsFixedFormat(OutputFileName As String, ExportFormat As WdExportFormat, Optional OptimizeFor As WdExportOptimizeFor = WdExportOptimizeFor.wdExportOptimizeForPrint)
            ' This writes the plain body text, not a PDF, and ignores ExportFormat and
            ' OptimizeFor, unlike Word.
            IO.File.WriteAllText(OutputFileName, Body)
        End Sub
        Public Sub Close(Optional SaveChanges As Object = False)
            ' SaveChanges defaults to False here, so the document closes unsaved, whereas Word's
            ' default asks about unsaved changes.
            If SaveChanges Then Save()
            Application.Documents.List.Remove(Me)
            If Application.Active Is Me Then Application.Active = Application.Documents.List.LastOrDefault
        End Sub

        ' Puts Text in place of Start..End and moves the spans after it. Owner and the spans that
        ' hold it grow or shrink with the text; spans inside the replaced text are dropped.
        Friend Sub Replace(Start As Integer, [End] As Integer, Text As String, Owner As Span)
            Text = If(Text, "")
            Body = Body.Substring(0, Start) & Text & Body.Substring([End])
            Dim Delta = Text.Length - ([End] - Start)
            Dim Up As New List(Of Span)
            Do While Owner IsNot Nothing
                Up.Add(Owner)
                Owner = Owner.Parent
            Loop
            For Each X In Spans.ToList
                If Up.Contains(X) OrElse (X.Start < Start AndAlso X.End > [End]) OrElse (X.Start <= Start AndAlso X.End >= [End] AndAlso Start < [End]) Then
                    X.End += Delta
                ElseIf X.End <= Start Then
                ElseIf X.Start >= [End] Then
                    X.Start += Delta
                    X.End += Delta
                Else
                    Spans.Remove(X)
                End If
            Next
        End Sub
        ' Anchors Item to Start..End, inside the smallest span that holds it, around the spans it holds.
        Friend Function Register(Item As Object, Start As Integer, [End] As Integer) As Span
            Dim Sp As New Span(Me, Start, [End]) With {.Item = Item, .Parent = Innermost(Start, [End], GetType(Object))}
            For Each X In Spans
                If X.Parent Is Sp.Parent AndAlso X.Start >= Start AndAlso X.End <= [End] Then X.Parent = Sp
            Next
            Spans.Add(Sp)
            Return Sp
        End Function
        Friend Function Innermost(Start As Integer, [End] As Integer, Only As Type) As Span
            Dim Best As Span = Nothing
            For Each X In Spans
                If Only.IsInstanceOfType(X.Item) AndAlso X.Start <= Start AndAlso X.End >= [End] AndAlso (Best Is Nothing OrElse X.End - X.Start <= Best.End - Best.Start) Then Best = X
            Next
            Return Best
        End Function
        Friend Function Items(Of T)(Within As Span) As List(Of T)
            Return Spans.Where(Function(X) Within Is Nothing OrElse Within.Holds(X)).OrderBy(Function(X) X.Start).Select(Function(X) X.Item).OfType(Of T).ToList
        End Function
    End Class

    ''' <summary>Every document made is a DocumentClass, as TypeName reports for Word's documents.</summary>
    Public Class DocumentClass
        Inherits Document
        Friend Sub New(App As Application, FilePath As String, Template As String)
            MyBase.New(App, FilePath, Template)
        End Sub
    End Class

    Public Class Template
        Public ReadOnly Property FullName As String
        Public ReadOnly Property Name As String
        Friend Sub New(FullName As String)
            Me.FullName = FullName
            Name = IO.Path.GetFileName(FullName)
        End Sub
    End Class

    ' A stretch of a document's text; registered spans anchor the items (Item) that live there.
    Friend Class Span
        Friend Doc As Document, Start As Integer, [End] As Integer, Item As Object, Parent As Span
        Private Rng As Range
        Friend Sub New(Doc As Document, Start As Integer, [End] As Integer)
            Me.Doc = Doc
            Me.Start = Start
            Me.End = [End]
        End Sub
        ' The item's range: one object, so that its formatting is kept, placed afresh each time.
        Friend ReadOnly Property Range As Range
            Get
                If Rng Is Nothing Then Rng = New Range(New Span(Doc, 0, 0), Me)
                Rng.Sp.Start = Start
                Rng.Sp.End = [End]
                Return Rng
            End Get
        End Property
        ' A registered span holds its descendants; any other span holds what lies within it.
        Friend Function Holds(X As Span) As Boolean
            If X Is Me Then Return False
            If Not Doc.Spans.Contains(Me) Then Return X.Start >= Start AndAlso X.End <= [End]
            Do While X IsNot Nothing
                X = X.Parent
                If X Is Me Then Return True
            Loop
            Return False
        End Function
        Friend Sub Delete(WithText As Boolean)
            If WithText Then Doc.Replace(Start, [End], "", Me)
            Doc.Spans.Remove(Me)
            For Each X In Doc.Spans
                If X.Parent Is Me Then X.Parent = Parent
            Next
        End Sub
    End Class

    Public Class Range
        Friend ReadOnly Sp As Span, Home As Span
        Friend Sub New(Sp As Span, Optional Home As Span = Nothing)
            Me.Sp = Sp
            Me.Home = Home
            Find = New Find(Me)
        End Sub
        Public ReadOnly Property Find As Find
        Public ReadOnly Property Font As New Font
        Public ReadOnly Property ParagraphFormat As New ParagraphFormat
        Public Property HighlightColorIndex As WdColorIndex
        Public Property Style As Object
        Public Property Start As Integer
            Get
                Return Sp.Start
            End Get
            Set(value As Integer)
                Sp.Start = value
            End Set
        End Property
        Public Property [End] As Integer
            Get
                Return Sp.End
            End Get
            Set(value As Integer)
                Sp.End = value
            End Set
        End Property
        Public Property Text As String
            Get
                Return Sp.Doc.Body.Substring(Start, [End] - Start)
            End Get
            Set(value As String)
                Sp.Doc.Replace(Start, [End], value, If(Home, Sp))
                [End] = Start + Len(value)
            End Set
        End Property
        Public ReadOnly Property StoryLength As Integer
            Get
                Return Sp.Doc.Body.Length
            End Get
        End Property
        Public ReadOnly Property ContentControls As ContentControls
            Get
                Return New ContentControls(Sp.Doc, Sp.Doc.Items(Of ContentControl)(If(Home, Sp)))
            End Get
        End Property
        Public ReadOnly Property Tables As ItemList(Of Table)
            Get
                Return New ItemList(Of Table)(Sp.Doc.Items(Of Table)(If(Home, Sp)))
            End Get
        End Property
        Public ReadOnly Property Fields As ItemList(Of Field)
            Get
                Return New ItemList(Of Field)(Sp.Doc.Items(Of Field)(If(Home, Sp)))
            End Get
        End Property
        Public ReadOnly Property InlineShapes As InlineShapes
            Get
                Return New InlineShapes(Me, Sp.Doc.Items(Of InlineShape)(If(Home, Sp)))
            End Get
        End Property
        ' Paragraphs end at a carriage return (Chr(13)), as in Word's text.
        Public ReadOnly Property Paragraphs As ItemList(Of Paragraph)
            Get
                ' Each call makes new Paragraph objects, so a KeepTogether value set on one is
                ' lost, unlike Word's paragraphs, which keep their format.
                Return New ItemList(Of Paragraph)(Text.Split(ChrW(13)).Select(Function(P) New Paragraph))
            End Get
        End Property
        Public ReadOnly Property ParentContentControl As ContentControl
            Get
                Dim P = Sp.Doc.Innermost(Start, [End], GetType(ContentControl))
                Return If(P Is Nothing, Nothing, P.Item)
            End Get
        End Property
        ''' <summary>Answers wdInContentControl, the only kind of information asked.</summary>
        Public Function Information(Type As WdInformation) As Object
            Return ParentContentControl IsNot Nothing
        End Function
        Public Sub [Select]()
            Sp.Doc.Activate()
            Sp.Doc.Application.Sel = New Selection(New Span(Sp.Doc, Start, [End]))
        End Sub
        Public Sub Collapse(Optional Direction As WdCollapseDirection = WdCollapseDirection.wdCollapseStart)
            If Direction = WdCollapseDirection.wdCollapseEnd Then Start = [End] Else [End] = Start
        End Sub
        Public Sub InsertFile(FileName As String)
            Dim Content = IO.File.ReadAllText(FileName)
            Text = If(Content.Contains(vbNullChar), "", Content)
        End Sub
        ' Pasting takes what Excel copied, from the clipboard the stand-ins share: a picture (of cells,
        ' a chart or a shape) as an inline shape, as wide and high as the cells it shows; copied cells
        ' as their text, a paragraph to a row, a tab between cells. With none there, Word refuses as it does.
        Public Sub Paste()
            If Excel.Application.Clipboard Is Nothing OrElse Not Excel.Application.ClipboardPicture Then
                Text = Clipboard()
                Return
            End If
            Text = ChrW(1)
            Dim Shape As New InlineShape, Cells = TryCast(Excel.Application.Clipboard, Excel.Range)
            If Cells IsNot Nothing Then Shape.Width = (Cells.C2 - Cells.C1 + 1) * 48 : Shape.Height = (Cells.R2 - Cells.R1 + 1) * 15
            Shape.Sp = Sp.Doc.Register(Shape, Start, Start + 1)
        End Sub
        Public Sub PasteAndFormat(Type As WdRecoveryType)
            Text = Clipboard()
        End Sub
        Public Sub PasteExcelTable(LinkedToExcel As Boolean, WordFormatting As Boolean, RTF As Boolean)
            ' The three arguments are ignored in this stub, and the table gets one Row per pasted
            ' line but no cells, whereas Word links or formats the table as asked and fills its
            ' cells.
            Text = Clipboard()
            Dim T As New Table
            T.Sp = Sp.Doc.Register(T, Start, [End])
            For Each Line In Text.Split(ChrW(13))
                T.Rows.List.Add(New Row)
            Next
        End Sub
        Private Shared Function Clipboard() As String
            Dim Cells = TryCast(Excel.Application.Clipboard, Excel.Range)
            If Cells Is Nothing OrElse Excel.Application.ClipboardPicture Then Throw New System.Runtime.InteropServices.COMException("This method or property is not available because the Clipboard is empty or not valid.")
            Return String.Join(ChrW(13), From Row As Excel.Range In Cells.Rows Select String.Join(vbTab, From C As Excel.Range In Row.Cells Select C.Text))
        End Function
    End Class

    Public Class Selection
        Inherits Range
        Friend Sub New(Sp As Span)
            MyBase.New(Sp)
        End Sub
        Public ReadOnly Property Type As WdSelectionType
            Get
                ' This never reports wdSelectionInlineShape in this stub, though Word does when
                ' the selection is a single picture.
                Return If(Start = [End], WdSelectionType.wdSelectionIP, WdSelectionType.wdSelectionNormal)
            End Get
        End Property
        Public Sub TypeBackspace()
            If Start = [End] AndAlso Start > 0 Then Start -= 1
            Text = ""
        End Sub
    End Class

    Public Class Find
        Private ReadOnly Rng As Range
        Private Limit As Integer = -1
        Public Property Text As String
        Public Property MatchCase As Boolean
        Public Property MatchWholeWord As Boolean
        Friend Sub New(Rng As Range)
            Me.Rng = Rng
        End Sub
        ''' <summary>Finds Text within the range, then after each match up to the range's first end, and moves the range onto the match.</summary>
        Public Function Execute() As Boolean
            Dim From = Rng.End
            If Limit < 0 Then
                Limit = Rng.End
                From = Rng.Start
            End If
            Dim Pattern = System.Text.RegularExpressions.Regex.Escape(Text)
            If MatchWholeWord Then Pattern = "\b" & Pattern & "\b"
            Dim Found = New System.Text.RegularExpressions.Regex(Pattern, If(MatchCase, System.Text.RegularExpressions.RegexOptions.None, System.Text.RegularExpressions.RegexOptions.IgnoreCase)).Match(Rng.Sp.Doc.Body, From, Math.Max(Limit - From, 0))
            If Not Found.Success Then Return False
            Rng.Start = Found.Index
            Rng.End = Found.Index + Found.Length
            Return True
        End Function
    End Class

    Public Class Font
        Public Property Bold As Integer
        Public Property Italic As Integer
        Public Property Underline As Integer
        Public Property StrikeThrough As Integer
        Public Property Size As Single
    End Class

    Public Class ParagraphFormat
        Public Property Alignment As WdParagraphAlignment
        Public Property SpaceAfter As Single
    End Class

    Public Class Paragraph
        Public Property KeepTogether As Integer
    End Class

    Public Class ContentControls
        Inherits ItemList(Of ContentControl)
        Private ReadOnly Doc As Document
        Friend Sub New(Doc As Document, Items As IEnumerable(Of ContentControl))
            MyBase.New(Items)
            Me.Doc = Doc
        End Sub
        ''' <summary>Puts a content control around Range (the selection if none); a repeating section starts with one item.</summary>
        Public Function Add(Optional Type As WdContentControlType = WdContentControlType.wdContentControlRichText, Optional Range As Object = Nothing) As ContentControl
            Dim R As Range = If(Range, Doc.Application.Selection)
            Dim CC As New ContentControl With {.Type = Type}
            CC.Sp = Doc.Register(CC, R.Start, R.End)
            If Type = WdContentControlType.wdContentControlRepeatingSection Then
                Dim Item As New RepeatingSectionItem
                Item.Sp = Doc.Register(Item, R.Start, R.End)
            End If
            List.Add(CC)
            Return CC
        End Function
    End Class

    Public Class ContentControl
        Friend Sp As Span
        Private Shared Made As Integer
        Public ReadOnly Property ID As String
        Public Property Title As String
        Public Property Tag As String
        Public Property Type As WdContentControlType
        Public Property LockContentControl As Boolean
        Public Property LockContents As Boolean
        Public Property Temporary As Boolean
        Public Property Checked As Boolean
        Public Property AllowInsertDeleteSection As Boolean
        Public Property Appearance As WdContentControlAppearance
        Public Property Color As Integer
        Friend Sub New()
            ' IDs here count up from 1 across all documents, whereas Word assigns large,
            ' non-sequential numbers.
            Made += 1
            ID = CStr(Made)
        End Sub
        Friend Function Copy() As ContentControl
            Dim CC = CType(MemberwiseClone(), ContentControl)
            Made += 1
            CC._ID = CStr(Made)
            Return CC
        End Function
        Public ReadOnly Property Range As Range
            Get
                Return Sp.Range
            End Get
        End Property
        Public ReadOnly Property Application As Application
            Get
                Return Sp.Doc.Application
            End Get
        End Property
        Public ReadOnly Property ParentContentControl As ContentControl
            Get
                Dim P = Sp.Parent
                Do Until P Is Nothing OrElse TypeOf P.Item Is ContentControl
                    P = P.Parent
                Loop
                Return If(P Is Nothing, Nothing, P.Item)
            End Get
        End Property
        Public ReadOnly Property RepeatingSectionItems As ItemList(Of RepeatingSectionItem)
            Get
                Return New ItemList(Of RepeatingSectionItem)(Sp.Doc.Spans.Where(Function(X) X.Parent Is Sp).OrderBy(Function(X) X.Start).Select(Function(X) X.Item).OfType(Of RepeatingSectionItem))
            End Get
        End Property
        ''' <summary>The placeholder shows only in Word's window, which there is none of here.</summary>
        Public Sub SetPlaceholderText(Optional BuildingBlock As Object = Nothing, Optional Range As Object = Nothing, Optional Text As String = "")
        End Sub
        Public Sub Delete(Optional DeleteContents As Boolean = False)
            Sp.Delete(DeleteContents)
        End Sub
    End Class

    Public Class RepeatingSectionItem
        Friend Sp As Span
        Public ReadOnly Property Range As Range
            Get
                Return Sp.Range
            End Get
        End Property
        ''' <summary>Adds a copy of this item, its text and the content controls in it, right after it.</summary>
        Public Sub InsertItemAfter()
            Dim Doc = Sp.Doc, At = Sp.End, Length = Sp.End - Sp.Start
            Dim Inner = Doc.Spans.Where(Function(X) Sp.Holds(X)).OrderBy(Function(X) X.Start).ThenByDescending(Function(X) X.End).ToList
            Doc.Replace(At, At, Doc.Body.Substring(Sp.Start, Length), Sp.Parent)
            Dim Item As New RepeatingSectionItem
            Item.Sp = Doc.Register(Item, At, At + Length)
            For Each X In Inner
                If TypeOf X.Item Is ContentControl Then
                    Dim CC = CType(X.Item, ContentControl).Copy()
                    CC.Sp = Doc.Register(CC, X.Start + Length, X.End + Length)
                ElseIf TypeOf X.Item Is RepeatingSectionItem Then
                    Dim Nested As New RepeatingSectionItem
                    Nested.Sp = Doc.Register(Nested, X.Start + Length, X.End + Length)
                End If
            Next
        End Sub
    End Class

    Public Class Table
        Friend Sp As Span
        Public ReadOnly Property Rows As New Rows
        ''' <summary>Fitting is layout, which plain text has none of.</summary>
        Public Sub AutoFitBehavior(Behavior As WdAutoFitBehavior)
        End Sub
        Public Sub Delete()
            Sp.Delete(True)
        End Sub
    End Class

    Public Class Rows
        Inherits ItemList(Of Row)
        Public Property Alignment As WdRowAlignment
        Friend Sub New()
            MyBase.New(Nothing)
        End Sub
    End Class

    Public Class Row
        Public Property HeadingFormat As Integer
    End Class

    Public Class InlineShapes
        Inherits ItemList(Of InlineShape)
        Private ReadOnly Rng As Range
        Friend Sub New(Rng As Range, Items As IEnumerable(Of InlineShape))
            MyBase.New(Items)
            Me.Rng = Rng
        End Sub
        ''' <summary>Puts the picture, one character (Chr(1)) as in Word's text, at the start of the range, sized from the image (points).</summary>
        Public Function AddPicture(FileName As String, Optional LinkToFile As Object = False, Optional SaveWithDocument As Object = True) As InlineShape
            Dim R As Range = Rng
            Dim Shape As New InlineShape
            ' LinkToFile and SaveWithDocument are ignored here, so the picture is never linked,
            ' whereas Word honours both.
            Using Picture = System.Drawing.Image.FromFile(FileName)
                Shape.Width = Picture.Width * 72 / Picture.HorizontalResolution
                Shape.Height = Picture.Height * 72 / Picture.VerticalResolution
            End Using
            R.Sp.Doc.Replace(R.Start, R.Start, ChrW(1), If(R.Home, R.Sp))
            Shape.Sp = R.Sp.Doc.Register(Shape, R.Start, R.Start + 1)
            List.Add(Shape)
            Return Shape
        End Function
    End Class

    Public Class InlineShape
        Friend Sp As Span
        Public Property Width As Single
        Public Property Height As Single
        Public Sub Delete()
            Sp.Delete(True)
        End Sub
    End Class

    Public Class Field
        Friend Sp As Span
        Public Sub Delete()
            Sp.Delete(True)
        End Sub
    End Class

    Public Class TableOfContents
        ''' <summary>Nothing here makes a table of contents, so there is none to update.</summary>
        Public Sub Update()
        End Sub
    End Class

    Public Class Window
        ''' <summary>
        ''' ActiveWindow is one window made with the application and shared by every document,
        ''' whereas Word gives the active document's own window.
        ''' </summary>
        Public ReadOnly Property View As New View
    End Class

    Public Class View
        Public Property ReadingLayout As Boolean
    End Class

    Public Enum WdContentControlType
        wdContentControlRichText = 0
        wdContentControlCheckBox = 8
        wdContentControlRepeatingSection = 9
    End Enum
    Public Enum WdContentControlAppearance
        wdContentControlHidden = 2
    End Enum
    Public Enum WdUnderline
        wdUnderlineNone = 0
        wdUnderlineSingle = 1
    End Enum
    Public Enum WdColorIndex
        wdAuto = 0
        wdNoHighlight = 0
        wdByAuthor = -1
        wdBlack = 1
        wdBlue = 2
        wdTurquoise = 3
        wdBrightGreen = 4
        wdPink = 5
        wdRed = 6
        wdYellow = 7
        wdWhite = 8
        wdDarkBlue = 9
        wdTeal = 10
        wdGreen = 11
        wdViolet = 12
        wdDarkRed = 13
        wdDarkYellow = 14
        wdGray50 = 15
        wdGray25 = 16
    End Enum
    Public Enum WdWindowState
        wdWindowStateNormal = 0
        wdWindowStateMinimize = 2
    End Enum
    Public Enum WdSaveFormat
        wdFormatFilteredHTML = 10
    End Enum
    Public Enum WdExportFormat
        wdExportFormatPDF = 17
    End Enum
    Public Enum WdExportOptimizeFor
        wdExportOptimizeForPrint = 0
        wdExportOptimizeForOnScreen = 1
    End Enum
    Public Enum WdRecoveryType
        wdFormatPlainText = 22
    End Enum
    Public Enum WdParagraphAlignment
        wdAlignParagraphCenter = 1
    End Enum
    Public Enum WdRowAlignment
        wdAlignRowCenter = 1
    End Enum
    Public Enum WdAutoFitBehavior
        wdAutoFitContent = 1
    End Enum
    Public Enum WdInformation
        wdInContentControl = 46
    End Enum
    Public Enum WdCollapseDirection
        wdCollapseEnd = 0
        wdCollapseStart = 1
    End Enum
    Public Enum WdSelectionType
        wdSelectionIP = 1
        wdSelectionNormal = 2
        wdSelectionInlineShape = 7
    End Enum
    Public Enum WdCompatibilityMode
        wdWord2013 = 15
    End Enum
End Namespace
