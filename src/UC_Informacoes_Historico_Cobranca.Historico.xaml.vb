' Shows the history of one View_Financeiro_Cobranca_Passos record. A summary is first generated
' through Controlador_Cobranca. A history screen that shares that controller is then opened with
' an animation, and any failure is reported in a dialog.
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Partial Public Class UC_Informacoes_Historico_Cobranca

    Public Async Sub Exibir_Informacoes(Cobranca As View_Financeiro_Cobranca_Passos)
        Try
            ' The single record is wrapped in a one-element array for the summary call.
            Await Controlador_Cobranca.Gera_Resumo_Contas_Selecionadas({Cobranca})

            Dim Tela_Historico As New UC_Informacoes_Historico_Cobranca_Historico(B_Voltar, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Raiz, Controlador_Cobranca)

            'Animação
            Call S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Historico, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

        Catch ex As Exception
            Dim Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Informacoes)(Me, Nothing)
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Exportar_Excel, Nothing, "", Windows.TextAlignment.Center, False, True, False)
            Return
        End Try
    End Sub

End Class
