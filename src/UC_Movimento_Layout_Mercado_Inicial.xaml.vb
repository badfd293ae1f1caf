' Collects the header choices for a new movement on the market layout screen: customer or
' supplier, operation, first vendor, commissioned party, price table, cash register, note model
' and presence indicator. It checks them and raises Novo_Movimento. The customer, vendor,
' commissioned and operation fields share one path. The magnifier opens a search overlay and
' raises a _Buscando flag, the search result fills the Codigo/Nome properties, and LostFocus
' resolves a typed code through a Seta method. The Seta methods load the row into a sub-controller
' of the parent screen's movement controller, which this panel shares, then copy the row's order,
' code and name back.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls

''' <summary>
''' Usercontrol com inicial do movimento
''' </summary>
Partial Public Class UC_Movimento_Layout_Mercado_Inicial
    Implements ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' True only when neither the customer rule nor the configuration blocks changing the
    ''' operation. Setters that can change either input also raise a notice for this name, so the
    ''' operation field re-reads it.
    ''' </summary>
    Public ReadOnly Property Habilita_Operacao As Boolean
        Get
            Return Not (Operacao_Bloqueada_Por_Cliente Or Operacao_Bloqueada_Por_Configuracao)

        End Get
    End Property

    ''' <summary>
    ''' Returns False while no parent screen is set. Cliente_Clicou_Lupa uses this value to choose
    ''' between searching customers and searching suppliers.
    ''' </summary>
    Public ReadOnly Property Movimento_E_Saida As Boolean
        Get
            If Me._Tela_Pai Is Nothing Then
                Return False

            Else
                ' Only the Saida direction counts; any other value of Entrada_Saida_Enum falls
                ' through to the final False.
                If CType(Me._Tela_Pai.Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida).Entrada_Saida_Enum = Enumerador.Movimento.Tipo_Movimento.Saida Then
                    Return True

                End If

            End If

            Return False

        End Get
    End Property

    ''' <summary>
    ''' Blocks the operation field when the configuration demands the customer's default operation
    ''' and the loaded customer row has one for the movement's direction. Example: with
    ''' EXIGE_OPERACAO_PADRAO_CLIENTE on and Ordem_Operacao_Padrao_Saida 7 on a Saida movement, the
    ''' result is True; with that order at 0 it is False.
    ''' </summary>
    Public ReadOnly Property Operacao_Bloqueada_Por_Cliente As Boolean
        Get
            ' Entrada reads the default entry operation; every other direction reads the default
            ' exit operation in the Else branch.
            If CType(Me._Tela_Pai.Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida).Entrada_Saida_Enum = Enumerador.Movimento.Tipo_Movimento.Entrada Then
                If Not Me._Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.EXIGE_OPERACAO_PADRAO_CLIENTE OrElse Me._Tela_Pai.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Entrada = 0 Then
                    Return False

                Else
                    Return True

                End If

            Else
                If Not Me._Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.EXIGE_OPERACAO_PADRAO_CLIENTE OrElse Me._Tela_Pai.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Saida = 0 Then
                    Return False

                Else
                    Return True

                End If

            End If

        End Get
    End Property

    ''' <summary>
    ''' True whenever the movement configuration does not allow changing the default operation,
    ''' whatever customer is loaded.
    ''' </summary>
    Public ReadOnly Property Operacao_Bloqueada_Por_Configuracao As Boolean
        Get
            Return Not Me._Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.ALTERAR_OPERACAO_PADRAO

        End Get
    End Property

