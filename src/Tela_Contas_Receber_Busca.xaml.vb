' Drives a search screen for financial installments, either receivables or payables, whose
' bindings and searches come from the IControlador_Financeiro_Busca passed to the constructor. The
' constructor fills the branch filter, adapts labels and hidden filter grids to the
' payable/receivable side, registers completion and cancel callbacks with the controller, and then
' pushes the screen's permission flags. When a search finishes, the screen either raises
' Concluiu_Pesquisa directly or queues RaiseSearchCompleted on the dispatcher, depending on the
' auto-close flag given to the constructor. Filter panels are moved between Grid_Geral and other
' containers, with each panel's grid row kept in its Tag so that Organiza_Tela can put it back.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Classes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Funcoes.Menus
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Windows.Threading
Imports JaltaRio_Funcoes

Partial Public Class AccountsSearchScreen
    Inherits UserControl

#Region "Delegates"

#End Region
    ''' <summary>
    ''' Starts as True for every new instance; nothing in this part reads or changes it.
    ''' </summary>
    Private Property Atualizar_Grupo As Boolean = True

#Region "Atributos"

#End Region

#Region "Foi Ver Parcelas"

    ''' <summary>
    ''' Declared WithEvents so that Handles clauses can attach to the events of this generic
    ''' client/supplier search screen.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext,
                                                                S9_Classe_Dados.Cli_For,
                                                                S9_Classe_Dados.Cli_For_Movimento,
                                                                S9_Classes.Classe_Cli_For,
                                                                Tela_Cli_For)

    Private WithEvents _Pesquisa_Vendedor As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext,
                                                      S9_Classe_Dados.Funcionarios,
                                                      S9_Classe_Dados.Funcionarios,
                                                      S9_Classes.Classe_Funcionarios,
                                                      Tela_Funcionarios)

    ''' <summary>
    ''' Also exposed read-only through Controlador; the constructor assigns it once and also sets it
    ''' as the DataContext.
    ''' </summary>
    Private WithEvents _Controlador As IControlador_Financeiro_Busca

    Public ReadOnly Property Controlador As IControlador_Financeiro_Busca
        Get
            Return _Controlador
        End Get
    End Property

    ''' <summary>
    ''' Example: when Ler_Nome returns "" for the origin screen, the title is "Parcelas  - Busca"
    ''' with two spaces. With no controller the title is Nothing, which Titulo_Tela_Underline turns
    ''' into an empty string.
    ''' </summary>
    Public ReadOnly Property Titulo_Tela As String
        Get
            If Controlador Is Nothing Then Return Nothing
            Dim Nome_Tela_Origem As String = Ex_Enumeradores.Ler_Nome(Controlador.Tela_Origem)
            If Nome_Tela_Origem = "" Then
                Return "Parcelas  - Busca"
            End If
            Return Nome_Tela_Origem & " - Busca"
        End Get
    End Property

    ''' <summary>
    ''' Replaces every space, so "Parcelas  - Busca" becomes "Parcelas__-_Busca".
    ''' </summary>
    Public ReadOnly Property Titulo_Tela_Underline As String
        Get
            If Titulo_Tela Is Nothing Then Return ""

            Return Titulo_Tela.Replace(" ", "_")
        End Get
    End Property


#End Region

#Region "Menu Configuração"
    ''' <summary>
    ''' Every setter raises a change notification through Envia_Propriedade_Alterada, passing its
    ''' own property name as a literal string. Renaming a property without changing that string
    ''' breaks the notification.
    ''' </summary>
    Property Controle_Expander() As Boolean
        Get
            Return _Controle_Expander
        End Get
        Set(ByVal value As Boolean)
            _Controle_Expander = value
            Envia_Propriedade_Alterada("Controle_Expander")
        End Set
    End Property


    ''' <summary>
    ''' Field initializers run before the constructor body, so both views receive Me before
    ''' InitializeComponent has run. The Boolean argument is the only difference between the carnê
    ''' view and the cheque view.
    ''' </summary>
    Private _Pesquisa_Carne As New ChequeCarneSearchView(False, Me)
    Private _Pesquisa_Cheques As New ChequeCarneSearchView(True, Me)

#End Region


