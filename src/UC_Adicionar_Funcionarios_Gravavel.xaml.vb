' A WPF user control for building a list of employees: the user searches and filters employees in
' one list and moves them into or out of an "already added" list. Filter inputs (branch, active
' state, role flags) sit on the controller's Controlador_Filtro and can be saved or cleared. Moves
' between lists run inside the _Espera_Adicionados wait display, and a parent check keeps two
' moves from overlapping. A DirtyChecker on Tela_Raiz enables the save button once something
' changes. Saving raises Antes_Fechar with the controller's added-employee list.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Recursos

Public Class UC_Adicionar_Funcionarios_Gravavel

    ''' <summary>
    ''' Built in the constructor from the preselected employees and used as the DataContext, so
    ''' bindings and list operations all go through this one instance.
    ''' </summary>
    Private ReadOnly _Controlador As Classe_Adicionar_Funcionarios
    Private ReadOnly _Espera_Funcionarios As New Espera_Circular
    Private ReadOnly _Espera_Adicionados As New Espera_Circular
	
	Public Enum Fundo_Tela
		VERDE
		AZUL
	End Enum
	Public Event Antes_Fechar(ByRef e As Adicionar_Funcionarios_EventArgs)

    Public Sub New(ByVal Container As Grid,
				   ByVal Container_Desabilitar As Grid,
				   ByVal Funcionarios_Selecionados As IEnumerable(Of FuncionariosBase),
				   Optional Fundo_Tela As Fundo_Tela = Fundo_Tela.VERDE)

        ' Esta chamada é quem o designer exige.
        InitializeComponent()

        ' Runs right after InitializeComponent, so the named controls exist, and before the
        ' controller is built.
        Exibir_Tela(Me, Container, Container_Desabilitar, True, 100, 0, True, Nothing, Nothing, True, Nothing)

        _Controlador = New Classe_Adicionar_Funcionarios(Funcionarios_Selecionados)

        ' An empty text runs the first search as soon as the screen opens.
        Pesquisar_Funcionarios("")

        If Fundo_Tela = Fundo_Tela.AZUL Then
            ' TryFindResource returns Nothing for a missing key, so a blue background with no such
            ' resources just keeps the default look.
            Dim cor_r = Container.TryFindResource("Cor_Simples_Fundo_Cadastro")
            If cor_r IsNot Nothing Then
                Borda_Busca.Background = cor_r
            End If
            Dim est_r = Container.TryFindResource("Estilo_Borda_Externa_Cadastro")
            If est_r IsNot Nothing Then
                BordaExterna_Escritorio.Style = est_r
            End If
        End If

        ' DataContext is set before the checker starts on Tela_Raiz, so the checker sees controls
        ' that are already bound to the controller.
        DataContext = _Controlador
        _DChecker = New DirtyChecker()
        _DChecker.Container = Tela_Raiz
        _DChecker.Start()

        If Ambiente.Clientes.LanreTor_S Then
            ' FindResource throws if a key is missing, unlike the lookups above, so these
            ' templates must exist whenever LanreTor_S is set.
            ListBox_Funcionarios.ItemsPanel = FindResource("ItemsPanel_StackPanel")
            ListBox_Ja_Adicionados.ItemsPanel = FindResource("ItemsPanel_StackPanel")
            ListBox_Funcionarios.ItemTemplate = FindResource("Template_Funcionarios_StackPanel")
            ListBox_Ja_Adicionados.ItemTemplate = FindResource("Template_Funcionarios_StackPanel")

        End If

    End Sub
