' Makes a new MainView the page's data context, and a button click flips that view's IsPercent
' flag.
Imports System.Windows
Imports System.Windows.Controls
Partial Public Class MainPage
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
        DataContext = New MainView()
    End Sub

    Private Sub RadButton_Click_1(sender As Object, e As RoutedEventArgs)
        TryCast(DataContext, MainView).IsPercent = Not TryCast(DataContext, MainView).IsPercent
    End Sub

End Class
