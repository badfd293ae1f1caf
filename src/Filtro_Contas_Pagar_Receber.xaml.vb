' Handles the events of a panel on the accounts payable/receivable entry screen. Each magnifier
' click opens a lookup for branch, cash register, bank account, customer or supplier, level-3
' chart account, card or bank, and each lookup goes through a detail object on the parent screen's
' controller. Every handler reaches that controller through Tela_Pai, which is found by walking up
' the visual tree, so the panel must sit inside an AccountEntryScreen. The supplier and level-3
' account registration screens fill the same detail fields a lookup would when they save, and the
' supplier screen is shown over a shared wait overlay. The boleto menu items generate slips
' through Abrir_Boleto, which reports back through callbacks, and then either print the slips or
' pass them to an e-mail screen.
Imports S9_Classes
Imports S9_Funcoes
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports System.Windows.Input
Imports System.Windows

Public Class ContasPagarReceberLancamentoGeral


#Region "Variáveis de Controle de Tela"
    ''' <summary>
    ''' Shared wait overlay. B_Fornecedor_Click shows it, and the close and save handlers of both
    ''' registration screens hide it after hiding their own screen. The boleto menu handlers declare
    ''' a local with the same name, so they never use this field.
    ''' </summary>
    Dim _Espera_Circular As New Espera_Circular

    ''' <summary>
    ''' Created on first use in B_Fornecedor_Click and reused after that. WithEvents routes its
    ''' Fechou_Tela and Gravou_Cli_For events to the handlers in the Fornecedor region.
    ''' </summary>
    Dim WithEvents _Cad_Fornecedor As Tela_Cli_For
   ''' <summary>
   ''' Rebuilt on every customer lookup by Prepara_Fornecedor_Cliente. Because the field is
   ''' WithEvents, reassigning it moves the Terminou_Pesquisa handler to the new instance. The
   ''' Alterou_Template lambda is added to each new instance separately.
   ''' </summary>
   Dim WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

   ''' <summary>
   ''' Unlike _Cad_Fornecedor, this is replaced by a new instance on every B_Plano_3 click.
   ''' WithEvents keeps Gravou_Plano3 and Fechou_Tela wired to the latest instance.
   ''' </summary>
   Dim WithEvents _Cad_Plano3 As PlanoContasNivel3Tela
    Dim WithEvents _Cad_Conta_Bancaria As Tela_Contas_Bancarias

#End Region

