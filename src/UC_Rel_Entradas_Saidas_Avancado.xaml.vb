' Drives the advanced filter tab, where the cash register field depends on a branch chosen on the
' parent screen's general tab. The search button opens a lookup filtered to that branch, and
' typing is blocked while no branch is set. Both failures flag the branch field, show a warning,
' then bring the menu back to it. The help button keeps at most one popup open.
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Funcoes

Public Class UC_Rel_Entradas_Saidas_Avancado

	Dim _Tela_Pai As Tela_Rel_Entradas_Saidas

	Property Tela_Pai As Tela_Rel_Entradas_Saidas

		Get

			' Resolved on first use from the visual ancestors and then cached, unless the setter
			' supplied it earlier.
			If _Tela_Pai Is Nothing Then
				_Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Entradas_Saidas)(Me, Nothing)
			End If

			Return _Tela_Pai

		End Get
		Set(value As Tela_Rel_Entradas_Saidas)

			_Tela_Pai = value

		End Set
	End Property

	Private Sub Text_Caixa_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Caixa.Clicou_Lupa

		If Tela_Pai.Controlador.Detalhe_Filial.Valor_Chave > 0 Then
			' Copied to a local so the filter lambda compares each register's branch against this
			' fixed value.
			Dim Filial_This As Integer = Tela_Pai.Controlador.Detalhe_Filial.Valor_Salvar
			Tela_Pai.Controlador.Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Caixas - Busca", Text_Caixa, Nothing, Text_Caixa.Text, Filtro:=Function(A) A.Ordem_Filial = Filial_This, Margem_Tela:=New Thickness(200, 70, 200, 70))
		Else
			Dim Mensagem_De_Erro = "O campo 'Filial' deve ser preenchido."
			Tela_Pai.Geral.UserControl.Text_Filial.Mensagem_Erro = Mensagem_De_Erro
			Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Mensagem_De_Erro, Estilo:=S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Depois_Fechar:=Sub() Tela_Pai.Slider_Menu.Seleciona_UserControl(Tela_Pai.Geral.UserControl, Tela_Pai.Geral.UserControl.Text_Filial))
		End If

	End Sub

	Private Sub B_Ajuda_Nome_Cliente_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Nome_Cliente.Click

		' Static keeps the popup across clicks, so a second click while it is still open does
		' nothing.
		Static Ajuda_Nome_Cliente As Ajuda_Rel_Entradas_Saidas_Avancado

		If Ajuda_Nome_Cliente Is Nothing OrElse Ajuda_Nome_Cliente.Situacao = JaltaRioPopup_Situacao.Fechada Then
			Ajuda_Nome_Cliente = New Ajuda_Rel_Entradas_Saidas_Avancado
			Ajuda_Nome_Cliente.Mostrar(Me, B_Ajuda_Nome_Cliente)
		End If

	End Sub

	Private Sub Text_Caixa_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Text_Caixa.PreviewTextInput

		If Tela_Pai.Controlador.Detalhe_Filial.Valor_Salvar Is Nothing OrElse Tela_Pai.Controlador.Detalhe_Filial.Valor_Salvar = 0 Then
			Dim Mensagem_De_Erro = "O campo 'Filial' deve ser preenchido."
			Tela_Pai.Geral.UserControl.Text_Filial.Mensagem_Erro = Mensagem_De_Erro
			Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Mensagem_De_Erro, Estilo:=S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Depois_Fechar:=Sub() Tela_Pai.Slider_Menu.Seleciona_UserControl(Tela_Pai.Geral.UserControl, Tela_Pai.Geral.UserControl.Text_Filial))
			' Marking the event handled discards the typed character, so no text reaches the
			' field.
			e.Handled = True
		End If

	End Sub

End Class
