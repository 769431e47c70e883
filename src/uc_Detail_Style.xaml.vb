' Edits one style detail, as a WPF control bound to itself whose value and formula start from a
' cell range. Both can be replaced by another range picked through Excel's input box. Choosing in
' cb_Style while it has keyboard focus discards any formula, and ReturnDetail then yields the
' plain value instead. list_Styles holds a fixed set of style names.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel

Public Class uc_Detail_Style : Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _DetailValue As String
    Public Property DetailValue As String
        Get
            Return _DetailValue
        End Get
        Set(value As String)
            ' Every assignment is announced, placeholder text included.
            _DetailValue = value

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("DetailValue"))
        End Set
    End Property

    Private Sub SetDetailValue(R As Excel.Range)
        ' A range of more than one cell, or a single cell holding an error, yields the
        ' placeholder; otherwise the single cell's Value becomes the text.
        Select Case R.Count

            Case Is > 1
                DetailValue = "<Formula errors OK if batch.>"

            Case 1
                If ThisApplication.WorksheetFunction.IsError(R) Then
                    DetailValue = "<Formula errors OK if batch.>"
                Else
                    DetailValue = R.Value
                End If

        End Select
    End Sub


    Private _DetailFormula As String
    Public Property DetailFormula As String
        Get
            ' Nothing reads back as "<No formula.>", so this getter cannot be used to test for an
            ' absent formula.
            If _DetailFormula Is Nothing Then
                Return "<No formula.>"
            Else
                Return _DetailFormula
            End If
        End Get
        Set(value As String)
            _DetailFormula = value

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("DetailFormula"))
        End Set
    End Property

    Private Sub SetDetailFormula_FromDetail(R As Excel.Range)
        ' A cell with a formula keeps it as text, e.g. =A1&"x"; a constant cell sets Nothing, so
        ' only the value remains.
        If R.HasFormula Then
            DetailFormula = R.Formula
        Else
            DetailFormula = Nothing
        End If
    End Sub

    Private Sub SetDetailFormula_FromInput(input As Excel.Range)
        Try
            ' Prefers the range's defined name, e.g. =MyStyle. A range without one throws here,
            ' and the catch falls back to its sheet-qualified absolute A1 address.
            DetailFormula = "=" & input.Name.name
        Catch ex As Exception
            DetailFormula = "='" & input.Parent.Name & "'!" & input.Address(, , XlReferenceStyle.xlA1)
        End Try
    End Sub

    Public ReadOnly Property ReturnDetail
        Get
            ' The backing field decides, because the public getter substitutes placeholder text
            ' for Nothing.
            If _DetailFormula IsNot Nothing Then
                Return Me.DetailFormula
            End If
            Return Me.DetailValue
        End Get
    End Property

    Public Sub New(rngDetail As Excel.Range)
        InitializeComponent()
        Me.DataContext = Me
        ' Value and formula are both taken from the same starting range.
        SetDetailValue(rngDetail)
        SetDetailFormula_FromDetail(rngDetail)


    End Sub


    Private Sub btn_CellRef_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btn_CellRef.Click
        ' With Type 8 Excel returns a Range for a selection or a name; other results, as on
        ' cancel, fail the TypeOf test and change nothing.
        Dim rngRef = ThisApplication.InputBox("Select a range.  Or press F3 to insert a Name.", "Range Reference",, Type:=8)

        If TypeOf rngRef Is Excel.Range Then

            SetDetailValue(rngRef)
            SetDetailFormula_FromInput(rngRef)

        End If
    End Sub

    Private Sub cb_Style_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb_Style.SelectionChanged
        ' The keyboard-focus test limits the reset to selections made while the box is focused.
        If cb_Style.IsKeyboardFocusWithin Then
            DetailFormula = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Built at construction; nothing in this control adds to or removes from it.
    ''' </summary>
    Public Property list_Styles As List(Of String) = New List(Of String) From {"Normal", "No Spacing", "Heading 1", "Heading 2", "Heading 3", "Heading 4", "Heading 5", "Heading 6", "Heading 7", "Heading 8", "Heading 9", "Title", "Subtitle", "Subtle Emphasis", "Emphasis", "Intense Emphasis", "Strong", "Quote", "Intense Quote", "Subtle Reference", "Reference", "Intense Reference", "Book Title", "List Paragraph"}


End Class