#Region "Eventos de Tela"

   ''' <summary>
   ''' Looked up lazily because the ancestor can only be found once this control is in the visual
   ''' tree, and the result is cached in _telaPai. If no AccountEntryScreen ancestor exists, the
   ''' walk repeats on the next access, and callers that read Controlador fail with a
   ''' NullReferenceException.
   ''' </summary>
   Private ReadOnly Property Tela_Pai As AccountEntryScreen
      Get
         If _telaPai Is Nothing Then
            _telaPai = Arvore_Visual.Localiza_Visual_Parent(Of AccountEntryScreen)(Me, Nothing)
         End If
         Return _telaPai
      End Get
   End Property
   Private _telaPai As AccountEntryScreen

   ''' <summary>
   ''' Busca , Pai 
   ''' </summary>
	Private Sub Filial_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Filial.Clicou_Lupa
		' The current Filial text seeds the search. Caixa_Clicou_Lupa refuses to open while
		' Detalhe_Filial.Valor_Salvar is 0, and Cartao_Busca_Clicou_Lupa refuses while it is 0 or
		' Nothing, so a branch must be chosen here before either of those lookups will open.
		Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Cliente, Nothing, Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
		               New Thickness(200, 70, 200, 70), Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
	End Sub

   ''' <summary>
   ''' Busca , Filial
   ''' </summary>
	Private Sub Caixa_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Caixa.Clicou_Lupa
		Dim _Codigo_Filial As Integer
		If Not String.IsNullOrEmpty(Filial.Text) AndAlso Integer.TryParse(Filial.Text, _Codigo_Filial) Then
			' Empty or non-numeric text sets key 0. The check below reads
			' Valor_Salvar, not the key just assigned.
			Tela_Pai.Controlador.Detalhe_Filial.Valor_Chave = _Codigo_Filial
		Else
			Tela_Pai.Controlador.Detalhe_Filial.Valor_Chave = 0
		End If

		' When no branch is set, the error text goes on Filial and the dialog's closing action
		' focuses Filial, so the cash-register lookup never opens without a branch.
		If Tela_Pai.Controlador.Detalhe_Filial.Valor_Salvar = 0 Then

			Filial.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."
			Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção",
							  "O campo 'Filial' deve ser preenchido.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing,
							  Sub() Filial.Focus(), "", TextAlignment.Center, False, True, False)
		Else
			Tela_Pai.Controlador.Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Caixas - Busca", Caixa_Nome, Nothing,
																																		Caixa.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
																																		New Thickness(200, 70, 200, 70), Caixa, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
		End If
	End Sub

   ''' <summary>
   ''' Busca
   ''' </summary>
	Private Sub Conta_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Conta_Busca.Clicou_Lupa
		Tela_Pai.Controlador.Detalhe_Conta_Bancaria.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Contas Bancárias - Busca", Nosso_Numero, Nothing,
		               Conta_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
		               New Thickness(200, 70, 200, 70), Conta_Busca, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
	End Sub

   ''' <summary>
   ''' Busca, Pai
	''' </summary>
   Private Sub Cliente_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Cliente.Clicou_Lupa
      ' The last argument selects supplier or customer mode. Receber gives False and Pagar gives
      ' True. Any other Tipo_RecPag value also gives False, because the IIf's third branch
      ' compares the value with Pagar.
      Prepara_Fornecedor_Cliente(Plano3, Cliente.Text, Cliente, IIf(Tela_Pai.Controlador.Tipo_RecPag.Equals(Pagar_Receber.Receber), False, Tela_Pai.Controlador.Tipo_RecPag = Pagar_Receber.Pagar))
   End Sub
	''' <summary>
	''' Busca, Pai 
	''' </summary>
	Private Sub Plano3_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Plano3.Clicou_Lupa
		Tela_Pai.Controlador.Detalhe_Plano_Contas3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Descricao, Nothing,
																																	Plano3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
																																	New Thickness(200, 70, 200, 70), Plano3, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
	End Sub

#End Region

#Region "Funções e Rotinas"


	''' <summary>
	''' Builds a new search screen for every lookup, titled "Fornecedores - Busca" or "Clientes -
	''' Busca" according to the Fornecedor flag, with three layouts to choose from. The
	''' Classe_Cli_For title reads Tipo_RecPag directly, so it says "Receber" only for Receber and
	''' "Pagar" for every other value.
	''' </summary>
	Private Sub Prepara_Fornecedor_Cliente(Retorno_Foco As Control, Texto_Inicial As String, Retorno_Foco_Cancelamento As Control, Optional Fornecedor As Boolean = True)
		_Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(IIf(Fornecedor, "Fornecedores", "Clientes") & " - Busca",
																																		New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome",
																																		New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.WPF,
																																		New Classe_Cli_For(False, True, "Lançamento de Contas a " & If(Tela_Pai.Controlador.Tipo_RecPag.Equals(Pagar_Receber.Receber), "Receber", "Pagar")),
																																		Nothing, Nothing, "", Nothing)

     ' Any template switch turns photo search on, whichever layout is picked. The lambda reads the
     ' field when the event fires, so it always acts on the instance the field holds at that
     ' moment.
     AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub() _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True

      ' The starting layout sets the initial photo search: only "Busca_Completa_CliFor" turns it
      ' on, and the simple and medium layouts start with it off.
      _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

      ' The search screen is at least as large as this panel's rendered size. Before layout has
      ' run, ActualHeight and ActualWidth are 0, which sets no minimum.
      _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
      _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth

      _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Retorno_Foco, Texto_Inicial, New Thickness(30, 25, 30, 25), Retorno_Foco_Cancelamento, False, Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)

	End Sub

	''' <summary>
	''' A cancelled search leaves the current customer or supplier unchanged. DirectCast assumes the
	''' selected Cli_For_Movimento is a Cli_For and throws InvalidCastException otherwise.
	''' </summary>
	Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa

		If Cancelado Then Exit Sub

		' The three values are written between Desabilita_Buscas True and False.
		' _Cad_Fornecedor_Gravou_Cli_For uses the same bracket, so both paths leave the detail in
		' the same state, with searches enabled again at the end.
		Tela_Pai.Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
		Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Chave = DirectCast(Entidade_Selecionada, Cli_For).Codigo
		Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Salvar = DirectCast(Entidade_Selecionada, Cli_For).Ordem
		Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Detalhe = DirectCast(Entidade_Selecionada, Cli_For).Nome
		Tela_Pai.Controlador.Detalhe_Cli_For.Desabilita_Buscas = False

	End Sub

	''' <summary>
	''' Busca, Filial, Administradora
	''' (Filial de busca: filial da parcela)
	''' </summary>
	Private Sub Cartao_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cartao_Busca.Clicou_Lupa
		Dim _Filial_Aux As Integer
		' Unlike Caixa_Clicou_Lupa, this reads the branch from the controller's Valor_Salvar
		' rather than from the Filial text, and treats both Nothing and 0 as missing. OrElse tests
		' Nothing first, so the comparison with 0 never sees a null.
		If Tela_Pai.Controlador.Detalhe_Filial.Valor_Salvar Is Nothing OrElse Tela_Pai.Controlador.Detalhe_Filial.Valor_Salvar = 0 Then

			'    VERIFICA FILIAL SELECIONADA
			'-----------------------------------------------------

			'--- Exibir dialogo avisando que tem que selecionar a filial ---'
			Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção",
															  "O campo 'Filial' deve ser preenchido.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
															  Filial, Nothing, "", TextAlignment.Center, False, True, False)
			Filial.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."
			Exit Sub
		End If

		' Copied into a local so the filter lambda below captures a fixed Integer. For example, a
		' branch Valor_Salvar of 3 lists only cards with Ordem_Filial 3 and Inativo False, in
		' three columns of widths 60, 180 and 180.
		_Filial_Aux = CInt(Tela_Pai.Controlador.Detalhe_Filial.Valor_Salvar)

		'    BUSCA ADMINISTRADORAS CADASTRADAS PARA A FILIAL DA PARCELA
		'-------------------------------------------------------------------
		Tela_Pai.Controlador.Detalhe_Cartao.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Cartões - Busca", Cartao_Numero, Nothing,
																									 Cartao_Busca.Text,
																									 Function(F) Not F.Inativo And F.Ordem_Filial = _Filial_Aux, Nothing,
																									 New String() {"Codigo", "Nome", "Nome_Bandeira"}, "", New String() {"Código", "Nome", "Bandeira"},
																									 New Double() {60, 180, 180},
																									 New Thickness(200, 70, 200, 70), Cartao_Busca, False, True, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
	End Sub

   ''' <summary>
   ''' Busca
   ''' </summary>
	Private Sub Banco_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Banco_Busca.Clicou_Lupa
		Tela_Pai.Controlador.Detalhe_Banco.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Bancos - Busca", Cheque_Agencia, Nothing,
																								Banco_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
																								New Thickness(200, 70, 200, 70), Banco_Busca, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
	End Sub


	Private Sub B_Fornecedor_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Fornecedor.Click

		' The wait overlay is shown first, and the registration screen is created and displayed in
		' its completion callback, so the overlay sits beneath that screen until one of the
		' Fornecedor-region handlers hides both.
		Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Pai.Tela_Raiz, Nothing, False, 50, 0, True,
		                             Sub()

		                                If _Cad_Fornecedor Is Nothing Then
		                                   _Cad_Fornecedor = New Tela_Cli_For
		                                End If

		                                _Cad_Fornecedor.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Visibility.Visible, "", False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, Tela_Pai.Menu_Pai)
		                                ' The new record's Tipo is preset to the supplier code
		                                ' only in payable mode. In receivable mode, Tipo is left
		                                ' as the registration screen sets it.
		                                If Tela_Pai.Controlador.Tipo_RecPag = Pagar_Receber.Pagar Then
		                                   _Cad_Fornecedor.Controlador_Cli_For.Linha.Tipo = CStr(Ex_Enumeradores.Ler_Codigo(Tipos_Cliente.Fornecedor)) 'esse texto deve ser do tipo definido neste campo no produto
		                                End If

		                             End Sub, Nothing, True, Nothing)
	End Sub
	Private Sub B_Ajuda_Praca_Comp_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Praca_Comp.MouseUp
		' Opens a help popup only when none exists yet or the last one is hidden, so clicks while
		' it is visible do nothing. Each reopening builds a new instance instead of showing the
		' old one.
		If _ajudaPracaComp Is Nothing OrElse _ajudaPracaComp.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Escondido Then
			_ajudaPracaComp = New Ajuda_Contas_Receber_Praca_Comp
			_ajudaPracaComp.Mostrar(Me, B_Ajuda_Praca_Comp, Nothing)
		End If
	End Sub
	Private _ajudaPracaComp As Ajuda_Contas_Receber_Praca_Comp
	Private Sub Numero_Carne_PreviewTextInput(sender As System.Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Numero_Carne.PreviewTextInput

		' Verifica_Tecla_Integer returns an empty string for text it rejects. Marking the event
		' handled drops that input before it reaches the box, so only accepted keystrokes get into
		' Numero_Carne.
		If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then e.Handled = True

	End Sub

#End Region


#Region "Fornecedor"

	''' <summary>
	''' Closing without saving hides the registration screen, and only when that hide finishes does
	''' its callback hide the wait overlay and return focus to B_Fornecedor.
	''' </summary>
	Private Sub _Cad_Fornecedor_Fechou_Tela() Handles _Cad_Fornecedor.Fechou_Tela

		Modulo_Animacoes.Ocultar_Tela(_Cad_Fornecedor, 300, 0, True,
		                              Sub()
		                                 Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False, Nothing)
		                                 B_Fornecedor.Focus()
		                              End Sub, False, Nothing)

	End Sub

	''' <summary>
	''' A saved record becomes the selected customer or supplier exactly as a lookup result would.
	''' When Cli_For is Nothing, both screens are still hidden but the selection stays as it was.
	''' Focus then moves to Plano3 rather than back to the button.
	''' </summary>
	Private Sub _Cad_Fornecedor_Gravou_Cli_For(Cli_For As Cli_For) Handles _Cad_Fornecedor.Gravou_Cli_For

		If Cli_For IsNot Nothing Then
			Tela_Pai.Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
			Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Chave = Cli_For.Codigo
			Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Salvar = Cli_For.Ordem
			Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Detalhe = Cli_For.Nome
			Tela_Pai.Controlador.Detalhe_Cli_For.Desabilita_Buscas = False
		End If

		Modulo_Animacoes.Ocultar_Tela(_Cad_Fornecedor, 300, 0, True,
		                              Sub()
		                                 Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False, Nothing)
		                                 Plano3.Focus()
		                              End Sub, False, Nothing)
	End Sub

#End Region

#Region "Planos de Contas"

	''' <summary>
	''' Shown directly, without the wait overlay that the supplier registration uses.
	''' </summary>
	Private Sub B_Plano_3_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Plano_3.Click

		'--- Exibe Tela de Cadastro de Plano3 ---'
		_Cad_Plano3 = New PlanoContasNivel3Tela(True, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, "")
		Modulo_Animacoes.Exibir_Tela(_Cad_Plano3, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

   End Sub

	''' <summary>
	''' Follows the supplier save pattern: fills Detalhe_Plano_Contas3 inside the Desabilita_Buscas
	''' bracket when a record came back, hides the screen, and moves focus on to Descricao.
	''' </summary>
	Private Sub Cad_Plano3_Gravou(Registro As Plano_Contas3) Handles _Cad_Plano3.Gravou_Plano3

		If Registro IsNot Nothing Then
			Tela_Pai.Controlador.Detalhe_Plano_Contas3.Desabilita_Buscas = True
			Tela_Pai.Controlador.Detalhe_Plano_Contas3.Valor_Chave = Registro.Codigo
			Tela_Pai.Controlador.Detalhe_Plano_Contas3.Valor_Salvar = Registro.Ordem
			Tela_Pai.Controlador.Detalhe_Plano_Contas3.Valor_Detalhe = Registro.Nome
			Tela_Pai.Controlador.Detalhe_Plano_Contas3.Desabilita_Buscas = False
		End If

		Modulo_Animacoes.Ocultar_Tela(_Cad_Plano3, 300, 0, True,
		                              Sub()
		                                 Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False, Nothing)
		                                 Descricao.Focus()
		                              End Sub, False, Nothing)

	End Sub

	''' <summary>
	''' Closing without saving sends focus to Plano3 instead of Descricao, because no account was
	''' chosen.
	''' </summary>
	Private Sub Cad_Plano3_Fechou_Tela() Handles _Cad_Plano3.Fechou_Tela

		Modulo_Animacoes.Ocultar_Tela(_Cad_Plano3, 300, 0, True,
		                              Sub()
		                                 Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False, Nothing)
		                                 Plano3.Focus()
		                              End Sub, False, Nothing)

	End Sub

