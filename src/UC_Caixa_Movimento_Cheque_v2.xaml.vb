' Drives the cheque tab of the cash movement screen: adding cash cheques, choosing cash cheques to
' withdraw, and the account, branch and cash register lookups. Every handler reaches shared state
' through the parent screen's Controlador.Controlador_Aba_Cheque. Adding works on a copy of the
' parent's account list and writes it back only when the dialog closes without cancelling.
' Withdrawing opens a cheque search filtered to the parent's branch and cash register, and the
' cheques chosen there become the tab's removal lists. After each dialog the total fields are
' refreshed explicitly through their binding expressions.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class UC_Caixa_Movimento_Cheque_v2

	''' <summary>
	''' Cached parent screen, filled lazily by the Tela_Pai getter.
	''' </summary>
	Private _Tela_Pai As Tela_Caixa_Movimento_v2

	Public Property Tela_Pai As Tela_Caixa_Movimento_v2
		Get
			' The visual tree is searched only while no parent is cached. If the control is not
			' yet inside a Tela_Caixa_Movimento_v2, the getter returns Nothing and the next read
			' searches again. Only the two button handlers check for Nothing; the others assume a
			' parent exists.
			If _Tela_Pai Is Nothing Then
				_Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Caixa_Movimento_v2)(Me, Nothing)
			End If
			Return _Tela_Pai
		End Get
		Set(value As Tela_Caixa_Movimento_v2)
			_Tela_Pai = value
		End Set
	End Property

#Region "Adicionar"

	Private Sub B_Adic_Cheque_Valor_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Adic_Cheque_Valor.Click

		If Tela_Pai IsNot Nothing Then

			If Tela_Pai.Controlador.Permissoes.FIN_MOVIMENTO_CAIXA_CHEQUE_A_VISTA_AD = False Then
				Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", $"O funcionário '{Ambiente.Usuario_Atual.Instancia.Apelido}' não tem permissão para adicionar cheques à vista.", Botao_Direito:=B_Adic_Cheque_Valor)
				Exit Sub
			End If

			Tela_Pai.DChecker.Forcar_Carregar()

			' The dialog's controller gets a new collection built from the parent's list. Edits
			' made in the dialog therefore stay out of the parent until the close handler copies
			' them back.
			Dim Controlador As New Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2(Pagar_Receber.Receber, False) With {.Tipo_Conta = Tipos_Conta.Cheque_A_Vista, .Lista_Formas_Contas = New JaltaRio_Funcoes.JaltaRio.Async.AsyncObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)(Tela_Pai.Controlador.Controlador_Aba_Cheque.Controlador_Recebimento_Pagamento_Cheque.Lista_Formas_Contas)}

			Dim Adicionar_Dialogo As New Tela_Caixa_Movimento_Adicionar_Cheque_v2(Controlador, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, False, Tela_Pai.Menu_Pai)
			' The handler is attached before the dialog is shown so it runs on close. It copies
			' the list back only when Cancelou is False. The Valor_Adicionar notification and both
			' total refreshes run even on cancel.
			AddHandler Adicionar_Dialogo.Fechou_Tela, Sub(Cancelou As Boolean)
																									If Cancelou = False Then
																										Tela_Pai.Controlador.Controlador_Aba_Cheque.Controlador_Recebimento_Pagamento_Cheque.Lista_Formas_Contas = New JaltaRio_Funcoes.JaltaRio.Async.AsyncObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)(Controlador.Lista_Formas_Contas)
																									End If

																									Dim Controlador_Pai As Classe_Caixa_Movimento_v2.Controlador_Aba_Cheque = Tela_Pai.Controlador.Controlador_Aba_Cheque

																									Controlador_Pai.Envia_Propriedade_Alterada("Valor_Adicionar")

																									Dim Valor_Total_Adicionado As JaltaRioTextBlockNumerico = Tela_Pai.Valor_Total_Adicionado
																									' UpdateTarget makes the total field read its bound
																									' source again, so the totals shown match the
																									' replaced list.
																									Dim Binding_Total_Adicionado As System.Windows.Data.BindingExpression = Valor_Total_Adicionado.GetBindingExpression(JaltaRioTextBlockNumerico.ValorProperty)
																									Binding_Total_Adicionado.UpdateTarget()

																									Dim Valor_Total_Retirado As JaltaRioTextBlockNumerico = Tela_Pai.Valor_Total_Retirado
																									Dim Binding_Total_Retirado As System.Windows.Data.BindingExpression = Valor_Total_Retirado.GetBindingExpression(JaltaRioTextBlockNumerico.ValorProperty)
																									Binding_Total_Retirado.UpdateTarget()

																									B_Adic_Cheque_Valor.Focus()

																								End Sub
			' Data_Inicial comes from the server date via MSSQL_GetDate and is set before the
			' dialog is displayed.
			Controlador.Data_Inicial = Tela_Pai.Controlador.MSSQL_GetDate()
			Modulo_Animacoes.Exibir_Tela(CType(Adicionar_Dialogo, FrameworkElement), Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)

		End If

	End Sub

#End Region

#Region "Retirar"


#Region " Cheque à vista"


	''' <summary>
	''' WithEvents field for the cheque search screen. Each withdraw click assigns a new instance,
	''' so the Handles clauses below follow the latest screen.
	''' </summary>
	Private WithEvents _Tela_Pesquisar_Cheques As Tela_Financeiro_Minha_Lista_Busca_Cheques

	''' <summary>
	''' Both removal lists receive separate collections built from the same selection. Only the
	''' withdrawn total is refreshed here.
	''' </summary>
	Private Sub _Tela_Pesquisar_Cheques_Entidades_Selecionadas(ByVal Parcelas As IEnumerable(Of IFinanceiro_Contas)) Handles _Tela_Pesquisar_Cheques.Entidades_Selecionadas

		Tela_Pai.Controlador.Controlador_Aba_Cheque.Parcelas_Remover = JaltaRio_Funcoes.Observable.ToObservableCollection(Of IFinanceiro_Contas)(Parcelas)

		Tela_Pai.Controlador.Controlador_Aba_Cheque.Parcelas_Remover_Detalhes = JaltaRio_Funcoes.Observable.ToObservableCollection(Of IFinanceiro_Contas)(Parcelas)
		Tela_Pai.Valor_Total_Retirado.GetBindingExpression(JaltaRioTextBlockNumerico.ValorProperty).UpdateTarget()

	End Sub

	Private Sub B_Ret_Cheque_Valor_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Ret_Cheque_Valor.Click

		If Tela_Pai IsNot Nothing Then

			If Tela_Pai.Controlador.Permissoes.FIN_MOVIMENTO_CAIXA_CHEQUE_A_VISTA_RM = False Then
				Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", $"O funcionário '{Ambiente.Usuario_Atual.Instancia.Apelido}' não tem permissão para retirar cheques à vista.", Botao_Direito:=B_Ret_Cheque_Valor)
				Exit Sub
			End If

			Tela_Pai.DChecker.Forcar_Carregar()

			' A fresh search controller for receivable cheques whose origin is the cash cheque
			' screen.
			Dim Controlador As New Classe_Financeiro_Contas_v2(Pagar_Receber.Receber, Enumerador.Financeiro.Tela_De_Origem.Caixa_Cheques)

			' The filter's branch and cash register are copied from the parent screen.
			' Desabilita_Buscas is raised around each assignment and then lowered again.
			Controlador.Pesquisa_Filtro.Detalhe_Filial.Desabilita_Buscas = True
			Controlador.Pesquisa_Filtro.Detalhe_Filial.Valor_Salvar = Tela_Pai.Controlador.Detalhe_Filial.Valor_Salvar
			Controlador.Pesquisa_Filtro.Detalhe_Filial.Desabilita_Buscas = False

			Controlador.Pesquisa_Filtro.Check_Caixa = True
			Controlador.Pesquisa_Filtro.Detalhe_Caixa.Desabilita_Buscas = True
			Controlador.Pesquisa_Filtro.Detalhe_Caixa.Valor_Salvar = Tela_Pai.Controlador.Detalhe_Caixa.Valor_Salvar
			Controlador.Pesquisa_Filtro.Detalhe_Caixa.Desabilita_Buscas = False

			_Tela_Pesquisar_Cheques = New Tela_Financeiro_Minha_Lista_Busca_Cheques_Caixa(Controlador, Tela_Financeiro_Minha_Lista_Busca_Cheques.Tipo_Tela_Busca_Cheque.Cheque_A_Vista) With {.Mostrar_Todas_Filiais_Caixas = False}

			' Cheques already chosen in an earlier withdrawal are preloaded, so reopening the
			' search keeps that selection.
			_Tela_Pesquisar_Cheques.Controlador.Minha_Lista.AddRange(Tela_Pai.Controlador.Controlador_Aba_Cheque.Parcelas_Remover_Detalhes)

			' Mostra_Esconde_Minha_Lista(False) is called only when the preloaded list is
			' non-empty.
			If _Tela_Pesquisar_Cheques.Controlador.Minha_Lista.Count > 0 Then
				_Tela_Pesquisar_Cheques.Mostra_Esconde_Minha_Lista(False)
			End If

			Modulo_Animacoes.Exibir_Tela(CType(_Tela_Pesquisar_Cheques, FrameworkElement), Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)

		End If

	End Sub

	Private Sub Conta_Aba_Cheque_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Conta_Aba_Cheque.Clicou_Lupa
		' Opens the bank account search, seeded with the field's current text, and runs the first
		' search automatically.
		Tela_Pai.Controlador.Controlador_Aba_Cheque.Detalhe_Conta_Bancaria.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Contas Bancárias - Busca", Consolidado_Cheque, Nothing, Conta_Aba_Cheque.Text, Nothing, Nothing, Nothing, "", {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Conta_Aba_Cheque, Pesquisa_Inicial_Auto:=True)
	End Sub

#End Region


	Private Sub Filial_Aba_Cheque_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Filial_Aba_Cheque.Clicou_Lupa
		' Opens the branch search the same way, seeded with the branch field's text.
		Tela_Pai.Controlador.Controlador_Aba_Cheque.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Caixa_Aba_Cheque, Nothing, Filial_Aba_Cheque.Text, Nothing, Nothing, Nothing, "", {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Filial_Aba_Cheque, Pesquisa_Inicial_Auto:=True)
	End Sub

	Private Sub Caixa_Aba_Cheque_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Caixa_Aba_Cheque.Clicou_Lupa

		' A cash register can only be looked up once a branch is chosen. Without one, the branch
		' field shows the error, a dialog repeats it, and the cash register search is not opened.
		If IsNothing(Tela_Pai.Controlador.Controlador_Aba_Cheque.Detalhe_Filial.Valor_Salvar) = True Then
			Filial_Aba_Cheque.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."

			S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Filial_Aba_Cheque.Mensagem_Erro, Botao_Direito:=Filial_Aba_Cheque)

			Exit Sub

		End If

		Tela_Pai.Controlador.Controlador_Aba_Cheque.Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Caixas - Busca", Caixa_Aba_Cheque, Selecionado_Inicial:=Caixa_Aba_Cheque.Text, Lista_Colunas:={"Nome", "Código"}, Botao_Direito:=Caixa_Aba_Cheque, Pesquisa_Inicial_Auto:=True)

	End Sub

	''' <summary>
	''' Switching the withdrawal option clears the warning and error messages on all three lookup
	''' fields, including the one set by the cash register check.
	''' </summary>
	Private Sub Combo_Opcao_Retirada_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles Combo_Opcao_Retirada.SelectionChanged
		Filial_Aba_Cheque.Mensagem_Atencao = ""
		Filial_Aba_Cheque.Mensagem_Erro = ""

		Caixa_Aba_Cheque.Mensagem_Atencao = ""
		Caixa_Aba_Cheque.Mensagem_Erro = ""

		Conta_Aba_Cheque.Mensagem_Atencao = ""
		Conta_Aba_Cheque.Mensagem_Erro = ""

	End Sub

	Private Sub _Tela_Pesquisar_Cheques_Fechou_Tela() Handles _Tela_Pesquisar_Cheques.Fechou_Tela

		' When the search closes with nothing in Lista_Selecionados, both removal lists are reset
		' to empty collections. Otherwise they keep what Entidades_Selecionadas assigned. The
		' withdrawn total is not refreshed on this path.
		If _Tela_Pesquisar_Cheques.Controlador.Lista_Selecionados.Count = 0 Then

			Tela_Pai.Controlador.Controlador_Aba_Cheque.Parcelas_Remover = New ObjectModel.ObservableCollection(Of IFinanceiro_Contas)
			Tela_Pai.Controlador.Controlador_Aba_Cheque.Parcelas_Remover_Detalhes = New ObjectModel.ObservableCollection(Of IFinanceiro_Contas)

		End If

		' Focus returns to the withdraw button whichever way the search was closed.
		B_Ret_Cheque_Valor.Focus()

	End Sub

#End Region

End Class
