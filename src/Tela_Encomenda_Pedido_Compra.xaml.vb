' Code-behind for a WPF screen that queries orders and generates purchase orders, with a lazily
' created Classe_Movimento_Encomendas_Pedido_Compra controller as its DataContext. The consult
' button shows a circular wait overlay and calls the controller's Consulta_Encomendas. The
' controller's Pesquisa_Concluida and Gravacao_Concluida events are queued on the dispatcher to
' hide that overlay, restart the dirty checker and move focus. The dirty checker watches Grid_Host
' and, only when corporate security is on, enables the generate button once something changes.
' Lookup dialogs for branch and supplier write their selection into the controller's detail
' objects.
Imports System.Windows
Imports System.Windows.Controls

Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes.Funcoes.Menus
Imports S9_Classes
Imports S9_Classe_Dados.S9DbContext
Imports S9_Funcoes.Funcoes.Texto
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados.Funcoes_Uteis_Datas
Imports JaltaRioControls

Public Class Tela_Encomenda_Pedido_Compra

#Region "Propriedades"
    ''' <summary>
    ''' Fixed screen identifier, passed both to the F1 help lookup and to every log entry written by
    ''' Grava_Log.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return Tela_Origem_Logs.PEDIDO_COMPRA
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses on Pesquisa_Concluida and Gravacao_Concluida
    ''' follow whichever controller instance is assigned here, including the fresh one created by
    ''' Button_Limpar_Click.
    ''' </summary>
    Private WithEvents _Controlador_Encomendas_Entrada As Classe_Movimento_Encomendas_Pedido_Compra

    ''' <summary>
    ''' Shared by the consult flow and the two controller event handlers; each handler hides it and
    ''' then sets it to Nothing.
    ''' </summary>
    Private _Espera As Espera_Circular = New Espera_Circular

    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext,
                                                                           Cli_For,
                                                                           Cli_For_Movimento,
                                                                           Classe_Cli_For,
                                                                           Tela_Cli_For)

    Private WithEvents _Tela_Resultados As UC_Encomenda_Pedido_Compra_Pedidos_Gerados

    Private _Ajuda As Ajuda_Pedido_Compra

    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker = New S9_DirtyChecker.DirtyChecker

    ''' <summary>
    ''' Read once, when the screen is constructed, so a permission change takes effect only on a new
    ''' instance of the screen.
    ''' </summary>
    Private _Permite_Abrir_Configuracao As Boolean = Classe_Permissoes_Telas_Configuracao.PEDIDO_COMPRA

    Public ReadOnly Property Espera As Espera_Circular
        Get
            Return _Espera
        End Get
    End Property

    ''' <summary>
    ''' Lazy getter: the first read creates the controller, and every later read returns that same
    ''' instance until Button_Limpar_Click replaces the field.
    ''' </summary>
    Public ReadOnly Property Controlador_Encomendas_Entrada As Classe_Movimento_Encomendas_Pedido_Compra
        Get
            If _Controlador_Encomendas_Entrada Is Nothing Then
                _Controlador_Encomendas_Entrada = New Classe_Movimento_Encomendas_Pedido_Compra
            End If

            Return _Controlador_Encomendas_Entrada
        End Get
    End Property

#End Region

    Public Sub New()
        InitializeComponent()

        ' Reading the property here creates the controller, so bindings have a source from the
        ' start.
        Me.DataContext = Controlador_Encomendas_Entrada

        _DChecker = New S9_DirtyChecker.DirtyChecker

        ' The checker tracks edits to the controls inside Grid_Host, but it does not raise changes
        ' until Start is called in the second Loaded handler.
        _DChecker.Container = Grid_Host
    End Sub

    Private Sub Tela_Encomendas_Pedido_Compra_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A VB Static local in an instance method is kept per instance, so initial focus is set
        ' only on the first Loaded, not each time the screen is reloaded.
        Static _focoInicialDefinido As Boolean = False

        If _focoInicialDefinido Then Return
        _focoInicialDefinido = True

        Setar_Foco()
    End Sub

