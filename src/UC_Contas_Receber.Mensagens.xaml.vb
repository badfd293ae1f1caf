' Runs Pesquisar_Contas_Receber through a message handler while the control is loaded. When the
' handler requests interaction, it opens Financeiro.UC_Manutencao_Titulo.
Imports System.Windows
Imports S9_Classes
Public Class UC_Contas_Receber

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Handles_Mensagens.Controlador = Controlador
        Handles_Mensagens.Pesquisar_Contas_Receber()
    End Sub
    Private Sub MeSender_Frame_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Handles_Mensagens.Desconectar()
    End Sub
    WithEvents Handles_Mensagens As New Handles_Mensagens



    Private Sub Handles_Mensagens_solicita_interacao_tela(tela As Telas, e As Handles_Mensagens.Interacoes_Args) Handles Handles_Mensagens.solicita_interacao_tela
        ' Ignores tela and e. The record is looked up by the handler's Contagem_Transacao on the
        ' CODIGO field.
        Acao_Interacao_Tela.Abrir_Manutencao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Controlador, "Financeiro.UC_Manutencao_Titulo", "Titulo", Handles_Mensagens.Contagem_Transacao, "CODIGO", False, Nothing)
    End Sub

End Class
