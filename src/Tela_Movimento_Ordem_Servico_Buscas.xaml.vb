' Runs a WPF search screen for service orders. The filter fields and results grid bind to the
' controller passed to the constructor, and the lupa buttons open pop-up searches that write the
' chosen technician or client into Controlador_Filtro. B_Buscar shows a wait indicator and calls
' Pesquisar, and Pesquisa_Concluida later hides it and moves focus to the results. Choosing a row
' by button, Enter or double click raises Selecionou_Item, and Voltar or Escape raises
' Fechou_Tela; the host handles both events. The two Grid containers from the constructor are
' passed on to every pop-up search's Abrir_Selecao.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Funcoes

Public Class Tela_Movimento_Ordem_Servico_Buscas

    Public Event Fechou_Tela()
    ''' <summary>
    ''' Carries the grid's selected row, cast to Movimento_Ordem_Servico_Detalhe, to whoever hosts
    ''' this screen.
    ''' </summary>
    Public Event Selecionou_Item(Entidade_Selecionada As Movimento_Ordem_Servico_Detalhe)

    Dim _Container As Grid
    Dim _Container_Desabilitar As Grid
    ''' <summary>
    ''' Kept as a field so that Pesquisa_Concluida hides the same indicator instance that B_Buscar
    ''' showed.
    ''' </summary>
    Dim _Espera_Pesquisa As Espera_Circular

    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handlers below stay attached; each lupa click
    ''' replaces the instance with a new one.
    ''' </summary>
    Dim WithEvents _Pesquisa_Cli_For As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)
    Dim WithEvents _Pesquisa_Tecnico As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    Dim WithEvents _Controlador_OS As Classe_Saida_Tela_Ordem_Servico_Lancamento
    Public ReadOnly Property Controlador_OS As Classe_Saida_Tela_Ordem_Servico_Lancamento
        Get
            Return _Controlador_OS
        End Get
    End Property

    Sub New(Container As Grid, Container_Desabilitar As Grid, Controlador As Classe_Saida_Tela_Ordem_Servico_Lancamento)

        InitializeComponent()

        _Container = Container
        _Container_Desabilitar = Container_Desabilitar

        _Controlador_OS = Controlador
        ' Clears any technician or client details left in the shared filter before this screen
        ' binds to it.
        _Controlador_OS.Controlador_Filtro.Limpar_Detalhes()

        ' XAML bindings resolve against the controller, so filter fields and results read and
        ' write its state directly.
        Me.DataContext = Controlador_OS

    End Sub

    Private Sub Tecnico_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Tecnico_Busca.Clicou_Lupa

        ' The three template names are the layouts the pop-up can switch between, and the last of
        ' them is the one that shows photos.
        _Pesquisa_Tecnico = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Técnicos - Busca", New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                           "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                                                           "Nome", New Tela_Funcionarios_Busca_Filtro(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                           Ambiente.Versao_Shop.Todas, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        ' Restricts the pop-up to technicians only, excluding salespeople, and shows three records
        ' per page.
        _Pesquisa_Tecnico.Controlador.Controlador_Filtro.Tecnico = True
        _Pesquisa_Tecnico.Controlador.Controlador_Filtro.Todos_Vendedor_Tecnico = False
        _Pesquisa_Tecnico.Controlador.Controlador_Filtro.Vendedor_Tecnico = False
        _Pesquisa_Tecnico.Controlador.Controlador_Filtro.Vendedor = False
        _Pesquisa_Tecnico.Controlador.Controlador_Filtro.Registros_Pagina = 3

        AddHandler _Pesquisa_Tecnico.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Tecnico.Controlador.Pesquisar_Fotos =
            (Nome_Template = "Busca_Completa_Funcionarios")

        _Pesquisa_Tecnico.Controlador.Pesquisar_Fotos = (_Pesquisa_Tecnico.Layout_Inicial = "Busca_Completa_Funcionarios")

        ' The text already typed in Tecnico_Busca is passed as the starting search text.
        _Pesquisa_Tecnico.Abrir_Selecao(_Container, _Container_Desabilitar, Combo_Tipo_OS,
                                              CType(CType(Tecnico_Busca, JaltaRioControls.JaltaRioTextBox), System.Windows.Controls.TextBox).Text, Nothing, Tecnico_Busca, False,
                                                        True, True, True, True)

    End Sub


    Private Sub _Pesquisa_Tecnico_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Tecnico.Terminou_Pesquisa

        ' A cancelled pop-up or one with no selection leaves the current filter untouched.
        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub

        ' Desabilita_Buscas stays True while the three values are written and is set back to False
        ' only once all three are set.
        _Controlador_OS.Controlador_Filtro.Detalhe_Tecnico.Desabilita_Buscas = True

        ' Ordem is kept as the value to save, Codigo as the key and Nome as the text shown.
        _Controlador_OS.Controlador_Filtro.Detalhe_Tecnico.Valor_Salvar = Entidade_Selecionada.Ordem
        _Controlador_OS.Controlador_Filtro.Detalhe_Tecnico.Valor_Chave = Entidade_Selecionada.Codigo
        _Controlador_OS.Controlador_Filtro.Detalhe_Tecnico.Valor_Detalhe = Entidade_Selecionada.Nome

        _Controlador_OS.Controlador_Filtro.Detalhe_Tecnico.Desabilita_Buscas = False

    End Sub


    ''' <summary>
    ''' Uses PreviewKeyDown so Enter reaches this handler before the DataGrid processes the key
    ''' itself; it acts only while B_Selecionar is enabled.
    ''' </summary>
    Private Sub DataGrid_Resultados_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles DataGrid_Resultados.PreviewKeyDown

        If e.Key = Key.Enter AndAlso B_Selecionar.IsEnabled Then
            B_Selecionar_Click()
        End If

    End Sub

    Private Sub DataGrid_Resultados_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles DataGrid_Resultados.MouseDoubleClick

        ' Only proceeds when Funcoes.Verifica_Se_Clicou_Celula_Grid accepts the click.
        If Not Funcoes.Verifica_Se_Clicou_Celula_Grid(e) Then Exit Sub

        B_Selecionar_Click()

    End Sub


    Private Sub Tela_Movimento_Ordem_Servico_Lancamento_Buscas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and reset in Case Else, so only the listed keys are consumed; F2
        ' is swallowed without any action.
        e.Handled = True

        Select Case e.Key

            Case Key.F2

            Case Key.F5
                ' Each shortcut checks that its button is enabled and focuses it before running
                ' the click handler, so a disabled button blocks its key too.
                If Me.B_Limpar.IsEnabled Then
                    Me.B_Limpar.Focus()
                    B_Limpar_Click()
                End If

            Case Key.F11
                If Me.B_Buscar.IsEnabled Then
                    Me.B_Buscar.Focus()
                    B_Buscar_Click()
                End If
            Case Key.Escape
                If Me.B_Voltar.IsEnabled Then
                    Me.B_Voltar.Focus()
                    B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Tela_Movimento_Ordem_Servico_Lancamento_Buscas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Moves keyboard focus to the next focusable element once the screen has loaded.
        Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

    Private Sub B_Limpar_Click() Handles B_Limpar.Click
        _Controlador_OS.Controlador_Filtro.Limpar_Propriedades()
        ' Resets the result list with Nothing, so a cleared filter also shows no previous results.
        _Controlador_OS.Inicia_Lista_Nao_Editavel(Of Movimento_Ordem_Servico_Detalhe)(Nothing, False, False)
    End Sub

    Private Sub B_Selecionar_Click() Handles B_Selecionar.Click

        ' Without a selected row a small modal warning is shown and no event is raised.
        If DataGrid_Resultados.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Raiz_Buscas, Tela_em_Si_Busca, "Atenção", "Selecione uma OS para abrir.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Selecionar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim Selecionado As Movimento_Ordem_Servico_Detalhe

        Selecionado = CType(DataGrid_Resultados.SelectedItem, Movimento_Ordem_Servico_Detalhe)

        RaiseEvent Selecionou_Item(Selecionado)

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        RaiseEvent Fechou_Tela()

    End Sub

    Private Sub B_Buscar_Click() Handles B_Buscar.Click

        ' A new indicator is created for each search and replaces the previous field value.
        _Espera_Pesquisa = New Espera_Circular

        Modulo_Animacoes.Exibir_Tela(_Espera_Pesquisa, Tela_Raiz_Buscas, Tela_em_Si_Busca, True, 300, 0, True, Nothing, Nothing, False, Nothing)

        ' Results come back through the Pesquisa_Concluida event rather than as a return value.
        _Controlador_OS.Pesquisar("")

    End Sub

    Private Sub Cliente_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Cliente_Busca.Clicou_Lupa

        ' Built like the technician search but with the client templates and filter view, and it
        ' sets no extra filter restrictions.
        _Pesquisa_Cli_For = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                           "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                                                           "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                           Ambiente.Versao_Shop.Todas, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        AddHandler _Pesquisa_Cli_For.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos =
            (Nome_Template = "Busca_Completa_CliFor")

        _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = (_Pesquisa_Cli_For.Layout_Inicial = "Busca_Completa_CliFor")

        ' Unlike the technician search, this one passes Tecnico_Busca in the third argument.
        _Pesquisa_Cli_For.Abrir_Selecao(_Container, _Container_Desabilitar, Tecnico_Busca,
                                              CType(CType(Cliente_Busca, JaltaRioControls.JaltaRioTextBox), System.Windows.Controls.TextBox).Text, Nothing, Cliente_Busca, False,
                                                        True, True, True, True)

    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) Handles _Pesquisa_Cli_For.Terminou_Pesquisa

        ' Same pattern as the technician handler: a cancelled pop-up or one with no selection
        ' leaves the client filter unchanged.
        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub

        ' The flag stays raised while the client's Ordem, Codigo and Nome are written.
        _Controlador_OS.Controlador_Filtro.Detalhe_Cli_For.Desabilita_Buscas = True

        _Controlador_OS.Controlador_Filtro.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
        _Controlador_OS.Controlador_Filtro.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
        _Controlador_OS.Controlador_Filtro.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome

        _Controlador_OS.Controlador_Filtro.Detalhe_Cli_For.Desabilita_Buscas = False

    End Sub

    Private Sub _Controlador_OS_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador_OS.Pesquisa_Concluida

        ' Marks the completion event as handled by this screen.
        e.Handled = True

        ' BeginInvoke queues the work on this screen's Dispatcher, and the grid is focused only in
        ' the callback that runs after the hide animation ends.
        Dispatcher.BeginInvoke( _
            Sub()
                ' The wait indicator B_Buscar showed leaves first, so the orders found can be selected.
                Modulo_Animacoes.Ocultar_Tela(_Espera_Pesquisa, 300, 0, True,
                    Sub() Focus_ItemSource_DataGrid_KeyDown(e.Itemsource, e.Sender, e.Nome_do_Metodo, e.Argumentos_do_Metodo))
            End Sub)

    End Sub

    Private Sub Numero_OS_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Numero_OS.PreviewTextInput

        ' The first character typed is checked; when Verifica_Tecla_Integer returns an empty
        ' string the input is marked handled, so it never reaches Numero_OS.
        If Funcoes.Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then
            e.Handled = True
        End If

    End Sub

End Class
