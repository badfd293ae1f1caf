Imports System.Windows
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes

Partial Public Class UC_Contas_Receber_Lancamento_Cobranca_Info
	Inherits System.Windows.Controls.UserControl

	Private Async Sub Atualizar_Passos_Cobranca_Click(sender As Object, e As RoutedEventArgs)
		' Nothing happens at all when Botao_Selecionado is "Não"; no dialog is shown.
		If (Botao_Selecionado = "Não") Then Exit Sub

		Try

			'Verifica se os dados da cobrança estão atualizados com do arquivo retorno.
			Dim _Atualizar_Cobranca As Boolean = False


			If (_Atualizar_Cobranca) Then
				Await Tela_Pai.Controlador.Importar_Informacoes_Cobranca()

				Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Os passos dessa cobrança foram atualizados com sucesso!",,,,, Tamanhos_Dialogo_Modal.Medio,, Atualizar_Passos_Cobranca)
			Else
				Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Os passos de cobrança dessa conta já estão atualizados.",,,,, Tamanhos_Dialogo_Modal.Medio,, Atualizar_Passos_Cobranca)
			End If

		Catch ex As Exception
			' Errors are caught here and shown as a message, because an exception escaping an
			' Async Sub cannot be caught by whoever raised the click.
			Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message,,,,, Tamanhos_Dialogo_Modal.Medio,, Atualizar_Passos_Cobranca)
		End Try
	End Sub


	Private Async Sub Editar_Historico_Cobranca_Click(Passo As View_Financeiro_Cobranca_Passos)
		' Both loads are awaited before the history control is created with the same Cobranca
		' object.
		Await Tela_Pai.Controlador.Cobranca.Carrega_Historicos_Conta(Passo.Ordem_Conta)
		' The summary is built from this single step, passed as a one-element array.
		Await Tela_Pai.Controlador.Cobranca.Gera_Resumo_Contas_Selecionadas({Passo})

		Dim _Historico As New UC_Informacoes_Historico_Cobranca_Historico(Tela_Pai.B_Gravar, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Tela_Pai.Controlador.Cobranca)

		Modulo_Animacoes.Exibir_Tela(_Historico, Tela_Pai.Tela_Raiz, Tela_Em_Si_Info_Cobranca)

	End Sub


End Class
