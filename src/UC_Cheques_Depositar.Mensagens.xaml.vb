' Runs Pesquisar_Cheques_Depositar through a message handler while the control is loaded. On the
' handler's interaction request, it opens Financeiro.UC_Manutencao_Talao.
Imports System.Windows
Imports S9_Classes
Public Class UC_Cheques_Depositar

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Handles_Mensagens.Controlador = Controlador
        Handles_Mensagens.Pesquisar_Cheques_Depositar()
    End Sub

    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Handles_Mensagens.Desconectar()
    End Sub

    WithEvents Handles_Mensagens As New Handles_Mensagens

    Private Sub Handles_Mensagens_solicita_interacao_tela(tela As Telas, e As Handles_Mensagens.Interacoes_Args) Handles Handles_Mensagens.solicita_interacao_tela
        ' The tela and e arguments go unused. The key is read from the handler's Codigo_Talao and
        ' matched on CODIGO.
        Acao_Interacao_Tela.Abrir_Manutencao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Controlador, "Financeiro.UC_Manutencao_Talao", "Talao", Handles_Mensagens.Codigo_Talao, "CODIGO", False, Nothing)
    End Sub


End Class