#Region "Controles"


    ''' <summary>
    ''' One wait indicator per screen instance, created with the control.
    ''' </summary>
    Private _Espera_Circular As New Espera_Circular

#End Region

#Region "Formatos Personalizados"

#End Region


    ''' <summary>
    ''' Plural label for the counterpart. It stays "Clientes" for receivables, and the constructor
    ''' switches it to "Fornecedores" when Tipo_RecPag is Pagar.
    ''' </summary>
    Private _Nome_Cli_For As String = "Clientes"

#Region "Situação"

    ''' <summary>
    ''' Every situation flag starts as True, so all situations are allowed until a caller turns one
    ''' off.
    ''' </summary>
    Private _Permite_Alterar_Situacoes As Boolean = True
    Private _Exibir_Situacoes As Boolean = True

    Private _Permite_Em_Aberto As Boolean = True
    Private _Permite_Quitado As Boolean = True
    Private _Permite_Cancelado As Boolean = True
    Private _Permite_Somente_Renegociados As Boolean = True

    Private _Permite_Devolvido As Boolean = True
    Private _Permite_Descontado As Boolean = True
    Private _Permite_Depositado As Boolean = True
    Private _Permite_Repassado As Boolean = True
    Private _Permite_Custodiado As Boolean = True
    Private _Permite_Descontado_Baixado As Boolean = True


    Property Permite_Alterar_Situacoes() As Boolean
        Get
            Return _Permite_Alterar_Situacoes
        End Get
        Set(ByVal value As Boolean)
            _Permite_Alterar_Situacoes = value
            Envia_Propriedade_Alterada("Permite_Alterar_Situacoes")
        End Set
    End Property

    Property Exibir_Situacoes() As Boolean
        Get
            Return _Exibir_Situacoes
        End Get
        Set(ByVal value As Boolean)
            _Exibir_Situacoes = value
            Envia_Propriedade_Alterada("Exibir_Situacoes")
        End Set
    End Property

    Property Permite_Em_Aberto() As Boolean
        Get
            Return _Permite_Em_Aberto
        End Get
        Set(ByVal value As Boolean)
            _Permite_Em_Aberto = value
            Envia_Propriedade_Alterada("Permite_Em_Aberto")
        End Set
    End Property

    Property Permite_Quitado() As Boolean
        Get
            Return _Permite_Quitado
        End Get
        Set(ByVal value As Boolean)
            _Permite_Quitado = value
            Envia_Propriedade_Alterada("Permite_Quitado")
        End Set
    End Property

    Property Permite_Cancelado() As Boolean
        Get
            Return _Permite_Cancelado
        End Get
        Set(ByVal value As Boolean)
            _Permite_Cancelado = value
            Envia_Propriedade_Alterada("Permite_Cancelado")
        End Set
    End Property

    Property Permite_Somente_Renegociados() As Boolean
        Get
            Return _Permite_Somente_Renegociados
        End Get
        Set(ByVal value As Boolean)
            _Permite_Somente_Renegociados = value
            Envia_Propriedade_Alterada("Permite_Somente_Renegociados")
        End Set
    End Property


    Property Permite_Devolvido() As Boolean
        Get
            Return _Permite_Devolvido
        End Get
        Set(ByVal value As Boolean)
            _Permite_Devolvido = value
            Envia_Propriedade_Alterada("Permite_Devolvido")
        End Set
    End Property


    Property Permite_Descontado() As Boolean
        Get
            Return _Permite_Descontado
        End Get
        Set(ByVal value As Boolean)
            _Permite_Descontado = value
            Envia_Propriedade_Alterada("Permite_Descontado")
        End Set
    End Property

    Property Permite_Depositado() As Boolean
        Get
            Return _Permite_Depositado
        End Get
        Set(ByVal value As Boolean)
            _Permite_Depositado = value
            Envia_Propriedade_Alterada("Permite_Depositado")
        End Set
    End Property

    Property Permite_Repassado() As Boolean
        Get
            Return _Permite_Repassado
        End Get
        Set(ByVal value As Boolean)
            _Permite_Repassado = value
            Envia_Propriedade_Alterada("Permite_Repassado")
        End Set
    End Property

    Property Permite_Custodiado() As Boolean
        Get
            Return _Permite_Custodiado
        End Get
        Set(ByVal value As Boolean)
            _Permite_Custodiado = value
            Envia_Propriedade_Alterada("Permite_Custodiado")
        End Set
    End Property

    Property Permite_Descontado_Baixado() As Boolean
        Get
            Return _Permite_Descontado_Baixado
        End Get
        Set(ByVal value As Boolean)
            _Permite_Descontado_Baixado = value
            Envia_Propriedade_Alterada("Permite_Descontado_Baixado")
        End Set
    End Property


#End Region

#Region "Tipos de Conta"
    ''' <summary>
    ''' Account-type groups and payment methods also default to True. Organiza_Tela and
    ''' Menu_Opcoes_Click count only the three group flags.
    ''' </summary>
    Private _Permite_Forma_Grupo_Parcelamentos As Boolean = True
    Private _Permite_Forma_Grupo_Cheques As Boolean = True
    Private _Permite_Forma_Grupo_Cartoes As Boolean = True

    Private _Permite_Formas_Pagamento_Boleto As Boolean = True
    Private _Permite_Formas_Pagamento_Carne As Boolean = True
    Private _Permite_Formas_Pagamento_Carteira As Boolean = True
    Private _Permite_Formas_Pagamento_Cheque As Boolean = True
    Private _Permite_Formas_Pagamento_Cartao_Credito As Boolean = True
    Private _Permite_Formas_Pagamento_Cartao_Debito As Boolean = True
    Private _Permite_Formas_Pagamento_Cartao_Convenio As Boolean = True


    Property Permite_Forma_Grupo_Parcelamentos() As Boolean
        Get
            Return _Permite_Forma_Grupo_Parcelamentos
        End Get
        Set(ByVal value As Boolean)
            _Permite_Forma_Grupo_Parcelamentos = value
            Envia_Propriedade_Alterada("Permite_Forma_Grupo_Parcelamentos")
        End Set
    End Property

    Property Permite_Forma_Grupo_Cheques() As Boolean
        Get
            Return _Permite_Forma_Grupo_Cheques
        End Get
        Set(ByVal value As Boolean)
            _Permite_Forma_Grupo_Cheques = value
            Envia_Propriedade_Alterada("Permite_Forma_Grupo_Cheques")
        End Set
    End Property

    Property Permite_Forma_Grupo_Cartoes() As Boolean
        Get
            Return _Permite_Forma_Grupo_Cartoes
        End Get
        Set(ByVal value As Boolean)
            _Permite_Forma_Grupo_Cartoes = value
            Envia_Propriedade_Alterada("Permite_Forma_Grupo_Cartoes")
        End Set
    End Property


    Property Permite_Formas_Pagamento_Boleto() As Boolean
        Get
            Return _Permite_Formas_Pagamento_Boleto
        End Get
        Set(ByVal value As Boolean)
            _Permite_Formas_Pagamento_Boleto = value
            Envia_Propriedade_Alterada("Permite_Formas_Pagamento_Boleto")
        End Set
    End Property


    Property Permite_Formas_Pagamento_Carne() As Boolean
        Get
            Return _Permite_Formas_Pagamento_Carne
        End Get
        Set(ByVal value As Boolean)
            _Permite_Formas_Pagamento_Carne = value
            Envia_Propriedade_Alterada("Permite_Formas_Pagamento_Carne")
        End Set
    End Property


    Property Permite_Formas_Pagamento_Carteira() As Boolean
        Get
            Return _Permite_Formas_Pagamento_Carteira
        End Get
        Set(ByVal value As Boolean)
            _Permite_Formas_Pagamento_Carteira = value
            Envia_Propriedade_Alterada("Permite_Formas_Pagamento_Carteira")
        End Set
    End Property


    Property Permite_Formas_Pagamento_Cheque() As Boolean
        Get
            Return _Permite_Formas_Pagamento_Cheque
        End Get
        Set(ByVal value As Boolean)
            _Permite_Formas_Pagamento_Cheque = value
            Envia_Propriedade_Alterada("Permite_Formas_Pagamento_Cheque")
        End Set
    End Property


    Property Permite_Formas_Pagamento_Cartao_Credito() As Boolean
        Get
            Return _Permite_Formas_Pagamento_Cartao_Credito
        End Get
        Set(ByVal value As Boolean)
            _Permite_Formas_Pagamento_Cartao_Credito = value
            Envia_Propriedade_Alterada("Permite_Formas_Pagamento_Cartao_Credito")
        End Set
    End Property


    Property Permite_Formas_Pagamento_Cartao_Debito() As Boolean
        Get
            Return _Permite_Formas_Pagamento_Cartao_Debito
        End Get
        Set(ByVal value As Boolean)
            _Permite_Formas_Pagamento_Cartao_Debito = value
            Envia_Propriedade_Alterada("Permite_Formas_Pagamento_Cartao_Debito")
        End Set
    End Property


    Property Permite_Formas_Pagamento_Cartao_Convenio() As Boolean
        Get
            Return _Permite_Formas_Pagamento_Cartao_Convenio
        End Get
        Set(ByVal value As Boolean)
            _Permite_Formas_Pagamento_Cartao_Convenio = value
            Envia_Propriedade_Alterada("Permite_Formas_Pagamento_Cartao_Convenio")
        End Set
    End Property

    ''' <summary>
    ''' Separate flags for showing the account-type area and for enabling it, both True by default.
    ''' </summary>
    Private _Mostra_Tipos_Conta As Boolean = True
    Private _Habilita_Tipos_Conta As Boolean = True

    Property Mostra_Tipos_Conta() As Boolean
        Get
            Return _Mostra_Tipos_Conta
        End Get
        Set(ByVal value As Boolean)
            _Mostra_Tipos_Conta = value
            Envia_Propriedade_Alterada("Mostra_Tipos_Conta")
        End Set
    End Property

    Property Habilita_Tipos_Conta() As Boolean
        Get
            Return _Habilita_Tipos_Conta
        End Get
        Set(ByVal value As Boolean)
            _Habilita_Tipos_Conta = value
            Envia_Propriedade_Alterada("Habilita_Tipos_Conta")
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Unlike the other flags, this footer cheque-reading option starts as False.
    ''' </summary>
    Private _Mostra_Ler_Cheques_Rodape As Boolean = False
    Property Mostra_Ler_Cheques_Rodape() As Boolean
        Get
            Return _Mostra_Ler_Cheques_Rodape
        End Get
        Set(ByVal Value As Boolean)
            _Mostra_Ler_Cheques_Rodape = Value
            Envia_Propriedade_Alterada("Mostra_Ler_Cheques_Rodape")
        End Set
    End Property

#Region "Construtor"


    ''' <summary>
    ''' Qtde_Registros_Maximo overrides the controller's page size only when it is positive, so 0 or
    ''' a negative value keeps the controller's own Qtde_Por_Pagina. When no parent grids are
    ''' passed, this control's own root grid and content grid are used as the dialog hosts.
    ''' </summary>
    Public Sub New(ByVal Controlador As IControlador_Financeiro_Busca,
                  ByVal Verifica_Permissao_Tela_Configuracao As IVerifica_Permissao_Tela_Configuracao_Busca,
                   Optional ByVal Fechar_Tela_Automaticamente As Boolean = True,
                   Optional ByVal Tela_Raiz_Pai As Grid = Nothing,
                   Optional ByVal Tela_Em_Si_Pai As Grid = Nothing,
                   Optional ByVal Qtde_Registros_Maximo As Integer = 0)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        _Controlador = Controlador
        If Qtde_Registros_Maximo > 0 Then
            Controlador.Qtde_Por_Pagina = Qtde_Registros_Maximo
        End If

        ' Bindings in the XAML resolve against the controller, not against this control.
        Me.DataContext = Controlador

        _Fechar_Automatico = Fechar_Tela_Automaticamente

        ' IIf evaluates both branches and returns Object, so the chosen grid is converted back on
        ' assignment.
        _Tela_Raiz_Pai = IIf(Tela_Raiz_Pai IsNot Nothing, Tela_Raiz_Pai, Tela_Raiz_Contas_Rec_Busca)
        _Tela_Em_Si_Pai = IIf(Tela_Em_Si_Pai IsNot Nothing, Tela_Em_Si_Pai, Tela_Em_Si_Contas_Rec_Busca)
        _Verifica_Permissao_Tela_Configuracao = Verifica_Permissao_Tela_Configuracao

        ' The branch detail is filled while Desabilita_Buscas is True and the flag is cleared only
        ' afterwards. The ordering keeps the flag on for all three assignments of the current
        ' branch's order, code and name.
        _Controlador.Pesquisa_Filtro.Detalhe_Filial.Desabilita_Buscas = True
        _Controlador.Pesquisa_Filtro.Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem
        _Controlador.Pesquisa_Filtro.Detalhe_Filial.Valor_Chave = CInt(Ambiente.Filial_Atual.Instancia.Codigo)
        _Controlador.Pesquisa_Filtro.Detalhe_Filial.Valor_Detalhe = Ambiente.Filial_Atual.Instancia.Nome
        _Controlador.Pesquisa_Filtro.Detalhe_Filial.Desabilita_Buscas = False


        ' Holds the code of the opposite side: it stays Pagar's code for receivables and becomes
        ' Receber's code for payables. The grid named "Grid_" plus that code is later collapsed,
        ' which hides the filters meant for the other side.
        Dim Param_Tipo_Documento As String = Ex_Enumeradores.Ler_Codigo(Pagar_Receber.Pagar)
        If Controlador.Tipo_RecPag = Pagar_Receber.Pagar Then
            Param_Tipo_Documento = Ex_Enumeradores.Ler_Codigo(Pagar_Receber.Receber)
            Check_Recebimento.Content = "Por Pagamento"
            Check_Cliente.Content = "Por Fornecedor"
            _Nome_Cli_For = "Fornecedores"
            Check_Fornecedor_Custodia.Visibility = Visibility.Hidden
        End If

        ' Only the payment origin screen relabels the issue-date check to a plain date check.
        If Controlador.Tela_Origem = Tela_De_Origem.Financ_Pagamento Then
            Check_Emissao.Content = "Por Data"

        End If


        Dim Campo As Grid
        ' Casts every child to Grid in the query, so this loop expects Grid_Geral to hold only
        ' Grid children.
        For Each Campo In (From c As Grid In Grid_Geral.Children.Cast(Of Object) Where c.Name = "Grid_" & Param_Tipo_Documento)
            SetVisibilidade_Atual(Campo, False, Visibility.Collapsed, Nothing)
        Next


        ' Registered after the filter and labels are set up, so a completed or cancelled search
        ' always finds the screen ready.
        _Controlador.Adicionar_Handler_Pesquisa_Concluida(AddressOf _Busca_Parcelas_Pesquisa_Concluida)
        _Controlador.Adicionar_Handler_Pesquisa_Cancelada(AddressOf _Controlador_Pesquisa_Cancelada)
        ' Fields removed by configuration are collapsed before the property notifications and the
        ' situation refresh run.
        Remove_Campos_Filtro()

        Envia_Propriedade_Alterada_Das_Propriedades_Da_Tela()
        Atualizar_Situacoes_Conta()

    End Sub


