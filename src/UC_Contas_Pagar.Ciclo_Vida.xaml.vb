' Unloaded calls Unload, whose body is empty, so nothing is released.
Imports System.Windows
Public Class UC_Contas_Pagar

    Private Sub MeSender_Frame_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Unload()
    End Sub

    Sub Unload()

    End Sub


End Class
