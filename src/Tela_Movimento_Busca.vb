' Provides an abstract WPF search screen for movements: the user fills filter fields for customer,
' salesperson, operation, product/service and others, runs a search through the movement
' controller, and opens one result. The constructor stores the controller, the two grids that host
' pop-up search screens and the checkout flag, then lets the subclass fill its operation grid.
' Each magnifier click builds a fresh search screen, lets an overridable hook preset its filters,
' and on completion writes key, description and saved value into the matching detail filter of the
' controller. A circular wait indicator is shown when a search starts and is hidden only when the
' controller raises Pesquisa_Concluida. Keyboard shortcuts mirror the buttons, and closing each
' filter submenu pushes its field back to its binding source.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Excecao.Excecoes
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports System.ComponentModel
Imports JaltaRio_Funcoes.DependencyObject_Funcoes
Imports JaltaRio_Funcoes.Arvore_Visual
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation

''' <summary>
''' Tipo_Controlador must derive from Classe_Movimento, so a subclass sees its own controller type
''' through Controlador_Movimento and the Pesquisa_Concluida event can be handled here.
''' </summary>
Public MustInherit Class Tela_Movimento_Busca(Of Tipo_Controlador As Classe_Movimento)
    Inherits MovementSearchScreen
    'Inicializar
    Public Sub New(Controlador_Movimento As Classe_Movimento, Container_Busca As Grid, Container_Desabilitar_Busca As Grid, Permite_Checkout As Boolean)
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' The fields are filled before Inicializa_Grid_Tipos_Operacoes runs, so an override can
        ' already use the controller and the containers.
        _Permite_Checkout = Permite_Checkout
        _Controlador_Movimento = Controlador_Movimento
        _Container_Busca = Container_Busca
        _Container_Desabilitar_Busca = Container_Desabilitar_Busca

        Inicializa_Grid_Tipos_Operacoes()

        ' DataContext is set last, after the subclass hook, and points at this screen so the
        ' markup binds to properties such as Titulo and Controlador_Movimento.
        Me.DataContext = Me
    End Sub
    ''' <summary>
    ''' Passed to Acha1 in Selecionar as its second argument; it is fixed for the life of the
    ''' screen.
    ''' </summary>
    Private _Permite_Checkout As Boolean = False

    'Container Pesquisa
    Protected MustOverride Sub Inicializa_Grid_Tipos_Operacoes()

    'Telas de Busca
    Private _Espera_Busca As Espera_Circular
    ''' <summary>
    ''' _Espera_Busca is kept in a field so the Pesquisa_Concluida handler can hide the same
    ''' indicator that B_Buscar_Saidas_Click showed.
    ''' </summary>
    Private _Espera_Selecao As Espera_Circular

    ''' <summary>
    ''' WithEvents wires the Terminou_Pesquisa handlers below to whatever instance is in the field,
    ''' so each magnifier click that assigns a new screen moves the handlers to it and away from the
    ''' previous one.
    ''' </summary>
    Protected WithEvents _Tela_Busca_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Protected WithEvents _Tela_Busca_Vendedor As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    Protected WithEvents _Tela_Busca_Operacao As Tela_Busca_Simples(Of S9DbContext, Operacoes, Operacoes, Classe_Operacoes_Movimento_Saida, Tela_Operacoes)
    Protected WithEvents _Tela_Busca_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_Prod_Serv_Movimento, Tela_ProdServ)

    'Titulo
    Protected _Titulo As String
    ''' <summary>
    ''' Filled by subclasses through _Titulo; it is used as the caption of the checkout warning in
    ''' Selecionar.
    ''' </summary>
    Public ReadOnly Property Titulo As String
        Get
            Return _Titulo
        End Get
    End Property

    'Buscar listas
    Private Sub B_Buscar_Saidas_Click() Handles B_Buscar_Saidas.Click
        'Coloca círculo de espera
        _Espera_Busca = New Espera_Circular
        ' The indicator is shown before the search starts and is removed in
        ' _Controlador_Movimento_Pesquisa_Concluida, not in this method.
        Modulo_Animacoes.Exibir_Tela(_Espera_Busca, Tela_Raiz, Tela_Em_Si, True)

        'Executa pesquisa
        Controlador_Movimento.Executa_Pesquisa()
    End Sub

    'Selecionar uma entidade
    Private Sub B_Selecionar_Click() Handles B_Selecionar.Click, Lista_Busca.MouseDoubleClick
        ' This handler serves both the button and a double-click on the list; with no selected
        ' item it does nothing.
        If Lista_Busca.SelectedItem Is Nothing Then Exit Sub

        ' List items are View_Movimento_Pesquisa, and their Ordem is the value handed to
        ' Selecionar.
        Selecionar(DirectCast(Lista_Busca.SelectedItem, View_Movimento_Pesquisa).Ordem)
    End Sub
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over this method. As an Async Sub it returns to
    ''' the caller at the first Await.
    ''' </summary>
    <DebuggerStepThrough>
    Public Overridable Async Sub Selecionar(Ordem As Integer)
        'Coloca círculo de espera
        _Espera_Selecao = New Espera_Circular
        ' Both flags are written inside the lambda and read after the Await, once the work has
        ' finished.
        Dim Operacao_Correta As Boolean = False
        Dim Erro_Checkout As Boolean = False
        ' Acha1 runs through Modulo_Excecao.Executar_Funcao_Assincrono. Exceptions other than the
        ' checkout one leave the lambda and reach the helper, whose result is checked through
        ' Ret.Excecao_Capturada below.
        Dim Ret = Await Modulo_Excecao.Executar_Funcao_Assincrono(
            Sub()
                Try
                    ' The third argument is always False here; only the checkout permission varies
                    ' by screen.
                    Operacao_Correta = Controlador_Movimento.Acha1(Ordem, _Permite_Checkout, False)
                Catch ex As S9_Excecao.Excecoes.Movimento.Movimento_Checkout_Exception
                    ' Only this exception type becomes the "already open elsewhere" warning, which
                    ' is shown after the Await rather than inside the background lambda.
                    Erro_Checkout = True
                End Try
            End Sub)

        'Movimento em uso em outro local
        If Erro_Checkout Then MessageBox.Show("Este movimento já está aberto em outro local.", Titulo, MessageBoxButton.OK, MessageBoxImage.Warning)

        'Se tiver erro sai fora
        If Ret.Excecao_Capturada OrElse Not Operacao_Correta Then Exit Sub
    End Sub

    'Botoes de Busca
#Region "Clicou Lupa Busca"
    ''' <summary>
    ''' A new customer search screen is built on every click, with three layouts, two style names,
    ''' the string "Nome" and a CustomerSupplierSearchFilterView.
    ''' </summary>
    Private Sub Busca_Cliente_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Cliente.Clicou_Lupa
        _Tela_Busca_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca",
                                                                                                                               {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                                               "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                                                                                                               "Nome", New CustomerSupplierSearchFilterView())
        ' Photo search is on only while the full layout "Busca_Completa_CliFor" is active, and it
        ' follows every later layout change.
        AddHandler _Tela_Busca_Cliente.Alterou_Template,
            Sub(send, Nome_Template)
                _Tela_Busca_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
            End Sub
        ' The same rule is applied to the starting layout, so the flag is correct before any
        ' template change.
        _Tela_Busca_Cliente.Controlador.Pesquisar_Fotos = _Tela_Busca_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        'Preenche os filtros
        Prepara_Filtros_Cli_For()

        ' The filters are preset before the screen opens; the field's current text and the field
        ' itself are passed along, with a 10-unit margin.
        _Tela_Busca_Cliente.Abrir_Selecao(Container_Busca, Container_Desabilitar_Busca, Busca_Cliente, Busca_Cliente.Text, New Thickness(10), Busca_Cliente)
    End Sub
    ''' <summary>
    ''' The default clears all six type flags; subclasses override it to turn on the kinds of
    ''' customer/supplier they need.
    ''' </summary>
    Protected Overridable Sub Prepara_Filtros_Cli_For()
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Cliente = False
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Comissionado = False
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Fornecedor = False
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Funcionario = False
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Outros = False
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Revendedor = False
    End Sub
    ''' <summary>
    ''' Desabilita_Buscas is held True while the three values change and set False afterwards. A
    ''' cancel stores 0, "" and 0; a selection with Codigo 15, Nome "A" and Ordem 200 stores
    ''' Valor_Chave 15, Valor_Detalhe "A" and Valor_Salvar 200.
    ''' </summary>
    Private Sub _Tela_Busca_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Tela_Busca_Cliente.Terminou_Pesquisa
        Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_for.Desabilita_Buscas = True
        If Cancelado Then
            Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_for.Valor_Chave = 0
            Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_for.Valor_Detalhe = ""
            Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_for.Valor_Salvar = 0
        Else
            Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_for.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_for.Valor_Detalhe = Entidade_Selecionada.Nome
            Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_for.Valor_Salvar = Entidade_Selecionada.Ordem
        End If
        Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_for.Desabilita_Buscas = False
    End Sub
    ''' <summary>
    ''' The salesperson search has two layouts and no photo flag, and is otherwise built and opened
    ''' like the customer search.
    ''' </summary>
    Private Sub Busca_Vendedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Vendedor.Clicou_Lupa
        _Tela_Busca_Vendedor = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Vendedores - Busca",
                                                                                                                               {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios"},
                                                                                                                               "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                                                                                                               "Nome", New Tela_Funcionarios_Busca_Filtro())

        'Preenche os filtros
        Prepara_Filtros_Vendedor()

        _Tela_Busca_Vendedor.Abrir_Selecao(Container_Busca, Container_Desabilitar_Busca, Busca_Vendedor, Busca_Vendedor.Text, New Thickness(10), Busca_Vendedor)
    End Sub
    ''' <summary>
    ''' The default clears both the Vendedor and the Tecnico flag; subclasses can override it to
    ''' enable them.
    ''' </summary>
    Protected Overridable Sub Prepara_Filtros_Vendedor()
        _Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Vendedor = False
        _Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Tecnico = False
    End Sub
    ''' <summary>
    ''' Follows the same pattern as the customer handler, writing into Detalhe_Vendedor.
    ''' </summary>
    Private Sub _Tela_Busca_Vendedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Funcionarios) Handles _Tela_Busca_Vendedor.Terminou_Pesquisa
        Controlador_Movimento.Controlador_Filtros.Detalhe_Vendedor.Desabilita_Buscas = True
        If Cancelado Then
            Controlador_Movimento.Controlador_Filtros.Detalhe_Vendedor.Valor_Chave = 0
            Controlador_Movimento.Controlador_Filtros.Detalhe_Vendedor.Valor_Detalhe = ""
            Controlador_Movimento.Controlador_Filtros.Detalhe_Vendedor.Valor_Salvar = 0
        Else
            Controlador_Movimento.Controlador_Filtros.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador_Movimento.Controlador_Filtros.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Nome
            Controlador_Movimento.Controlador_Filtros.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
        End If
        Controlador_Movimento.Controlador_Filtros.Detalhe_Vendedor.Desabilita_Buscas = False
    End Sub
    Private Sub Busca_Operacao_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Operacao.Clicou_Lupa
        ' The operation search has one layout, empty style names and no filter view.
        _Tela_Busca_Operacao = New Tela_Busca_Simples(Of S9DbContext, Operacoes, Operacoes, Classe_Operacoes_Movimento_Saida, Tela_Operacoes)("Operações de Saída - Busca",
                                                                                                                                {"Busca_Simples"},
                                                                                                                                "", "")

        'Preenche os filtros
        Prepara_Filtros_Operacao()

        _Tela_Busca_Operacao.Abrir_Selecao(Container_Busca, Container_Desabilitar_Busca, Busca_Operacao, Busca_Operacao.Text, New Thickness(10), Busca_Operacao)
    End Sub
    Protected Overridable Sub Prepara_Filtros_Operacao()
        ' The default leaves the operation type at Nulo.
        _Tela_Busca_Operacao.Controlador.Operacao = Enumerador.Tipos_Operacao.Nulo
    End Sub
    ''' <summary>
    ''' Follows the same pattern as the customer handler, writing into Detalhe_Operacao.
    ''' </summary>
    Private Sub _Tela_Busca_Operacao_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Operacoes) Handles _Tela_Busca_Operacao.Terminou_Pesquisa
        Controlador_Movimento.Controlador_Filtros.Detalhe_Operacao.Desabilita_Buscas = True
        If Cancelado Then
            Controlador_Movimento.Controlador_Filtros.Detalhe_Operacao.Valor_Chave = 0
            Controlador_Movimento.Controlador_Filtros.Detalhe_Operacao.Valor_Detalhe = ""
            Controlador_Movimento.Controlador_Filtros.Detalhe_Operacao.Valor_Salvar = 0
        Else
            Controlador_Movimento.Controlador_Filtros.Detalhe_Operacao.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador_Movimento.Controlador_Filtros.Detalhe_Operacao.Valor_Detalhe = Entidade_Selecionada.Nome
            Controlador_Movimento.Controlador_Filtros.Detalhe_Operacao.Valor_Salvar = Entidade_Selecionada.Ordem
        End If
        Controlador_Movimento.Controlador_Filtros.Detalhe_Operacao.Desabilita_Buscas = False
    End Sub
    ''' <summary>
    ''' Products/services go through Detalhe_Prod_Serv instead of a Tela_Busca_Simples; the choice
    ''' comes back through its Linha_DetalheChanged event.
    ''' </summary>
    Private Sub Busca_Prod_Serv_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Prod_Serv.Clicou_Lupa
        'Preenche os filtros
        Prepara_Filtros_Prod_Serv()

        Me.Detalhe_Prod_Serv.Selecionar(Container_Busca, Container_Desabilitar_Busca, "Produtos / Serviços - Busca", Busca_Prod_Serv, Busca_Prod_Serv.Text, New Thickness(10), Busca_Prod_Serv)
    End Sub
