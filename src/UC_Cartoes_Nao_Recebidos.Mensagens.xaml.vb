' Runs Pesquisar_Cartoes_Nao_Recebidos through a message handler on load and disconnects it on
' unload. When the handler requests interaction, it opens Financeiro.UC_Manutencao_Titulo.
Imports System.Windows
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Cartoes_Nao_Recebidos

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Handles_Mensagens.Controlador = Controlador
        Handles_Mensagens.Pesquisar_Cartoes_Nao_Recebidos()
    End Sub

    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Handles_Mensagens.Desconectar()
    End Sub

    WithEvents Handles_Mensagens As New Handles_Mensagens


    Private Sub Handles_Mensagens_solicita_interacao_tela(tela As Telas, e As Handles_Mensagens.Interacoes_Args) Handles Handles_Mensagens.solicita_interacao_tela
        ' Both arguments are ignored. The record key always comes from
        ' Handles_Mensagens.Contagem_Transacao, matched on CODIGO.
        Acao_Interacao_Tela.Abrir_Manutencao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Controlador, "Financeiro.UC_Manutencao_Titulo", "Titulo", Handles_Mensagens.Contagem_Transacao, "CODIGO", False, Nothing)
    End Sub


End Class