#Region "Dirty Checker"
    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' With corporate security off, the button stays disabled whatever the edit state; with it
        ' on, the button follows the dirty flag.
        If Seguranca.Habilita_Corporate Then
            Button_Gerar_Pedidos.IsEnabled = e.Dirty
        Else
            Button_Gerar_Pedidos.IsEnabled = False
        End If
    End Sub
#End Region

#Region "Filial"

    Private Sub TextBox_Filial_Codigo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles TextBox_Filial_Codigo.Clicou_Lupa
        ' Late-bound read of the clicked textbox's current text, used to seed the search.
        Dim Texto_Inicial As String = sender.Text

        ' The filter F.Codigo <> 0 keeps branches with code zero out of the list. A selection
        ' moves focus on to the supplier code field, while cancelling sends focus back to the
        ' branch field.
        Controlador_Encomendas_Entrada.Detalhe_Filial.Selecionar(Tela_Raiz,
                                                                 Tela_em_Si,
                                                                 "Filiais - Busca",
                                                                 TextBox_Fornecedor_Codigo,
                                                                 Nothing,
                                                                 Texto_Inicial,
                                                                 Nothing,
                                                                 Function(F) F.Codigo <> 0,
                                                                 Nothing,
                                                                 "Nome",
                                                                 Retorno_Foco_Cancelamento:=TextBox_Filial_Codigo)
    End Sub

#End Region

#Region "Fornecedor Cliente"

    Private Sub TextBox_Fornecedor_Codigo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles TextBox_Fornecedor_Codigo.Clicou_Lupa
        ' For the supplier lookup, a selection moves focus to Button_Consulta and cancelling
        ' returns it to the supplier textbox.
        Prepara_Fornecedor_Cliente(Button_Consulta, TextBox_Fornecedor_Codigo.Text, TextBox_Fornecedor_Codigo)
    End Sub

    Private Sub Prepara_Fornecedor_Cliente(Retorno_Foco As Control,
                                           Texto_Inicial As String,
                                           Retorno_Foco_Cancelamento As Control,
                                       Optional Fornecedor As Boolean = True)

        ' For example, Fornecedor = True gives "Fornecedores - Busca" and False gives "Clientes -
        ' Busca".
        Dim Titulo As String = IIf(Fornecedor, "Fornecedores", "Clientes") & " - Busca"

        ' A new search window is built on every lookup and replaces the previous one in this
        ' WithEvents field, so Terminou_Pesquisa is handled only for the newest window.
        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext,
                                                              Cli_For,
                                                              Cli_For_Movimento,
                                                              Classe_Cli_For,
                                                              Tela_Cli_For)(Titulo,
                                                                            {"Busca_Simples_CliFor",
                                                                             "Busca_Media_CliFor",
                                                                             "Busca_Completa_CliFor"},
                                                                             "Estilo_Expander_Busca_Movimento",
                                                                             "Estilo_Borda_Externa_Movimento",
                                                                             "Nome",
                                                                             New CustomerSupplierSearchFilterView,
                                                                             Nothing,
                                                                             Nothing,
                                                                             False,
                                                                             False,
                                                                             Nothing,
                                                                             "",
                                                                             "Últimos Acessados",
                                                                             Nothing,
                                                                             True,
                                                                             Nothing,
                                                                             False,
                                                                             ,
                                                                             New Classe_Cli_For(False, False),
                                                                             Nothing,
                                                                             Nothing,
                                                                             "",
                                                                             Nothing)

        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template,
        Sub(send, Nome_Template)
            ' Photos are searched only while the "Busca_Completa_CliFor" layout is active, and
            ' this is recomputed on every template switch.
            _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
        End Sub

        ' Same rule, applied to the layout the window opens with, because Alterou_Template fires
        ' only on later changes.
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro
            ' Filters are cleared first, then exactly one type is enabled: supplier when
            ' Fornecedor is True, customer otherwise. Only active records are shown, three per
            ' page.
            .Limpar_Propriedades()
            .Tipo_Cliente = ((Fornecedor = False))
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = Fornecedor
            .Tipo_Funcionario = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        ' The search window is sized to at least this screen's current rendered size.
        _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth

        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Raiz,
                                                   Tela_em_Si,
                                                   Retorno_Foco,
                                                   Texto_Inicial,
                                                   New Thickness(30, 25, 30, 25),
                                                   Retorno_Foco_Cancelamento,
                                                   False,
                                                   Botoes_Controle_Tela.Mostrar_Chanfro,
                                                   True,
                                                   True,
                                                   True)
    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean,
                                                       Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa

        ' Cancelling leaves the supplier detail unchanged.
        If Cancelado Then Return
        With Controlador_Encomendas_Entrada.Detalhe_Fornecedor
            ' The key, saved value and display name are assigned while Desabilita_Buscas is True,
            ' and the flag is reset afterwards. The selected entity must actually be a Cli_For, or
            ' the DirectCast throws.
            .Desabilita_Buscas = True
            .Valor_Chave = DirectCast(Entidade_Selecionada, Cli_For).Codigo
            .Valor_Salvar = DirectCast(Entidade_Selecionada, Cli_For).Ordem
            .Valor_Detalhe = DirectCast(Entidade_Selecionada, Cli_For).Nome
            .Desabilita_Buscas = False
        End With
    End Sub

