' Forwards the Unloaded event of UC_Detalhes to its Unload_Me method.
Imports System.Windows
Imports S9_Classes
Partial Public Class UC_Detalhes

    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Me.Unload_Me()
    End Sub



End Class
