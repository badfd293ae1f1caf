' Gathers search filters for movement records into the Controlador_Filtros of the controller
' passed to the constructor, then starts the search through that controller. Each lookup icon
' opens a selection screen inside the two supplied grids, and each screen's Terminou_Pesquisa
' handler writes the chosen record's Codigo, Nome and Ordem into the matching detail object of the
' filters, or zeros them on cancel. The search button puts up a circular wait overlay held in
' _Espera_Busca, and the controller's Pesquisa_Concluida event takes it down on the UI thread.
' Escape, F11 and F5 route to the back, search and clear buttons, but only while those buttons are
' enabled.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

Partial Class MovementSearchControl
    Inherits UserControl
    Implements INotifyPropertyChanged

#Region "Eventos"

    ''' <summary>
    ''' Raised in Loaded for Tela_Movimento and Controlador_Movimento, so bindings against
    ''' DataContext = Me re-read those properties once the control is in the tree.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Event Item_Selecionado(Validar_Checkout As Boolean, Localizado As Boolean)
    ''' <summary>
    ''' Raised only after the wait overlay's hide animation finishes, not when the search result
    ''' arrives.
    ''' </summary>
    Public Event Ocultar_Concluido_Busca()
    ''' <summary>
    ''' Raised when the back action's hide animation of this control completes.
    ''' </summary>
    Public Event Ocultar_Concluido()
    ''' <summary>
    ''' Raised after the filters are cleared and the product detail is reinitialized, so listeners
    ''' see the already-empty state.
    ''' </summary>
    Public Event Limpou_Propriedades()

#End Region

#Region "Componentes e Propriedades"

#Region "Tela"

    ''' <summary>
    ''' Set when a search starts and reset to Nothing once the completion handler hides it, so
    ''' Nothing means no overlay is currently shown.
    ''' </summary>
    Private _Espera_Busca As Espera_Circular

    'Espera de localização de CheckOut e Troca de Modo
    Private _Espera_Selecao As Espera_Circular

#End Region

#Region "Seleções"

#Region "Cliente"

    ''' <summary>
    ''' A new instance is assigned on every customer lookup click; being WithEvents, the
    ''' Terminou_Pesquisa handler follows whichever instance the field currently holds.
    ''' </summary>
    Protected WithEvents _Tela_Busca_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

#End Region

#Region "Vendedor"

    ''' <summary>
    ''' Replaced on each seller lookup click, with its handler attached through WithEvents in the
    ''' same way as the customer screen.
    ''' </summary>
    Protected WithEvents _Tela_Busca_Vendedor As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

#End Region

#Region "Operação"

    Protected WithEvents _Tela_Busca_Operacao As Tela_Busca_Simples(Of S9DbContext, Operacoes, Operacoes, Classe_Operacoes_Movimento_Saida, Tela_Operacoes)

#End Region