#End Region

#Region "Consulta"

    Private Sub Button_Consulta_Click(sender As Object, e As RoutedEventArgs) Handles Button_Consulta.Click
        ' Pausing stops the reload of query results from being counted as user edits;
        ' Pesquisa_Concluida restarts the checker.
        _DChecker.Pausado = True

        _Espera = New Espera_Circular
        ' The query runs in the overlay's callback. On success, the overlay is hidden by the
        ' Pesquisa_Concluida handler; on failure, it is hidden here before the message is shown.
        Modulo_Animacoes.Exibir_Tela(_Espera, Tela_Raiz, Tela_em_Si, CallBack:=
        Sub()
            Try
                Controlador_Encomendas_Entrada.Consulta_Encomendas()
            Catch ex As Exception
                Modulo_Animacoes.Ocultar_Tela(_Espera, CallBack_Depois:=
                Sub()
                    ' The exception message is shown in a small modal dialog, and focus returns to
                    ' the branch code field when it closes.
                    Dialogo.Exibir(Tela_Raiz,
                                   Tela_em_Si,
                                   "Atenção",
                                   ex.Message,
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   Tamanhos_Dialogo_Modal.Pequeno,
                                   Nothing,
                                   TextBox_Filial_Codigo)
                End Sub)

                _Espera = Nothing
            End Try
        End Sub)

        ' Runs as soon as Exibir_Tela returns, independent of the callback's outcome.
        Setar_Foco()
    End Sub

#End Region

#Region "Gerar Pedidos"

    Private Sub Button_Gerar_Pedidos_Click(sender As Object, e As RoutedEventArgs) Handles Button_Gerar_Pedidos.Click
        Gerar_Pedidos()
    End Sub

#End Region

