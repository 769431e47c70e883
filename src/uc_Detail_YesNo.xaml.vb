Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Office.Interop

''' <summary>
''' Yes/No detail seeded from a worksheet range. The radios show the value, and a stored formula
''' takes precedence in ReturnDetail.
''' </summary>
Public Class uc_Detail_YesNo
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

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
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("DetailValue"))
        End Set
    End Property
    Dim _DetailValue As String

    ''' <summary>
    ''' Set the value of this Detail from a Range.
    ''' </summary>
    Private Sub SetDetailValueFromRange(R As Excel.Range)

        ' An empty cell leaves both radios unchecked and DetailValue unchanged.
        If R.Value Is Nothing Then
            rb_Yes.IsChecked = False
            rb_No.IsChecked = False
        Else
            Dim DetailCount As Integer = R.Count
            ' A multi-cell range cannot map to one choice, so the placeholder text is shown.
            If DetailCount > 1 Then
                DetailValue = "<Formula errors OK if batch.>"
                rb_Yes.IsChecked = False
                rb_No.IsChecked = False
            ElseIf DetailCount = 1 Then
                ' ISERROR is true for every error value, #N/A too.
                If ThisApplication.WorksheetFunction.IsError(R) Then
                    DetailValue = "<Formula errors OK if batch.>"
                    rb_Yes.IsChecked = False
                    rb_No.IsChecked = False
                Else

                    ' Matching trims and ignores case: " true " or a Boolean TRUE cell ("True")
                    ' checks Yes, and any other text leaves both unchecked.
                    Select Case R.Value.ToString.Trim.ToUpper
                        Case "YES", "ON", "TRUE"
                            rb_Yes.IsChecked = True
                            rb_No.IsChecked = False
                        Case "NO", "OFF", "FALSE"
                            rb_No.IsChecked = True
                            rb_Yes.IsChecked = False
                        Case Else
                            rb_Yes.IsChecked = False
                            rb_No.IsChecked = False
                    End Select


                    ' DetailValue keeps the raw cell text, not the Yes/No shown by the radios.
                    DetailValue = R.Value
                End If
            End If
        End If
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
    ''' Returns either the Formula that redefines this detail (if any), else just the plain value as entered.
    ''' </summary>
    Public ReadOnly Property ReturnDetail As Object
        Get
            ' Tests the field because the DetailFormula getter never returns Nothing. With no
            ' formula and neither radio checked, this returns Nothing.
            Return If(_DetailFormula IsNot Nothing, DetailFormula, If(rb_Yes.IsChecked, "Yes", If(rb_No.IsChecked, "No", Nothing)))
        End Get
    End Property

    ''' <summary>
    ''' Constructor.  Currently only one method is available (hard-coded) to determine an appropriate Detail UserControl.
    ''' </summary>
    ''' <param name="rngDetail">A range of cells on an Excel spreadsheet that will seed the Value and Formula of this Detail.</param>
    Public Sub New(rngDetail As Excel.Range)

        ' This call is required by the designer.
        InitializeComponent()

        ' Initialize all User Control bindings and sources.
        DataContext = Me




        ' Array formulas are read through FormulaArray. A cell without a formula leaves
        ' _DetailFormula as Nothing.
        If rngDetail.HasFormula Then
            If rngDetail.HasArray Then
                DetailFormula = rngDetail.FormulaArray
            Else
                DetailFormula = rngDetail.Formula
            End If
        End If

        SetDetailValueFromRange(rngDetail)

    End Sub


    Private Sub btn_CellRef_Click(sender As Object, e As RoutedEventArgs) Handles btn_CellRef.Click

        ' Type 8 makes the box return a Range. Cancel returns False, which the TypeName check
        ' skips.
        Dim varInBx = ThisApplication.InputBox(Prompt:="Select a cell.  Or press F3 to insert a Name.",
                                               Title:="Cell Reference",
                                               Default:=Missing.Value,
                                               Left:=Missing.Value,
                                               Top:=Missing.Value,
                                               HelpFile:=Missing.Value,
                                               HelpContextId:=Missing.Value,
                                               Type:=8)

        If TypeName(varInBx) = "Range" Then
            Try
                ' Range.Name throws when the range has no defined name, so the relative A1 address
                ' is used without a sheet name, e.g. "=B3".
                DetailFormula = "=" & CType(varInBx, Excel.Range).Name.name
            Catch ex As Exception
                DetailFormula = "=" & CType(varInBx, Excel.Range).Address(RowAbsolute:=False,
                                                                           ColumnAbsolute:=False,
                                                                           ReferenceStyle:=Excel.XlReferenceStyle.xlA1,
                                                                           External:=Missing.Value,
                                                                           RelativeTo:=Missing.Value)

            End Try

            SetDetailValueFromRange(varInBx)

        End If
    End Sub

    ''' <summary>
    ''' A focused radio means a user click, which drops the formula for the plain choice. Checked
    ''' fires only when a radio becomes checked, so clicking the checked one keeps the formula.
    ''' </summary>
    Private Sub rb_Checked(sender As Object, e As RoutedEventArgs) Handles rb_No.Checked, rb_Yes.Checked

        ' Don't "reset" the formula when IsLoaded and we assign an initial value.
        If CType(sender, RadioButton).IsFocused Then
            DetailFormula = Nothing
        End If

    End Sub

End Class
