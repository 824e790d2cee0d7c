' Holds a single IsPercent flag for data binding: each set raises PropertyChanged so bound
' controls re-read it, while both IDataErrorInfo getters return Nothing, so bindings see no
' validation error.
Imports System.ComponentModel

Public Class MainView
    Implements INotifyPropertyChanged, IDataErrorInfo
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Starts True, so the first button click on MainPage turns it to False.
    ''' </summary>
    Private _IsPercent As Boolean = True

    Public Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        If Not PropertyChangedEvent Is Nothing Then
            RaiseEvent PropertyChanged(Me, e)
        End If
    End Sub

    Public Property IsPercent As Boolean
        Set(value As Boolean)
            _IsPercent = value
            ' Raised on every set, even when the value does not change, so bindings refresh each
            ' time.
            OnPropertyChanged(New PropertyChangedEventArgs("IsPercent"))

        End Set
        Get
            Return _IsPercent
        End Get
    End Property

    Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
        Get
        End Get
    End Property

    Public ReadOnly Property Item(columnName As String) As String Implements IDataErrorInfo.Item
        Get
        End Get
    End Property
End Class
