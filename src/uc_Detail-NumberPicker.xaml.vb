' A numeric picker control that uses itself as binding source and starts from the integer in a
' given Excel cell.
Imports Microsoft.Office.Interop.Excel

Public Class uc_Detail_NumberPicker
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private Property _ReturnDetail As Integer
    Public Property ReturnDetail As Integer
        Get
            Return _ReturnDetail
        End Get
        Set(value As Integer)
            _ReturnDetail = value
            ' Bindings to ReturnDetail refresh through this event, because DataContext is the
            ' control itself.
            RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs("ReturnDetail"))
        End Set
    End Property
    Public Sub New(rngDetail As Range)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.DataContext = Me

        Try
            ' Non-numeric values leave ReturnDetail at 0. CInt rounds half to even, so 2.5 becomes
            ' 2. Overflow or interop errors are swallowed by the Catch.
            If IsNumeric(rngDetail.Value()) Then
                Me.ReturnDetail = CInt(rngDetail.Value())
            End If
        Catch ex As Exception

            ' Hat halt nicht geklappt
        End Try
    End Sub
End Class