#Region "Configurar Tela"

    Private Sub Menu_Opcoes_Pedidos_Compra_Click(sender As Object, e As RoutedEventArgs)
        ' Only the "MENU_CONFIGURAR_TELA" entry is acted on; any other menu item is ignored.
        Select Case Retorna_Menu_Clicado(e.OriginalSource)
            Case "MENU_CONFIGURAR_TELA"
                If Not _Permite_Abrir_Configuracao Then
                    ' The denial message names the current user's Apelido, and focus returns to
                    ' the options menu when it closes.
                    Dialogo.Exibir(Tela_Raiz,
                                   Tela_em_Si,
                                   "Atenção",
                                   "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.",
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   Tamanhos_Dialogo_Modal.Pequeno,
                                   Nothing,
                                   Menu_Opcoes)
                Else
                    Abrir_Tela_Configuracao()
                End If
        End Select
    End Sub

    Private Sub Abrir_Tela_Configuracao(Optional Mensagem_Erro_Operacao As String = Nothing)
        ' The last argument is where focus goes when the configuration screen closes:
        ' Button_Limpar without corporate security, the branch code field with it.
        Dim Tela_Configuracoes As New UC_Encomenda_Pedido_Compra_Configuracoes(Controlador_Encomendas_Entrada,
                                                                               Tela_Raiz,
                                                                               Tela_em_Si,
                                                                               If(Not Ambiente.Seguranca.Habilita_Corporate,
                                                                                  Button_Limpar, TextBox_Filial_Codigo))

        Modulo_Animacoes.Exibir_Tela(Tela_Configuracoes,
                                     Tela_Raiz,
                                     Tela_em_Si,
                                     CallBack:=
                                     Sub()
                                         ' Focus is set in the callback, after the screen has been
                                         ' shown. Under corporate security, an optional error
                                         ' message is attached to the Operacao field.
                                         If Ambiente.Seguranca.Habilita_Corporate Then
                                             Tela_Configuracoes.Operacao.Focus()
                                             If Mensagem_Erro_Operacao IsNot Nothing Then
                                                 Tela_Configuracoes.Operacao.Mensagem_Erro = Mensagem_Erro_Operacao
                                             End If
                                         Else
                                             Tela_Configuracoes.B_Voltar.Focus()
                                         End If
                                     End Sub,
                                     Transparencia:=True)
    End Sub

#End Region

#Region "Ajuda"

    Private Sub B_Ajuda_Pedido_Compra_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Pedido_Compra.MouseUp
        ' Per-instance Static: a new help popup is created only if none exists yet or the previous
        ' one is closed, so repeated clicks never stack popups.
        Static _ajudaPopup As Ajuda_Pedido_Compra

        If _ajudaPopup Is Nothing OrElse _ajudaPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaPopup = New Ajuda_Pedido_Compra

            _ajudaPopup.Mostrar(Me, B_Ajuda_Pedido_Compra)
        End If
    End Sub

#End Region

#Region "Botões da Tela"

    ''' <summary>
    ''' Second Loaded handler on the same event, with its own per-instance flag, so dirty tracking
    ''' starts only once, on the first load.
    ''' </summary>
    Private Sub Tela_Encomenda_Pedido_Compra_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static _dirtyCheckerIniciado As Boolean = False

        If _dirtyCheckerIniciado Then Return
        _dirtyCheckerIniciado = True

        _DChecker.Start()
    End Sub

    Private Sub Button_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Limpar.Click
        _DChecker.Pausado = True

        ' Assigning the WithEvents field moves the event handlers to the new controller; resetting
        ' DataContext rebinds the whole screen to its empty state.
        _Controlador_Encomendas_Entrada = New Classe_Movimento_Encomendas_Pedido_Compra
        Me.DataContext = Controlador_Encomendas_Entrada

        _DChecker.Start()
        Setar_Foco()
    End Sub

#End Region

