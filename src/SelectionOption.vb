' Holds one named option with selected and enabled flags for binding to a view. Each property
' setter stores the value in its backing field and then raises PropertyChanged with that
' property's name.
Imports System.ComponentModel

Public Class SelectionOption
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _optionName As String
    Private _isSelected As Boolean
    Private _isEnabled As Boolean

    Public Property OptionName As String
        Get
            Return _optionName
        End Get
        Set(value As String)
            _optionName = value
            ' The string must match the property name exactly or bound controls won't refresh, and
            ' the event fires even when the new value equals the old one.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("OptionName"))
        End Set
    End Property

    Public Property IsSelected As Boolean
        Get
            Return _isSelected
        End Get
        Set(value As Boolean)
            _isSelected = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("IsSelected"))
        End Set
    End Property

    Public Property IsEnabled As Boolean
        Get
            Return _isEnabled
        End Get
        Set(value As Boolean)
            _isEnabled = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("IsEnabled"))
        End Set
    End Property
End Class