#End Region

#Region "Métodos"

    ''' <summary>
    ''' BeginInvoke queues the wait-indicator hide on the UI thread and returns at once, so the
    ''' cancel callback does not block the thread that calls it.
    ''' </summary>
    Private Sub _Controlador_Pesquisa_Cancelada()
        Me.Dispatcher.BeginInvoke(New UiCallback(AddressOf HideCircularWaitAnimated))


    End Sub


    ''' <summary>
    ''' With auto-close on, the completion event is raised through Ocultar_Tela, which queues it on
    ''' the dispatcher. Otherwise Concluiu_Pesquisa is raised synchronously on whatever thread
    ''' called this handler.
    ''' </summary>
    Private Sub _Busca_Parcelas_Pesquisa_Concluida()
        If _Fechar_Automatico Then
            Ocultar_Tela(AddressOf RaiseSearchCompleted)

            Return
        End If


        RaiseEvent Concluiu_Pesquisa()

    End Sub

    ''' <summary>
    ''' Builds grid names from the configuration's Campos_Remover items by dropping the first four
    ''' characters of each item's text. Example: an item whose text is "ABCDValor" maps to
    ''' "Grid_Geral_Valor". Matching children of Grid_Geral are collapsed, and names with no
    ''' matching grid are ignored.
    ''' </summary>
    Sub Remove_Campos_Filtro()
        Dim Lista_Grid As New List(Of String)
        Dim Campo As Grid

        For Each Item In Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Campos_Remover
            ' Mid returns an empty string when the text has four characters or fewer, giving
            ' "Grid_Geral_", which only matches a grid with exactly that name.
            Lista_Grid.Add("Grid_Geral_" & Mid(Item.ToString, 5))
        Next

        ' Skips the query entirely when nothing is configured for removal.
        If Lista_Grid.Count > 0 Then
            For Each Campo In (From c As Grid In Grid_Geral.Children.Cast(Of Object) Where Lista_Grid.Contains(c.Name))
                SetVisibilidade_Atual(Campo, False, Visibility.Collapsed, Nothing)
            Next


        End If
    End Sub


    ''' <summary>
    ''' Does not change visibility itself. It queues the callback on the UI dispatcher, and a
    ''' Nothing callback makes the queued work a no-op.
    ''' </summary>
    Public Sub Ocultar_Tela(ByVal Executar_CallBack As CallBack)
        Me.Dispatcher.BeginInvoke(New UiCallback(Sub()


                                                     If Executar_CallBack IsNot Nothing Then

                                                         Executar_CallBack()
                                                     End If

                                                 End Sub))
    End Sub

    ''' <summary>
    ''' Controle is Object, so Focus and Mensagem_Erro are resolved late-bound at run time. Any
    ''' control passed must expose both members, or the call fails then. An unchecked or
    ''' indeterminate (Nothing) check box takes the Else branch and clears the error message.
    ''' </summary>
    Public Sub Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(ByRef Check As CheckBox, ByRef Controle As Object)

        If Check.IsChecked Then
            Controle.Focus()
        Else
            Controle.Mensagem_Erro = ""
        End If


    End Sub

    ''' <summary>
    ''' Moves the content grid for a filter item from Grid_Geral into Grid_Opcoes_Fixas, where it
    ''' takes row 0. An item with no matching grid is ignored.
    ''' </summary>
    Public Sub Adiciona_Opcoes_Fixas(ByVal Item As Itens_Filtro_Pesquisa)
        Dim Grid_Tela As Grid = Retorna_Grid_Conteudo(Ex_Enumeradores.Ler_Codigo(Item))
        If Grid_Tela IsNot Nothing Then

            ' Keeps the grid's original row in Tag before moving it. A numeric Tag is what
            ' Organiza_Tela later uses to restore a grid to that row in Grid_Geral.
            Grid_Tela.Tag = Grid.GetRow(Grid_Tela)

            Grid_Geral.Children.Remove(Grid_Tela)
            Grid_Opcoes_Fixas.Children.Add(Grid_Tela)
            Grid.SetRow(Grid_Tela, 0)


        End If
    End Sub

    ''' <summary>
    ''' Reacts only to MENU_CONFIGURAR_TELA, and any other menu item is ignored. The permission
    ''' check runs only when a verifier was passed to the constructor, so a Nothing verifier lets
    ''' any user open the settings.
    ''' </summary>
    Private Sub Menu_Opcoes_Click(sender As Object, e As RoutedEventArgs)
        Dim Nome_Busca As String = ""
        Dim Menu_Clicado As String = Retorna_Menu_Clicado(e.OriginalSource)
        Dim Qtde_Tipos_Disponiveis As Integer

        If Menu_Clicado = "MENU_CONFIGURAR_TELA" Then

            If _Verifica_Permissao_Tela_Configuracao IsNot Nothing Then 'A tela de contas a receber da loja não permite alterar a configuracao da tela pois aparece um botão 'aplicar'. Como ele é chamada para várias telas abaixo, não coloquei essa propriedade como True nas telas onde não iria aparecer esse botão, assim impossibilita da tela de configuracao abrir.
                If Not _Verifica_Permissao_Tela_Configuracao.Pode_Acessar_Tela_Configuracao_Busca Then

                    ' The denial dialog is shown over _Tela_Raiz_Pai, which may be a grid supplied
                    ' by the caller. The settings screen itself is always shown over this
                    ' control's own grids.
                    Dialogo.Exibir(_Tela_Raiz_Pai,
                           Tela_Em_Si_Contas_Rec_Busca,
                           "Atenção",
                           "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.",
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Medio,
                           Nothing,
                           Menu_Opcoes, Nothing, "", TextAlignment.Center, False, True, False
                           )
                    Exit Sub
                End If
            End If

            ' Counts how many of the three account-type groups are allowed. With one or none,
            ' there is nothing to choose between, so the settings screen hides its account-type
            ' option. Example: only cheques allowed gives a count of 1 and a hidden option.
            Qtde_Tipos_Disponiveis = 0
            If Permite_Forma_Grupo_Cartoes Then
                Qtde_Tipos_Disponiveis += 1
            End If
            If Permite_Forma_Grupo_Cheques Then
                Qtde_Tipos_Disponiveis += 1
            End If
            If Permite_Forma_Grupo_Parcelamentos Then
                Qtde_Tipos_Disponiveis += 1
            End If

            Nome_Busca = "Configurações - " & Titulo_Tela

            _Tela_Configuracoes = New ReceivableAccountSearchSettingsScreen(Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes, Nome_Busca)

            If Qtde_Tipos_Disponiveis <= 1 Then

                _Tela_Configuracoes.Exibe_Tipo_Conta = False

            End If

            ' Payable searches never offer the account-type choice, whatever the count.
            If Controlador.Tipo_RecPag = Pagar_Receber.Pagar Then
                _Tela_Configuracoes.Exibe_Tipo_Conta = False
            End If

            _Tela_Configuracoes.Cab_Nome_Contas_Rec_Busca_Config.Text = "Configurações - " & Titulo_Tela

            ' The log entry uses the header text just set, so it records the full "Configurações -
            ' " title.
            Log.Escrever_Log_Busca_Financeiro(Modulo.Documentos,
                                          _Tela_Configuracoes.Cab_Nome_Contas_Rec_Busca_Config.Text,
                                          Acao_BASICO.Configuracao)

            Exibir_Tela(_Tela_Configuracoes,
                        Tela_Raiz_Contas_Rec_Busca,
                        Tela_Em_Si_Contas_Rec_Busca,
                        True,
                        300,
                        0,
                        True,
                        Nothing,
                        Nothing,
                        False,
                        Nothing
                        )


        End If


    End Sub

    ''' <summary>
    ''' Restores panels to their layout and then selects the account-type group. It walks
    ''' Grid_Opcoes_Gerais backwards because removing a child shifts the indexes of the ones after
    ''' it. Only Grid children with a numeric Tag are moved back to Grid_Geral at the row stored in
    ''' that Tag.
    ''' </summary>
    Private Sub Organiza_Tela()
        Dim Qtde_Grupos As Integer
        Dim Telinha As Grid

        For Egrid As Integer = Grid_Opcoes_Gerais.Children.Count - 1 To 0 Step -1
            If TypeOf Grid_Opcoes_Gerais.Children(Egrid) Is Grid Then
                Telinha = Grid_Opcoes_Gerais.Children(Egrid)
                If Telinha.Tag IsNot Nothing AndAlso IsNumeric(Telinha.Tag) Then
                    Grid_Opcoes_Gerais.Children.Remove(Telinha)
                    Grid_Geral.Children.Add(Telinha)
                    Grid.SetRow(Telinha, Telinha.Tag)
                End If
            End If
        Next

        ' The three configured fields are passed to Ajusta_Item with positions 0, 1 and 2, in that
        ' order.
        Ajusta_Item(Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Campo1, 0)
        Ajusta_Item(Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Campo2, 1)
        Ajusta_Item(Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Campo3, 2)

        Qtde_Grupos = 0
        If Permite_Forma_Grupo_Parcelamentos Then
            Qtde_Grupos += 1
        End If
        If Permite_Forma_Grupo_Cheques Then
            Qtde_Grupos += 1
        End If
        If Permite_Forma_Grupo_Cartoes Then
            Qtde_Grupos += 1
        End If


        ' With at most one group allowed, that group is checked. With none allowed, no group is
        ' checked.
        If Qtde_Grupos <= 1 Then
            If Permite_Forma_Grupo_Parcelamentos Then
                Grupo_Parcelamentos.IsChecked = True
            End If
            If Permite_Forma_Grupo_Cheques Then
                Grupo_Cheques.IsChecked = True
            End If
            If Permite_Forma_Grupo_Cartoes Then
                Grupo_Cartoes.IsChecked = True
            End If

        Else
            ' With two or more groups allowed, the configured Tipos_De_Conta code picks the group
            ' to check. A code that matches none of the three cases leaves the group checks as
            ' they were.
            Select Case Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Tipos_De_Conta


                Case Ex_Enumeradores.Ler_Codigo(Tipos_De_Conta_Grupo.Parcelamentos)
                    Grupo_Parcelamentos.IsChecked = True

                Case Ex_Enumeradores.Ler_Codigo(Tipos_De_Conta_Grupo.Cheques)
                    Grupo_Cheques.IsChecked = True

                Case Ex_Enumeradores.Ler_Codigo(Tipos_De_Conta_Grupo.Cartao)
                    Grupo_Cartoes.IsChecked = True

            End Select

        End If

    End Sub

#End Region


End Class
