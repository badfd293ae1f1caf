' Runs Pesquisar_Contatos_Alheios_Pendentes through a message handler. On an interaction request,
' it opens either Pedidos.Tela_Pedidos_Venda or Cadastros.UC_Ficha_Cadastral_Cliente, depending on
' the requested Telas value.
Imports System.Windows
Imports S9_Classes
Imports S9_Classe_Dados
Public Class UC_Contatos_Pendentes

    WithEvents Handles_Mensagens As New Handles_Mensagens

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Handles_Mensagens.Controlador = Controlador
        Handles_Mensagens.Pesquisar_Contatos_Alheios_Pendentes()
    End Sub

    Private Sub MeSender_Frame_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Handles_Mensagens.Desconectar()
    End Sub


    Private Sub Handles_Mensagens_solicita_interacao_tela(tela As Telas, e As Handles_Mensagens.Interacoes_Args) Handles Handles_Mensagens.solicita_interacao_tela
        ' Only ESC_PEDIDOS and ESC_CLIENTES are handled, and any other Telas value opens nothing.
        Select Case tela
            Case Telas.ESC_PEDIDOS
                Dim Pedido As Movimento = Nothing
                ' e.Cod1 is passed through Formato_Para_Digitos with 9 here and 7 for clients. It
                ' is then looked up on Numero_Pedido or Codigo respectively.
                Acao_Interacao_Tela.Abrir_Manutencao(Tela_Raiz, Tela_Em_Si, Controlador, "Pedidos.Tela_Pedidos_Venda", "Pedido", S9_Funcoes.Funcoes.Formato_Para_Digitos(e.Cod1, 9), "Numero_Pedido", False, Pedido)
            Case Telas.ESC_CLIENTES
                Dim Cliente As Cli_For = Nothing
                Acao_Interacao_Tela.Abrir_Manutencao(Tela_Raiz, Tela_Em_Si, Controlador, "Cadastros.UC_Ficha_Cadastral_Cliente", "Cliente", S9_Funcoes.Funcoes.Formato_Para_Digitos(e.Cod1, 7), "Codigo", False, Cliente)

        End Select
    End Sub

End Class