#End Region

#Region "Eventos LostFocus e TextChanged"

	''' <summary>
	''' The due date is recalculated only for receivables. For payables, leaving the issue date
	''' field does not change it.
	''' </summary>
	Private Sub Data_Emissao_Lost_Focus() Handles Data_Emissao.LostFocus

		If Tela_Pai.Controlador.Tipo_RecPag.Equals(Pagar_Receber.Receber) Then
			'--- Calcula vecimento ---
			Tela_Pai.Controlador.Calcula_Vencimento()
		End If

	End Sub

	''' <summary>
	''' Also limited to receivables, but this runs on every change to the card name, not only when
	''' focus leaves the field as with the issue date.
	''' </summary>
	Private Sub Cartao_Nome_TextChanged() Handles Cartao_Nome.TextChanged

		If Tela_Pai.Controlador.Tipo_RecPag.Equals(Pagar_Receber.Receber) Then
			Tela_Pai.Controlador.Calcula_Vencimento()
		End If

	End Sub


#End Region

#Region "Repetir Conta"

	Private Sub B_Repetir_Conta_Prevista_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Repetir_Conta_Prevista.Click

		' Default focus target for the dialogs. The Campo_Incorreto branch may redirect it to
		' Conta_Prevista.
		Dim _Controle_Focus As Control = B_Repetir_Conta_Prevista

		Try

			' An exception here skips the success dialog. Campo_Incorreto must be caught before
			' the general Exception clause, because VB tests Catch clauses in order and Exception
			' would otherwise take it.
			Tela_Pai.Controlador.Gerar_Conta_Prevista()

			' Keyboard.FocusedElement is read when the dialog opens, so focus goes back to
			' whatever held it then, usually the button just clicked.
			Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "A conta para o próximo mês foi gerada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
			               Keyboard.FocusedElement, Nothing, "", TextAlignment.Center, False, True, False)

		Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto

			Dim Mensagem = ""

			' Only the "Conta Prevista" field name gets its own message and moves focus to
			' Conta_Prevista. For any other field name, the button remains the focus target.
			Select Case ex.Nome_Campo
				Case "Conta Prevista"

					Mensagem = "Para usar essa função, você deve usar uma conta marcada como 'prevista'."
					_Controle_Focus = Conta_Prevista

			End Select

			Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
			               _Controle_Focus, Nothing, "", TextAlignment.Center, False, True, False)

		Catch ex As Exception

			' Any other failure shows the exception's own message, with focus returning to the
			' button.
			Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
			               _Controle_Focus, Nothing, "", TextAlignment.Center, False, True, False)

		End Try

	End Sub

