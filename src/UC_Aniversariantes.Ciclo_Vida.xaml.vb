' Starts Pesquisar_Aniversariantes_Contatos in a message handler on load and disconnects it on
' unload.
Imports System.Windows
Imports S9_Classes
Public Class UC_Aniversariantes

    WithEvents Handles_Mensagens As New Handles_Mensagens

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Controlador is copied on each load, before the search starts.
        Handles_Mensagens.Controlador = Controlador
        Handles_Mensagens.Pesquisar_Aniversariantes_Contatos()
    End Sub

    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Handles_Mensagens.Desconectar()
    End Sub


End Class
