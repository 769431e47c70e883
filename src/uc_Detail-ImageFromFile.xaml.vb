' A WPF user control that lets the user give a detail either as a literal value, as an Excel range
' reference, or as a file path picked from a dialog that filters for image files. The constructor
' seeds DetailValue and DetailFormula from a starting range. Both properties raise PropertyChanged
' so the bound XAML refreshes. Picking a range sets both the value and a formula reference, while
' browsing for a file or typing by hand clears the formula. ReturnDetail gives the formula when
' one is stored and the value otherwise.
Imports System.ComponentModel
Imports Microsoft.Office.Interop
Imports System.Windows
Public Class uc_Detail_ImageFromFile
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
        ' A multi-cell range, or a single cell holding an error, gets placeholder text instead of
        ' a value. Only a clean single cell passes its Value through.
        Select Case R.Count
            Case Is > 1
                DetailValue = "<Formula errors OK if batch.>"
            Case 1
                If Not ThisApplication.WorksheetFunction.IsError(R) Then
                    DetailValue = R.Value
                Else
                    DetailValue = "<Formula errors OK if batch.>"
                End If
        End Select
    End Sub
    Private _DetailFormula As String
    Public Property DetailFormula() As String
        Get
            ' The getter never returns Nothing, so the UI shows a placeholder. Code that needs to
            ' know whether a formula exists must test _DetailFormula instead, as ReturnDetail
            ' does.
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
        ' Reading Name throws when the range has no defined name. The fallback then builds a
        ' sheet-qualified reference such as ='Sheet1'!$A$1, which is absolute because Address
        ' defaults to absolute rows and columns.
        Try
            DetailFormula = "=" & input.Name.name
        Catch ex As Exception
            DetailFormula = "='" & input.Parent.Name & "'!" & input.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)
        End Try
    End Sub
    Public ReadOnly Property ReturnDetail As Object
        Get
            ' This checks the backing field rather than DetailFormula, because the property would
            ' return "<No formula.>" and so always look set.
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
        ' Binding to itself lets the XAML bind directly to DetailValue and DetailFormula.
        DataContext = Me
        SetDetailValue(rngDetail)
        SetDetailFormula_FromDetail(rngDetail)
    End Sub

    Private Sub btn_CellRef_Click(sender As Object, e As RoutedEventArgs) Handles btn_CellRef.Click
        Dim selection
        ' Type 8 asks Excel for a range reference. Cancelling returns False rather than a Range,
        ' which the TypeOf test filters out.
        selection = ThisApplication.InputBox(Prompt:="Select a range.  Or press F3 to insert a Name.", Title:="Range Reference", Type:=8)
        If TypeOf selection Is Excel.Range Then
            SetDetailValue(selection)
            SetDetailFormula_FromInput(selection)
        End If
    End Sub

    Private Sub tb_Input_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles tb_Input.TextChanged
        ' Only edits made while the box has focus count as manual typing. Clearing the formula
        ' then makes ReturnDetail fall back to DetailValue.
        If sender.IsFocused Then
            DetailFormula = Nothing
        End If
    End Sub

    Private Sub btn_Browse_Click(sender As Object, e As RoutedEventArgs) Handles btn_Browse.Click
        ' Show the select file dialog.
        Using fd = New Windows.Forms.OpenFileDialog()
            Dim result As Windows.Forms.DialogResult

            fd.InitialDirectory = strWBExcelRootDir()
            fd.Filter = "Image Files(*.bmp;*.jpg;*.jpeg;*.png)|*.bmp;*.jpg;*.jpeg;*.png|All files (*.*)|*.*"
            fd.FilterIndex = 1
            fd.RestoreDirectory = True

            result = fd.ShowDialog()

            If result = Windows.Forms.DialogResult.OK Then
                ' A chosen file path replaces the value, and the formula is cleared so
                ' ReturnDetail returns the path.
                Me.DetailValue = fd.FileName
                Me.DetailFormula = Nothing
            End If
        End Using
    End Sub

End Class