#Region "Atalhos"

    Private Sub Tela_Encomenda_Pedido_Compra_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        ' Marked handled by default and reset to False in Case Else, so keys without a shortcut
        ' keep routing normally.
        e.Handled = True

        Select Case e.Key
            Case Input.Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Input.Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If

            Case Input.Key.F2
                ' F2 and F5 act only when their buttons are enabled, so shortcuts obey the same
                ' rules as clicks; for instance, F2 does nothing while the dirty checker has the
                ' generate button disabled.
                If Button_Gerar_Pedidos.IsEnabled Then Button_Gerar_Pedidos_Click(sender, e)

            Case Input.Key.F5
                If Button_Limpar.IsEnabled Then Button_Limpar_Click(sender, e)

            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region "Métodos"

    Private Sub Pesquisa_Concluida() Handles _Controlador_Encomendas_Entrada.Pesquisa_Concluida
        ' The controller may raise this event from any thread, so the overlay, the checker and
        ' focus are updated through the dispatcher queue.
        Dispatcher.BeginInvoke(Sub()
                                   Modulo_Animacoes.Ocultar_Tela(_Espera)
                                   _Espera = Nothing

                                   _DChecker.Start()
                                   Setar_Foco()
                               End Sub)
    End Sub

    Private Sub Setar_Foco()
        ' Focus preference: Button_Limpar without corporate security. Otherwise the branch field,
        ' then the consult button, whichever is enabled first, and Button_Limpar as the fallback.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Button_Limpar.Focus()
        ElseIf TextBox_Filial_Codigo.IsEnabled Then
            TextBox_Filial_Codigo.Focus()
        ElseIf Button_Consulta.IsEnabled Then
            Button_Consulta.Focus()
        Else
            Button_Limpar.Focus()
        End If
    End Sub

    Private Sub Gravacao_Concluida() Handles _Controlador_Encomendas_Entrada.Gravacao_Concluida
        Dispatcher.BeginInvoke(Sub()
                                   ' The results screen is created only in Ocultar_Tela's
                                   ' after-callback, so it appears once the wait overlay has gone.
                                   Modulo_Animacoes.Ocultar_Tela(_Espera, CallBack_Depois:=
                                        Sub()
                                            _Tela_Resultados = New UC_Encomenda_Pedido_Compra_Pedidos_Gerados(Controlador_Encomendas_Entrada)
                                            _Tela_Resultados.Tela_Pai = Me

                                            Modulo_Animacoes.Exibir_Tela(_Tela_Resultados, Tela_Raiz, Tela_em_Si, Transparencia:=True)

                                            ' When the results screen closes, its reference is
                                            ' dropped, focus returns to the branch field and the
                                            ' dirty checker starts again.
                                            AddHandler _Tela_Resultados.Fechou_Tela,
                                            Sub()
                                                _Tela_Resultados = Nothing
                                                TextBox_Filial_Codigo.Focus()
                                                _DChecker.Start()
                                            End Sub
                                        End Sub,
                                                                  ProibirEventoMouse:=False)
                                   ' Runs right after the Ocultar_Tela call, inside the same
                                   ' dispatcher action.
                                   _Espera = Nothing
                               End Sub)
    End Sub

    Public Sub Grava_Log(Descricao As String,
                         Tipo As Funcoes_Util_Dados.Tipo_Log)
        ' Every entry uses the BACKOFFICE module, this screen's Tela_Enum and level BAIXO, with
        ' zeros and an empty string for the remaining fields, tagged with the current branch's
        ' Ordem.
        Gravar_Log(Funcoes_Util_Dados.Modulo_Log.BACKOFFICE,
                   Tela_Enum,
                   Tipo,
                   Funcoes_Util_Dados.Nivel_Log.BAIXO,
                   Descricao,
                   0, 0, "",
                   Filial_Atual.Instancia.Ordem)
    End Sub
#End Region

    Private Sub DataGrid_Encomendas_Alterou_Ordenacao(sender As Object, e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles DataGrid_Encomendas.Alterou_Ordenacao
        ' Only template columns are restyled. Each of the four sort paths swaps in its "Destaque"
        ' cell template, and any other path leaves the template unchanged; FindResource throws if
        ' a key is not found.
        If TypeOf (e.Coluna) Is JaltaRioDataGridColuna_Template Then
            Dim A = DirectCast(e.Coluna, JaltaRioDataGridColuna_Template)

            Select Case e.SortMemberPath
                Case "Codigo_Prod_Serv"
                    A.CellTemplate = FindResource("Template_Prod_Serv_Destaque_Codigo")

                Case "Nome_Prod_Serv"
                    A.CellTemplate = FindResource("Template_Prod_Serv_Destaque_Nome")

                Case "Codigo_Fornecedor"
                    A.CellTemplate = FindResource("Template_Fornecedor_Destaque_Codigo")

                Case "Nome_Fornecedor"
                    A.CellTemplate = FindResource("Template_Fornecedor_Destaque_Nome")
            End Select
        End If
    End Sub
End Class
