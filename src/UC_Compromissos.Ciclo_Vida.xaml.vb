' Handles Unloaded with an empty body, so unloading triggers nothing here.
Imports System.Windows
Imports S9_Classes
Public Class UC_Compromissos

    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded

    End Sub


End Class
