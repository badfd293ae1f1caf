' Unloaded forwards to Unload_Me, whose body is empty.
Imports System.Windows
Public Class UC_Retirar_Do_Protesto

    Private Sub MeSender_Frame_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Unload_Me()
    End Sub

    Public Sub Unload_Me()

    End Sub

End Class