#End Region

    ''' <summary>
    ''' Every key is marked handled first and released in Case Else, so only Up and Tab are
    ''' swallowed and other keys reach the field as usual.
    ''' </summary>
    Private Sub Busca_Prod_Serv_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Busca_Prod_Serv.PreviewKeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.Up
                ' The Up arrow opens the grid search of Detalhe_Prod_Serv in the same containers.
                Me.Detalhe_Prod_Serv.Busca_Grade(Container_Busca, Container_Desabilitar_Busca, Busca_Prod_Serv, Busca_Prod_Serv, Ambiente.Estilo_Borda_Fundo_Modulos.Nulo)

            Case Key.Tab
                'Foca o primeiro botao funcional
                Me.B_Buscar_Saidas.Focus()

                'Fecha o menu
                Me.Menu_Prod_Serv.RaiseEvent(New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, MouseButton.Left) With {.RoutedEvent = Menu.MouseDownEvent})
                ' Because Tab is swallowed, focus is moved by hand, and a simulated left mouse
                ' press and release on Menu_Prod_Serv closes the menu.
                Me.Menu_Prod_Serv.RaiseEvent(New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, MouseButton.Left) With {.RoutedEvent = Menu.MouseUpEvent})

            Case Else
                e.Handled = False
        End Select
    End Sub
    ''' <summary>
    ''' An empty hook that subclasses can override to preset product/service filters before the
    ''' search opens.
    ''' </summary>
    Protected Overridable Sub Prepara_Filtros_Prod_Serv()

    End Sub
    ''' <summary>
    ''' Each SubmenuClosed handler here calls UpdateSource on its field's binding, so the typed
    ''' value reaches the controller as soon as the submenu closes.
    ''' </summary>
    Private Sub M_Ref_Interna_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Ref_Interna.SubmenuClosed
        'Atualiza as ON do controlador
        Ref_Interna.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub
    Private Sub M_Observacao_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Observacao.SubmenuClosed
        'Atualiza as ON do controlador
        Observacao.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub
    Private Sub M_Operacao_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Operacao.SubmenuClosed
        'Atualiza as ON do controlador
        Busca_Operacao.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub
    ''' <summary>
    ''' The numeric field is pushed through its ValorProperty binding instead of TextProperty.
    ''' </summary>
    Private Sub M_Valor_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Valor.SubmenuClosed
        'Atualiza as ON do controlador
        Valor.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateSource()
    End Sub
    Private Sub M_Vendedor_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Vendedor.SubmenuClosed
        'Atualiza as ON do controlador
        Busca_Vendedor.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub
    Private Sub M_Prod_Serv_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Prod_Serv.SubmenuClosed
        'Atualiza as ON do controlador
        Busca_Prod_Serv.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub
    'Voltar uma tela
    Private Sub B_Voltar_Click() Handles B_Voltar.Click, B_Cancelar_Buscar.Click
        ' Both Voltar and Cancelar hide this screen with the duration argument 300, and
        ' Envia_Ocultar_Concluido is called from the completion callback.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True,
                                      Sub()
                                          Envia_Ocultar_Concluido()
                                      End Sub, False)
    End Sub

    'Botao de Gravar
    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        ' Saves the current filter values as the stored configuration.
        Controlador_Movimento.Controlador_Filtros.Salvar_Configuracoes()
    End Sub

    'Botao de Limpar
    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        ' The properties are cleared and then saved, so the cleared state is also what is stored.
        Controlador_Movimento.Controlador_Filtros.Limpar_Propriedades()
        Controlador_Movimento.Controlador_Filtros.Salvar_Configuracoes()
    End Sub

    ''' <summary>
    ''' Checked can fire while the markup is still loading, before Lista_Busca exists, so the
    ''' Nothing check skips that case.
    ''' </summary>
    Private Sub Template_Checked(sender As Object, e As RoutedEventArgs) Handles Template_Basico.Checked, Template_Completo.Checked
        'Não preenchido ainda
        If Lista_Busca Is Nothing Then Exit Sub

        'Template de coisas
        If Template_Basico.IsChecked Then
            ' The item template and items panel are swapped together so each layout gets its
            ' matching panel from this screen's resources.
            Lista_Busca.ItemTemplate = Me.Resources("Template_Basico_Lista")
            Lista_Busca.ItemsPanel = Me.Resources("ItemsPanel_Basico_Lista")
        ElseIf Template_Completo.IsChecked Then
            Lista_Busca.ItemTemplate = Me.Resources("Template_Completo_Lista")
            Lista_Busca.ItemsPanel = Me.Resources("ItemsPanel_Completo_Lista")
        End If
    End Sub

    ''' <summary>
    ''' Enter, Escape and F11 run the same handlers as their buttons, but only while those buttons
    ''' are enabled; other keys stay unhandled.
    ''' </summary>
    Private Sub Tela_Movimento_Busca_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.Return
                If B_Selecionar.IsEnabled Then B_Selecionar_Click()

            Case Key.Escape
                If B_Voltar.IsEnabled Then B_Voltar_Click()

            Case Key.F11
                If B_Buscar_Saidas.IsEnabled Then B_Buscar_Saidas_Click()

            Case Else
                e.Handled = False
        End Select
    End Sub
    ''' <summary>
    ''' Focus moves to the next focusable element when the screen loads, and both property names are
    ''' then raised so bindings to them refresh.
    ''' </summary>
    Private Sub Tela_Movimento_Busca_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'Move o foco para o proximo item
        Me.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next))

        'Envia propriedades
        Envia_Propriedade_Alterada("Tela_Movimento")
        Envia_Propriedade_Alterada("Controlador_Movimento")
    End Sub
    'Propriedades
    Private _telaExpedicaoLotes As Tela_Expedicao_Lancamento_Series_Lotes
    Protected ReadOnly Property Tela_Expedicao_Lancamento_Series_Lotes As Tela_Expedicao_Lancamento_Series_Lotes
        Get
            ' The ancestor is searched in the visual tree on first use and cached; while none is
            ' found the field stays Nothing and the search runs again on the next access.
            If _telaExpedicaoLotes Is Nothing Then _telaExpedicaoLotes = Localiza_Visual_Parent(Of Tela_Expedicao_Lancamento_Series_Lotes)(Me, Nothing)
            Return _telaExpedicaoLotes
        End Get
    End Property
    Private WithEvents _Detalhe_Prod_Serv As Detalhe_Prod_Serv
    Public ReadOnly Property Detalhe_Prod_Serv As Detalhe_Prod_Serv
        Get
            If _Detalhe_Prod_Serv Is Nothing Then
                ' Created on first access around Busca_Prod_Serv, and assigning it to the
                ' WithEvents field hooks Linha_DetalheChanged.
                _Detalhe_Prod_Serv = New Detalhe_Prod_Serv(Me.Busca_Prod_Serv, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", False, True)
            End If

            Return _Detalhe_Prod_Serv
        End Get
    End Property
    Private Sub _Detalhe_Prod_Serv_Linha_DetalheChanged() Handles _Detalhe_Prod_Serv.Linha_DetalheChanged
        ' Copies the chosen line's Ordem, Ordem_Cor and Ordem_Tamanho into the controller's
        ' filters.
        Me.Controlador_Movimento.Controlador_Filtros.Ordem_Prod_Serv = Me.Detalhe_Prod_Serv.Linha_Detalhe.Ordem
        Me.Controlador_Movimento.Controlador_Filtros.Ordem_Cor = Me.Detalhe_Prod_Serv.Linha_Detalhe.Ordem_Cor
        Me.Controlador_Movimento.Controlador_Filtros.Ordem_Tamanho = Me.Detalhe_Prod_Serv.Linha_Detalhe.Ordem_Tamanho
    End Sub
    Private WithEvents _Controlador_Movimento As Tipo_Controlador
    Public ReadOnly Property Controlador_Movimento As Tipo_Controlador
        Get
            Return _Controlador_Movimento
        End Get
    End Property
    Private _Container_Busca As Grid
    Private ReadOnly Property Container_Busca As Grid
        Get
            Return _Container_Busca
        End Get
    End Property
    Private _Container_Desabilitar_Busca As Grid
    Private ReadOnly Property Container_Desabilitar_Busca As Grid
        Get
            Return _Container_Desabilitar_Busca
        End Get
    End Property

    'Eventos
    Private Sub _Controlador_Movimento_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador_Movimento.Pesquisa_Concluida
        ' The work is queued on the Dispatcher because the event may come from another thread; the
        ' wait indicator is hidden and its field cleared there.
        Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                     'Marca como manipulado
                                                     e.Handled = True

                                                     'Esconde o controle
                                                     Modulo_Animacoes.Ocultar_Tela(_Espera_Busca, 300, 0)
                                                     _Espera_Busca = Nothing
                                                 End Sub))
    End Sub
#Region "Evento de Selecionar"
    ''' <summary>
    ''' Runs only when Exibe_Grade_Prod_Serv is true, and loads the items of the first newly
    ''' selected movement; a pure deselection adds nothing and is ignored.
    ''' </summary>
    Protected Sub Lista_Busca_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Lista_Busca.SelectionChanged
        If Not Exibe_Grade_Prod_Serv Then Exit Sub

        'Verifica se é para desselecionar
        If e.AddedItems.Count > 0 Then
            Controlador_Movimento.Controlador_Itens.Pesquisar(DirectCast(e.AddedItems(0), View_Movimento_Pesquisa).Ordem)
        End If
    End Sub
#End Region
End Class
