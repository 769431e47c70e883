' Provides a WPF user control, bound to itself, that shows the value and formula of an Excel range
' and offers chart names as selectable assets. The constructor first gathers the name of each
' chart object on each worksheet of wbEvrinix, then sets the details from the starting range; that
' order matters because the DetailValue setter checks each value against the gathered names. A
' button lets the user pick another range, another opens Excel's Selection Pane, and ReturnDetail
' yields the stored formula when present, otherwise the value.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports Microsoft.Office.Interop
Class uc_Detail_ImageFromChart
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler _
                                    Implements INotifyPropertyChanged.PropertyChanged

    Public Property list_Assets As New List(Of String)
    Private _DetailValue As String
    Public Property DetailValue As String
        Get
            Return _DetailValue
        End Get
        Set(value As String)
            _DetailValue = value
            ' Notification is raised only when the value matches a gathered chart name; a value
            ' such as 42 that names no chart clears the combo box selection instead and leaves
            ' bound elements unnotified.
            If list_Assets.Contains(value) Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("DetailValue"))
            Else
                cb_RegisteredAssets.SelectedIndex = -1
            End If

        End Set
    End Property
    ''' <summary>
    ''' A range of A1:B2 has Count 4, so it gets the placeholder, as does a single error cell; the
    ''' placeholder then fails the chart-name check in the setter.
    ''' </summary>
    Private Sub SetDetailValue(R As Excel.Range)
        Dim c As Integer = R.Count
        Select Case True
            Case c > 1
                DetailValue = "<Formula errors OK if batch.>"
            Case c = 1
                If Global_Assets.ThisApplication.WorksheetFunction.IsError(R) Then
                    DetailValue = "<Formula errors OK if batch.>"
                Else
                    DetailValue = R.Value
                End If
        End Select
    End Sub

    Private _DetailFormula As String
    Public Property DetailFormula As String
        Get
            ' A Nothing formula is displayed as placeholder text while the backing field stays
            ' Nothing.
            Return If(_DetailFormula IsNot Nothing, _DetailFormula, "<No formula.>")
        End Get
        Set(value As String)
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
    ''' <summary>
    ''' Prefers the range's defined name; when reading it fails, builds a sheet-qualified absolute
    ''' reference such as ='Sheet1'!$A$1.
    ''' </summary>
    Private Sub SetDetailFormula_FromInput(input As Excel.Range)
        Try
            DetailFormula = "=" & input.Name.name
        Catch ex As Exception
            DetailFormula = "='" & input.Parent.Name & "'!" & input.Address(,, Excel.XlReferenceStyle.xlA1)
        End Try
    End Sub
    ''' <summary>
    ''' Checks the backing field so a missing formula falls back to the value instead of the
    ''' placeholder text.
    ''' </summary>
    Public ReadOnly Property ReturnDetail
        Get
            If _DetailFormula IsNot Nothing Then
                Return DetailFormula
            Else
                Return DetailValue
            End If
        End Get
    End Property


    Sub New(rngDetail As Excel.Range)

        ' This call is required by the designer.
        InitializeComponent()
        Me.DataContext = Me

        For Each wks As Excel.Worksheet In wbEvrinix.Worksheets
            ' A chart name that appears on two sheets is added once per occurrence.
            For Each oChart As Excel.ChartObject In wks.ChartObjects
                list_Assets.Add(oChart.Name)
            Next
        Next
        SetDetailValue(rngDetail)
        SetDetailFormula_FromDetail(rngDetail)

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btn_CellRef_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btn_CellRef.Click
        Dim answer
        ' Type 8 makes the input box return a Range; a cancelled prompt returns a non-Range value,
        ' which the TypeOf test ignores.
        answer = ThisApplication.InputBox("Select a range.  Or press F3 to insert a Name.",
                                          "Range Reference",
                                          Type:=8)
        If TypeOf (answer) Is Excel.Range Then
            SetDetailValue(answer)
            SetDetailFormula_FromInput(answer)
        End If

    End Sub

    Private Sub btn_OpenSelectionPane_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btn_OpenSelectionPane.Click
        ' Runs Excel's built-in Selection Pane command, where chart objects are listed by name.
        ThisApplication.CommandBars.ExecuteMso("SelectionPane")
    End Sub

    Private Sub cb_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb_RegisteredAssets.SelectionChanged
        ' Only a change made with keyboard focus inside the combo box clears the formula, so
        ' ReturnDetail then yields DetailValue.
        If Me.cb_RegisteredAssets.IsKeyboardFocusWithin Then
            Me.DetailFormula = Nothing
        End If
    End Sub
End Class
