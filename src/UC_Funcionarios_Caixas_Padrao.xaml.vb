' Holds the logic behind a list of employee default cash registers, where each row's
' Associacao_Caixa is filled either from a search screen or from a typed code. Both paths ask
' Controlador_Caixas_Padrao for the cash registers of the row's branch. If no entry matches, or
' the user is not a superuser and the entry is not permitted, they reset Valor_Chave to 0. Every
' handler reads Tela_Pai, so it must be set before the control raises events.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports JaltaRioControls
Imports System.Windows.Media.Animation
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class UC_Funcionarios_Caixas_Padrao


#Region " Membros "

	''' <summary>
	''' Kept between clicks so a second help popup is not opened while one is still showing.
	''' </summary>
	Private Popup_Ajuda As Ajuda_Funcionarios_Caixas_Padrao

	Private _Tela_Pai As Tela_Funcionarios
	Public Property Tela_Pai() As Tela_Funcionarios
		Get
			Return _Tela_Pai
		End Get
		Set(ByVal value As Tela_Funcionarios)
			_Tela_Pai = value
		End Set
	End Property

#End Region

#Region " Busca Cíclica de Códigos "

	Private Sub Caixa_Clicou_Lupa_1(RemetenteEvento As Object, e As Clicou_LupaEventArgs)
		Dim CampoBusca = CType(e.OriginalSource, JaltaRioTextBox)
		Tela_Pai.DChecker.Forcar_Carregar()
		Dim ViewFuncionario = CType(CampoBusca.DataContext, VIEW_Funcionarios_Caixas_Padrao)
		' The search shows only cash registers with Ordem above zero that belong to the same
		' branch as the edited row.
		Dim Tela_Busca = New Tela_Busca_Basicos(Of Caixas, Caixas)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Caixas - Busca", CType(e.OriginalSource, Control), Nothing, CType(CampoBusca, TextBox).Text,,
			 Function(C) C.Ordem > 0 And C.Ordem_Filial = ViewFuncionario.Ordem_Filial)
		AddHandler Tela_Busca.Selecionou_Entidade,
			Sub(Entidades_Selecionada As List(Of Caixas))
				Dim CaixaSelecionada = Entidades_Selecionada.FirstOrDefault
				Dim _Caixas_Permitidas As List(Of Classe_Codigo_Ordem)

				' The permitted list is fetched when the user picks an entry, not when the search
				' opens.
				_Caixas_Permitidas = Tela_Pai.Controlador.Controlador_Caixas_Padrao.Retorna_Caixas_Permitidos(Tela_Pai.Controlador.Linha.Ordem,
																									  ViewFuncionario.Ordem_Filial, False)

				' Matches on Ordem here, while the lost-focus path matches the typed number
				' against Codigo.
				Dim _Caixa_Selecionado = _Caixas_Permitidas.Where(Function(Caixa_Interno) Caixa_Interno.Ordem = CaixaSelecionada.Ordem).FirstOrDefault
				If _Caixa_Selecionado Is Nothing Then
					ViewFuncionario.Associacao_Caixa.Valor_Chave = 0
					Exit Sub
				Else
					' Superusers skip the Permitido check and may take any cash register found in
					' the list.
					If Not Tela_Pai.Controlador.Linha.Superusuario Then
						If Not _Caixa_Selecionado.Permitido Then
							Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
											"Atenção",
											"O funcionário não tem permissão para acessar o caixa " & _Caixa_Selecionado.Codigo & ".",,,, "",,, RemetenteEvento)
							ViewFuncionario.Associacao_Caixa.Valor_Chave = 0
							Exit Sub
						End If
					End If
				End If

				' Valor_Salvar, Valor_Chave and Valor_Detalhe are written only while
				' Desabilita_Buscas is True, and it is set back to False afterwards.
				ViewFuncionario.Associacao_Caixa.Desabilita_Buscas = True
				ViewFuncionario.Associacao_Caixa.Valor_Salvar = CaixaSelecionada.Ordem
				ViewFuncionario.Associacao_Caixa.Valor_Chave = CaixaSelecionada.Codigo
				ViewFuncionario.Associacao_Caixa.Valor_Detalhe = CaixaSelecionada.Nome
				ViewFuncionario.Associacao_Caixa.Desabilita_Buscas = False
				' The new text is pushed to its source, the row edit is committed, and focus moves
				' on.
				CampoBusca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
				Lista_Caixa_Padrao.CommitEdit()
				CampoBusca.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
			End Sub
	End Sub

	Private Sub Caixa_Lost_Focus(sender As Object, e As RoutedEventArgs)
		Tela_Pai.DChecker.Forcar_Carregar(True)
		Dim Campo_Caixa = CType(e.OriginalSource, JaltaRioTextBox)
		' Non-numeric text leaves the association as it is, but save is still enabled and the row
		' still committed.
		If IsNumeric(CType(Campo_Caixa, TextBox).Text) Then
			Dim Linha_Caixas = CType(Campo_Caixa.DataContext, VIEW_Funcionarios_Caixas_Padrao)
			Dim _Caixas_Permitidas As List(Of Classe_Codigo_Ordem)

			_Caixas_Permitidas = Tela_Pai.Controlador.Controlador_Caixas_Padrao.Retorna_Caixas_Permitidos(Tela_Pai.Controlador.Linha.Ordem,
																								  Linha_Caixas.Ordem_Filial, True)

			Dim _Caixa_Selecionado As Classe_Codigo_Ordem
			Dim CodigoDigitado As Integer
			' Text that passes IsNumeric but does not parse as an Integer, such as "1.5", leaves
			' CodigoDigitado at 0.
			Integer.TryParse(CType(Campo_Caixa, TextBox).Text, CodigoDigitado)
			_Caixa_Selecionado = _Caixas_Permitidas.Where(Function(Caixa_Interno) Caixa_Interno.Codigo = CodigoDigitado).FirstOrDefault
			If _Caixa_Selecionado Is Nothing Then
				Linha_Caixas.Associacao_Caixa.Valor_Chave = 0
			Else
				If Not Tela_Pai.Controlador.Linha.Superusuario Then
					If Not _Caixa_Selecionado.Permitido Then
						Linha_Caixas.Associacao_Caixa.Valor_Chave = 0
						Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
										"Atenção",
										"Este funcionário não tem permissão para acessar o caixa " & _Caixa_Selecionado.Codigo & ".",,,, "",,, sender)
					End If
				End If
			End If
		End If

		' Runs on every focus loss, whatever the validation outcome.
		Tela_Pai.B_Gravar.IsEnabled = True
		Lista_Caixa_Padrao.CommitEdit()
	End Sub

	Private Sub B_Ajuda_Caixas_Padrao_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Caixas_Padrao.MouseUp
		' A new popup is built only when none exists or the last one reports Fechado.
		If Popup_Ajuda Is Nothing OrElse Popup_Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
			Popup_Ajuda = New Ajuda_Funcionarios_Caixas_Padrao
			Popup_Ajuda.Mostrar(Me, B_Ajuda_Caixas_Padrao)
		End If
	End Sub

#End Region

End Class
