' Stand-in for Telerik's radio button, which can't be had here.
Imports System.Windows

Namespace Global.Telerik.Windows.Controls

    Public Class RadRadioButton
        Inherits FrameworkElement
        Public Property Content As Object
        Public Property IsChecked As Boolean?
        Public Event Click(sender As Object, e As RoutedEventArgs)

        ' A click checks it, as a radio button does, then raises Click.
        Friend Sub OnClick()
            IsChecked = True
            RaiseEvent Click(Me, New RoutedEventArgs())
        End Sub

        Public Overrides Function ToString() As String
            Return MyBase.ToString() & If(IsChecked, " (o) ", " ( ) ") & Content.ToString()
        End Function
    End Class

End Namespace