#Region "Prod-Serv"

    Protected WithEvents _Tela_Busca_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_Prod_Serv_Movimento, Tela_ProdServ)

    ''' <summary>
    ''' Finds the nearest ancestor of this type in the visual tree and keeps it in a per-instance
    ''' Static; only a non-Nothing result is kept, so until an ancestor is found the tree walk runs
    ''' again on every call.
    ''' </summary>
    Private ReadOnly Property Tela_Expedicao_Lancamento_Series_Lotes As Tela_Expedicao_Lancamento_Series_Lotes
        Get
            Static _TL As Tela_Expedicao_Lancamento_Series_Lotes

            If _TL Is Nothing Then

                _TL = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Expedicao_Lancamento_Series_Lotes)(Me, Nothing)

            End If

            Return _TL

        End Get

    End Property

    Private WithEvents _Detalhe_Prod_Serv As Detalhe_Prod_Serv

    ''' <summary>
    ''' Created on first access and bound to the Busca_Prod_Serv field; assigning the WithEvents
    ''' field is what hooks Linha_DetalheChanged, so the handler is inactive until something first
    ''' reads this property.
    ''' </summary>
    Public ReadOnly Property Detalhe_Prod_Serv As Detalhe_Prod_Serv
        Get
            If _Detalhe_Prod_Serv Is Nothing Then

                _Detalhe_Prod_Serv = New Detalhe_Prod_Serv(Busca_Prod_Serv, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", False, True)

            End If

            Return _Detalhe_Prod_Serv

        End Get

    End Property

    ''' <summary>
    ''' Copies the selected line's product, colour and size keys into the filters, so the next
    ''' search is narrowed to that exact variant.
    ''' </summary>
    Private Sub _Detalhe_Prod_Serv_Linha_DetalheChanged() Handles _Detalhe_Prod_Serv.Linha_DetalheChanged

        Controlador_Movimento.Controlador_Filtros.Ordem_Prod_Serv = Me.Detalhe_Prod_Serv.Linha_Detalhe.Ordem
        Controlador_Movimento.Controlador_Filtros.Ordem_Cor = Me.Detalhe_Prod_Serv.Linha_Detalhe.Ordem_Cor
        Controlador_Movimento.Controlador_Filtros.Ordem_Tamanho = Me.Detalhe_Prod_Serv.Linha_Detalhe.Ordem_Tamanho

    End Sub

#End Region

#End Region

#Region "Controladores"

    'Controladores
    Protected WithEvents _Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida
    Public ReadOnly Property Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida
        Get
            Return _Controlador_Movimento
        End Get
    End Property

#End Region

#Region "Recursos Grid"

    Private ReadOnly Property Container_Busca As Grid
        Get
            Return _Container_Busca
        End Get
    End Property
    Private _Container_Busca As Grid

    Private ReadOnly Property Container_Desabilitar_Busca As Grid
        Get
            Return _Container_Desabilitar_Busca
        End Get
    End Property
    Private _Container_Desabilitar_Busca As Grid

#End Region

#End Region

    ''' <summary>
    ''' The first grid is where selection screens are opened, the second is passed along as the area
    ''' to disable while one is open; both are reused by every lookup in this control.
    ''' </summary>
    Public Sub New(Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida, Container_Busca As Grid, Container_Desabilitar_Busca As Grid)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _Controlador_Movimento = Controlador_Movimento
        _Container_Busca = Container_Busca
        _Container_Desabilitar_Busca = Container_Desabilitar_Busca

        ' Makes this control the binding source, so XAML reaches the filters through the
        ' Controlador_Movimento property.
        DataContext = Me


    End Sub

#Region "Eventos"

#Region "Controlador"

    Private Sub _Controlador_Movimento_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador_Movimento.Pesquisa_Concluida

        ' Marks the event handled before switching threads, since Dispatcher.Invoke below runs its
        ' delegate synchronously on the UI thread.
        e.Handled = True

        Dispatcher.Invoke(Sub()

                              ' Completion without an overlay, for example a search not started
                              ' from the search button, leaves the screen untouched.
                              If _Espera_Busca Is Nothing Then Exit Sub

                              Modulo_Animacoes.Ocultar_Tela(_Espera_Busca, 300, 0, True, Sub() RaiseEvent Ocultar_Concluido_Busca(),, Nothing)

                              ' Clearing the field makes a second completion for the same search a
                              ' no-op instead of hiding an overlay twice.
                              _Espera_Busca = Nothing

                          End Sub)

    End Sub

#End Region

#Region "Botões"

    ''' <summary>
    ''' An Ordem_Filial of 0 skips the branch access check; a non-zero branch the current user
    ''' cannot log into marks Busca_Filial with an error, shows a dialog and returns before any
    ''' overlay is shown or search is run.
    ''' </summary>
    Private Sub B_Buscar_Saidas_Click() Handles B_Buscar_Saidas.Click

        ' Removes errors left from a previous attempt, so only problems from this click are
        ' displayed.
        Funcoes.Limpa_Mensagens_Erro(Me)

        If Controlador_Movimento.Controlador_Filtros.Ordem_Filial <> 0 Then

            If Not Classe_Filial.Verifica_Acesso_Logar_Filial(Controlador_Movimento.Controlador_Filtros.Ordem_Filial, Ambiente.Usuario_Atual.Instancia.Ordem) Then

                Busca_Filial.Mensagem_Erro = "Esse usuário não pode buscar nessa filial"

                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Esse usuário não pode buscar nessa filial.", Nothing, Nothing, False, "",
                                Tamanhos_Dialogo_Modal.Dialogo_Pequeno, Nothing, Busca_Filial, Nothing, "", TextAlignment.Center, False, True, False)

                Exit Sub

            End If

        End If

        ' The overlay is stored before Pesquisar is called, so even a completion raised
        ' synchronously from inside Pesquisar finds it and hides it.
        _Espera_Busca = New Espera_Circular

        Modulo_Animacoes.Exibir_Tela(_Espera_Busca, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Controlador_Movimento.Pesquisar("")

    End Sub

#End Region

#Region "Cliente"

    ''' <summary>
    ''' Builds a fresh customer screen with three layouts; photo search is turned on only for the
    ''' full layout, both initially from Layout_Inicial and later on each template change, and the
    ''' filters are prepared before Abrir_Selecao opens the screen.
    ''' </summary>
    Private Sub Busca_Cliente_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Cliente.Clicou_Lupa

        _Tela_Busca_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca",
                                                                                                       {"Busca_Simples_CliFor",
                                                                                                        "Busca_Media_CliFor",
                                                                                                        "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView,
                                                                                                       Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                                                       Ambiente.Versao_Shop.Todas, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        _Tela_Busca_Cliente.Width = 908
        _Tela_Busca_Cliente.Height = 530
        ' The lambda reads the _Tela_Busca_Cliente field when the event fires, so it always acts
        ' on the instance currently held in that field.
        AddHandler _Tela_Busca_Cliente.Alterou_Template, Sub(send, Nome_Template) _Tela_Busca_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

        _Tela_Busca_Cliente.Controlador.Pesquisar_Fotos = (_Tela_Busca_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        'Inicializa filtros
        Prepara_Filtros_Cli_For()

        _Tela_Busca_Cliente.Abrir_Selecao(Container_Busca, Container_Desabilitar_Busca, Busca_Cliente, Busca_Cliente.Text, New Thickness(10), Busca_Cliente, False, True, True, True, True)

    End Sub

    ''' <summary>
    ''' Clears all six party-type flags on the new screen's filter; being Overridable, a derived
    ''' control can preset some of them before the screen opens.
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
    ''' All three values are written while Desabilita_Buscas is True, which is set back to False
    ''' only afterwards; on cancel they become 0, "" and 0, otherwise Codigo, Nome and Ordem of the
    ''' chosen record.
    ''' </summary>
    Private Sub _Tela_Busca_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Tela_Busca_Cliente.Terminou_Pesquisa

        Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_For.Desabilita_Buscas = True

        If Cancelado Then

            Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_For.Valor_Chave = 0
            Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_For.Valor_Detalhe = ""
            Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_For.Valor_Salvar = 0

        Else

            Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome
            Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem

        End If

        Controlador_Movimento.Controlador_Filtros.Detalhe_Cli_For.Desabilita_Buscas = False

    End Sub

#End Region

#Region "Vendedor"

    ''' <summary>
    ''' Same flow as the customer lookup but with two layouts and no photo toggle.
    ''' </summary>
    Private Sub Busca_Vendedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Vendedor.Clicou_Lupa

        _Tela_Busca_Vendedor = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Vendedores - Busca",
                                                                                                       {"Busca_Simples_Funcionarios",
                                                                                                        "Busca_Media_Funcionarios"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro,
                                                                                                       Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                                                       Ambiente.Versao_Shop.Todas, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        _Tela_Busca_Vendedor.Height = 530
        _Tela_Busca_Vendedor.Width = 908

        'Inicializa filtros
        Prepara_Filtros_Vendedor()

        _Tela_Busca_Vendedor.Abrir_Selecao(Container_Busca, Container_Desabilitar_Busca, Busca_Vendedor, Busca_Vendedor.Text, New Thickness(10), Busca_Vendedor, False, True, True, True, True)

    End Sub


    ''' <summary>
    ''' Clears the Vendedor and Tecnico flags on the new screen's filter before it is opened.
    ''' </summary>
    Private Sub Prepara_Filtros_Vendedor()

        _Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Vendedor = False
        _Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Tecnico = False

    End Sub

    ''' <summary>
    ''' Same write pattern as the customer result: cancel stores 0, "" and 0, a selection stores
    ''' Codigo, Nome and Ordem, all while Desabilita_Buscas is True.
    ''' </summary>
    Private Sub _Tela_Busca_Vendedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Tela_Busca_Vendedor.Terminou_Pesquisa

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

#End Region

#Region "Operação"

    ''' <summary>
    ''' Opens the operation lookup through Detalhe_Operacao.Selecionar with a filter expression
    ''' built here, titled with the controller's Entrada_Saida text.
    ''' </summary>
    Private Sub Busca_Operacao_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Operacao.Clicou_Lupa

        ' The code of the controller's direction enum is compared with each operation's
        ' Entrada_Saida, so only operations of the same direction are offered.
        Dim E_S As String = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Controlador_Movimento.Entrada_Saida_Enum)

        Dim Expressao As Expressions.Expression(Of Func(Of Operacoes, Boolean))

        ' A non-empty allowed list acts as a whitelist of operation types; with an empty list
        ' every type is offered except those in Operacoes_Internas_Tipos; both branches also
        ' require Ordem > 0.
        If Controlador_Movimento.Configuracoes_Movimento.Lista_Operacoes_Permitidas.Count > 0 Then

            Expressao = Function(F) F.Ordem > 0 And Controlador_Movimento.Configuracoes_Movimento.Lista_Operacoes_Permitidas.Contains(F.Tipo) And F.Entrada_Saida = E_S

        Else

            Expressao = Function(C) C.Ordem > 0 And Not Ambiente.Movimento.Operacoes_Internas_Tipos.Contains(C.Tipo) And C.Entrada_Saida = E_S

        End If

        Controlador_Movimento.Controlador_Filtros.Detalhe_Operacao.Selecionar(Container_Busca, Container_Desabilitar_Busca, "Operações de " & Controlador_Movimento.Entrada_Saida & " - Busca", Busca_Operacao, Nothing,
                                                          Busca_Operacao.Text, Nothing, Expressao, Nothing, "", Nothing, Nothing, New Thickness(200), Nothing, False, False,
                                                          Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub Prepara_Filtros_Operacao()

        _Tela_Busca_Operacao.Controlador.Operacao = Enumerador.Tipos_Operacao.Saida

    End Sub

    ''' <summary>
    ''' Writes the chosen operation into Detalhe_Operacao the same way the customer and seller
    ''' handlers do.
    ''' </summary>
    Private Sub _Tela_Busca_Operacao_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Operacoes) Handles _Tela_Busca_Operacao.Terminou_Pesquisa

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

#End Region

#Region "Prod-Serv"

    ''' <summary>
    ''' Prepares filters, then opens the product/service selection through the lazily created detail
    ''' object with margins of 77 and 111.
    ''' </summary>
    Private Sub Busca_Prod_Serv_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Prod_Serv.Clicou_Lupa

        'Inicializa filtros
        Prepara_Filtros_Prod_Serv()

        Detalhe_Prod_Serv.Selecionar(Container_Busca, Container_Desabilitar_Busca, "Produtos / Serviços - Busca", Busca_Prod_Serv, Busca_Prod_Serv.Text, New Thickness(77, 111, 77, 111), Busca_Prod_Serv)

    End Sub

    Private Sub Busca_Prod_Serv_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Busca_Prod_Serv.PreviewKeyDown

        ' Only Up is consumed, to open the grid search; every other key has Handled reset so
        ' normal text input keeps working.
        e.Handled = True

        Select Case e.Key

            Case Key.Up

                Detalhe_Prod_Serv.Busca_Grade(Container_Busca, Container_Desabilitar_Busca, Busca_Prod_Serv, Busca_Prod_Serv, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub Prepara_Filtros_Prod_Serv()

    End Sub

#End Region

    ''' <summary>
    ''' The filters are cleared before the product detail is reset, and the event is raised last.
    ''' </summary>
    Private Sub B_Limpar_Click() Handles B_Limpar.Click

        Controlador_Movimento.Controlador_Filtros.Limpar_Propriedades()

        Me.Detalhe_Prod_Serv.Inicializar()

        RaiseEvent Limpou_Propriedades()

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Hides this control over 300 ms and raises Ocultar_Concluido from the completion
        ' callback.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Ocultar_Concluido(), False, Nothing)

    End Sub

    Private Sub Tela_Movimento_Busca_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown

        ' Shortcuts call the click handlers directly, so the IsEnabled checks are what keep a
        ' disabled button's action from running by keyboard; other keys are left unhandled.
        e.Handled = True

        Select Case e.Key

            Case Key.Escape

                If B_Voltar.IsEnabled Then

                    B_Voltar_Click()

                End If

            Case Key.F11

                If B_Buscar_Saidas.IsEnabled Then

                    B_Buscar_Saidas_Click()

                End If

            Case Key.F5

                If B_Limpar.IsEnabled Then

                    B_Limpar_Click()

                End If

            Case Else

                e.Handled = False

        End Select

    End Sub

#End Region

#Region "Inicialização"

    Private Sub Tela_Movimento_Busca_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        ' Moves keyboard focus to the next focusable element once the control is loaded, so typing
        ' can start without a click.
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Tela_Movimento"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Controlador_Movimento"))

    End Sub

#End Region

    ''' <summary>
    ''' Holds the help popup between clicks, so a click while one is shown does not open a second
    ''' one.
    ''' </summary>
    Private _Ajuda_Documentos_Fiscais As Ajuda_Documentos_Fiscais

#Region "Eventos"

    Private Sub Ajuda_Documentos_Fiscais_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Ajuda_Documento_Fiscal.MouseUp

        ' A new popup is created only when none exists yet or the existing one's Situacao is 1;
        ' otherwise the click does nothing.
        If _Ajuda_Documentos_Fiscais Is Nothing OrElse _Ajuda_Documentos_Fiscais.Situacao = 1 Then

            _Ajuda_Documentos_Fiscais = New Ajuda_Documentos_Fiscais
            _Ajuda_Documentos_Fiscais.Mostrar(Me, Ajuda_Documento_Fiscal)

        End If

    End Sub

#End Region

End Class
