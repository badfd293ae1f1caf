' Routes the Unloaded event to Unload_Me, which has an empty body.
Imports System.Windows
Partial Public Class Tela_Link_Financeiro_Contas

    Private Sub MeSender_Frame_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Unload_Me()
    End Sub

    Public Sub Unload_Me()

    End Sub


End Class
