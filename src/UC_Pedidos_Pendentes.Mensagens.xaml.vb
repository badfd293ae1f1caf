' Runs Pesquisar_Pedidos through a message handler on load. On the handler's interaction request,
' it opens Pedidos.Tela_Pedidos_Venda.
Imports System.Windows
Imports S9_Classes
Public Class UC_Pedidos_Pendentes

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Handles_Mensagens.Controlador = Controlador
        Handles_Mensagens.Pesquisar_Pedidos()
    End Sub

    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Handles_Mensagens.Desconectar()
    End Sub

    WithEvents Handles_Mensagens As New Handles_Mensagens



    Private Sub Handles_Mensagens_solicita_interacao_tela(tela As Telas, e As Handles_Mensagens.Interacoes_Args) Handles Handles_Mensagens.solicita_interacao_tela
        ' e.Cod1 is passed unformatted and looked up on Numero_Pedido, and the tela argument is
        ' not checked.
        Acao_Interacao_Tela.Abrir_Manutencao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Controlador, "Pedidos.Tela_Pedidos_Venda", "Pedido", e.Cod1, "Numero_Pedido", False, Nothing)
    End Sub

End Class
