' Shows a text detail drawn from an Excel range in a self-bound WPF control, keeping a display
' value and an optional formula side by side. The constructor reads both from the starting range.
' Picking a range with the reference button replaces both, and typing in the text box drops the
' formula. ReturnDetail returns the formula while one is stored, else the value.
Imports Microsoft.Office.Core
Imports System.ComponentModel

Imports Microsoft.Office.Interop.Excel

Public Class uc_Detail_Text : Inherits System.Windows.Controls.UserControl : Implements INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private _DetailValue As String
    Public Property DetailValue As String
        Get
            Return _DetailValue
        End Get
        Set(ByVal value As String)
            _DetailValue = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("DetailValue"))

        End Set
    End Property
    ''' <summary>
    ''' Ranges of more than one cell, and single error cells, show the batch placeholder instead of
    ''' a value. For any other count, DetailValue stays unchanged.
    ''' </summary>
    Private Sub SetDetailValue(ByVal R As Range)
        Select Case R.Count
            Case Is > 1
                DetailValue = "<Formula errors OK if batch.>"
            Case 1
                If ThisApplication.WorksheetFunction.IsError(R) Then
                    DetailValue = "<Formula errors OK if batch.>"
                Else
                    DetailValue = R.Value
                End If
            Case Else
        End Select
    End Sub

    Private _DetailFormula As String
    Public Property DetailFormula As String
        Get
            ' Nothing in the field means no formula. Only the getter swaps in display text, so
            ' ReturnDetail checks the field directly.
            If _DetailFormula Is Nothing Then
                Return "<No formula.>"
            Else
                Return _DetailFormula
            End If
        End Get
        Set(ByVal value As String)
            _DetailFormula = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("DetailFormula"))

        End Set
    End Property
    Private Sub SetDetailFormula_FromDetail(ByVal R As Range)
        If R.HasFormula Then
            DetailFormula = R.Formula
        Else
            DetailFormula = Nothing
        End If
    End Sub
    Private Sub SetDetailFormula_FromInput(ByVal input As Range)

        'Allow for the below to be table-listobject-refs.
        Try
            ' Uses the range's defined name when it has one. Otherwise the Name lookup throws, and
            ' the catch writes a quoted sheet name plus an absolute address, for example
            ' "='Data'!$C$4".
            DetailFormula = "=" & input.Name.Name
        Catch ex As Exception
            DetailFormula = "='" & input.Parent.Name & "'!" & input.Address
        End Try
    End Sub
    ''' <summary>
    ''' Either the DetailValue or the DetailFormula.
    ''' </summary>
    Public ReadOnly Property ReturnDetail As Object
        Get
            ' The property getter never returns Nothing, so the field decides which detail comes
            ' back.
            If _DetailFormula IsNot Nothing Then
                Return DetailFormula
            Else
                Return DetailValue
            End If
        End Get
    End Property


    ''' <summary>
    ''' Sets DataContext before filling the properties, so their change notifications reach the
    ''' bindings.
    ''' </summary>
    Public Sub New(ByVal rngDetail As Range)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Me

        SetDetailValue(rngDetail)                                    'This sets DetailValue.
        SetDetailFormula_FromDetail(rngDetail) 'This may set DetailFormula, depending.


    End Sub

    Private Sub btn_CellRef_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btn_CellRef.Click

        ' Type 8 asks Excel for a range selection. A cancel returns False, which fails the TypeOf
        ' test and is ignored.
        Dim rngInput As Object = ThisApplication.inputbox( _
                    prompt:="Select a range.  Or press F3 to insert a Name.", _
                    title:="Range Reference", _
                    Type:=8)

        If TypeOf rngInput Is Range Then
            SetDetailValue(rngInput)
            SetDetailFormula_FromInput(rngInput)
        End If

    End Sub
    Private Sub tb_Input_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles tb_Input.TextChanged
        ' IsFocused holds only when the text box itself has focus, so programmatic text changes
        ' keep the formula. Clearing it makes ReturnDetail fall back to the typed value.
        If sender.IsFocused Then DetailFormula = Nothing
    End Sub
End Class