#Region "Menus"

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial_Busca.Clicou_Lupa
        _Controlador.Controlador_Filtro.Detalhe_Filiais.Selecionar(Tela_Raiz,
                                                                   Tela_Em_Si,
                                                                   "Filiais - Busca",
                                                                   TextBox_Buscar,
                                                                   Nothing,
                                                                   Filial_Busca.Text,
                                                                   Nothing,
                                                                   Nothing,
                                                                   Nothing,
                                                                   "",
                                                                   Nothing,
                                                                   Nothing,
                                                                   Nothing,
                                                                   TextBox_Buscar,
                                                                   False,
                                                                   False,
                                                                   Ambiente.Estilo_Borda_Fundo_Modulos.Escritorio,
                                                                   Nothing,
                                                                   0,
                                                                   True,
                                                                   True,
                                                                   True,
                                                                   "")
    End Sub

    ''' <summary>
    ''' Every Checked and Unchecked of the active-state and role filters, and any edit to the branch
    ''' text, restarts the search box's timer through its Reseta_7_Segundos.
    ''' </summary>
    Private Sub Reseta_7_Segundos() Handles Ativo_Ativo.Unchecked, Ativo_Ativo.Checked,
                                            Ativo_Inativo.Unchecked, Ativo_Inativo.Checked,
                                            Ativo_Todos.Unchecked, Ativo_Todos.Checked,
                                            Prop_Vendedor.Unchecked, Prop_Vendedor.Checked,
                                            Prop_Tecnico.Unchecked, Prop_Tecnico.Checked,
                                            Prop_Liberado.Unchecked, Prop_Liberado.Checked,
                                            Prop_Superusuario.Unchecked, Prop_Superusuario.Checked,
                                            Filial_Busca.TextChanged
        TextBox_Buscar.Reseta_7_Segundos()
    End Sub

    Private Sub Filial_Busca_KeyDown(sender As Object, e As KeyEventArgs) Handles Filial_Busca.KeyDown
        ' Tab moves focus to the search box and pushes the branch text to its binding source.
        ' Marking the key handled stops WPF's own Tab navigation from moving focus somewhere else.
        If e.Key = Key.Tab Then
            TextBox_Buscar.Focus()
            Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Errors from saving the filters are caught and shown in a dialog with B_Gravar as its default
    ''' button, so they never leave this handler.
    ''' </summary>
    Private Sub B_Gravar_Click() Handles B_Gravar.Click
        Try
            _Controlador.Controlador_Filtro.Gravar_Lista()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Erro",
                           "Houve o erro abaixo ao tentar gravar os filtros da tela de busca." & vbCrLf & vbCrLf & ex.Message,
                           botao_default:=B_Gravar)
        End Try
    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        _Controlador.Controlador_Filtro.Limpar_Propriedades()
    End Sub

#End Region


