' Searches agenda records from a dockable screen. The search box, a pick from the recent-searches
' list, the page buttons and F7/F8 all go through Pesquisar into the agenda controller, which is
' the screen's DataContext and pages 20 rows at a time. Selecting a row loads that record's
' contacts into the controller's contact list, and clearing the selection empties it. Editing
' (button, F3, double click) and creating (button, F5) open a Tela_Busca_Simples register over the
' screen, and its editor's Unloaded event reruns the search with the box's text.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Ambiente

Partial Public Class DockableScreen
	Inherits JaltaRioControls.JaltaRioTela_Acoplavel

	Private _Executando As Boolean
	Private _Tela_Sem_Registro As New Tela_Sem_Registro
	Private _Fundo_Cinza As New Espera_Cinza With {.Opacity = 0}
	Private _Controlador_Agenda As New Classe_Agenda
	''' <summary>
	''' Recent searches are kept per branch and user (their Ordem values) under the key "Agenda
	''' Busca". The object is built during field initialization, so Banco_Dados, Filial_Atual and
	''' Usuario_Atual must be set before this screen is created.
	''' </summary>
	Private _Ultimos_Acessos As New Classe_Ultimos_Acessos(Banco_Dados.Conexao_Shop9, Banco_Dados.Caminho_ArqID, Filial_Atual.Instancia.Ordem, Usuario_Atual.Instancia.Ordem, "Agenda Busca")
	Private _Tela_Agenda As New Tela_Agenda
	
#Region "Construtor"
	Public Sub New()
		Me.InitializeComponent()
		' The XAML bindings read the agenda controller, while the recent-searches list binds
		' separately to _Ultimos_Acessos.
		Me.DataContext = _Controlador_Agenda
		Lista_Ultimas_Buscas.DataContext = _Ultimos_Acessos
		_Controlador_Agenda.Qtde_Por_Pagina = 20
		' Recent searches are read only when the system is not running via internet; otherwise
		' their list stays empty.
		If Not Sistema.Instancia.Rodando_Via_Internet Then Busca_Ultimos()
	End Sub

	''' <summary>
	''' Public, so other code can refresh the contacts for a given agenda Ordem without a list
	''' selection.
	''' </summary>
	Public Sub Pesquisar_Contatos(Ordem_Agenda As Integer)
		_Controlador_Agenda.Controlador_Contatos.Pesquisar(Ordem_Agenda)
	End Sub

#End Region

	''' <summary>A new search by the text, or the next or previous page of the last one.</summary>
	Private Sub Pesquisar(Texto As String, Avancar As Boolean, Voltar As Boolean)
		' Avancar wins over Voltar when both are true. Texto is used only when neither is set,
		' which is why the page buttons pass an empty string.
		If Avancar Then
			_Controlador_Agenda.Proxima_Pagina()
		ElseIf Voltar Then
			_Controlador_Agenda.Pagina_Anterior()
		Else
			_Controlador_Agenda.Pesquisar(Texto)
		End If
	End Sub

	''' <summary>Reads the user's recent searches of this screen into their list.</summary>
	Private Sub Busca_Ultimos()
		_Ultimos_Acessos.Pesquisar()
	End Sub

#Region "Toobar"
	Private Sub Botao_Avanca_Pagina_Click() Handles Botao_Avanca_Pagina.Click
		Pesquisar("", True, False)
	End Sub

	Private Sub Botao_Volta_Pagina_Click() Handles Botao_Volta_Pagina.Click
		Pesquisar("", False, True)
	End Sub

#End Region

	Private Sub Edita_Agenda()
		' Both guards return quietly, so F3 or the edit button with nothing selected does nothing.
		If Lista_Busca_Agenda.SelectedItems.Count <= 0 Then Return
		Dim Linha As Agenda = Lista_Busca_Agenda.SelectedItem
		If Linha Is Nothing Then Return
		Abre_Cadastro(Linha).Tela_Edicao.Editar(Linha.Ordem, Usar_Ordem:=True)
	End Sub

	''' <summary>
	''' The agenda's register (Tela_Agenda) over this list, built as the agenda search builds it: configured with a
	''' search of the agenda, whose controller it edits. The list behind is disabled while it is open; when it
	''' closes the list is searched again.
	''' </summary>
	Private Function Abre_Cadastro(Registro As Agenda) As Tela_Busca_Simples(Of S9DbContext, Agenda, Agenda_Detalhes, Classe_Agenda, Tela_Agenda)
		Dim Cadastro As New Tela_Busca_Simples(Of S9DbContext, Agenda, Agenda_Detalhes, Classe_Agenda, Tela_Agenda)(Tela_Raiz, Tela_Em_Si, Registro)
		' When the editor unloads, the current text search runs again so saved or created records
		' show up. A new register is built on each call, each with its own handler.
		AddHandler Cadastro.Tela_Edicao.Unloaded, Sub() Buscar_Clicou_Lupa(Me, New RoutedEventArgs)
		Return Cadastro
	End Function

	Private Sub B_Fechar_Click(sender As Object, e As RoutedEventArgs) Handles B_Fechar.Click
		Fechar()
	End Sub

	Private Sub B_Novo_Click() Handles B_Novo.Click
		' Passing Nothing as the record opens the register straight into new-record mode.
		Abre_Cadastro(Nothing).Tela_Edicao.Novo()
	End Sub

	Private Sub Buscar_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Buscar.Clicou_Lupa
		Pesquisar(Buscar.Text, False, False)
	End Sub

	Private Sub Template_Simples_Click(sender As Object, e As RoutedEventArgs) Handles Template_Simples.Click
		Troca_Template("Simples")
	End Sub

	Private Sub Template_Medio_Click(sender As Object, e As RoutedEventArgs) Handles Template_Medio.Click
		Troca_Template("Medio")
	End Sub

	Private Sub Template_Completo_Click(sender As Object, e As RoutedEventArgs) Handles Template_Completo.Click
		Troca_Template("Completo")
	End Sub

	Private Sub Troca_Template(Nome As String)
		' FindResource throws if no resource has this key, so the names passed in must match
		' DataTemplate keys visible from this screen.
		Dim Novo_Template As DataTemplate = FindResource(Nome)
		Lista_Busca_Agenda.ItemTemplate = Novo_Template
		' Restarts the list at opacity 0 and fades it to 1, so the template swap is not abrupt.
		Opacidade.Animar_Opacidade(Lista_Busca_Agenda, 0, 1, 150, 0, Nothing, True)
	End Sub

	Private Sub B_Editar_Click() Handles B_Editar.Click
		Edita_Agenda()
	End Sub

	Private Sub Lista_Busca_Agenda_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles Lista_Busca_Agenda.MouseDoubleClick
		' Only double clicks that the helper recognizes as landing on a list item open the editor.
		If Not Verifica_Se_Clicou_ListBoxItem(e) Then Return
		Edita_Agenda()
	End Sub

	Private Sub Lista_Busca_Agenda_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Lista_Busca_Agenda.SelectionChanged
		If Lista_Busca_Agenda.SelectedItem Is Nothing Then
			_Controlador_Agenda.Controlador_Contatos.Lista.Clear()
			Return
		End If
		Dim Linha As Agenda = Lista_Busca_Agenda.SelectedItem
		If Linha Is Nothing Then Return
		Pesquisar_Contatos(Linha.Ordem)
	End Sub

	Private Sub Agenda_Busca_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
		If e.Key = Input.Key.F3 Then
			e.Handled = True
			' A key is marked handled even when its button is disabled, so the shortcut is
			' swallowed without any action.
			If B_Editar.IsEnabled Then B_Editar_Click()
		End If
		If e.Key = Input.Key.F5 Then
			e.Handled = True
			If B_Novo.IsEnabled Then B_Novo_Click()
		End If
		If e.Key = Input.Key.F8 Then
			e.Handled = True
			' The paging keys also require the button to be visible, matching what the user can
			' click.
			If Botao_Avanca_Pagina.IsEnabled And Botao_Avanca_Pagina.Visibility = Visibility.Visible Then Botao_Avanca_Pagina_Click()
		End If
		If e.Key = Input.Key.F7 Then
			e.Handled = True
			If Botao_Volta_Pagina.IsEnabled And Botao_Volta_Pagina.Visibility = Visibility.Visible Then Botao_Volta_Pagina_Click()
		End If
	End Sub

	Private Sub Lista_Ultimas_Buscas_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Lista_Ultimas_Buscas.SelectionChanged
		If Lista_Ultimas_Buscas.SelectedItems.Count <= 0 Then Return
		' AddedItems(0) is the entry just picked. Its Codigo_String becomes the box's text, so the
		' box shows what is being searched.
		Dim Ultimos_Acessos As Ultimos_Acessos = e.AddedItems(0)
		Buscar.Text = Ultimos_Acessos.Codigo_String
		Pesquisar(Buscar.Text, False, False)
	End Sub

	Private Sub B_Destacar_Click(sender As Object, e As RoutedEventArgs) Handles B_Destacar.Click
		Acoplar_Desacoplar()
	End Sub

	Private Sub B_Minimizar_Click(sender As Object, e As RoutedEventArgs) Handles B_Minimizar.Click
		Minimizar()
	End Sub

	Public Sub Remove_Nova_Agenda(Optional Buscar_Novamente As Boolean = False)
		Tela_Em_Si.IsEnabled = True
