' Shows one detail taken from an Excel range in a WPF control that binds to itself, holding both a
' display value and an optional formula. The constructor collects every ListObject name in
' wbEvrinix for a combo box list, then fills DetailValue and DetailFormula from the starting
' range. The reference button replaces both from a range the user picks, and typing in the input
' clears the formula. ReturnDetail gives back the formula while one is held, and the value
' otherwise.
Imports Microsoft.Office.Core
Imports System.ComponentModel
Imports Microsoft.Office.Interop.Excel

Public Class uc_Detail_Table : Inherits System.Windows.Controls.UserControl : Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raised by both setters so that bound controls refresh.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged


    ''' <summary>
    ''' Filled once in the constructor. A plain List does not announce later additions to bindings.
    ''' </summary>
    Property list_Tables As New List(Of String)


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
    ''' A multi-cell range, or a single cell holding an error, gets placeholder text instead of a
    ''' value. Any count that is neither above nor equal to one leaves DetailValue as it was.
    ''' </summary>
    Private Sub SetDetailValue(ByVal R As Range)
        Select Case R.Count
            Case Is > 1
                DetailValue = "<Formula errors are OK.>"
            Case 1
                If ThisApplication.WorksheetFunction.IsError(R) Then
                    DetailValue = "<Formula errors are OK.>"
                Else
                    DetailValue = R.Value
                End If
            Case Else
                Exit Sub
        End Select

    End Sub


    Private _DetailFormula As String
    Public Property DetailFormula As String
        Get
            ' The field keeps Nothing to mean "no formula", while the getter shows placeholder
            ' text, so ReturnDetail has to test the field to tell the two cases apart.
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
    ''' <summary>
    ''' A named range gives "=" plus its name, for example "=Rates". For a range with no defined
    ''' name, input.Name throws, and the catch builds a sheet-qualified absolute reference such as
    ''' "='Sheet1'!$A$1:$B$2".
    ''' </summary>
    Private Sub SetDetailFormula_FromInput(ByVal input As Range)

        'Allow for the below to be table-listobject-refs.
        Try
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
            ' Reads the field rather than the property, because the property getter never yields
            ' Nothing.
            If _DetailFormula IsNot Nothing Then
                Return DetailFormula
            Else
                Return DetailValue
            End If
        End Get
    End Property


    Public Sub New(ByVal rngDetail As Range)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Me

        'Get datasource for combobox: All workbook ListObjects/Tables.
        For Each ws As Worksheet In wbEvrinix.Worksheets
            For Each lo As ListObject In ws.ListObjects
                list_Tables.Add(lo.Name)
            Next
        Next

        SetDetailValue(rngDetail)                                    'This sets DetailValue.
        SetDetailFormula_FromDetail(rngDetail) 'This may set DetailFormula, depending.


    End Sub

    Private Sub btn_CellRef_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btn_CellRef.Click
        ' With Type 8, Excel's InputBox returns a Range, or False if the user cancels. The TypeOf
        ' check below therefore drops a cancel without changing anything.
        Dim rngInput As Object = ThisApplication.inputbox( _
        prompt:="Select a range.  Or press F3 to insert a Name.", _
        title:="Range Reference", _
        Type:=8)

        If TypeOf rngInput Is Range Then
            SetDetailValue(rngInput)
            SetDetailFormula_FromInput(rngInput)
        End If
    End Sub

    Private Sub cb_Input_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        ' Clears only while keyboard focus is inside the sender, so text set by code leaves the
        ' formula in place. Once cleared, ReturnDetail falls back to DetailValue.
        If sender.IsKeyboardFocusWithin Then DetailFormula = Nothing
    End Sub

End Class