#Region "Atributos"
    ''' <summary>
    ''' Order of the chosen price table; B_Nova_Click passes this field directly to Novo_Movimento.
    ''' </summary>
    Protected _Ordem_Tabela_Preco As Integer

    Property Ordem_Tabela_Preco As Integer
        Get
            Return Me._Ordem_Tabela_Preco

        End Get
        Set(ByVal value As Integer)
            Me._Ordem_Tabela_Preco = value
            Me.Envia_Propriedade_Alterada("Ordem_Tabela_Preco")
            ' ALTERAR_TABELA_PADRAO depends on the customer row rather than on this value. Raising
            ' it here lets the table combo re-read whether it may be edited each time the table is
            ' set, such as after a customer change.
            Me.Envia_Propriedade_Alterada("ALTERAR_TABELA_PADRAO")

        End Set
    End Property

    ''' <summary>
    ''' Decides whether the price table may be changed. For Saida it is True only when the
    ''' configuration allows it and the customer row has no table of its own, so a customer with
    ''' table 3 locks the field even with the setting on. For other directions the configuration
    ''' alone decides.
    ''' </summary>
    Public ReadOnly Property ALTERAR_TABELA_PADRAO As Boolean
        Get
            If CType(Me.Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida).Entrada_Saida_Enum = Enumerador.Movimento.Tipo_Movimento.Saida Then
                If Not Me.Controlador_Movimento.Configuracoes_Movimento.ALTERAR_TABELA_PADRAO OrElse Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco <> 0 Then
                    Return False

                Else
                    Return True

                End If

            Else
                Return Me.Controlador_Movimento.Configuracoes_Movimento.ALTERAR_TABELA_PADRAO

            End If

        End Get
    End Property

    ''' <summary>
    ''' Cast of the parent's movement controller, used by most members here. CType throws if the
    ''' parent holds a controller of another type, so the parent must hold a
    ''' Classe_Movimento_Saida_Tela_Saida.
    ''' </summary>
    Public ReadOnly Property Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida
        Get
            Return CType(Me._Tela_Pai.Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida)

        End Get
    End Property


    ''' <summary>
    ''' Parent screen given to the constructor. It supplies the movement controller, the root grid
    ''' that hosts the search overlays, and the permission flags read by the buttons.
    ''' </summary>
    Protected _Tela_Pai As Tela_Movimento_Layout_Saida_Mercado
    Public ReadOnly Property Tela_Pai As Tela_Movimento_Layout_Saida_Mercado
        Get
            Return Me._Tela_Pai

        End Get
    End Property


    ''' <summary>
    ''' A new search screen is created on each magnifier click. Because the fields are WithEvents,
    ''' assigning the new instance moves the Handles clauses below onto it, so Terminou_Pesquisa
    ''' always comes from the current search.
    ''' </summary>
    Protected WithEvents _Tela_Busca_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_MovimentoBase, Classe_Cli_For, Tela_Cli_For)
    Protected WithEvents _Tela_Busca_Vendedor As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    Protected WithEvents _Tela_Busca_Vendedor_2 As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    Protected WithEvents _Tela_Busca_Comissionado As Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_MovimentoBase, Classe_Cli_For_Movimento, Tela_Cli_For)
    ''' <summary>
    ''' Customer order chosen in the panel. After a search it can differ from the controller row
    ''' until Seta_Cliente loads that row.
    ''' </summary>
    Protected _Ordem_Cli_For As String
    Protected _Codigo_Cli_For As String
    ''' <summary>
    ''' Customer code shown in the search field. The setter also re-raises the operation lock
    ''' properties so the operation field re-evaluates whenever a customer is picked or cleared.
    ''' </summary>
    Property Codigo_Cli_For As String
        Get
            Return _Codigo_Cli_For

        End Get
        Set(ByVal value As String)
            _Codigo_Cli_For = value
            Me.Envia_Propriedade_Alterada("Codigo_Cli_For")
            Me.Envia_Propriedade_Alterada("Habilita_Operacao")
            Me.Envia_Propriedade_Alterada("Operacao_Bloqueada_Por_Cliente")
            Me.Envia_Propriedade_Alterada("Operacao_Bloqueada_Por_Configuracao")

        End Set

    End Property

    Protected _Nome_Cli_For As String
    Property Nome_Cli_For As String
        Get
            Return _Nome_Cli_For

        End Get
        Set(ByVal value As String)
            _Nome_Cli_For = value
            Me.Envia_Propriedade_Alterada("Nome_Cli_For")

        End Set

    End Property

    ''' <summary>
    ''' Order of the default operation that Seta_Cliente took from the customer. Its setter
    ''' re-raises the lock properties that depend on the customer.
    ''' </summary>
    Protected _Operacao_Cli_For As Integer

    Property Operacao_Cli_For As Integer
        Get
            Return _Operacao_Cli_For

        End Get
        Set(ByVal value As Integer)
            _Operacao_Cli_For = value
            Me.Envia_Propriedade_Alterada("Operacao_Cli_For")
            Me.Envia_Propriedade_Alterada("Operacao_Bloqueada_Por_Cliente")
            Me.Envia_Propriedade_Alterada("Operacao_Bloqueada_Por_Configuracao")
            Me.Envia_Propriedade_Alterada("Habilita_Operacao")

        End Set

    End Property

    ''' <summary>
    ''' The _Buscando_ flags are True while a search overlay is open for that field. The matching
    ''' LostFocus handler skips resolving the typed code meanwhile, because focus leaves the field
    ''' when the overlay takes over.
    ''' </summary>
    Protected _Buscando_Cli_For As Boolean

    ''' <summary>
    ''' Operation order chosen in the panel. Operacao_LostFocus compares it with the controller row
    ''' to tell a fresh choice from the operation already loaded.
    ''' </summary>
    Protected _Ordem_Operacao As Integer
    Protected _Codigo_Operacao As String
    Property Codigo_Operacao As String
        Get
            Return _Codigo_Operacao

        End Get
        Set(ByVal value As String)
            _Codigo_Operacao = value
            Me.Envia_Propriedade_Alterada("Codigo_Operacao")

        End Set

    End Property

    Protected _Nome_Operacao As String
    Property Nome_Operacao As String
        Get
            Return _Nome_Operacao

        End Get
        Set(ByVal value As String)
            _Nome_Operacao = value
            Me.Envia_Propriedade_Alterada("Nome_Operacao")

        End Set

    End Property

    Protected _Tipo_Operacao As String
    Property Tipo_Operacao As String
        Get
            Return _Tipo_Operacao

        End Get
        Set(ByVal value As String)
            _Tipo_Operacao = value
            Me.Envia_Propriedade_Alterada("Tipo_Operacao")

        End Set

    End Property

    Protected _Buscando_Operacao As Boolean
    ''' <summary>
    ''' Vendor order kept by the panel and sent as the first vendor in Novo_Movimento.
    ''' </summary>
    Protected _Ordem_Vendedor As Integer
    Protected _Codigo_Vendedor As String
    Property Codigo_Vendedor As String
        Get
            Return _Codigo_Vendedor

        End Get
        Set(ByVal value As String)
            _Codigo_Vendedor = value
            Me.Envia_Propriedade_Alterada("Codigo_Vendedor")

        End Set

    End Property

    Protected _Nome_Vendedor As String
    Property Nome_Vendedor As String
        Get
            Return _Nome_Vendedor

        End Get
        Set(ByVal value As String)
            _Nome_Vendedor = value
            Me.Envia_Propriedade_Alterada("Nome_Vendedor")

        End Set

    End Property

    Protected _Buscando_Vendedor As Boolean

    Protected _Ordem_Vendedor_2 As Integer
    Protected _Codigo_Vendedor_2 As String
    Property Codigo_Vendedor_2 As String
        Get
            Return _Codigo_Vendedor_2

        End Get
        Set(ByVal value As String)
            _Codigo_Vendedor_2 = value
            Me.Envia_Propriedade_Alterada("Codigo_Vendedor_2")

        End Set

    End Property

    Protected _Nome_Vendedor_2 As String
    Property Nome_Vendedor_2 As String
        Get
            Return _Nome_Vendedor_2

        End Get
        Set(ByVal value As String)
            _Nome_Vendedor_2 = value
            Me.Envia_Propriedade_Alterada("Nome_Vendedor_2")

        End Set

    End Property

    Protected _Buscando_Vendedor_2 As Boolean

    ''' <summary>
    ''' Order of the commissioned party, filled by its search or by Seta_Comissionado.
    ''' </summary>
    Protected _Ordem_Comissionado As Integer
    ''' <summary>
    ''' Operation search overlay. Its Fechou_Janela and Selecionou_Entidade events end the search
    ''' and lower _Buscando_Operacao.
    ''' </summary>
    Protected WithEvents _Tela_Busca_Basica_Operacao As Tela_Busca_Basicos(Of Operacoes, Operacoes)
    Protected _Codigo_Comissionado As String
    Property Codigo_Comissionado As String
        Get
            Return _Codigo_Comissionado
        End Get
        Set(ByVal value As String)
            Me._Codigo_Comissionado = value
            Me.Envia_Propriedade_Alterada("Codigo_Comissionado")

        End Set

    End Property

    Protected _Nome_Comissionado As String
    Property Nome_Comissionado As String
        Get
            Return Me._Nome_Comissionado

        End Get
        Set(ByVal value As String)
            Me._Nome_Comissionado = value
            Me.Envia_Propriedade_Alterada("Nome_Comissionado")

        End Set

    End Property

    Protected _Buscando_Comissionado As Boolean

    ''' <summary>
    ''' Note model code. It starts as an empty string so the indicator list has a value to filter
    ''' with before the constructor assigns the caller's model.
    ''' </summary>
    Private _Modelo_Nota As String = ""
    Property Modelo_Nota As String
        Get
            Return _Modelo_Nota

        End Get
        Set(ByVal value As String)
            _Modelo_Nota = value
            Me.Envia_Propriedade_Alterada("Modelo_Nota")
            ' The presence indicator choices depend on the model, so the list binding is told to
            ' re-read on every model change.
            Me.Envia_Propriedade_Alterada("Lista_Tipo_Indicador_Presencial_Nota")
            ' Changing the model resets the indicator: model "E" gives Operacao_Presencial and any
            ' other code gives Nao_se_aplica. A caller that wants a specific indicator must set
            ' Indicador_Presencial after the model, as the constructor does.
            Select Case value
                Case "E"
                    Me.Indicador_Presencial = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Tipo_Indicador_Presencial_Nota.Operacao_Presencial)

                Case Else
                    Me.Indicador_Presencial = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Tipo_Indicador_Presencial_Nota.Nao_se_aplica)

            End Select

        End Set

    End Property

    Private _Indicador_Presencial As String = ""
    Property Indicador_Presencial As String
        Get
            Return _Indicador_Presencial

        End Get
        Set(ByVal value As String)
            _Indicador_Presencial = value
            Me.Envia_Propriedade_Alterada("Indicador_Presencial")

        End Set

    End Property

    ''' <summary>
    ''' Last operation entity chosen in the search or loaded by Seta_Operacao.
    ''' </summary>
    Private _Operacao_Selecionada As Operacoes
    Protected Property Operacao_Selecionada As Operacoes
        Get
            Return Me._Operacao_Selecionada

        End Get
        Set(ByVal value As Operacoes)
            Me._Operacao_Selecionada = value

        End Set

    End Property

    ''' <summary>
    ''' Control to focus when the panel first loads; the Loaded handler uses it once and then clears
    ''' it.
    ''' </summary>
    Private _Proximo_Foco As Control
    Public Property Proximo_Foco As Control
        Get
            Return _Proximo_Foco

        End Get
        Set(ByVal value As Control)
            _Proximo_Foco = value

        End Set

    End Property

    ''' <summary>
    ''' Cash register lookup helper. Its Valor_Salvar holds the order of the chosen register, which
    ''' is sent in Novo_Movimento.
    ''' </summary>
    Private WithEvents _Detalhe_Caixa As Detalhes_Sub_Tabela(Of Caixas)
    Public Property Detalhe_Caixa As Detalhes_Sub_Tabela(Of Caixas)
        Get
            Return _Detalhe_Caixa

        End Get
        Set(ByVal value As Detalhes_Sub_Tabela(Of Caixas))
            _Detalhe_Caixa = value
            Me.Envia_Propriedade_Alterada("Detalhe_Caixa")

        End Set
    End Property

    ''' <summary>
    ''' Passes the parent's permission through so bindings on this panel can read it.
    ''' </summary>
    Public ReadOnly Property Permite_Alterar_Caixa_Padrao As Boolean
        Get
            Return Me.Tela_Pai.Permite_Alterar_Caixa_Padrao

        End Get
    End Property

#End Region

#Region "Eventos"
    ''' <summary>
    ''' Evento disparado ao alterar uma propriedade
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raised by B_Nova_Click once every check passes. It carries the orders and display values the
    ''' parent needs to open the movement.
    ''' </summary>
    Public Event Novo_Movimento(ByVal Ordem_Operacao As Integer, ByVal Ordem_Cli_For As Long, _
                     ByVal Ordem_Vendedor_1 As Integer, ByVal Codigo_Vendedor_1 As Integer, ByVal Nome_Vendedor_1 As String, _
                     ByVal Ordem_Tabela_Preco As Integer, ByVal Nome_Tabela_Preco As String, _
                     ByVal Ordem_Vendedor_2 As Integer, ByVal Codigo_Vendedor_2 As Integer, ByVal Nome_Vendedor_2 As String, _
                     ByVal Ordem_Comissionado As Integer, ByVal Codigo_Comissionado As Integer, ByVal Nome_Comissionado As String, _
                     ByVal Ordem_Caixa As Integer)
    ''' <summary>
    ''' Raised by Terminou_Trocar_Cliente each time a customer is picked, cleared or reloaded.
    ''' </summary>
    Public Event Trocou_Cliente()
    ''' <summary>
    ''' Raised by the exit button and by the Escape key.
    ''' </summary>
    Public Event Sair()

