Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Office.Interop

''' <summary>
''' Highlight colour detail seeded from a worksheet range. The combo box lists the Word.WdColorIndex
''' names.
''' </summary>
Public Class uc_Detail_WdColorIndex
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Filled in the constructor with enum names such as "wdYellow". DetailValue must equal one of
    ''' these strings to be selected.
    ''' </summary>
    Property list_ColorIndex As New List(Of String)

    ''' <summary>
    ''' The user-friendly value for this Detail.  This value is what the user sees and what Action methods
    ''' will have at their disposal.
    ''' </summary>
    Public Property DetailValue As String
        Get
            Return _DetailValue
        End Get
        Set(value As String)
            _DetailValue = value

            ' Contains uses exact, case-sensitive equality, so "WDYELLOW", a numeric cell or the
            ' placeholder text clears the selection instead of raising PropertyChanged.
            If list_ColorIndex.Contains(value) Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("DetailValue"))
            Else
                cb_ColorIndex.SelectedIndex = -1
            End If
        End Set
    End Property
    Dim _DetailValue As String

    ''' <summary>
    ''' Set the value of this Detail from a Range.
    ''' </summary>
    Private Sub SetDetailValue(R As Excel.Range)
        ' A multi-cell range shows the placeholder text, which matches no list item.
        Select Case R.Count
            Case Is > 1
                DetailValue = "<Formula errors OK if batch.>"
            Case 1
                ' ISERROR is true for every error value, #N/A too.
                If ThisApplication.WorksheetFunction.IsError(R) Then
                    DetailValue = "<Formula errors OK if batch.>"
                Else
                    ' The cell value is converted to text. An empty cell gives Nothing, which
                    ' clears the selection.
                    DetailValue = R.Value
                End If
        End Select
    End Sub


    ''' <summary>
    ''' The Excel Cell formula used to generate the DetailValue Value.  If no formula contained, this will be
    ''' set to a string value which indicates that there was no formula to redefine.
    ''' </summary>
    Public Property DetailFormula As String
        Get
            Return If(_DetailFormula, "<No formula.>")
        End Get
        Set(value As String)
            _DetailFormula = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("DetailFormula"))
        End Set
    End Property
    Dim _DetailFormula As String


    ''' <summary>
    ''' Sets the Detail Formula (Get's redefined in the Editor) based on the Detail Value.
    ''' </summary>
    ''' <param name="R">The Excel Range being replaced by this value.</param>
    Private Sub SetDetailFormula_FromDetail(R As Excel.Range)

        ' Only Formula is read, not FormulaArray. Without a formula the field is cleared, so
        ' ReturnDetail falls back to DetailValue.
        If R.HasFormula Then
            DetailFormula = R.Formula
        Else
            DetailFormula = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Sets the Detail Formula (Get's redefined in the Editor) based on the input Range.
    ''' </summary>
    ''' <param name="input">Excel Range to redefine the Formula to reference.</param>
    Private Sub SetDetailFormula_FromInput(input As Excel.Range)

        'Use Name, if one exists.
        Try
            ' Range.Name throws when the range has no defined name. The fallback adds the quoted
            ' sheet name, e.g. "='Sheet1'!B3".
            DetailFormula = "=" & input.Name.name
        Catch ex As Exception
            'Use address.
            DetailFormula = "='" & input.Parent.Name & "'!" & input.Address(RowAbsolute:=False,
                                                                           ColumnAbsolute:=False,
                                                                           ReferenceStyle:=Excel.XlReferenceStyle.xlA1,
                                                                           External:=Missing.Value,
                                                                           RelativeTo:=Missing.Value)
        End Try

    End Sub


    ''' <summary>
    ''' Returns either the Formula that redefines this detail (if any), else just the plain value as entered.
    ''' </summary>
    Public ReadOnly Property ReturnDetail As Object
        Get
            ' Tests the field because the DetailFormula getter never returns Nothing.
            Return If(_DetailFormula IsNot Nothing, DetailFormula, DetailValue)
        End Get
    End Property


    ''' <summary>
    ''' Constructor.  Currently only one method is available (hard-coded) to determine an appropriate Detail UserControl.
    ''' </summary>
    ''' <param name="rngDetail">A range of cells on an Excel spreadsheet that will seed the Value and Formula of this Detail.</param>
    Public Sub New(rngDetail As Excel.Range)

        ' This call is required by the designer.
        InitializeComponent()

        ' Initialize any User Control bindings and sources.
        DataContext = Me

        'Enumerate the color index enumerations into the list_ColorIndex DataContext List.
        [Enum].GetValues(GetType(Word.WdColorIndex)).Cast(Of Word.WdColorIndex).ToList.ForEach(
            Sub(X)
                list_ColorIndex.Add(X.ToString)
            End Sub)


        ' The list must be filled first, or every value fails the Contains check and the selection
        ' is cleared.
        SetDetailValue(rngDetail)
        SetDetailFormula_FromDetail(rngDetail)

    End Sub


    Private Sub btn_CellRef_Click(sender As Object, e As RoutedEventArgs) Handles btn_CellRef.Click

        ' Type 8 returns a Range. Cancel returns False, which the TypeOf check skips.
        Dim varInBx = ThisApplication.InputBox(Prompt:="Select a range.  Or press F3 to insert a Name.",
                                               Title:="Range Reference",
                                               Default:=Missing.Value,
                                               Left:=Missing.Value,
                                               Top:=Missing.Value,
                                               HelpFile:=Missing.Value,
                                               HelpContextId:=Missing.Value,
                                               Type:=8)

        If TypeOf varInBx Is Excel.Range Then
            SetDetailValue(varInBx)
            ' Set after the value so a selection change raised by SetDetailValue cannot clear the
            ' new formula.
            SetDetailFormula_FromInput(varInBx)
        End If
    End Sub


    Private Sub cb_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb_ColorIndex.SelectionChanged


        ' Don't "reset" the formula when IsLoaded and we assign an initial value.
        If cb_ColorIndex.IsKeyboardFocusWithin Then
            DetailFormula = Nothing
        End If


    End Sub
End Class
