' A dockable WPF screen that maintains mailing-list rows: it loads pages of records through a
' controller that is also its DataContext, and lets the user edit, save, delete and export them
' and move between pages. Searches, page moves and saves first show a circular wait control. The
' controller's Pesquisa_Concluida event removes that control on the dispatcher, and its removal
' callback updates the page label, the paging buttons and focus. After a deletion the grid is
' searched again and a row near the old position is reselected. When the current branch has
' logging enabled, searches, saves and deletions are logged.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports S9_Funcoes
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls

Public Class Tela_MalaDireta_Manutencao
	Inherits JaltaRioTela_Acoplavel

	Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.MalaDireta

	'Instancia da Classe_MalaDireta_Manutencao para realizar a comunicação com o bando de dados.
	Private WithEvents _Controlador As Classe_MalaDireta_Manutencao
	''' <summary>
	''' Creates the controller on first access. The constructor reads this property to set the
	''' DataContext, so the WithEvents field is assigned and its events are wired before the screen
	''' loads.
	''' </summary>
	Public ReadOnly Property Controlador As Classe_MalaDireta_Manutencao
		Get
			If _Controlador Is Nothing Then _Controlador = New Classe_MalaDireta_Manutencao
			Return _Controlador
		End Get
	End Property


	'Classe responsável pela espera circular.
	Private _Espera_Circular As Espera_Circular

	Sub New()

		' Esta chamada é exigida pelo designer.
		InitializeComponent()

		' Adicione qualquer inicialização após a chamada InitializeComponent().

		Me.DataContext = Controlador

	End Sub

	''' <summary>
	''' Cria o controle de espera circular e exibe-o na tela.
	''' Utilizado quando o usuário salva ou faz alguma pesquisa.
	''' Geralmente quando a tela está "travada".
	''' </summary>
	Public Sub Insere_Espera_Circular_Pesquisa()
		' A new control replaces the field on each call, and the field keeps only the latest one,
		' so each insert is meant to be matched by one removal.
		_Espera_Circular = New Espera_Circular
		Exibir_Tela(_Espera_Circular, Tela_Raiz, Tela_Em_Si)
	End Sub

	''' <summary>
	''' Remove o controle de espera circular da tela.
	''' </summary>
	''' <param name="Callback">Função callback.</param>
	Public Sub Remove_Espera_Circular_Pesquisa(Optional Callback As Animacoes.Opacidade_CallBack = Nothing)
		' The callback is passed on to Ocultar_Tela. Callers put work there that should follow the
		' hiding, such as the paging updates or an error dialog.
		Ocultar_Tela(_Espera_Circular, , , , Callback)
		_Espera_Circular = Nothing
	End Sub

	Private Sub B_Apagar_Linhas_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Linhas.Click

		Dim Dialogo As Dialogo

		' Verifica se algum registro da grid está selecionado
		If DataGrid_MalaDireta.SelectedItems.Count = 0 Then
			'Manda mensagem ao usuário informando que é necessário Selecionar algum item para ser removido
			Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Remover", "Selecione ao menos uma linha para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Med, Nothing, B_Apagar_Linhas)
		Else

			' "Não" is passed as the default button, so a hasty confirm does not delete.
			Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Remover", "Deseja realmente remover do banco de dados a(s) linha(s) selecionada(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Med, Nothing, B_Apagar_Linhas)
			' The handler runs when the dialog is concluded. Choosing "Não" leaves the rows
			' untouched. If the grid ends up empty, focus goes back to B_Refresh instead of the
			' delete button.
			AddHandler Dialogo.Dialogo_Concluido, Sub(D As Dialogo, Args As Dialogo_Concluido_EventArgs)
													  If D.Botao_Selecionado = "Não" Then Exit Sub

													  Apagar_Linhas()

													  If DataGrid_MalaDireta.Items.Count = 0 Then
														  D.Retorno_Foco = B_Refresh
													  End If
												  End Sub

		End If

	End Sub

	'Comandos ao apertar de alguma tecla no componente
	Private Sub Tela_MalaDireta_Manutencao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
		' Every key is marked handled up front. Only the Else branch releases keys this screen
		' does not use.
		e.Handled = True
		Select Case e.Key
			Case Key.F1
				Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

			Case Key.F2
				' Focus leaves the cell being edited first, so its value is committed before saving.
				B_Gravar.Focus()
				Gravar_Alteracoes()

			Case Key.F7
				' F7 and F8 follow the enabled state of the page buttons, so the keyboard cannot
				' move past the pages the buttons allow.
				If Botao_Volta_Pagina.IsEnabled Then
					Botao_Volta_Pagina_Click()
				End If

			Case Key.F8
				If Botao_Avanca_Pagina.IsEnabled Then
					Botao_Avanca_Pagina_Click()
				End If

			Case Key.Escape
				Botoes_Controle_Tela.Fechar()

			Case Else
				e.Handled = False
		End Select
	End Sub

	Private Sub Tela_MalaDireta_Manutencao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		' The Static flag survives repeated Loaded events, which WPF raises whenever the control
		' re-enters the visual tree. Only the first load starts a search.
		Static _MyViewCarregou As Boolean

		If _MyViewCarregou Then : Exit Sub
		Else : _MyViewCarregou = True
		End If

		Atualizar_Grid()

		B_Refresh.Focus()

	End Sub

	Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
		e.Handled = True
		' The control updates are queued through Dispatcher.BeginInvoke, while the log below runs
		' straight away in this handler.
		Dispatcher.BeginInvoke(New UiCallback(Sub()

													Remove_Espera_Circular_Pesquisa(Sub()
																						' An empty list collapses the paging panel and moves
																						' focus to refresh. Otherwise, on page 3 the label
																						' reads "Página 3", Back is enabled because 3 > 1,
																						' and Next is enabled unless the controller reports
																						' the last page.
																						If Controlador.Lista.Count > 0 Then
																							L_Num_Pagina.Text = "Página " & Controlador.Pagina_Atual
																							Botao_Volta_Pagina.IsEnabled = Controlador.Pagina_Atual > 1
																							Botao_Avanca_Pagina.IsEnabled = Not _Controlador.Ultima_Pagina
																							Botao_Volta_Pagina.IsEnabled = _Controlador.Pagina_Atual > 1

																							' When neither direction is available, as with a
																							' single page of results, the whole paging panel is
																							' collapsed.
																							If Botao_Volta_Pagina.IsEnabled Or Botao_Avanca_Pagina.IsEnabled Then
																								Modulo_Visibilidade.SetVisibilidade_Atual(StackPanel_Botoes_Paginas, Visibility.Visible)
																							Else
																								Modulo_Visibilidade.SetVisibilidade_Atual(StackPanel_Botoes_Paginas, Visibility.Collapsed)
																							End If

																							If Botao_Volta_Pagina.IsEnabled Or Botao_Avanca_Pagina.IsEnabled Then
																								L_Num_Pagina.Visibility = Visibility.Visible
																								Botao_Volta_Pagina.Visibility = Visibility.Visible
																								Botao_Avanca_Pagina.Visibility = Visibility.Visible
																							Else
																								L_Num_Pagina.Visibility = Visibility.Hidden
																								Botao_Volta_Pagina.Visibility = Visibility.Hidden
																								Botao_Avanca_Pagina.Visibility = Visibility.Hidden
																							End If

																							B_Apagar_Linhas.Focus()
																						Else
																							Modulo_Visibilidade.SetVisibilidade_Atual(StackPanel_Botoes_Paginas, Visibility.Collapsed)
																							B_Refresh.Focus()
																						End If
																					End Sub)

												End Sub))

		'Grava o log
		If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
			' The count logged is the size of the controller's list when the event is raised.
			Grava_Log("Atualizou os registros", Funcoes_Util_Dados.Tipo_Log.Pesquisar, "Registros Encontrados: " & Controlador.Lista.Count)
		End If
	End Sub

	Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
		Gravar_Alteracoes()
	End Sub

	Private Sub B_Refresh_Click(sender As Object, e As RoutedEventArgs) Handles B_Refresh.Click
		Atualizar_Grid()

	End Sub

	''' <summary>
	''' This handler takes no parameters, so the F8 key can call it directly, just as F7 calls the
	''' back handler.
	''' </summary>
	Private Sub Botao_Avanca_Pagina_Click() Handles Botao_Avanca_Pagina.Click
		Insere_Espera_Circular_Pesquisa()
		Controlador.Proxima_Pagina(False)
	End Sub

	Private Sub Botao_Volta_Pagina_Click() Handles Botao_Volta_Pagina.Click
		Insere_Espera_Circular_Pesquisa()
		Controlador.Pagina_Anterior()
	End Sub

	'Exportar Conteúdo do grid em formato excel
	Private Sub B_Exportar_Excel_Click(sender As Object, e As RoutedEventArgs) Handles B_Exportar_Excel.Click

		Dim Caminho_Selecionado As String = ""
		Dim Dialogo_Salvar_Arquivo As New Forms.SaveFileDialog

		Dialogo_Salvar_Arquivo.InitialDirectory = Ambiente.Sistema.StartUpPath
		' The suggested name carries the page being shown. For example, page 2 gives "Mala Direta
		' Página 2.xls" in the startup folder.
		Dialogo_Salvar_Arquivo.FileName = Ambiente.Sistema.StartUpPath & "\Mala Direta Página " & Controlador.Pagina_Atual & ".xls"
		Dialogo_Salvar_Arquivo.Filter = "XLS (*.xls) | *.xls"

		' Cancelling the dialog or leaving the name empty exports nothing.
		If Dialogo_Salvar_Arquivo.ShowDialog() = Forms.DialogResult.OK AndAlso Not String.IsNullOrEmpty(Dialogo_Salvar_Arquivo.FileName) Then
			Caminho_Selecionado = Dialogo_Salvar_Arquivo.FileName

			Try
				DataGrid_MalaDireta.Exportar(JaltaRioDataGrid.Formato_Exportacao.Excel, Caminho_Selecionado)

			Catch ex As Exception
				'Mostra Mensagem ao usuário com o erro
				Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Med, Nothing, B_Exportar_Excel)
			End Try

		End If

	End Sub

	Private Sub Atualizar_Grid()
		Insere_Espera_Circular_Pesquisa()
		Controlador.Pesquisar(False)
	End Sub

	''' <summary>Saves the rows edited in the grid; a failure is shown and the edits stay on the screen.</summary>
	Private Sub Gravar_Alteracoes()
		' On failure the wait control is removed first, and the error dialog opens in the removal
		' callback. The log and the final removal run only after a successful save.
		Insere_Espera_Circular_Pesquisa()
		Try
			' Commits any pending cell edit into its bound item, so the controller saves the
			' edited values.
			DataGrid_MalaDireta.CommitEdit()
			Controlador.Gravar_Lista()
		Catch ex As Exception
			Remove_Espera_Circular_Pesquisa(Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Med, Nothing, B_Gravar))
			Exit Sub
		End Try
		If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
			Grava_Log("Gravou / Alterou um registro", Funcoes_Util_Dados.Tipo_Log.Alterar, "Registros Gravados: " & Controlador.Lista.Count)
		End If
		Remove_Espera_Circular_Pesquisa()
	End Sub

	Private Sub Apagar_Linhas()
		Dim DependencyObj As DependencyObject
		Dim i As Integer

		' The selection is copied before anything else, because the refresh below replaces the
		' grid's items.
		Dim Lista_Excluir As New List(Of View_Mala_Direta_Manutencao)(DataGrid_MalaDireta.SelectedItems.Cast(Of View_Mala_Direta_Manutencao))

		' The first selected row's index sets where selection lands after the refresh. For
		' example, index 3 gives i = 3, and Items(2) is selected. An index of 0, or a row with no
		' generated container, gives i = 1, so the first row is selected.
		DependencyObj = DataGrid_MalaDireta.ItemContainerGenerator.ContainerFromItem(DataGrid_MalaDireta.SelectedItems(0))
		i = 0
		If Not DependencyObj Is Nothing Then
			i = DataGrid_MalaDireta.ItemContainerGenerator.IndexFromContainer(DependencyObj)
		End If
		If i = 0 Then i = 1

		Controlador.Excluir_Registros(Lista_Excluir)

		Atualizar_Grid()

		' Selection is restored only if the refreshed grid still has at least i rows.
		If i <= DataGrid_MalaDireta.Items.Count Then
			DataGrid_MalaDireta.SelectedItem = DataGrid_MalaDireta.Items(i - 1)
			DataGrid_MalaDireta.UpdateLayout()
			DataGrid_MalaDireta.ScrollIntoView(DataGrid_MalaDireta.SelectedItem)
		End If

		' Deletions are always written to this log. Grava_Log below adds a second entry only when
		' branch logging is enabled.
		S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Venda, S9_Classe_Dados.Util.Log.[Enum].Telas.MalaDireta, S9_Classe_Dados.Util.Log.[Enum].Acao_BASICO.Excluir, "Removeu " & Lista_Excluir.Count & " registro(s)")

		If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
			Grava_Log("Removeu " & Lista_Excluir.Count & " registro(s)", Funcoes_Util_Dados.Tipo_Log.Excluir, "")
		End If

	End Sub

	''' <summary>
	''' Grava um novo Log com base no parâmetro "Descrição"
	''' </summary>
	''' <param name="Descricao">Descrição do log a ser gravado</param>
	Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Funcoes_Util_Dados.Tipo_Log, Optional Buscados As String = "")
		' An empty Buscados logs the name of the current row instead (the grid's lists hold no current row).
		Dim Linha = If(Controlador.Linha, New View_Mala_Direta_Manutencao)
		' When the controller has no current row, a new empty view supplies Ordem and Nome. A
		' non-empty Buscados is logged in place of the row name.
		Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Venda, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Normal, Descricao, Linha.Ordem, 0, If(Buscados = "", Linha.Nome, Buscados), Ambiente.Filial_Atual.Instancia.Ordem)
	End Sub

End Class