#End Region

#Region "Boleto"

	''' <summary>
	''' Three checks come before any work. The row must be Alterada or Consultada, or the dialog
	''' asks the user to find or save a slip. Tipo_Conta must equal the Boleto code.
	''' Habilita_Corporate must be on. Only after all three pass are slips generated and passed to
	''' Enviar_Boletos_Email.
	''' </summary>
	Private Sub Menu_Email_Boletos_Laser_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
		If Tela_Pai.Controlador.Situacao_Linha = Situacao_Linha.Alterada Or Tela_Pai.Controlador.Situacao_Linha = Situacao_Linha.Consultada Then
			If Tela_Pai.Controlador.Linha.Tipo_Conta = Ex_Enumeradores.Ler_Codigo(Tipos_Conta.Boleto) Then

            If Not Ambiente.Seguranca.Habilita_Corporate Then
               Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                              Tela_Pai.B_Buscar, Nothing, "", TextAlignment.Center, False, True, False)
               Exit Sub
            End If

				' A local overlay, kept apart from the shared field, so this show and hide pair is
				' separate from the one the registration screens use.
				Dim _Espera_Circular As New Espera_Circular
				Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Pai.Tela_Raiz, Tela_em_Si, True, 50, 0, True, Nothing, Nothing, True, Nothing)

				' Both callbacks go through Dispatcher.BeginInvoke because Abrir_Boleto's events
				' can fire while Gerar_Boletos runs on a thread-pool thread. On success, the
				' e-mail screen opens only after the overlay's hide finishes. On error, a dialog
				' lists the messages one per line, and an empty list only hides the overlay.
				Abrir_Boleto(Tela_Pai.Controlador.Linha.Ordem,
						 Sub(Boletos As Classe_Gera_Boletos)
							 Dispatcher.BeginInvoke(Sub()
														 Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 50, 0, True, Sub() Enviar_Boletos_Email(Boletos), False, Nothing)
													 End Sub)
						 End Sub,
						 Sub(Erros As List(Of String))
							 Dispatcher.BeginInvoke(Sub()
														 Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 50, 0, True,
																					   Sub()
																						   If Erros.Count > 0 Then
																							   Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "Ocorreram os seguintes erros:" & vbNewLine & vbNewLine & String.Join(vbNewLine, Erros),
																											  Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
																											  Menu_Imprimir, Nothing, "", TextAlignment.Center, False, True, False)
																						   End If
																					   End Sub, False, Nothing)
													 End Sub)
						 End Sub)

			Else
				Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "Essa conta não é um boleto.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
				               Menu_Imprimir, Nothing, "", TextAlignment.Center, False, True, False)
			End If
      Else
			Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "Encontre ou grave um boleto.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
			               Menu_Imprimir, Nothing, "", TextAlignment.Center, False, True, False)
      End If
   End Sub


   ''' <summary>
   ''' Loads the account's customer or supplier by Ordem_Cli_For in a short-lived context. First
   ''' throws InvalidOperationException when no row matches, before any e-mail screen is built. The
   ''' context is disposed before the entity reaches Classe_Envio_Email_Boleto.
   ''' </summary>
   Private Sub Enviar_Boletos_Email(Controlador As Classe_Gera_Boletos)
      '-- Retorno de enviar por email -- 

      Dim Cliente_Boleto As Cli_For = Nothing
      Using ctx As S9DbContext = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)

         Cliente_Boleto = (From Clientes In ctx.Set(Of Cli_For)()
                           Where Clientes.Ordem = Me.Tela_Pai.Controlador.Linha.Ordem_Cli_For
                           Select Clientes).First()
      End Using

      ' The e-mail payload pairs that customer with every slip in the generator's Lista_Boletos.
      Dim Envio_Email_Boleto = New Classe_Envio_Email_Boleto(Cliente_Boleto, Controlador.Boletos.Lista_Boletos)

      Dim uc = New UC_Enviar_Email(Of Classe_Envio_Email_Boleto)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Envio_Email_Boleto, "", Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Relatorio.Retorno_Foco)

      Modulo_Animacoes.Exibir_Tela(uc, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

   End Sub



   Private Sub Menu_Imprimir_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

		' Retorna_Menu_Clicado turns the clicked item into a key. Only "EMITE_BOLETOS_LASER" is
		' handled, and any other key shows the standard not-implemented message.
		Select Case Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)
			Case "EMITE_BOLETOS_LASER"

				' Same checks as the e-mail menu, except Habilita_Corporate, which printing does
				' not test.
				If Tela_Pai.Controlador.Situacao_Linha = Situacao_Linha.Alterada Or Tela_Pai.Controlador.Situacao_Linha = Situacao_Linha.Consultada Then
					If Tela_Pai.Controlador.Linha.Tipo_Conta = Ex_Enumeradores.Ler_Codigo(Tipos_Conta.Boleto) Then

                  Dim _Espera_Circular As New Espera_Circular
                  Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Pai.Tela_Raiz, Tela_em_Si, True, 50, 0, True, Nothing, Nothing, True, Nothing)

                  ' On success, the overlay hide starts and Abrir_Boletos runs at once, not inside
                  ' the hide callback as in the e-mail path. Acha1 then reads the current row
                  ' again by its Ordem. On error, the overlay is hidden and a dialog appears only
                  ' if the list is not empty.
                  Abrir_Boleto(Tela_Pai.Controlador.Linha.Ordem,
                     Sub(Boletos As Classe_Gera_Boletos)
                        Dispatcher.BeginInvoke(Sub()
                                                  Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 50, 0, True, Nothing, False, Nothing)
                                                  Boletos.Abrir_Boletos()
                                                  Tela_Pai.Controlador.Acha1(Tela_Pai.Controlador.Linha.Ordem, False)
                                               End Sub)
                     End Sub,
                     Sub(Erros As List(Of String))
                        Dispatcher.BeginInvoke(Sub()
                                                  Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 50, 0, True, Nothing, False, Nothing)
                                                  If Erros.Count > 0 Then
                                                     Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "Ocorreram os seguintes erros:" & vbNewLine & vbNewLine & String.Join(vbNewLine, Erros),
                                                                    Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                                                                    Menu_Imprimir, Nothing, "", TextAlignment.Center, False, True, False)
                                                  End If
                                               End Sub)
                     End Sub)

                Else
                  Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "Essa conta não é um boleto.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                                 Menu_Imprimir, Nothing, "", TextAlignment.Center, False, True, False)
               End If
            Else
               Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "Encontre ou grave um boleto.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                              Menu_Imprimir, Nothing, "", TextAlignment.Center, False, True, False)
            End If
         Case Else
				Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", Ambiente.Sistema.Mensagem_Padrao_Nao_Implementado_Piloto, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
				               Menu_Imprimir, Nothing, "", TextAlignment.Center, False, True, False)

		End Select

	End Sub

	''' <summary>
	''' Async Sub, so no caller can await it or catch its exceptions. An exception from
	''' Gerar_Boletos resumes on the UI context after the Await and is passed to Callback_Erro. Both
	''' handlers are attached before Task.Run starts, so events raised during generation reach the
	''' callbacks.
	''' </summary>
	Private Async Sub Abrir_Boleto(Conta As Integer, Callback_Sucesso As Action(Of Classe_Gera_Boletos), Callback_Erro As Action(Of List(Of String)))

		' A new generator is built on every call from the controller's Ambiente_Corrente, so the
		' handlers added below are never stacked on a shared instance.
		Dim Boletos = New Classe_Gera_Boletos(Me.Tela_Pai.Controlador.Ambiente_Corrente, False)

		Modulo_Animacoes.Exibir_Tela_Espera(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)

		' Revisou_Boleto passes its list straight to Callback_Erro, so one call can report errors
		' several times: once for each Revisou_Boleto event and once for each Try block below that
		' throws.
		AddHandler Boletos.Revisou_Boleto, Sub(Erros As List(Of String)) Callback_Erro(Erros)

		' Terminou is the only route to Callback_Sucesso; the method never calls it itself after
		' the Await.
		AddHandler Boletos.Terminou,
					  Sub()
						  Callback_Sucesso(Boletos)
					  End Sub

		Try
			Await Task.Run(Sub() Boletos.Gerar_Boletos(Conta, Enumerador.Financeiro.Tela_De_Origem.Contas_Pagar_Receber))
		Catch ex As Exception
			Callback_Erro(New List(Of String) From {ex.Message})
		End Try

		' The slip's CNAB record goes in its bank account's remittance file, which the account then shows.
		Try
			' Starts once the generation Try block has finished, on a second thread-pool task. A
			' failure is reported through Callback_Erro with the prefix "Remessa CNAB: ", which
			' sets it apart from generation errors.
			Await Task.Run(Sub() Boletos.Gravar_Remessa())
			' Reached only when Gravar_Remessa returns without throwing, so the Arquivo_Cnab
			' change notice is never sent after a failed write.
			Tela_Pai.Controlador.Envia_Propriedade_Alterada("Arquivo_Cnab")
		Catch ex As Exception
			Callback_Erro(New List(Of String) From {"Remessa CNAB: " & ex.Message})
		End Try


	End Sub

#End Region

End Class
