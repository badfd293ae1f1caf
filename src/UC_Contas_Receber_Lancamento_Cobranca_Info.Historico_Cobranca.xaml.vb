' Opens the collection history for one step: it loads that account's histories, builds a summary
' from the step, then shows the history panel.
Imports System.Windows
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes

Partial Public Class UC_Contas_Receber_Lancamento_Cobranca_Info
	Inherits System.Windows.Controls.UserControl


	Private Async Sub Editar_Historico_Cobranca_Click(Passo As View_Financeiro_Cobranca_Passos)
		Try
			Await Tela_Pai.Controlador.Cobranca.Carrega_Historicos_Conta(Passo.Ordem_Conta)
		Catch ex As Exception
			Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si_Info_Cobranca, "Atenção", ex.Message)
			Exit Sub
		End Try
		' The single step is wrapped in a one-element array.
		Await Tela_Pai.Controlador.Cobranca.Gera_Resumo_Contas_Selecionadas({Passo})

		Dim _Historico As New UC_Informacoes_Historico_Cobranca_Historico(Tela_Pai.B_Gravar, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Tela_Pai.Controlador.Cobranca)

		Modulo_Animacoes.Exibir_Tela(_Historico, Tela_Pai.Tela_Raiz, Tela_Em_Si_Info_Cobranca)

	End Sub


End Class
