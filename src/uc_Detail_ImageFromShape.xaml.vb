' Edits one detail that names a shape, as a WPF control that is its own data context and offers
' the name of every non-chart shape in wbEvrinix as an asset. The detail starts from a cell range.
' The user can then pick another range through Excel's input box, or choose an asset, which clears
' the formula. ReturnDetail gives back the formula when one is held, and otherwise the plain
' value.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel

Public Class uc_Detail_ImageFromShape : Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Filled once in the constructor; the DetailValue setter checks it to decide whether a value
    ''' counts as a known shape name.
    ''' </summary>
    Public Property list_Assets As List(Of String) = New List(Of String)
    Private _DetailValue As String
    Public Property DetailValue As String
        Get
            Return _DetailValue
        End Get
        Set(value As String)
            _DetailValue = value
            ' The field is stored either way, but only a value found in list_Assets is announced.
            ' Any other value clears the asset choice instead, e.g. a cell result "Logo" with no
            ' shape of that name leaves nothing selected.
            If list_Assets.Contains(value) Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("DetailValue"))
            Else
                cb_RegisteredAssets.SelectedIndex = -1
            End If
        End Set
    End Property

    Private Sub SetDetailValue(R As Excel.Range)
        ' A multi-cell range, or a single cell holding an error, gets placeholder text rather than
        ' a value; otherwise the single cell's Value is converted to String.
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
            ' Nothing is shown as a placeholder, so code that needs to know whether a formula
            ' exists must test _DetailFormula rather than this property.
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
        ' Keeps the cell's own formula when it has one so that ReturnDetail passes it through; a
        ' constant cell leaves only the value.
        If R.HasFormula Then
            DetailFormula = R.Formula
        Else
            DetailFormula = Nothing
        End If
    End Sub

    Private Sub SetDetailFormula_FromInput(input As Excel.Range)
        ' Reading Name throws when the range has no defined name, so the catch builds a
        ' sheet-qualified absolute reference instead, e.g. ='Sheet1'!$B$3.
        Try
            DetailFormula = "=" & input.Name.name
        Catch ex As Exception
            DetailFormula = "='" & input.Parent.Name & "'!" & input.Address(, , XlReferenceStyle.xlA1)
        End Try
    End Sub

    Public ReadOnly Property ReturnDetail
        Get
            ' Tests the backing field because the DetailFormula getter never returns Nothing.
            If _DetailFormula IsNot Nothing Then
                Return Me.DetailFormula
            End If
            Return Me.DetailValue
        End Get
    End Property

    Public Sub New(rngDetail As Excel.Range)
        InitializeComponent()
        Me.DataContext = Me

        ' list_Assets must be filled before SetDetailValue runs, because the DetailValue setter
        ' checks it.
        For Each ws As Excel.Worksheet In wbEvrinix.Worksheets
            For Each s As Excel.Shape In ws.Shapes
                If s.Type <> MsoShapeType.msoChart Then
                    list_Assets.Add(s.Name)
                End If
            Next
        Next

        SetDetailValue(rngDetail)
        SetDetailFormula_FromDetail(rngDetail)

    End Sub

    Private Sub btn_CellRef_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btn_CellRef.Click
        ' Type 8 asks Excel for a range; cancelling returns a non-range value, which the TypeOf
        ' check ignores.
        Dim rngRef = ThisApplication.InputBox("Select a range.  Or press F3 to insert a Name.", "Range Reference",, Type:=8)

        If TypeOf rngRef Is Excel.Range Then

            SetDetailValue(rngRef)
            SetDetailFormula_FromInput(rngRef)

        End If
    End Sub

    Private Sub cb_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb_RegisteredAssets.SelectionChanged
        ' A change made while the box lacks keyboard focus, such as the reset in the DetailValue
        ' setter, leaves the formula in place. Otherwise the formula is dropped, so ReturnDetail
        ' falls back to DetailValue.
        If cb_RegisteredAssets.IsKeyboardFocusWithin Then
            DetailFormula = Nothing
        End If

    End Sub

    Private Sub btn_OpenSelectionPane_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btn_OpenSelectionPane.Click
        ' Opens Excel's Selection Pane, where the names of the shapes can be seen.
        ThisApplication.CommandBars.ExecuteMso("SelectionPane")
    End Sub


End Class
