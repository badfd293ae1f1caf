' Runs Pesquisar_Telas_Sistemas_Pendentes through a message handler. On interaction requests, it
' opens Sistema.Tela_Solicitacao_Sistema for the handler's Codigo_Solicitacao.
Imports System.Windows
Imports S9_Classes
Public Class UC_Telas_Sistemas

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Handles_Mensagens.Controlador = Controlador
        Handles_Mensagens.Pesquisar_Telas_Sistemas_Pendentes()
    End Sub

    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Handles_Mensagens.Desconectar()
    End Sub

    WithEvents Handles_Mensagens As New Handles_Mensagens

    Private Sub Handles_Mensagens_solicita_interacao_tela(tela As Telas, e As Handles_Mensagens.Interacoes_Args) Handles Handles_Mensagens.solicita_interacao_tela
        ' Unlike the other screens that call Abrir_Manutencao, this one passes True as the eighth
        ' argument. The tela and e arguments are ignored.
        Acao_Interacao_Tela.Abrir_Manutencao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Controlador, "Sistema.Tela_Solicitacao_Sistema", "Solicitacao_Sistema", Handles_Mensagens.Codigo_Solicitacao, "CODIGO", True, Nothing)
    End Sub


End Class
