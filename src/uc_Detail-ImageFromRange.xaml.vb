' A WPF user control that lets the user give a detail either as a literal value or as an Excel
' range reference. It exposes the result through ReturnDetail, which prefers a stored formula over
' the value. The constructor fills DetailValue and DetailFormula from a starting range, and both
' properties raise PropertyChanged for the bound XAML. Selecting a range sets both properties,
' while typing by hand clears the formula.
Imports System.ComponentModel
Imports Microsoft.Office.Interop
Imports System.Windows

Public Class uc_Detail_ImageFromRange
    Implements INotifyPropertyChanged
    ' https://learn.microsoft.com/en-us/dotnet/visual-basic/developing-apps/programming/computer-resources/how-to-implement-property-changed-notification

#Region "Properties for Data Binding in Detail UCs"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private _DetailValue As String
    Public Property DetailValue() As String
        Get
            Return _DetailValue
        End Get
        Set(ByVal value As String)
            _DetailValue = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("DetailValue"))
        End Set
    End Property
    Private Sub SetDetailValue(R As Excel.Range)
        ' A range of more than one cell, or a single cell showing an error, gets placeholder text.
        ' Otherwise the single cell's Value is copied into DetailValue.
        Select Case R.Count
            Case Is > 1
                DetailValue = "<Formula errors are OK.>"
            Case 1
                If Not ThisApplication.WorksheetFunction.IsError(R) Then
                    DetailValue = R.Value
                Else
                    DetailValue = "<Formula errors are OK.>"
                End If
        End Select
    End Sub
    Private _DetailFormula As String
    Public Property DetailFormula() As String
        Get
            ' Returns placeholder text instead of Nothing for display. ReturnDetail therefore
            ' tests the backing field to decide whether a formula is present.
            If _DetailFormula Is Nothing Then
                Return "<No formula.>"
            Else
                Return _DetailFormula
            End If
        End Get
        Set(ByVal value As String)
            _DetailFormula = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("DetailFormula"))
        End Set
    End Property
    Private Sub SetDetailFormula_FromDetail(R As Excel.Range)
        If R.HasFormula Then
            DetailFormula = R.Formula
        Else
            DetailFormula = Nothing
        End If
    End Sub
    Private Sub SetDetailFormula_FromInput(input As Excel.Range)
        Try
            ' A range without a defined name throws here. The catch builds a sheet-qualified A1
            ' reference instead, for example ='Data'!$B$2.
            DetailFormula = "=" & input.Name.name
        Catch ex As Exception
            DetailFormula = "='" & input.Parent.Name & "'!" & input.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)
        End Try
    End Sub
    Public ReadOnly Property ReturnDetail As Object
        Get
            If _DetailFormula IsNot Nothing Then
                Return DetailFormula
            Else
                Return DetailValue
            End If
        End Get
    End Property
#End Region

    Public Sub New(rngDetail As Excel.Range)
        InitializeComponent()
        ' Lets the XAML bindings resolve against this control's own properties.
        DataContext = Me
        SetDetailValue(rngDetail)
        SetDetailFormula_FromDetail(rngDetail)
    End Sub

    Private Sub btn_CellRef_Click(sender As Object, e As RoutedEventArgs) Handles btn_CellRef.Click
        Dim selection
        ' Type 8 makes Excel return a Range. Cancel yields False, so the TypeOf test skips the
        ' update.
        selection = ThisApplication.InputBox(Prompt:="Select a range.  Or press F3 to insert a Name.", Title:="Range Reference", Type:=8)
        If TypeOf selection Is Excel.Range Then
            SetDetailValue(selection)
            SetDetailFormula_FromInput(selection)
        End If
    End Sub

    Private Sub tb_Input_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles tb_Input.TextChanged
        ' Manual typing while the box has focus drops any formula, so ReturnDetail returns the
        ' typed value.
        If tb_Input.IsFocused Then
            DetailFormula = Nothing
        End If
    End Sub

End Class