#End Region

#Region "Construtor"
    'Variáveis de Entrada
    Private _Ordem_Operacao_Inicial As Integer

    ''' <summary>
    ''' Construtor da tela
    ''' </summary>
    ''' <param name="Tela_Pai">Tela Pai que está invocando a tela</param>
    ''' <param name="Ordem_Operacao_Inicial">Ordem da Operação Inicial do SHOP9</param>
    ''' <param name="Ordem_Cliente_Inicial">Ordem do Cliente Inicial do SHOP9</param>
    ''' <param name="Ordem_Vendedor_Inicial">Ordem do Vendedor Inicial do SHOP9</param>
    Public Sub New(ByVal Tela_Pai As Tela_Movimento_Layout_Saida_Mercado, ByVal Ordem_Operacao_Inicial As Integer, ByVal Ordem_Cliente_Inicial As Long, ByVal Ordem_Vendedor_Inicial As Integer, ByVal Ordem_Tabela_Inicial As Integer, ByVal Ordem_Vendedor2_Inicial As Integer, ByVal Ordem_Comissionado_Inicial As Integer, ByVal Cod_Modelo_Nota As String, ByVal Cod_Indicador_Presencial As String)
        ' The order of steps matters. The operation is set first, then the customer, whose
        ' Seta_Cliente may replace that operation with the customer's default and, for Saida, load
        ' the customer's vendor.
        MyBase.New()
        Me.InitializeComponent()

        'Fixar Variáveis de Entrada
        Me._Tela_Pai = Tela_Pai
        ' Zero or negative starting orders leave the matching field blank.
        If Ordem_Operacao_Inicial > 0 Then
            Me.Seta_Operacao(Ordem_Operacao_Inicial)

        End If

        If Ordem_Cliente_Inicial > 0 Then
            Me.Seta_Cliente(Ordem_Cliente_Inicial)
            ' A customer's own price table wins over the table passed in. With table 3 on the
            ' customer and 1 passed, the panel uses 3.
            If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco <> 0 Then
                Ordem_Tabela_Inicial = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco

            End If

        End If

        ' The vendor passed in is applied when there is no starting customer, the movement is not
        ' Saida, or that customer has no default vendor. Otherwise Seta_Cliente has already
        ' handled the customer's vendor.
        If Ordem_Cliente_Inicial = 0 OrElse Me.Controlador_Movimento.Tipo_Operacao <> Enumerador.Tipos_Operacao.Saida OrElse Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor = 0 Then
            If Ordem_Vendedor_Inicial > 0 Then
                Me.Seta_Vendedor(Ordem_Vendedor_Inicial)

            End If

        End If

        ' This is set after Seta_Cliente because Terminou_Trocar_Cliente runs inside that call
        ' while _Ordem_Operacao_Inicial is still 0. The field receives the starting table order,
        ' which Terminou_Trocar_Cliente later uses as the fallback for customers without a table.
        ' Example: start with table 1 and no customer, then pick a customer without a table; table
        ' 1 is kept.
        If Ordem_Tabela_Inicial > 0 Then
            Me.Ordem_Tabela_Preco = Ordem_Tabela_Inicial
            Me._Ordem_Operacao_Inicial = Ordem_Tabela_Inicial

        End If

        ' The model setter resets the indicator, so the caller's indicator is applied on the next
        ' line and keeps its value.
        Me.Modelo_Nota = Cod_Modelo_Nota
        Me.Indicador_Presencial = Cod_Indicador_Presencial
        ' These computed properties depend on the parent, customer and operation set above, so
        ' they are raised once all of that state is in place.
        Me.Envia_Propriedade_Alterada("Movimento_E_Saida")
        Me.Envia_Propriedade_Alterada("Habilita_Operacao")
        Me.Envia_Propriedade_Alterada("Operacao_Bloqueada_Por_Cliente")
        Me.Envia_Propriedade_Alterada("Operacao_Bloqueada_Por_Configuracao")
        Me.Envia_Propriedade_Alterada("ALTERAR_TABELA_PADRAO")

        '' Configura o filtro de caixas da filial atual para busca
        Me.Detalhe_Caixa = New Detalhes_Sub_Tabela(Of Caixas)(Ambiente.Banco_Dados.Conexao_Shop9, _
                                                              "Codigo", _
                                                              "Nome", _
                                                              "Ordem", _
                                                              99999, _
                                                              (Function(C) C.Codigo > 0 And C.Ordem_Filial = CType(Ambiente.Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Ordem), _
                                                              "", _
                                                              Nothing)

        ' Preselects the movement's default cash register.
        Me.Detalhe_Caixa.Valor_Salvar = Me.Controlador_Movimento.Ordem_Caixa_Padrao

    End Sub

#End Region

#Region "Componentes Visuais"
#Region "Métodos"
#Region "Cliente"
    ''' <summary>
    ''' Registering a new customer or supplier is handled by the parent screen; this panel only
    ''' passes the root screen and itself.
    ''' </summary>
    Private Sub Button_Adicionar_Cli_For_Click() Handles Button_Adicionar_Cli_For.Click
        Me._Tela_Pai.Adicionar_Cli_For(Me.Tela_Pai.Tela_Raiz, Me.Tela_Em_Si)

    End Sub

    ''' <summary>
    ''' The searching flag is set first so the LostFocus fired when the overlay opens does not try
    ''' to resolve the half-typed text.
    ''' </summary>
    Private Sub Cliente_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Cliente.Clicou_Lupa
        Me._Buscando_Cli_For = True
        Me._Tela_Busca_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_MovimentoBase, Classe_Cli_For, Tela_Cli_For)(String.Concat(Me.Controlador_Movimento.Titulo_Cli_For, " - Busca"),
                                                                         New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                         "Estilo_Expander_Busca_Movimento",
                                                                         "Estilo_Borda_Externa_Movimento", "Nome",
                                                                         New CustomerSupplierSearchFilterView,
                                                                         Nothing, Nothing, True, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                         Ambiente.Versao_Shop.Todas,
                                                                         New Classe_Cli_For_Movimento,
                                                                         Nothing, Nothing, "", Nothing)

        ' Photo search is on only for the complete template, both on opening and each time the
        ' user switches template.
        AddHandler Me._Tela_Busca_Cliente.Alterou_Template,
            Sub(send As Object, Nome_Template As String)
                Me._Tela_Busca_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
            End Sub

        Me._Tela_Busca_Cliente.Controlador.Pesquisar_Fotos = Me._Tela_Busca_Cliente.Layout_Inicial = "Busca_Completa_CliFor"
        Me._Tela_Busca_Cliente.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(False, "Cli_For")
        ' Saida movements search customers and other movements search suppliers; every other party
        ' type is switched off.
        Me._Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Cliente = Me.Movimento_E_Saida
        Me._Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Comissionado = False
        Me._Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Fornecedor = Not Me.Movimento_E_Saida
        Me._Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Funcionario = False
        Me._Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Outros = False
        Me._Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Revendedor = False

        ' The current field text seeds the search, and the overlay is anchored to the customer
        ' field.
        Me._Tela_Busca_Cliente.Abrir_Selecao(Me.Tela_Pai.Grid_Raiz, Me.Tela_Em_Si,
                                                            Busca_Cliente,
                                                            Busca_Cliente.Text,
                                                            New Thickness(100),
                                                            Me.Busca_Cliente, False, True, True, True, True)

    End Sub

    ''' <summary>
    ''' Cancel clears the customer fields and returns focus for retyping. A selection fills the
    ''' order, code and name but does not load the controller row; Seta_Cliente loads it later, from
    ''' Cliente_LostFocus or from B_Nova_Click.
    ''' </summary>
    Private Sub _Tela_Busca_Cliente_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As View_Cli_For_Movimento) Handles _Tela_Busca_Cliente.Terminou_Pesquisa
        Me._Buscando_Cli_For = False
        If Cancelado Then
            Me._Ordem_Cli_For = 0
            Me.Codigo_Cli_For = ""
            Me.Nome_Cli_For = ""
            Me.Busca_Cliente.Focus()
        Else
            Me._Ordem_Cli_For = Entidade_Selecionada.Ordem
            Me.Codigo_Cli_For = Entidade_Selecionada.Codigo.ToString
            Me.Nome_Cli_For = Entidade_Selecionada.Nome
            Terminou_Trocar_Cliente()
        End If

    End Sub

    ''' <summary>
    ''' Common follow-up after any customer change: it tells the parent, refreshes the lock flags
    ''' and picks the price table. Example: a customer with table 2 sets table 2. A customer without
    ''' a table falls back to _Ordem_Operacao_Inicial. If both are 0, the current table stays.
    ''' </summary>
    Private Sub Terminou_Trocar_Cliente()
        Me.Envia_Trocou_Cliente()
        Me.Envia_Propriedade_Alterada("Habilita_Operacao")
        Me.Envia_Propriedade_Alterada("Operacao_Bloqueada_Por_Cliente")
        Me.Envia_Propriedade_Alterada("Operacao_Bloqueada_Por_Configuracao")
        If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco <> 0 Then
            Me.Ordem_Tabela_Preco = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco

        ElseIf _Ordem_Operacao_Inicial <> 0 Then
            Me.Ordem_Tabela_Preco = _Ordem_Operacao_Inicial

        End If

        ' Raised again because the customer row decides whether the table stays editable.
        Me.Envia_Propriedade_Alterada("ALTERAR_TABELA_PADRAO")

    End Sub

    ''' <summary>
    ''' Resolves a typed customer code when the field loses focus. Nothing happens while a search is
    ''' open, while the parent is searching for a movement, or once a movement is loaded (its
    ''' Linha.Ordem is nonzero), so this handler does not replace a loaded movement's customer.
    ''' </summary>
    Private Sub Cliente_LostFocus(sender As Object, e As RoutedEventArgs) Handles Busca_Cliente.LostFocus
        If Not Me._Buscando_Cli_For Then
            If Me.Tela_Pai.Buscando_Movimento Then
                Exit Sub

            End If

            If Me.Tela_Pai.Controlador_Movimento.Linha.Ordem <> 0 Then
                Exit Sub

            End If

            ' Text that is not a number, such as part of a name, clears the code, so it resolves
            ' as code 0.
            If Not IsNumeric(Me.Busca_Cliente.Text) Then
                Me._Ordem_Cli_For = 0
                Me.Codigo_Cli_For = ""

            End If

            Dim Codigo As Long
            If Me.Codigo_Cli_For = "" Then
                Codigo = 0

            Else
                ' Implicit string-to-Long conversion; a negative code is treated as 0.
                Codigo = Me.Codigo_Cli_For
                If Codigo < 0 Then
                    Codigo = 0

                End If

            End If

            ' A code equal to the loaded row's means nothing new was typed: the display is
            ' refreshed and a code of 0 is shown as empty. Any other code resets the order so
            ' Seta_Cliente looks up by code. Example: with row code 15, typing "15" only
            ' refreshes; "16" loads customer 16, or a blank row if none matches.
            If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Codigo <> Codigo Then
                Me._Ordem_Cli_For = 0

            Else
                Me.Atualiza_Cliente()
                If Me.Codigo_Cli_For = "0" Then
                    Me.Codigo_Cli_For = ""

                End If

                Exit Sub

            End If

            Me.Seta_Cliente(CLng(Me._Ordem_Cli_For), Codigo)

        End If

    End Sub

    ''' <summary>
    ''' Loads a customer into the controller. If both arguments are 0 it starts a blank row; if only
    ''' the order is 0 it looks up by code; otherwise it looks up by order. A failed lookup also
    ''' leaves a blank row. Both lookups pass the movement's overdue-accounts, overdue-days and
    ''' credit-limit settings.
    ''' </summary>
    Public Sub Seta_Cliente(ByVal Ordem As Long, Optional ByVal Codigo As Long = 0)
        If Ordem = 0 AndAlso Codigo = 0 Then
            Me.Controlador_Movimento.Controlador_Cli_For.Nova_Linha()

        ElseIf Ordem = 0 Then
            If Not Me.Controlador_Movimento.Controlador_Cli_For.Acha1_Movimento_Codigo(Codigo, False, Me.Controlador_Movimento.Pesquisar_Contas_Atrasadas_Cli_For, Me.Controlador_Movimento.Prazo_Dias_Considerar_Atraso_Contas, Me.Controlador_Movimento.Verifica_Limite_Credito) Then
                Me.Controlador_Movimento.Controlador_Cli_For.Nova_Linha()

            End If

        Else
            If Not Me.Controlador_Movimento.Controlador_Cli_For.Acha1_Movimento_Ordem(Ordem, False, Me.Controlador_Movimento.Pesquisar_Contas_Atrasadas_Cli_For, Me.Controlador_Movimento.Prazo_Dias_Considerar_Atraso_Contas, Me.Controlador_Movimento.Verifica_Limite_Credito, True) Then
                Me.Controlador_Movimento.Controlador_Cli_For.Nova_Linha()

            End If

        End If

        ' For Saida, the customer's default exit operation replaces the current one only when it
        ' is set and differs from what is loaded. The customer's vendor, when set, becomes the
        ' first vendor.
        If Me.Controlador_Movimento.Tipo_Operacao = Enumerador.Tipos_Operacao.Saida Then
            If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Saida <> 0 Then
                If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Saida <> Me.Controlador_Movimento.Controlador_Operacoes.Linha.Ordem Then
                    Me.Seta_Operacao(Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Saida)
                    Me.Operacao_Cli_For = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Saida

                End If

            End If

            If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor <> 0 Then
                Me.Seta_Vendedor(Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor)

            End If

        Else
            ' Other directions apply the default entry operation in the same way but do not touch
            ' the vendor.
            If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Entrada <> 0 Then
                If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Entrada <> Me.Controlador_Movimento.Controlador_Operacoes.Linha.Ordem Then
                    Me.Seta_Operacao(Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Entrada)
                    Me.Operacao_Cli_For = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Entrada

                End If

            End If

        End If

        ' A blank row (order 0) clears the panel fields instead of showing the blank row's values.
        If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem <> 0 Then
            Me.Atualiza_Cliente()

        Else
            Me._Ordem_Cli_For = 0
            Me.Codigo_Cli_For = ""
            Me.Nome_Cli_For = ""

        End If

        ' This runs for blank rows too, so the parent also hears about a customer being cleared.
        Me.Terminou_Trocar_Cliente()

    End Sub

    ''' <summary>
    ''' Copies the loaded customer row into the panel fields; the code setter also re-raises the
    ''' lock properties.
    ''' </summary>
    Private Sub Atualiza_Cliente()
        Me._Ordem_Cli_For = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem
        Me.Codigo_Cli_For = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Codigo.ToString
        Me.Nome_Cli_For = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Nome

    End Sub

#End Region
#Region "Vendedor"
    ''' <summary>
    ''' Vendor search follows the customer pattern, filtered to vendors with technicians excluded.
    ''' </summary>
    Private Sub Vendedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Vendedor.Clicou_Lupa
        Me._Buscando_Vendedor = True

        Me._Tela_Busca_Vendedor = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Vendedores - Busca",
                                                                                               New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios"},
                                                                                               "Estilo_Expander_Busca_Movimento",
                                                                                               "Estilo_Borda_Externa_Movimento",
                                                                                               "Nome",
                                                                                               New Tela_Funcionarios_Busca_Filtro,
                                                                                               Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                                               Ambiente.Versao_Shop.Todas,
                                                                                               Nothing, Nothing, Nothing, "", Nothing)
        Me._Tela_Busca_Vendedor.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Funcionarios(False)
        Me._Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Vendedor = True
        Me._Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Tecnico = False
        Me._Tela_Busca_Vendedor.Abrir_Selecao(Me.Tela_Pai.Grid_Raiz, Me.Tela_Em_Si,
                                              Busca_Vendedor,
                                              Busca_Vendedor.Text,
                                              New Thickness(100), Me.Busca_Vendedor, False, True, True, True, True)

    End Sub

    ''' <summary>
    ''' A selection fills the fields without loading Controlador_Vendedor_1; the LostFocus handler
    ''' or B_Nova_Click loads it. Unlike the customer handler, the flag is lowered at the end, after
    ''' the refocus on cancel.
    ''' </summary>
    Private Sub _Tela_Busca_Vendedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Tela_Busca_Vendedor.Terminou_Pesquisa
        If Cancelado Then
            Me._Ordem_Vendedor = 0
            Me.Codigo_Vendedor = ""
            Me.Nome_Vendedor = ""
            Me.Busca_Vendedor.Focus()

        Else
            Me._Ordem_Vendedor = Entidade_Selecionada.Ordem
            Me.Codigo_Vendedor = Entidade_Selecionada.Codigo
            Me.Nome_Vendedor = Entidade_Selecionada.Nome

        End If

        Me._Buscando_Vendedor = False

    End Sub

    ''' <summary>
    ''' Same guards as Cliente_LostFocus. The code is read from Codigo_Vendedor rather than from the
    ''' field text, and a value that is not a number is cleared and resolved as 0.
    ''' </summary>
    Private Sub Vendedor_LostFocus(sender As Object, e As RoutedEventArgs) Handles Busca_Vendedor.LostFocus
        If Not Me._Buscando_Vendedor Then
            If Me.Tela_Pai.Buscando_Movimento Then
                Exit Sub

            End If

            If Me.Tela_Pai.Controlador_Movimento.Linha.Ordem <> 0 Then
                Exit Sub

            End If

            Dim Codigo As Integer = 0
            If IsNumeric(Me.Codigo_Vendedor) Then
                Codigo = Me.Codigo_Vendedor

            Else
                Me._Ordem_Vendedor = 0
                Me.Codigo_Vendedor = ""

            End If

            ' An unchanged code only refreshes the display; any other code is looked up by code
            ' through Seta_Vendedor with order 0.
            If Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo <> Codigo Then
                Me._Ordem_Vendedor = 0

            Else
                Me.Atualiza_Vendedor()
                Exit Sub

            End If

            Me.Seta_Vendedor(Me._Ordem_Vendedor, Codigo)

        End If

    End Sub

    ''' <summary>
    ''' Same three-way lookup as Seta_Cliente, on Controlador_Vendedor_1 and without the credit
    ''' settings. The display is always refreshed from the loaded or blank row afterwards.
    ''' </summary>
    Public Sub Seta_Vendedor(ByVal Ordem As Integer, Optional ByVal Codigo As Integer = 0)
        If Ordem = 0 And Codigo = 0 Then
            Me.Controlador_Movimento.Controlador_Vendedor_1.Nova_Linha()

        ElseIf Ordem = 0 Then
            If Not Me.Controlador_Movimento.Controlador_Vendedor_1.Acha1_Movimento_Codigo(Codigo) Then
                Me.Controlador_Movimento.Controlador_Vendedor_1.Nova_Linha()

            End If

        Else
            If Not Me.Controlador_Movimento.Controlador_Vendedor_1.Acha1_Movimento_Ordem(Ordem) Then
                Me.Controlador_Movimento.Controlador_Vendedor_1.Nova_Linha()

            End If

        End If

        Me.Atualiza_Vendedor()

    End Sub

    ''' <summary>
    ''' Unlike Atualiza_Cliente, the values of a blank row are copied as they are.
    ''' </summary>
    Private Sub Atualiza_Vendedor()
        Me._Ordem_Vendedor = Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem
        Me.Codigo_Vendedor = Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo
        Me.Nome_Vendedor = Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Nome

    End Sub

#End Region

#Region "Comissionado"
    ''' <summary>
    ''' The commissioned search reuses the Cli_For search, restricted to commissioned parties only.
    ''' </summary>
    Private Sub Comissionado_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Comissionado.Clicou_Lupa
        Me._Buscando_Comissionado = True
        Me._Tela_Busca_Comissionado = New Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_MovimentoBase, Classe_Cli_For_Movimento, Tela_Cli_For)(String.Concat(Ambiente.Sistema.Texto_Editavel_Comissionado, " - Busca"),
                                                                         New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                         "Estilo_Expander_Busca_Movimento",
                                                                         "Estilo_Borda_Externa_Movimento", "Nome",
                                                                         New CustomerSupplierSearchFilterView,
                                                                         Nothing, Nothing, True, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                         Ambiente.Versao_Shop.Todas,
                                                                         Nothing, Nothing, Nothing, "", Nothing)

        AddHandler Me._Tela_Busca_Comissionado.Alterou_Template,
            Sub(send As Object, Nome_Template As String)
                Me._Tela_Busca_Comissionado.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
            End Sub

        Me._Tela_Busca_Comissionado.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(False, "Cli_For")
        Me._Tela_Busca_Comissionado.Controlador.Controlador_Filtro.Tipo_Comissionado = True
        Me._Tela_Busca_Comissionado.Controlador.Controlador_Filtro.Tipo_Cliente = False
        Me._Tela_Busca_Comissionado.Controlador.Controlador_Filtro.Tipo_Fornecedor = False
        Me._Tela_Busca_Comissionado.Controlador.Controlador_Filtro.Tipo_Funcionario = False
        Me._Tela_Busca_Comissionado.Controlador.Controlador_Filtro.Tipo_Outros = False
        Me._Tela_Busca_Comissionado.Controlador.Controlador_Filtro.Tipo_Revendedor = False

        Me._Tela_Busca_Comissionado.Abrir_Selecao(Me.Tela_Pai.Grid_Raiz, Me.Tela_Em_Si, _
                                             Busca_Comissionado, _
                                             Busca_Comissionado.Text, _
                                             New Thickness(100), Me.Busca_Comissionado, False, True, True, True, True)

    End Sub

    ''' <summary>
    ''' As with the customer, a selection fills the fields without loading Controlador_Comissionado;
    ''' Seta_Comissionado does that from LostFocus or B_Nova_Click.
    ''' </summary>
    Private Sub _Tela_Busca_Comissionado_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As View_Cli_For_Movimento) Handles _Tela_Busca_Comissionado.Terminou_Pesquisa
        Me._Buscando_Comissionado = False
        If Cancelado Then
            Me._Ordem_Comissionado = 0
            Me.Codigo_Comissionado = ""
            Me.Nome_Comissionado = ""
            Me.Busca_Comissionado.Focus()
        Else
            Me._Ordem_Comissionado = Entidade_Selecionada.Ordem
            Me.Codigo_Comissionado = Entidade_Selecionada.Codigo
            Me.Nome_Comissionado = Entidade_Selecionada.Nome
        End If
    End Sub

    ''' <summary>
    ''' Same guards as the other LostFocus handlers. The numeric check reads the field text, but the
    ''' value is taken from Codigo_Comissionado.
    ''' </summary>
    Private Sub Comissionado_LostFocus(sender As Object, e As RoutedEventArgs) Handles Busca_Comissionado.LostFocus
        If Me._Buscando_Comissionado = False Then
            If Me.Tela_Pai.Buscando_Movimento Then
                Exit Sub

            End If

            If Me.Tela_Pai.Controlador_Movimento.Linha.Ordem <> 0 Then
                Exit Sub

            End If

            Dim Codigo As Long = 0
            If IsNumeric(Me.Busca_Comissionado.Text) Then
                Codigo = Me.Codigo_Comissionado

            Else
                Me._Ordem_Comissionado = 0
                Me.Codigo_Comissionado = ""

            End If

            ' Only a code that differs from the loaded row triggers a lookup. An equal code leaves
            ' the fields as they are, without the display refresh the customer and vendor handlers
            ' do.
            If Me.Controlador_Movimento.Controlador_Comissionado.Linha.Codigo <> Codigo Then
                Me._Ordem_Comissionado = 0
                Me.Seta_Comissionado(Me._Ordem_Comissionado, Codigo)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same lookup order as Seta_Cliente, but with the overdue and credit checks all off. It then
    ''' copies the loaded or blank row into the fields.
    ''' </summary>
    Public Sub Seta_Comissionado(ByVal Ordem As Long, Optional ByVal Codigo As Long = 0)
        If Ordem = 0 AndAlso Codigo = 0 Then
            Me.Controlador_Movimento.Controlador_Comissionado.Nova_Linha()

        ElseIf Ordem = 0 Then
            If Not Me.Controlador_Movimento.Controlador_Comissionado.Acha1_Movimento_Codigo(Codigo, False, False, 0, False) Then
                Me.Controlador_Movimento.Controlador_Comissionado.Nova_Linha()

            End If

        Else
            If Not Me.Controlador_Movimento.Controlador_Comissionado.Acha1_Movimento_Ordem(Ordem, False, False, 0, False, True) Then
                Me.Controlador_Movimento.Controlador_Comissionado.Nova_Linha()

            End If

        End If

        Me._Ordem_Comissionado = Me.Controlador_Movimento.Controlador_Comissionado.Linha.Ordem
        Me.Codigo_Comissionado = Me.Controlador_Movimento.Controlador_Comissionado.Linha.Codigo
        Me.Nome_Comissionado = Me.Controlador_Movimento.Controlador_Comissionado.Linha.Nome

    End Sub

