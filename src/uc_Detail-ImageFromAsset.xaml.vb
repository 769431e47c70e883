' Provides a WPF user control that shows the value and formula behind an Excel range and lets the
' user pick another range or a registered asset. The constructor fills DetailValue and
' DetailFormula from the starting range, then loads the titles of catalog entries whose class is
' "Asset" into list_Assets. The control is its own data context, so each detail setter raises
' PropertyChanged to refresh bound elements. ReturnDetail then yields the stored formula when
' there is one, otherwise the value.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Office.Interop
Imports Evrinix_Shared.EvrinixException
Class uc_Detail_ImageFromAsset
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler _
                                    Implements INotifyPropertyChanged.PropertyChanged

    Private _DetailValue As String
    Public Property DetailValue As String
        Get
            Return _DetailValue
        End Get
        Set(value As String)
            _DetailValue = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("DetailValue"))
        End Set
    End Property
    ''' <summary>
    ''' A range of A1:B2 has Count 4, so it gets the placeholder, as does a single cell holding an
    ''' error; any other single cell's Value is converted to String on assignment.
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
            ' A Nothing formula is displayed as placeholder text, but the backing field itself
            ' stays Nothing.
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
    ''' Uses the range's defined name when reading it succeeds; otherwise the catch builds a
    ''' sheet-qualified absolute reference such as ='Sheet1'!$A$1.
    ''' </summary>
    Private Sub SetDetailFormula_FromInput(input As Excel.Range)
        Try
            DetailFormula = "=" & input.Name.name
        Catch ex As Exception
            DetailFormula = "='" & input.Parent.Name & "'!" & input.Address(,, Excel.XlReferenceStyle.xlA1)
        End Try
    End Sub
    ''' <summary>
    ''' Tests the backing field rather than DetailFormula, whose getter would turn Nothing into
    ''' placeholder text and so never fall back to the value.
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
        ' Binding paths in the markup resolve against this control's own properties.
        Me.DataContext = Me


        SetDetailValue(rngDetail)
        SetDetailFormula_FromDetail(rngDetail)

        Dim catalog As New FileCatalog()

        ' Without a catalog list the constructor returns early and list_Assets stays empty.
        If catalog.List Is Nothing Then Exit Sub
        catalog.List.
            Where(Function(X) X.FClass = "Asset").
            ToList.
            ForEach(Sub(Y)
                        list_Assets.Add(Y.Title)
                    End Sub)
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btn_CellRef_Click(sender As Object, e As RoutedEventArgs) Handles btn_CellRef.Click
        Dim answer
        ' Type 8 makes the input box return a Range; cancelling returns a non-Range value, which
        ' the TypeOf test ignores, leaving the current details in place.
        answer = ThisApplication.InputBox("Select a range.  Or press F3 to insert a Name.",
                                          "Range Reference",
                                          Type:=8)
        If TypeOf (answer) Is Excel.Range Then
            SetDetailValue(answer)
            SetDetailFormula_FromInput(answer)
        End If

    End Sub


    Private Sub cb_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb_RegisteredAssets.SelectionChanged
        ' Only a change made while keyboard focus is inside the combo box clears the formula, so
        ' ReturnDetail falls back to DetailValue; changes made while focus is elsewhere keep it.
        If Me.cb_RegisteredAssets.IsKeyboardFocusWithin Then
            Me.DetailFormula = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Filled in the constructor; replacing the list through the setter raises no change
    ''' notification.
    ''' </summary>
    Dim _list_Assets As New List(Of String)
    Public Property list_Assets As List(Of String)
        Get
            Return _list_Assets
        End Get
        Set(value As List(Of String))
            _list_Assets = value
        End Set
    End Property
End Class
