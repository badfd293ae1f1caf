' Runs Pesquisar_Produtos_Sem_Estoque through a message handler on load and disconnects it on
' unload. Its interaction requests are not handled here.
Imports System.Windows
Imports S9_Classes
Public Class UC_Produtos_Sem_Estoque

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Handles_Mensagens.Controlador = Controlador
        Handles_Mensagens.Pesquisar_Produtos_Sem_Estoque()
    End Sub

    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Handles_Mensagens.Desconectar()
    End Sub

    WithEvents Handles_Mensagens As New Handles_Mensagens



End Class