#End Region

#Region "Operacao"
    ''' <summary>
    ''' Builds the operation filter before the search is created. Both branches keep only positive
    ''' orders and operations whose Entrada_Saida matches the movement's direction code.
    ''' </summary>
    Private Sub Operacao_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Operacao_Layout_Mercado.Clicou_Lupa
        Me._Buscando_Operacao = True

        Dim EntradaSaidaCodigo As String = Ex_Enumeradores.Ler_Codigo(CType(Me.Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida).Entrada_Saida_Enum)
        Dim selecione As Expressions.Expression(Of Func(Of Operacoes, Boolean))
        ' A configured list of allowed types restricts the search to those types. With an empty
        ' list, the internal operation types are excluded instead.
        If Me.Controlador_Movimento.Configuracoes_Movimento.Lista_Operacoes_Permitidas.Count > 0 Then
            selecione = (Function(F) F.Ordem > 0 And Me.Controlador_Movimento.Configuracoes_Movimento.Lista_Operacoes_Permitidas.Contains(F.Tipo) And F.Entrada_Saida = EntradaSaidaCodigo)

        Else
            selecione = (Function(C) C.Ordem > 0 And Not Ambiente.Movimento.Operacoes_Internas_Tipos.Contains(C.Tipo) _
                      And C.Entrada_Saida = EntradaSaidaCodigo)

        End If

        ' The overlay receives the filter and the current field text, and is anchored to the
        ' operation field.
        Me._Tela_Busca_Basica_Operacao = New Tela_Busca_Basicos(Of Operacoes, Operacoes)(Me.Tela_Pai.Grid_Raiz,
                                                                                         Me.Tela_Em_Si,
                                                                                         "Operações de " & Me.Controlador_Movimento.Entrada_Saida & " - Busca",
                                                                                         Me.Busca_Operacao_Layout_Mercado,
                                                                                         Nothing,
                                                                                         Me.Busca_Operacao_Layout_Mercado.Text,
                                                                                         Nothing,
                                                                                         selecione,
                                                                                         Nothing,
                                                                                         "",
                                                                                         Nothing,
                                                                                         Nothing,
                                                                                         Nothing,
                                                                                         Nothing,
                                                                                         False,
                                                                                         False,
                                                                                         Nothing,
                                                                                         Nothing,
                                                                                         Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                                                                                         0,
                                                                                         True,
                                                                                         True,
                                                                                         True,
                                                                                         "",
                                                                                         Nothing,
                                                                                         S9DbContext.Modelo_Base.Principal,
                                                                                         Nothing)

    End Sub

    ''' <summary>
    ''' Closing without selecting still lowers the flag, so LostFocus resolves the field again.
    ''' </summary>
    Private Sub _Tela_Busca_Basica_Operacao_Fechou_Janela() Handles _Tela_Busca_Basica_Operacao.Fechou_Janela
        Me._Buscando_Operacao = False

    End Sub

    ''' <summary>
    ''' An empty selection clears the operation; otherwise only the first entity is used. The
    ''' controller row is not loaded here: Operacao_LostFocus sees _Ordem_Operacao differ from the
    ''' loaded row and resolves the choice through Seta_Operacao.
    ''' </summary>
    Private Sub _Tela_Busca_Basica_Operacao_Selecionou_Entidade(ByVal Entidades_Selecionada As System.Collections.Generic.List(Of S9_Classe_Dados.Operacoes)) Handles _Tela_Busca_Basica_Operacao.Selecionou_Entidade
        Me._Buscando_Operacao = False
        If Entidades_Selecionada.Count = 0 Then
            Me._Ordem_Operacao = 0
            Me.Codigo_Operacao = ""
            Me.Nome_Operacao = ""
            Me.Busca_Operacao_Layout_Mercado.Focus()
        Else
            Me.Operacao_Selecionada = Entidades_Selecionada.First
            Me._Ordem_Operacao = Me.Operacao_Selecionada.Ordem
            Me.Codigo_Operacao = Me.Operacao_Selecionada.Codigo
            Me.Nome_Operacao = Me.Operacao_Selecionada.Nome
            Me.Tipo_Operacao = Me.Operacao_Selecionada.Tipo
            ' The model list depends on the operation type, so it is refreshed when the model may
            ' be changed.
            If Me.Controlador_Movimento.Configuracoes_Movimento.ALTERAR_MODELO_NOTA_PADRAO Then
                Me.Envia_Propriedade_Alterada("Lista_Modelos_Nota")

            End If

        End If

    End Sub

    ''' <summary>
    ''' Sale operations, or a configuration that forbids changing the model, get the full model
    ''' list. Other operation types get only the entries whose Adicional is nonzero.
    ''' </summary>
    Public ReadOnly Property Lista_Modelos_Nota As Lista_Combo
        Get
            Dim run_lista As Boolean = (Me.Tipo_Operacao = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Venda))
            If run_lista OrElse Not Me.Controlador_Movimento.Configuracoes_Movimento.ALTERAR_MODELO_NOTA_PADRAO Then
                Return Enumerador.Listas.Movimento.Lista_Tipo_Modelo_Nota

            Else
                Dim Lista As New Lista_Combo
                Lista.AddRange(From C In Enumerador.Listas.Movimento.Lista_Tipo_Modelo_Nota Where C.Adicional <> 0)
                Return Lista

            End If

        End Get
    End Property

    ''' <summary>
    ''' When the configuration lets the model drive the indicator, the list keeps only indicators
    ''' whose Adicional text contains the current model code. Otherwise, or when no model is set,
    ''' the filter uses an empty model code instead.
    ''' </summary>
    Public ReadOnly Property Lista_Tipo_Indicador_Presencial_Nota As Lista_Combo
        Get
            Dim Lista As New Lista_Combo
            Dim ModeloNota As String = ""
            If Me.Modelo_Nota IsNot Nothing Then
                If Me.Controlador_Movimento.Configuracoes_Movimento.ALTERAR_INDICADOR_PRESENCIAL_PADRAO Then
                    ModeloNota = Me.Modelo_Nota
                End If
            End If

            Lista.AddRange(From C In Enumerador.Listas.Movimento.Lista_Tipo_Indicador_Presencial_Nota Where C.Adicional.ToString.Contains(ModeloNota))
            Return Lista
        End Get
    End Property

    ''' <summary>
    ''' Same guards as Cliente_LostFocus: no resolution during a search, a movement search, or once
    ''' a movement is loaded.
    ''' </summary>
    Private Sub Operacao_LostFocus(sender As Object, e As RoutedEventArgs) Handles Busca_Operacao_Layout_Mercado.LostFocus
        If Me._Buscando_Operacao = False Then
            If Me.Tela_Pai.Buscando_Movimento Then
                Exit Sub

            End If

            If Me.Tela_Pai.Controlador_Movimento.Linha.Ordem <> 0 Then
                Exit Sub

            End If

            ' Text that is not a number clears the code, so it resolves as code 0.
            If Not IsNumeric(Me.Busca_Operacao_Layout_Mercado.Text) Then
                Me._Ordem_Operacao = 0
                Me.Codigo_Operacao = ""
            End If

            Dim Codigo As Long
            If Me.Codigo_Operacao = "" Then
                Codigo = 0

            Else
                ' Implicit conversion of the code text to Long.
                Codigo = Me.Codigo_Operacao

            End If

            ' A code equal to the loaded operation row's code leaves everything as is, apart from
            ' showing "0" as empty. Any other code, or the same one not yet taken by this panel (the
            ' next sale's), forces a lookup.
            If Me.Controlador_Movimento.Controlador_Operacoes.Linha.Codigo <> Codigo OrElse Me._Ordem_Operacao <> Me.Controlador_Movimento.Controlador_Operacoes.Linha.Ordem Then
                ' Resetting the order makes Seta_Operacao look up by the typed code.
                Me._Ordem_Operacao = 0

            Else
                If Me.Codigo_Operacao = "0" Then
                    Me.Codigo_Operacao = ""
                End If

                Exit Sub

            End If

            Me.Seta_Operacao(Me._Ordem_Operacao, Codigo)

        End If

    End Sub

    ''' <summary>
    ''' Seta as informações da operação no movimento
    ''' </summary>
    ''' <param name="Ordem">Ordem do registro, 0 para selecionar novo registro</param>
    ''' <param name="Codigo">Código do registro, 0 se tabela não usar código</param>
    Protected Sub Seta_Operacao(ByVal Ordem As Integer, Optional ByVal Codigo As Integer = 0)
        ' Clears any earlier error message, such as the one B_Nova_Click sets when the operation
        ' is missing.
        Me.Busca_Operacao_Layout_Mercado.Mensagem_Erro = ""
        ' Reloading is skipped when the same nonzero order is already loaded and shown. Order 0
        ' always passes, so clearing or looking up by code still works.
        If Ordem = 0 OrElse Ordem <> Me.Controlador_Movimento.Controlador_Operacoes.Linha.Ordem OrElse Ordem <> Me._Ordem_Operacao Then
            ' Some screen types restrict which operations may load. The fiscal pre-sale and fiscal
            ' sale screens take their lists from the fiscal enumerations, and the order screen
            ' allows Venda only. Any other screen leaves the list empty, and the lookups below
            ' treat an empty list as no restriction.
            Dim lista_operacoes_modelo As New List(Of String)
            Select Case CType(Me.Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida).Configuracoes_Movimento.Tipo_Tela
                Case Enumerador.Movimento.Telas.Telas_Movimento.Pre_Venda_Fiscal
                    lista_operacoes_modelo = Enumerador.Listas.Fiscal.Retorna_Operacoes_Pre_Venda_Fiscal

                Case Enumerador.Movimento.Telas.Telas_Movimento.Venda_Fiscal
                    lista_operacoes_modelo = Enumerador.Listas.Fiscal.Retorna_Operacoes_Venda_Fiscal

                Case Enumerador.Movimento.Telas.Telas_Movimento.Pedido_Saida
                    lista_operacoes_modelo.Add(Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Venda))

            End Select

            ' If both arguments are 0, a blank operation row is started; a failed lookup by code
            ' or by order does the same.
            If Ordem = 0 And Codigo = 0 Then
                Me.Controlador_Movimento.Controlador_Operacoes.Nova_Linha()

            ElseIf Ordem = 0 Then
                Dim ret As Boolean = False
                If lista_operacoes_modelo.Count = 0 Then
                    ret = Me.Controlador_Movimento.Controlador_Operacoes.Acha1_Movimento_Codigo(Codigo)

                Else
                    ret = Me.Controlador_Movimento.Controlador_Operacoes.Acha1_Movimento_Codigo(Codigo, lista_operacoes_modelo)

                End If

                If Not ret Then
                    Me.Controlador_Movimento.Controlador_Operacoes.Nova_Linha()

                End If

            Else
                Dim ret As Boolean = False
                If lista_operacoes_modelo.Count = 0 Then
                    ret = Me.Controlador_Movimento.Controlador_Operacoes.Acha1_Movimento_Ordem(Ordem, False)
                Else
                    ret = Me.Controlador_Movimento.Controlador_Operacoes.Acha1_Movimento_Ordem(Ordem, lista_operacoes_modelo)
                End If
                If Not ret Then
                    Me.Controlador_Movimento.Controlador_Operacoes.Nova_Linha()

                End If

            End If

            ' This check runs before the fields are copied, so an operation the user may not use
            ' is replaced by a blank row and the panel shows it as empty.
            Me.Verificar_Operacao_Liberada_Usuario()

            Me._Ordem_Operacao = Me.Controlador_Movimento.Controlador_Operacoes.Linha.Ordem
            ' A code of 0 is shown as an empty string.
            Me.Codigo_Operacao = IIf(Me.Controlador_Movimento.Controlador_Operacoes.Linha.Codigo = 0, "", Me.Controlador_Movimento.Controlador_Operacoes.Linha.Codigo)
            Me.Nome_Operacao = Me.Controlador_Movimento.Controlador_Operacoes.Linha.Nome
            Me.Tipo_Operacao = Me.Controlador_Movimento.Controlador_Operacoes.Linha.Tipo
            ' Kept so later checks can read the entity without going back to the controller.
            Me.Operacao_Selecionada = Me.Controlador_Movimento.Controlador_Operacoes.Linha
            If Me.Controlador_Movimento.Configuracoes_Movimento.ALTERAR_MODELO_NOTA_PADRAO Then
                Me.Envia_Propriedade_Alterada("Lista_Modelos_Nota")

            End If

        End If

    End Sub

    ''' <summary>
    ''' The connection check runs first and may switch the movement controllers to the offline base
    ''' before the register search opens.
    ''' </summary>
    Private Sub Caixa_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Caixa.Clicou_Lupa
        Me.Verifica_Conexao_Base_Dados()
        Me.Detalhe_Caixa.Selecionar(Me.Tela_Pai.Grid_Raiz, Me.Tela_Em_Si, _
                                         "Caixas - Busca", _
                                         Me.Busca_Caixa, _
                                         Nothing, _
                                         Me.Busca_Caixa.Text, _
                                         Nothing, _
                                         Nothing, _
                                         Nothing, _
                                         "", _
                                         Nothing, _
                                         Nothing, _
                                         Nothing, _
                                         Nothing, _
                                         False, _
                                         False, _
                                         Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, _
                                         Nothing, _
                                         0, _
                                         True, _
                                         True, _
                                         True, _
                                         "")

    End Sub

    ''' <summary>
    ''' Asks the movement controller whether the current employee may use the loaded operation. A
    ''' refusal arrives as an exception; its message is shown and the operation row is replaced by a
    ''' blank one.
    ''' </summary>
    Protected Sub Verificar_Operacao_Liberada_Usuario()
        Try
            Me.Controlador_Movimento.Verificar_Operacao_Liberada_Funcionario(Me.Controlador_Movimento.Controlador_Operacoes.Linha.Ordem)

        Catch ex As Exception

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Busca_Operacao_Layout_Mercado, Nothing, "", TextAlignment.Center, False, False, False)
            Me.Controlador_Movimento.Controlador_Operacoes.Nova_Linha()

        End Try

    End Sub

    ''' <summary>
    ''' Every change notice passes through here with the property name as a string, so renaming a
    ''' property means renaming it in these calls as well.
    ''' </summary>
    Public Sub Envia_Propriedade_Alterada(ByVal Nome As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(Nome))

    End Sub

    ''' <summary>
    ''' Relays the collected values to subscribers of Novo_Movimento.
    ''' </summary>
    Public Sub Envia_Novo_Movimento(ByVal Ordem_Operacao As Integer, ByVal Ordem_Cli_For As Long, _
                                ByVal Ordem_Vendedor_1 As Integer, ByVal Codigo_Vendedor_1 As Integer, ByVal Nome_Vendedor_1 As String, _
                                ByVal Ordem_Tabela_Preco As Integer, ByVal Nome_Tabela_Preco As String, _
                                ByVal Ordem_Vendedor_2 As Integer, ByVal Codigo_Vendedor_2 As Integer, ByVal Nome_Vendedor_2 As String, _
                                ByVal Ordem_Comissionado As Integer, ByVal Codigo_Comissionado As Integer, ByVal Nome_Comissionado As String, _
                                ByVal Ordem_Caixa As Integer)
        RaiseEvent Novo_Movimento(Ordem_Operacao, Ordem_Cli_For, Ordem_Vendedor_1, Codigo_Vendedor_1, Nome_Vendedor_1, Ordem_Tabela_Preco, Nome_Tabela_Preco, Ordem_Vendedor_2, Codigo_Vendedor_2, Nome_Vendedor_2, Ordem_Comissionado, Codigo_Comissionado, Nome_Comissionado, Ordem_Caixa)

    End Sub

    Public Sub Envia_Sair()
        RaiseEvent Sair()

    End Sub

    Public Sub Envia_Trocou_Cliente()
        RaiseEvent Trocou_Cliente()

    End Sub

    ''' <summary>
    ''' Searching existing movements needs the parent's permission. Without it, a dialog explains
    ''' and nothing else happens.
    ''' </summary>
    Private Sub B_Buscar_Click() Handles B_Buscar.Click
        If Not Me.Tela_Pai.Permite_Busca Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Seu usuário não tem acesso a essa função.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Me.Tela_Pai.Buscar_Movimento(Me.Tela_Pai.Grid_Raiz, Me.Tela_Em_Si, Me.B_Buscar, Me.Tela_Pai.Controlador_Movimento, False, True)

    End Sub

    ''' <summary>
    ''' Validates in a fixed order and stops at the first problem, marking that field and focusing
    ''' it. A visible answer label that is empty means the customer, operation or vendor was not
    ''' resolved.
    ''' </summary>
    Private Sub B_Nova_Click() Handles B_Nova.Click
        If Me.Retorno_Busca_Cliente.IsVisible AndAlso Me.Retorno_Busca_Cliente.Text = "" Then
            Me.Busca_Cliente.Mensagem_Erro = "Por favor, escolha o cliente."
            Me.Busca_Cliente.Focus()
            Exit Sub
        End If

        If Me.Resposta_BUsca_Operacao_Layout_Mercado.IsVisible AndAlso Me.Resposta_BUsca_Operacao_Layout_Mercado.Text = "" Then
            Me.Busca_Operacao_Layout_Mercado.Mensagem_Erro = "Por favor, escolha a operação."
            Me.Busca_Operacao_Layout_Mercado.Focus()
            Exit Sub
        End If

        If Me.Resposta_Busca_Vendedor.IsVisible AndAlso Me.Resposta_Busca_Vendedor.Text = "" Then
            Me.Busca_Vendedor.Mensagem_Erro = "Por favor, escolha o vendedor."
            Me.Busca_Vendedor.Focus()
            Exit Sub
        End If

        ' A price table must be selected in the combo before the movement can start.
        If Me.ComoBox_Tabela_Preco.SelectedIndex < 0 Then
            Me.ComoBox_Tabela_Preco.Mensagem_Erro = "Por favor, escolha a tabela de preços."
            Me.ComoBox_Tabela_Preco.Focus()
            Exit Sub
        End If

        ' Rows not yet loaded in the controller (order 0) are loaded now from the panel's own
        ' orders. This covers choices made in a search that were not followed by a LostFocus.
        If Me.Controlador_Movimento.Controlador_Operacoes.Linha.Ordem = 0 Then
            Me.Seta_Operacao(Me._Ordem_Operacao)

        End If

        If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem = 0 Then
            Me.Seta_Cliente(Me._Ordem_Cli_For)

        End If

        If Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem = 0 Then
            Me.Seta_Vendedor(Me._Ordem_Vendedor)

        End If

        If Me.Controlador_Movimento.Controlador_Comissionado.Linha.Ordem = 0 Then
            Me.Seta_Comissionado(Me._Ordem_Comissionado)

        End If

        ' Model and indicator are written to the movement row before the checks below, which read
        ' them back from that row.
        Me.Controlador_Movimento.Linha.Modelo_Nota = Me.Modelo_Nota
        Me.Controlador_Movimento.Linha.Indicador_Presencial = Me.Indicador_Presencial
        Me.Controlador_Movimento.Atualiza_Modelo_Nota()
        Me.Controlador_Movimento.Atualiza_Indicador_Presencial()

        ' These checks exclude each other, and the first match stops creation. Example: a blocked
        ' customer is reported even if the model is also wrong. NFC-e needs a Venda operation and
        ' indicator 1 or 4, while NFe rejects indicator 4.
        If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Bloqueado Then
            ' The message says supplier for Entrada operations and customer otherwise, naming the
            ' movement direction in lower case.
            Dim str As String = String.Format("Atenção, esse {1} está bloqueado e não será possível gravar a {0}.", Me.Controlador_Movimento.Entrada_Saida_Minusculo, IIf(Me.Controlador_Movimento.Tipo_Operacao = Enumerador.Tipos_Operacao.Entrada, "fornecedor", "cliente"))
            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Em_Si, "Atenção", str, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.Busca_Cliente, Nothing, "", TextAlignment.Center, False, True, False)

            Me.Busca_Cliente.Mensagem_Erro = str
            Exit Sub

        ElseIf Me.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Venda) AndAlso
               Me.Controlador_Movimento.Linha.Modelo_Nota = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Tipo_Modelo_Nota.Nota_NFCe) Then
            Me.Busca_Operacao_Layout_Mercado.Mensagem_Erro = "O modelo 'NFC-e' só pode ser usado com operações do tipo 'Venda'."
            Me.Busca_Operacao_Layout_Mercado.Focus()
            Exit Sub

        ElseIf Me.Controlador_Movimento.Linha.Indicador_Presencial Is Nothing Then
            Me.ComboBox_Valor_Presencial.Mensagem_Erro = "Por favor, escolha o indicador presencial."
            Me.ComboBox_Valor_Presencial.Focus()
            Exit Sub

        ElseIf Me.Controlador_Movimento.Linha.Modelo_Nota = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Tipo_Modelo_Nota.Nota_NFCe) AndAlso
            Me.Controlador_Movimento.Linha.Indicador_Presencial <> Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Tipo_Indicador_Presencial_Nota.Operacao_Presencial) AndAlso
            Me.Controlador_Movimento.Linha.Indicador_Presencial <> Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Tipo_Indicador_Presencial_Nota.NFCe_em_operacao_com_entrega_a_domicilio) Then
            Me.ComboBox_Valor_Presencial.Mensagem_Erro = "O campo 'Indicador Presencial' só pode ser '1 - Operação presencial' ou '4 - NFC-e em operação com entrega em domicílio' quando usado com 'NFC-e'. Favor Corrigir."
            Me.ComboBox_Valor_Presencial.Focus()
            Exit Sub

        ElseIf Me.Controlador_Movimento.Linha.Modelo_Nota = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Tipo_Modelo_Nota.Nota_NFe) AndAlso
            Me.Controlador_Movimento.Linha.Indicador_Presencial = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Tipo_Indicador_Presencial_Nota.NFCe_em_operacao_com_entrega_a_domicilio) Then
            Me.ComboBox_Valor_Presencial.Mensagem_Erro = "O campo 'Indicador Presencial' não pode ser '4 - NFC-e em operação com entrega em domicílio' quando usado com 'NFe'. Favor Corrigir."
            Me.ComboBox_Valor_Presencial.Focus()
            Exit Sub

        End If

        ' Sends the panel's stored values rather than re-reading the controller rows, plus the
        ' register chosen in Detalhe_Caixa.
        Me.Envia_Novo_Movimento(Me._Ordem_Operacao, Me._Ordem_Cli_For, Me._Ordem_Vendedor, Me._Codigo_Vendedor, Me._Nome_Vendedor, Me._Ordem_Tabela_Preco, Me.ComoBox_Tabela_Preco.Text, Me._Ordem_Vendedor_2, Me._Codigo_Vendedor_2, Me._Nome_Vendedor_2, Me._Ordem_Comissionado, Me._Codigo_Comissionado, Me._Nome_Comissionado, Me.Detalhe_Caixa.Valor_Salvar)

    End Sub

    Private Sub B_Sair_Click(sender As Object, e As RoutedEventArgs) Handles B_Sair.Click
        Me.Envia_Sair()

    End Sub

    ''' <summary>
    ''' Keyboard shortcuts: F5 starts a new movement, F11 searches and Escape exits.
    ''' </summary>
    Private Sub UC_Movimento_Inicio_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        'Para parar o event bubbling.
        e.Handled = True
        ' Each shortcut acts only when its button is enabled, but F5, F11 and Escape are marked
        ' handled either way. All other keys go back to normal handling.
        If e.Key = Key.F5 Then
            If Me.B_Nova.IsEnabled Then
                Me.B_Nova.Focus()
                Me.B_Nova_Click()

            End If

        ElseIf e.Key = Key.F11 Then
            If Me.B_Buscar.IsEnabled Then
                Me.B_Buscar.Focus()
                Me.B_Buscar_Click()

            End If

        ElseIf e.Key = Key.Escape Then
            Me.Envia_Sair()

        Else
            e.Handled = False

        End If

    End Sub

    ''' <summary>
    ''' A Static local in an instance method belongs to that instance, so the first-focus logic runs
    ''' only on the first Loaded and not when the panel is added to the tree again.
    ''' </summary>
    Private Sub UC_Movimento_Layout_Mercado_Inicial_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static Ja_Carregou As Boolean = False
        If Ja_Carregou Then
            Exit Sub
        End If

        Ja_Carregou = True
        ' A preset Proximo_Foco is used once and then cleared. Without one, focus moves to the
        ' next focusable control.
        If Me.Proximo_Foco IsNot Nothing Then
            Me.Proximo_Foco.Focus()
            Me.Proximo_Foco = Nothing
        Else
            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        End If

    End Sub

    ''' <summary>
    ''' The screen settings dialog is opened by the parent over its root grid.
    ''' </summary>
    Private Sub B_Config_Tela_Click(sender As Object, e As RoutedEventArgs) Handles B_Config_Tela.Click
        Me.Tela_Pai.Chama_Tela_Configuracoes(Me.Tela_Pai.Grid_Raiz, Me.Tela_Em_Si)

    End Sub

    Protected Overridable Sub Valida_Operacao_Fiscal()

    End Sub

    ''' <summary>
    ''' Switches to the offline base when the main connection is unavailable and an offline
    ''' connection string is configured. Once Utilizando_Base_Offline is set, later calls skip the
    ''' check. Without an offline string, nothing changes.
    ''' </summary>
    Protected Overridable Sub Verifica_Conexao_Base_Dados()
        If Not Ambiente.Sistema.Instancia.Utilizando_Base_Offline Then
            If Not Me.Controlador_Movimento.Existe_Conexao(Ambiente.Banco_Dados.Conexao_Shop9) Then

                If Not String.IsNullOrEmpty(Ambiente.Banco_Dados.Conexao_Shop9_Offline) Then
                    Ambiente.Sistema.Instancia.Utilizando_Base_Offline = True
                    Me.Controlador_Movimento.Trocar_Conexao_Controladores(Ambiente.Banco_Dados.Conexao_Shop9_Offline)

                End If

            End If

        End If

    End Sub

#End Region

#End Region

#End Region
End Class