#Disable Warning BC42016 ' Conversão de "JaltaRio_Funcoes.Opacidade_CallBack" para "JaltaRio_Funcoes.Opacidade_CallBack".
		' The register's fade callback removes it and the grey backdrop from Tela_Raiz, but only
		' after that fade finishes.
		_Fundo_Cinza.Ocultar()
		_Tela_Agenda.Ocultar(, , Sub()
									Tela_Raiz.Children.Remove(_Tela_Agenda)
									Tela_Raiz.Children.Remove(_Fundo_Cinza)
									_Tela_Agenda = Nothing
									' Setting the index to -1 and then back raises
									' SelectionChanged twice. The first clears the contacts, and
									' the second reloads them for the same row, refreshing them
									' after an edit.
									Dim Indice As Integer = Lista_Busca_Agenda.SelectedIndex
									Lista_Busca_Agenda.SelectedIndex = -1
									Lista_Busca_Agenda.SelectedIndex = Indice
									Lista_Busca_Agenda.Focus()
								End Sub)
#Enable Warning BC42016 ' Conversão de "JaltaRio_Funcoes.Opacidade_CallBack" para "JaltaRio_Funcoes.Opacidade_CallBack".
		' This runs immediately, not inside the fade callback, so the new search can start before
		' the register has finished disappearing.
		If Buscar_Novamente Then Buscar_Clicou_Lupa(Me, New RoutedEventArgs)
	End Sub

#Region "Escritorio"
	Public WriteOnly Property Botao_Fechar_Visivel As Boolean
		Set(value As Boolean)
			If value Then
				B_Fechar.Visibility = Visibility.Visible
			Else
				' Hidden keeps the button's layout space, unlike Collapsed, so the rest of the
				' toolbar does not shift.
				B_Fechar.Visibility = Visibility.Hidden
			End If
		End Set
	End Property

#End Region

End Class