#Region "Incluir Funcionários"

    Private WithEvents _DChecker As DirtyChecker

    ''' <summary>
    ''' The employee save button follows the checker's dirty state: enabled while the screen has
    ''' changes, disabled when it has none.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar_Funcionarios.IsEnabled = e.Dirty
    End Sub

	Private Sub B_Gravar_Funcionarios_Click() Handles B_Gravar_Funcionarios.Click
		Gravar()
	End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar_Funcionarios.Click
        ' Escape also reaches this method, through the KeyDown handler. Disabling the button here
        ' stops a second trigger until Voltar's closing delegate enables it again.
        If Not B_Voltar_Funcionarios.IsEnabled Then Exit Sub
        B_Voltar_Funcionarios.IsEnabled = False
        Exibir_Tela(_Espera_Adicionados,
                    Grid_Conteudo, Grid_Conteudo_Desabilitar,
                    False, 100, 0, True,
                    Sub() Voltar(), Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Both branches build the event args from the controller's added list at the moment acao runs.
    ''' With a blank or space-only Nome_Guuid, acao goes to Exibir_Tela on the wait display.
    ''' Otherwise this control is hidden first and acao runs right away.
    ''' </summary>
    Public Async Sub Gravar()
        Dim args As Adicionar_Funcionarios_EventArgs
        Dim acao As Animacoes.Opacidade_CallBack = Sub()
                                                      args = New Adicionar_Funcionarios_EventArgs(_Controlador.Lista_Funcionarios_Adicionados)
                                                      RaiseEvent Antes_Fechar(args)
                                                  End Sub

        If _Controlador.Nome_Guuid.Trim = "" Then
            Exibir_Tela(_Espera_Adicionados,
                Grid_Conteudo, Grid_Conteudo_Desabilitar,
                False, , , True,
                acao)

        Else

            Ocultar_Tela(Me)
            acao()

        End If

    End Sub

	Public Sub Voltar()
        ' The delegate passed here is the only place the code shown enables B_Voltar_Funcionarios
        ' again after B_Voltar_Click disabled it.
        Ocultar_Tela(Me, 100, 0, True, Sub() B_Voltar_Funcionarios.IsEnabled = True, False, Nothing)
    End Sub

    Private Sub TextBox_Buscar_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles TextBox_Buscar.Clicou_Lupa
        ' The branch text is pushed to its source first, so the search uses the current branch
        ' filter.
        Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        Pesquisar_Funcionarios(TextBox_Buscar.Text)
	End Sub

	Private Sub TextBox_Buscar_GotFocus(sender As Object, e As RoutedEventArgs) Handles TextBox_Buscar.GotFocus
		' Focus and a mouse click on the search box both commit the branch text, so the filter is
		' current before the user types a search.
		Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub TextBox_Buscar_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles TextBox_Buscar.MouseLeftButtonDown
        Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub B_Incluir_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Incluir_Lista.Click
        ' Each move handler calls Forcar_Carregar(False) before changing the lists. The
        ' double-click handlers call it even when the click missed every item.
        _DChecker.Forcar_Carregar(False)
        Incluir_Lista()
    End Sub

    Private Sub B_Remover_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Lista.Click
        _DChecker.Forcar_Carregar(False)
        Remover_Lista()
    End Sub

    Private Sub B_Remover_Todos_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Todos_Lista.Click
        _DChecker.Forcar_Carregar(False)
        Remover_Lista(True)
    End Sub

    Private Sub ListBox_Funcionarios_MouseDoubleClickEvent(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles ListBox_Funcionarios.MouseDoubleClick
        _DChecker.Forcar_Carregar(False)
        ' The move runs only when the helper reports that the double-click landed on a list item.
        If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then
            Incluir_Lista()
        End If
    End Sub

    Private Sub ListBox_Ja_Adicionados_MouseDoubleClickEvent(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles ListBox_Ja_Adicionados.MouseDoubleClick
        _DChecker.Forcar_Carregar(False)
        If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then
            Remover_Lista()
        End If
    End Sub

    Private Sub UC_Adicionar_Funcionarios_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled is set up front and reset in Case Else, so only F2, Escape and F3 stop routing.
        ' Those three are swallowed even when their target control is disabled.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If B_Gravar_Funcionarios.IsEnabled Then
                    B_Gravar_Funcionarios_Click()
                End If

            Case Key.Escape
                If B_Voltar_Funcionarios.IsEnabled Then
                    B_Voltar_Click()
                End If

            Case Key.F3
                If TextBox_Buscar.IsEnabled Then
                    TextBox_Buscar.Focus()
                End If

            Case Else
                e.Handled = False

        End Select
    End Sub

    ''' <summary>
    ''' Closing the branch submenu commits whatever was typed in it.
    ''' </summary>
    Private Sub M_Filial_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Filial.SubmenuClosed
        Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub M_Filial_SubmenuOpened(sender As Object, e As RoutedEventArgs) Handles M_Filial.SubmenuOpened
        ' Keyboard focus is cleared and then set again, so Filial_Busca ends up with keyboard
        ' focus as well as logical focus while the submenu is open.
        Filial_Busca.Focus()
        Keyboard.Focus(Nothing)
        Keyboard.Focus(Filial_Busca)

    End Sub

    Private Async Sub Pesquisar_Funcionarios(ByVal Texto As String)
        Dim lista = _Controlador.Pesquisar_Funcionarios(Texto)
    End Sub

    Private Sub Incluir_Lista()
        ' Nothing happens without a selection. A non-null Parent on _Espera_Adicionados means a
        ' move is already showing the wait display, so this call returns instead of starting a
        ' second one.
        If ListBox_Funcionarios.SelectedItems.Count > 0 Then
            If _Espera_Adicionados.Parent IsNot Nothing Then
                Exit Sub
            End If

            Exibir_Tela(_Espera_Adicionados,
                        Grid_Conteudo, Grid_Conteudo_Desabilitar,
                        False, 100, 0, True,
                        Sub()
                            ' The selected items are copied into a new collection before the
                            ' controller changes the lists. Cast throws if any selected item is
                            ' not a FuncionariosBase.
                            Dim funcs As New ObservableCollection(Of FuncionariosBase)(ListBox_Funcionarios.SelectedItems.Cast(Of FuncionariosBase))
                            _Controlador.Incluir_Lista(funcs)
                            ' After the move the wait display is hidden and focus goes to the save
                            ' button, so F2 or Enter can save next.
                            Ocultar_Tela(_Espera_Adicionados, 100, 0, True, Sub() B_Gravar_Funcionarios.Focus(), False, Nothing)
                        End Sub, Nothing, True, Nothing)

        End If

    End Sub

    Private Sub Remover_Lista(Optional ByVal Todos As Boolean = False)
        If ListBox_Ja_Adicionados.Items.Count <= 0 Then Exit Sub
        If Not Todos Then
            If ListBox_Ja_Adicionados.SelectedItems.Count <= 0 Then Exit Sub
        End If

        If _Espera_Adicionados.Parent IsNot Nothing Then
            Exit Sub
        End If

        Exibir_Tela(_Espera_Adicionados,
                    Grid_Conteudo, Grid_Conteudo_Desabilitar,
                    False, 100, 0, True,
                    Sub()

                        _Controlador.Remover_Lista(ListBox_Ja_Adicionados.SelectedItems, Todos)
                        Ocultar_Tela(_Espera_Adicionados, , , True, Sub() B_Gravar_Funcionarios.Focus())
                    End Sub, Nothing, True, Nothing)

    End Sub

#End Region

End Class
