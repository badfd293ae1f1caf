' Runs the start panel of a movement screen. It collects the customer, operation, two salespeople,
' a commissioned party, price table, note model, presence indicator and cash register, then hands
' them to the parent screen through Envia_Novo_Movimento; it can also open an existing movement by
' its sequence number. The constructor fills these fields from initial keys, and the lookup
' windows fill them again later. Each choice is stored as a key field plus bound code and name
' properties, whose setters raise change notifications. Choosing a customer runs
' Terminou_Trocar_Cliente, which may take the customer's price table and lock the operation to the
' customer's default. The lookups, searches and sequence lookup first call
' Verifica_Conexao_Base_Dados, which can switch the controllers to an offline database; derived
' classes supply the search filters and can refuse sequence lookups.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Recursos

Partial Public MustInherit Class UC_Movimento_Inicio(Of Tipo_Linha As Movimento_Item,
                                               Tipo_Controlador_Linha As Classe_Movimento_Item(Of Tipo_Linha),
                                               Tipo_Controlador_Movimento As {Classe_Movimento(Of Tipo_Linha, Tipo_Controlador_Linha), New}, Tipo_Controlador_Operacao As {Classe_Operacoes_Movimento, New})
    Inherits MovimentoInicioControl


#Region "Atributos"

    ''' <summary>
    ''' Key of the chosen price table, sent as is by B_Nova_Click; 0 means none has been chosen yet,
    ''' and the constructor relies on that to decide whether the initial table applies.
    ''' </summary>
    Protected _Ordem_Tabela_Preco As Integer
    ''' <summary>
    ''' Parent movement screen, assigned once by the constructor before anything reads
    ''' Controlador_Movimento, which depends on it.
    ''' </summary>
    Protected _Tela_Pai As MovementScreenBase

    ''' <summary>
    ''' The lookup windows are WithEvents fields, so assigning a new window to one moves its Handles
    ''' subscriptions to the new instance.
    ''' </summary>
    Protected WithEvents _Tela_Busca_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_MovimentoBase, Classe_Cli_For, Tela_Cli_For)

    Protected WithEvents _Tela_Busca_Basica_Operacao As Tela_Busca_Basicos(Of Operacoes, Operacoes)

    Protected WithEvents _Tela_Busca_Vendedor As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    Protected WithEvents _Tela_Busca_Vendedor_2 As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    ''' <summary>
    ''' Customer key kept as text: numbers are assigned to it by implicit conversion, so 0 becomes
    ''' "0", and readers turn it back with Val or CStr.
    ''' </summary>
    Protected _Ordem_Cli_For As String
    Protected _Codigo_Cli_For As String
    Protected _Nome_Cli_For As String
    ''' <summary>
    ''' Default operation key taken from the customer when the operation is locked to the customer;
    ''' its setter re-announces the lock properties.
    ''' </summary>
    Protected _Operacao_Cli_For As Integer

    Protected WithEvents _Tela_Busca_Comissionado As Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_MovimentoBase, Classe_Cli_For_Movimento, Tela_Cli_For)

    ''' <summary>
    ''' These flags are raised while the matching lookup window is open and lowered when it finishes
    ''' or closes.
    ''' </summary>
    Protected _Buscando_Cli_For As Boolean

    ''' <summary>
    ''' Key of the chosen operation; B_Nova_Click refuses to start while it is 0 and the operation
    ''' grid is visible.
    ''' </summary>
    Protected _Ordem_Operacao As Integer
    Protected _Codigo_Operacao As String
    Protected _Nome_Operacao As String
    Protected _Tipo_Operacao As String

    Protected _Buscando_Operacao As Boolean

    ''' <summary>
    ''' Salesperson state; the key is what B_Nova_Click validates, and the code goes through Val
    ''' when sent, so an empty code is sent as 0.
    ''' </summary>
    Protected _Ordem_Vendedor As Integer
    Protected _Codigo_Vendedor As String
    Protected _Nome_Vendedor As String
    Protected _Apelido_Vendedor As String

    Protected _Buscando_Vendedor As Boolean

    Protected _Ordem_Vendedor_2 As Integer
    Protected _Codigo_Vendedor_2 As String
    Protected _Nome_Vendedor_2 As String
    Protected _Apelido_Vendedor_2 As String

    Protected _Buscando_Vendedor_2 As Boolean

    Protected _Ordem_Comissionado As Integer
    Protected _Codigo_Comissionado As String
    Protected _Nome_Comissionado As String

    Protected _Buscando_Comissionado As Boolean

    ''' <summary>
    ''' The note model and presence indicator are linked: setting the model resets the indicator
    ''' (see Modelo_Nota).
    ''' </summary>
    Private _Modelo_Nota As String

    Private _Indicador_Presencial As String

    Private _Operacao_Selecionada As Operacoes

    ''' <summary>
    ''' One-shot focus target: the Loaded handler or Pin_Unchecked focuses it once and then clears
    ''' it.
    ''' </summary>
    Private _Proximo_Foco As Control

    ''' <summary>
    ''' Cash register chooser for the current branch, built in the constructor; B_Nova_Click reads
    ''' its Valor_Salvar as the cash register key.
    ''' </summary>
    Private WithEvents _Detalhe_Caixa As Detalhes_Sub_Tabela(Of Caixas)

#End Region


#Region "Propriedades"

    ''' <summary>
    ''' The operation field is enabled only when neither lock holds. Because Or evaluates both
    ''' sides, the configuration lock is always read here. Example: changes allowed by settings and
    ''' a customer with no default operation gives True.
    ''' </summary>
    Public ReadOnly Property Habilita_Operacao As Boolean
        Get
            Return Not (Me.Operacao_Bloqueada_Por_Cliente Or Me.Operacao_Bloqueada_Por_Configuracao)
        End Get
    End Property

    ''' <summary>
    ''' Locked by configuration whenever the movement settings do not allow changing the default
    ''' operation.
    ''' </summary>
    Public ReadOnly Property Operacao_Bloqueada_Por_Configuracao As Boolean
        Get
            Return Not Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.ALTERAR_OPERACAO_PADRAO
        End Get
    End Property

    ''' <summary>
    ''' The setter announces the table key and also the ALTERAR_TABELA_PADRAO name, so bindings on
    ''' either are read again.
    ''' </summary>
    Public Property Ordem_Tabela_Preco As Integer
        Get
            Return Me._Ordem_Tabela_Preco
        End Get
        Set(ByVal value As Integer)
            Me._Ordem_Tabela_Preco = value
            Me.Envia_Propriedade_Alterada("Ordem_Tabela_Preco")
            Me.Envia_Propriedade_Alterada("ALTERAR_TABELA_PADRAO")
        End Set
    End Property

    ''' <summary>
    ''' The parent's controller cast to this class's movement type; DirectCast throws
    ''' InvalidCastException if the parent holds a different controller type.
    ''' </summary>
    Public ReadOnly Property Controlador_Movimento As Tipo_Controlador_Movimento
        Get
            Return DirectCast(Me._Tela_Pai.Controlador_Movimento, Tipo_Controlador_Movimento)
        End Get
    End Property

    Public ReadOnly Property Tela_Pai As MovementScreenBase
        Get
            Return Me._Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Changing the customer code also announces both lock properties and Habilita_Operacao, so the
    ''' bound operation field re-evaluates whether it may be edited.
    ''' </summary>
    Public Property Codigo_Cli_For As String
        Get
            Return Me._Codigo_Cli_For
        End Get
        Set(ByVal Value As String)
            Me._Codigo_Cli_For = Value
            Me.Envia_Propriedade_Alterada("Codigo_Cli_For")
            Me.Envia_Propriedade_Alterada("Habilita_Operacao")
            Me.Envia_Propriedade_Alterada("Operacao_Bloqueada_Por_Cliente")
            Me.Envia_Propriedade_Alterada("Operacao_Bloqueada_Por_Configuracao")
        End Set
    End Property

    Public Property Nome_Cli_For As String
        Get
            Return Me._Nome_Cli_For
        End Get
        Set(ByVal Value As String)
            Me._Nome_Cli_For = Value
            Me.Envia_Propriedade_Alterada("Nome_Cli_For")
        End Set
    End Property

    ''' <summary>
    ''' Setting the customer's default operation re-announces the lock properties, because
    ''' Terminou_Trocar_Cliente sets it only when the lock applies.
    ''' </summary>
    Public Property Operacao_Cli_For As Integer
        Get
            Return Me._Operacao_Cli_For
        End Get
        Set(ByVal value As Integer)
            Me._Operacao_Cli_For = value
            Me.Envia_Propriedade_Alterada("Operacao_Cli_For")
            Me.Envia_Propriedade_Alterada("Operacao_Bloqueada_Por_Cliente")
            Me.Envia_Propriedade_Alterada("Operacao_Bloqueada_Por_Configuracao")
            Me.Envia_Propriedade_Alterada("Habilita_Operacao")
        End Set
    End Property

    Public Property Codigo_Operacao As String
        Get
            Return Me._Codigo_Operacao
        End Get
        Set(ByVal Value As String)
            Me._Codigo_Operacao = Value
            Me.Envia_Propriedade_Alterada("Codigo_Operacao")
        End Set
    End Property

    Public Property Nome_Operacao As String
        Get
            Return Me._Nome_Operacao
        End Get
        Set(ByVal Value As String)
            Me._Nome_Operacao = Value
            Me.Envia_Propriedade_Alterada("Nome_Operacao")
        End Set
    End Property

    Public Property Tipo_Operacao As String
        Get
            Return Me._Tipo_Operacao
        End Get
        Set(ByVal Value As String)
            Me._Tipo_Operacao = Value
            Me.Envia_Propriedade_Alterada("Tipo_Operacao")
        End Set
    End Property

    Public Property Codigo_Vendedor As String
        Get
            Return Me._Codigo_Vendedor
        End Get
        Set(ByVal Value As String)
            Me._Codigo_Vendedor = Value
            Me.Envia_Propriedade_Alterada("Codigo_Vendedor")
        End Set
    End Property

    Public Property Nome_Vendedor As String
        Get
            Return Me._Nome_Vendedor
        End Get
        Set(ByVal Value As String)
            Me._Nome_Vendedor = Value
            Me.Envia_Propriedade_Alterada("Nome_Vendedor")
        End Set
    End Property

    Public Property Apelido_Vendedor As String
        Get
            Return Me._Apelido_Vendedor
        End Get
        Set(ByVal value As String)
            Me._Apelido_Vendedor = value
            Me.Envia_Propriedade_Alterada("Apelido_Vendedor")
        End Set
    End Property

    Public Property Codigo_Vendedor_2 As String
        Get
            Return Me._Codigo_Vendedor_2
        End Get
        Set(ByVal Value As String)
            Me._Codigo_Vendedor_2 = Value
            Me.Envia_Propriedade_Alterada("Codigo_Vendedor_2")
        End Set
    End Property

    Public Property Nome_Vendedor_2 As String
        Get
            Return Me._Nome_Vendedor_2
        End Get
        Set(ByVal Value As String)
            Me._Nome_Vendedor_2 = Value
            Me.Envia_Propriedade_Alterada("Nome_Vendedor_2")
        End Set
    End Property

    Public Property Apelido_Vendedor_2 As String
        Get
            Return Me._Apelido_Vendedor_2
        End Get
        Set(ByVal value As String)
            Me._Apelido_Vendedor_2 = value
            Me.Envia_Propriedade_Alterada("Apelido_Vendedor_2")
        End Set
    End Property

    Public Property Codigo_Comissionado As String
        Get
            Return Me._Codigo_Comissionado
        End Get
        Set(ByVal Value As String)
            Me._Codigo_Comissionado = Value
            Me.Envia_Propriedade_Alterada("Codigo_Comissionado")
        End Set
    End Property

    Public Property Nome_Comissionado As String
        Get
            Return Me._Nome_Comissionado
        End Get
        Set(ByVal Value As String)
            Me._Nome_Comissionado = Value
            Me.Envia_Propriedade_Alterada("Nome_Comissionado")
        End Set
    End Property

    ''' <summary>
    ''' The model's setter also refreshes the presence indicator list and sets a default indicator:
    ''' "E" gives Internet, and any other value, including Nothing or an empty string, gives
    ''' Presencial.
    ''' </summary>
    Public Property Modelo_Nota As String
        Get
            Return Me._Modelo_Nota
        End Get
        Set(ByVal Value As String)
            Me._Modelo_Nota = Value
            Me.Envia_Propriedade_Alterada("Modelo_Nota")
            Me.Envia_Propriedade_Alterada("Lista_Tipo_Indicador_Presencial_Nota")
            Select Case Value
                Case "E"
                    Me.Indicador_Presencial = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Tipo_Indicador_Presencial_Nota.Internet)
                Case Else
                    Me.Indicador_Presencial = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Tipo_Indicador_Presencial_Nota.Presencial)
            End Select
        End Set
    End Property


    ''' <summary>
    ''' Plain notifying property; set it after Modelo_Nota, or the model's default will overwrite
    ''' it.
    ''' </summary>
    Public Property Indicador_Presencial As String
        Get
            Return Me._Indicador_Presencial
        End Get
        Set(ByVal value As String)
            Me._Indicador_Presencial = value
            Me.Envia_Propriedade_Alterada("Indicador_Presencial")
        End Set
    End Property


    ''' <summary>
    ''' Raises no notification, so bindings are not refreshed when it changes; it is set by the
    ''' operation lookup.
    ''' </summary>
    Protected Property Operacao_Selecionada As Operacoes
        Get
            Return Me._Operacao_Selecionada
        End Get
        Set(ByVal value As Operacoes)
            Me._Operacao_Selecionada = value
        End Set
    End Property


    Public Property Proximo_Foco As Control
        Get
            Return Me._Proximo_Foco
        End Get
        Set(ByVal value As Control)
            Me._Proximo_Foco = value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the cash register chooser announces it, so controls bound to Detalhe_Caixa pick up
    ''' the new instance.
    ''' </summary>
    Public Property Detalhe_Caixa As Detalhes_Sub_Tabela(Of Caixas)
        Get
            Return Me._Detalhe_Caixa
        End Get
        Set(ByVal value As Detalhes_Sub_Tabela(Of Caixas))
            Me._Detalhe_Caixa = value
            Me.Envia_Propriedade_Alterada("Detalhe_Caixa")
        End Set
    End Property

    ''' <summary>
    ''' Passed through from the parent screen so the view can bind to it.
    ''' </summary>
    Public ReadOnly Property Permite_Alterar_Caixa_Padrao As Boolean
        Get
            Return Me.Tela_Pai.Permite_Alterar_Caixa_Padrao
        End Get
    End Property


#End Region


#Region "Métodos invocados"


    ''' <summary>
    ''' Runs its body only on the first Loaded event. Loaded fires again each time the control
    ''' re-enters the visual tree, and a Static local in an instance method is kept per instance.
    ''' </summary>
    Private Sub UC_Movimento_Inicio_V2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static Ja_Carregado As Boolean = False

        If Ja_Carregado Then
            Exit Sub
        End If

        Ja_Carregado = True

        ' Outside fiscal mode, the saved "show sequence search" choice for this screen type and
        ' branch decides whether the pin starts checked; if nothing is saved, the default passed
        ' in makes it True.
        If Not Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Dim _Classe_Configuracao As New Classe_Configuracoes(Ambiente.Banco_Dados.Conexao_Shop9,
                                                    Ambiente.Banco_Dados.Caminho_ArqID,
                                                    Ambiente.Filial_Atual.Instancia.Ordem,
                                                    Ex_Enumeradores.Ler_Codigo(Me.Tela_Pai.Tipo_Tela),
                                                    "VISUALIZAR_BUSCA_SEQUENCIA_TELA_INICIO",
                                                    False,
                                                    False)

            Pin.IsChecked = _Classe_Configuracao.Configuracao("VISUALIZAR_BUSCA_SEQUENCIA_TELA_INICIO", New Configuracoes With {.Configuracao_Bool1 = True}).Configuracao_Bool1

            ' With the pin checked, a pending Proximo_Foco is focused once and consumed; otherwise
            ' the caret goes to the sequence box so a number can be typed at once.
            If Pin.IsChecked Then
                If Me.Proximo_Foco IsNot Nothing Then
                    Me.Proximo_Foco.Focus()
                    Me.Proximo_Foco = Nothing
                Else
                    Me.Busca_Sequencia.Focus()
                End If
            End If
        Else
            ' In fiscal mode the pin is forced off and hidden, so no preference is read or saved.
            Pin.IsChecked = False
            Pin.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Handles Click despite its name; the connection check runs before the configuration screen
    ''' opens.
    ''' </summary>
    Private Sub B_Config_Tela_MouseDown() Handles B_Config_Tela.Click
        Me.Verifica_Conexao_Base_Dados()
        Me._Tela_Pai.Chama_Tela_Configuracoes(Me._Tela_Pai.Tela_Raiz, Me.Tela_Em_Si)
    End Sub

    Private Sub B_Buscar_Click() Handles B_Buscar.Click
        'Permissão de Filtro para Buscar
        If Not Me._Tela_Pai.Permite_Busca Then
            Dialogo.Exibir(Me.Grid_Raiz,
                           Me.Tela_Em_Si,
                           "Atenção",
                           "Seu usuário não tem acesso a essa função.")
        Else
            Me.Verifica_Conexao_Base_Dados()
            Me._Tela_Pai.Buscar_Movimento(Me._Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, Me.B_Buscar, Me._Tela_Pai.Controlador_Movimento, False)
        End If
    End Sub

    Private Sub B_Sair_Click(sender As Object, e As RoutedEventArgs) Handles B_Sair.Click
        Me.Envia_Sair()
    End Sub

    ''' <summary>
    ''' Marks every key as handled up front and clears the mark only for keys it does not use, so
    ''' F5, F11 and Escape stop here and all other keys keep travelling.
    ''' </summary>
    Private Sub UC_Movimento_Inicio_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        If e.Key = Key.F5 Then
            ' The shortcuts respect the buttons' enabled state, and they focus the button before
            ' calling its handler, taking the focus off the field being edited.
            If Me.B_Nova.IsEnabled Then
                Me.B_Nova.Focus()
                B_Nova_Click()
            End If
        ElseIf e.Key = Key.F11 Then
            If Me.B_Buscar.IsEnabled Then
                Me.B_Buscar.Focus()
                B_Buscar_Click()
            End If
        ElseIf e.Key = Key.Escape Then
            Me.Envia_Sair()
        Else
            e.Handled = False
        End If

    End Sub

    Private Sub Button_Adicionar_Cli_For_Click() Handles Button_Adicionar_Cli_For.Click
        Me.Verifica_Conexao_Base_Dados()
        Me._Tela_Pai.Adicionar_Cli_For(Me.Tela_Pai.Tela_Raiz, Me.Tela_Em_Si)
    End Sub

#End Region


#Region "Cliente"

    ''' <summary>
    ''' Handles the customer lookup. Cancelling empties the customer and returns the focus to its
    ''' field. A choice copies key, code and name from the selected row, which is cast to
    ''' View_Cli_For_Movimento (CType throws if the row is another type), then runs
    ''' Terminou_Trocar_Cliente.
    ''' </summary>
    Private Sub _Tela_Busca_Cliente_Terminou_Pesquisa(ByVal Cancelado As Boolean,
                                                      ByVal Entidade_Selecionada As View_Cli_For_MovimentoBase) _
                                                      Handles _Tela_Busca_Cliente.Terminou_Pesquisa

        Me._Buscando_Cli_For = False

        If Cancelado Then
            Me._Ordem_Cli_For = 0
            Me.Codigo_Cli_For = ""
            Me.Nome_Cli_For = ""

            Me.Cliente.Focus()
        Else
            Me._Ordem_Cli_For = CType(Entidade_Selecionada, View_Cli_For_Movimento).Ordem

            Me.Codigo_Cli_For = CType(Entidade_Selecionada, View_Cli_For_Movimento).Codigo.ToString()
            Me.Nome_Cli_For = CType(Entidade_Selecionada, View_Cli_For_Movimento).Nome

            ' The customer controller's row is not loaded here, so Terminou_Trocar_Cliente applies
            ' the table and operation only if that row already has this key.
            Me.Terminou_Trocar_Cliente()
        End If
    End Sub

#End Region


#Region "Vendedor"

    ''' <summary>
    ''' Builds a new salesperson lookup on every click, with employees marked as salespeople and not
    ''' as technicians. It lets the derived class adjust that filter, then opens it anchored on the
    ''' salesperson field with its current text.
    ''' </summary>
    Private Sub Vendedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Vendedor.Clicou_Lupa
        Me.Verifica_Conexao_Base_Dados()

        Me._Buscando_Vendedor = True

        Me._Tela_Busca_Vendedor = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Vendedores - Busca",
                                                                                                                                            {"Busca_Simples_Funcionarios",
                                                                                                                                            "Busca_Media_Funcionarios"},
                                                                                                                                            "Estilo_Expander_Busca_Movimento",
                                                                                                                                            "Estilo_Borda_Externa_Movimento",
                                                                                                                                            "Nome",
                                                                                                                                            New Tela_Funcionarios_Busca_Filtro,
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
                                                                                                                                            Ambiente.Versao_Shop.Operacional,
                                                                                                                                            Nothing,
                                                                                                                                            Nothing,
                                                                                                                                            Nothing,
                                                                                                                                            "",
                                                                                                                                            Nothing)

        ' The filter object must exist before Configura_Filtro_Vendedor runs, because the override
        ' works on it.
        Me._Tela_Busca_Vendedor.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Funcionarios(False)
        Me._Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Vendedor = True
        Me._Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Tecnico = False

        Me.Configura_Filtro_Vendedor()

        Me._Tela_Busca_Vendedor.Abrir_Selecao(Me._Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, Me.Vendedor, Me.Vendedor.Text, New Thickness(100), Me.Vendedor, False, True, True, True, True)
    End Sub

    Private Sub _Tela_Busca_Vendedor_Terminou_Pesquisa(ByVal Cancelado As Boolean,
                                                       ByVal Entidade_Selecionada As Funcionarios) _
                                                       Handles _Tela_Busca_Vendedor.Terminou_Pesquisa

        ' Cancelling clears the salesperson and refocuses the field; a choice copies key, code,
        ' name and nickname. The flag is lowered in both cases.
        If Cancelado Then
            Me._Ordem_Vendedor = 0
            Me.Codigo_Vendedor = ""
            Me.Nome_Vendedor = ""
            Me.Apelido_Vendedor = ""

            Me.Vendedor.Focus()
        Else
            Me._Ordem_Vendedor = Entidade_Selecionada.Ordem
            Me.Codigo_Vendedor = Entidade_Selecionada.Codigo
            Me.Nome_Vendedor = Entidade_Selecionada.Nome
            Me.Apelido_Vendedor = Entidade_Selecionada.Apelido
        End If

        Me._Buscando_Vendedor = False
    End Sub

#End Region


#Region "Vendedor 2"

    ''' <summary>
    ''' Same flow as the first salesperson lookup, with its own window, fields and filter hook.
    ''' </summary>
    Private Sub Vendedor_2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Vendedor_2.Clicou_Lupa
        Me.Verifica_Conexao_Base_Dados()

        Me._Buscando_Vendedor_2 = True

        Me._Tela_Busca_Vendedor_2 = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Vendedores - Busca",
                                                                                                                                            {"Busca_Simples_Funcionarios",
                                                                                                                                            "Busca_Media_Funcionarios"},
                                                                                                                                            "Estilo_Expander_Busca_Movimento",
                                                                                                                                            "Estilo_Borda_Externa_Movimento",
                                                                                                                                            "Nome",
                                                                                                                                            New Tela_Funcionarios_Busca_Filtro,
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
                                                                                                                                            Ambiente.Versao_Shop.Operacional,
                                                                                                                                            Nothing,
                                                                                                                                            Nothing,
                                                                                                                                            Nothing,
                                                                                                                                            "",
                                                                                                                                            Nothing)

        Me._Tela_Busca_Vendedor_2.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Funcionarios(False)
        Me._Tela_Busca_Vendedor_2.Controlador.Controlador_Filtro.Vendedor = True
        Me._Tela_Busca_Vendedor_2.Controlador.Controlador_Filtro.Tecnico = False

        Me.Configura_Filtro_Vendedor_2()

        Me._Tela_Busca_Vendedor_2.Abrir_Selecao(Me._Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, Me.Vendedor_2, Me.Vendedor_2.Text, New Thickness(100), Me.Vendedor_2, False, True, True, True, True)
    End Sub

    Private Sub _Tela_Busca_Vendedor_2_Terminou_Pesquisa(ByVal Cancelado As Boolean,
                                                         ByVal Entidade_Selecionada As Funcionarios) _
                                                         Handles _Tela_Busca_Vendedor_2.Terminou_Pesquisa

        ' Cancelling sets the code to "0" rather than empty; both become 0 through Val in
        ' B_Nova_Click, so the value sent is the same.
        If Cancelado Then
            Me._Ordem_Vendedor_2 = 0
            Me.Codigo_Vendedor_2 = "0"
            Me.Nome_Vendedor_2 = ""
            Me.Apelido_Vendedor_2 = ""

            Me.Vendedor_2.Focus()
        Else
            Me._Ordem_Vendedor_2 = Entidade_Selecionada.Ordem
            Me.Codigo_Vendedor_2 = Entidade_Selecionada.Codigo
            Me.Nome_Vendedor_2 = Entidade_Selecionada.Nome
            Me.Apelido_Vendedor_2 = Entidade_Selecionada.Apelido
        End If

        Me._Buscando_Vendedor_2 = False
    End Sub

#End Region


#Region "Comissionado"

    ''' <summary>
    ''' Builds a new lookup of customers and suppliers for the commissioned party, titled with the
    ''' system's editable label. The type filter starts with the listed type flags off before
    ''' Configura_Filtro_Comissionado adjusts it, and the window opens anchored on the commissioned
    ''' field.
    ''' </summary>
    Private Sub Comissionado_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Comissionado.Clicou_Lupa
        Me.Verifica_Conexao_Base_Dados()

        Me._Buscando_Comissionado = True
        Me._Tela_Busca_Comissionado = New Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_MovimentoBase, Classe_Cli_For_Movimento, Tela_Cli_For)(String.Concat(Ambiente.Sistema.Texto_Editavel_Comissionado, " - Busca"),
                                                                                                                                            {"Busca_Simples_CliFor",
                                                                                                                                            "Busca_Media_CliFor",
                                                                                                                                            "Busca_Completa_CliFor"},
                                                                                                                                            "Estilo_Expander_Busca_Movimento",
                                                                                                                                            "Estilo_Borda_Externa_Movimento",
                                                                                                                                            "Nome",
                                                                                                                                            New CustomerSupplierSearchFilterView,
                                                                                                                                            Nothing,
                                                                                                                                            Nothing,
                                                                                                                                            True,
                                                                                                                                            False,
                                                                                                                                            Nothing,
                                                                                                                                            "",
                                                                                                                                            "Últimos Acessados",
                                                                                                                                            Nothing,
                                                                                                                                            True,
                                                                                                                                            Nothing,
                                                                                                                                            False,
                                                                                                                                            Ambiente.Versao_Shop.Operacional,
                                                                                                                                            Nothing,
                                                                                                                                            Nothing,
                                                                                                                                            Nothing,
                                                                                                                                            "",
                                                                                                                                            Nothing)
        ' Photo search is switched on only while the full template "Busca_Completa_CliFor" is
        ' shown; switching to the simple or medium template turns it off again.
        AddHandler Me._Tela_Busca_Comissionado.Alterou_Template, Sub(send As Object, Nome_Template As String) DirectCast(Me._Tela_Busca_Comissionado.Controlador, Classe_Cli_For).Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

        Me._Tela_Busca_Comissionado.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(False, "Cli_For")
        Me._Tela_Busca_Comissionado.Controlador.Controlador_Filtro.Tipo_Comissionado = False
        Me._Tela_Busca_Comissionado.Controlador.Controlador_Filtro.Tipo_Comissionado = False
        Me._Tela_Busca_Comissionado.Controlador.Controlador_Filtro.Tipo_Fornecedor = False
        Me._Tela_Busca_Comissionado.Controlador.Controlador_Filtro.Tipo_Funcionario = False
        Me._Tela_Busca_Comissionado.Controlador.Controlador_Filtro.Tipo_Outros = False
        Me._Tela_Busca_Comissionado.Controlador.Controlador_Filtro.Tipo_Revendedor = False

        Me.Configura_Filtro_Comissionado()

        Me._Tela_Busca_Comissionado.Abrir_Selecao(Me._Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, Me.Comissionado, Me.Comissionado.Text, New Thickness(100), Me.Comissionado, False, True, True, True, True)
    End Sub

    Private Sub _Tela_Busca_Comissionado_Terminou_Pesquisa(ByVal Cancelado As Boolean,
                                                       ByVal Entidade_Selecionada As View_Cli_For_MovimentoBase) _
                                                       Handles _Tela_Busca_Comissionado.Terminou_Pesquisa

        ' Cancelling clears the commissioned party and refocuses its field; a choice copies key,
        ' code and name from the row, cast to View_Cli_For_Movimento.
        If Cancelado Then
            Me._Ordem_Comissionado = 0
            Me.Codigo_Comissionado = ""
            Me.Nome_Comissionado = ""

            Me.Comissionado.Focus()
        Else
            Me._Ordem_Comissionado = CType(Entidade_Selecionada, View_Cli_For_Movimento).Ordem
            Me.Codigo_Comissionado = CType(Entidade_Selecionada, View_Cli_For_Movimento).Codigo
            Me.Nome_Comissionado = CType(Entidade_Selecionada, View_Cli_For_Movimento).Nome
        End If

        Me._Buscando_Comissionado = False
    End Sub

#End Region


#Region "Operação"

    ''' <summary>
    ''' Closing the operation window without a choice only lowers the flag; the operation fields
    ''' keep their values.
    ''' </summary>
    Private Sub _Tela_Busca_Basica_Operacao_Fechou_Janela() Handles _Tela_Busca_Basica_Operacao.Fechou_Janela
        Me._Buscando_Operacao = False
    End Sub

    ''' <summary>
    ''' An empty selection is treated as a cancel. With several entities selected only the first is
    ''' used; only the screen fields are filled here.
    ''' </summary>
    Private Sub _Tela_Busca_Basica_Operacao_Selecionou_Entidade(ByVal Entidades_Selecionada As List(Of Operacoes)) Handles _Tela_Busca_Basica_Operacao.Selecionou_Entidade
        Me._Buscando_Operacao = False
        If Entidades_Selecionada.Count = 0 Then
            Me._Ordem_Operacao = 0
            Me.Codigo_Operacao = ""
            Me.Nome_Operacao = ""
        Else
            ' The chosen operation's key, code, name and type are copied; _Ordem_Operacao is what
            ' Envia_Novo_Movimento will receive.
            Me.Operacao_Selecionada = Entidades_Selecionada.First
            Me._Ordem_Operacao = Me.Operacao_Selecionada.Ordem
            Me.Codigo_Operacao = Me.Operacao_Selecionada.Codigo
            Me.Nome_Operacao = Me.Operacao_Selecionada.Nome
            Me.Tipo_Operacao = Me.Operacao_Selecionada.Tipo
        End If
    End Sub

#End Region


#Region "Caixa"

    ''' <summary>
    ''' Opens the cash register chooser on the parent's root and screen, anchored on the Caixa field
    ''' and seeded with its text; the chosen key ends up in Detalhe_Caixa.Valor_Salvar.
    ''' </summary>
    Private Sub Caixa_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Caixa.Clicou_Lupa
        Me.Verifica_Conexao_Base_Dados()

        Me.Detalhe_Caixa.Selecionar(Me._Tela_Pai.Tela_Raiz,
                                    Me._Tela_Pai.Tela_Em_Si,
                                    "Caixas - Busca",
                                    Me.Caixa,
                                    Nothing,
                                    Me.Caixa.Text,
                                    Nothing,
                                    Nothing,
                                    Nothing)
    End Sub

#End Region


#Region "Busca Sequencia"

    ''' <summary>
    ''' Unpinning hands the focus on: to the pending Proximo_Foco if there is one (then cleared),
    ''' otherwise to the control after the sequence OK button in tab order.
    ''' </summary>
    Private Sub Pin_Unchecked(sender As Object, e As RoutedEventArgs) Handles Pin.Unchecked
        If Me.Proximo_Foco IsNot Nothing Then
            Me.Proximo_Foco.Focus()
            Me.Proximo_Foco = Nothing
        Else
            Me.B_Ok_Seq.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        End If
    End Sub

    ''' <summary>
    ''' Every click on the pin saves its new state as this screen type's preference for the branch,
    ''' and the Loaded handler reads it back next time.
    ''' </summary>
    Private Sub Salvar_Exibir_Busca_Sequencia() Handles Pin.Click
        Dim _Classe_Configuracao As New Classe_Configuracoes(Ambiente.Banco_Dados.Conexao_Shop9,
                                                                Ambiente.Banco_Dados.Caminho_ArqID,
                                                                Ambiente.Filial_Atual.Instancia.Ordem,
                                                                Ex_Enumeradores.Ler_Codigo(Me.Tela_Pai.Tipo_Tela),
                                                                "VISUALIZAR_BUSCA_SEQUENCIA_TELA_INICIO",
                                                                False,
                                                                False)

        _Classe_Configuracao.Configuracao("VISUALIZAR_BUSCA_SEQUENCIA_TELA_INICIO", Nothing) = New Configuracoes With {.Configuracao_Bool1 = Me.Pin.IsChecked}

        _Classe_Configuracao.Salvar_Configuracoes(False)
    End Sub

    ''' <summary>
    ''' Enter in the sequence box does the same as the OK button.
    ''' </summary>
    Private Sub Busca_Sequencia_KeyDown(sender As Object, e As KeyEventArgs) Handles Busca_Sequencia.KeyDown
        If e.Key = Key.Return Then
            B_Ok_Seq_Click()
        End If
    End Sub

#End Region

#Region "Validacao Permissao de Filtro"

    ''' <summary>
    ''' Does nothing here, so any movement found is opened. It is called inside B_Ok_Seq_Click's
    ''' Try, so an exception thrown by an override is shown as the dialog message and the movement
    ''' is not opened.
    ''' </summary>
    Protected Overridable Sub Validar_Permissao_Busca_Sequencia(ByVal Contexto As S9DbContext, ByVal Ordem_Movimento As Integer)

    End Sub

    ''' <summary>
    ''' Does nothing here; derived screens override it.
    ''' </summary>
    Protected Overridable Sub Valida_Operacao_Fiscal()

    End Sub

#End Region


    ''' <summary>
    ''' Derived screens supply the filter hooks below. The salesperson, second salesperson and
    ''' commissioned hooks are called by their lookup handlers after the default filter is set and
    ''' before the window opens.
    ''' </summary>
    Public MustOverride Sub Valida_Configuracoes()

    Protected MustOverride Sub Configura_Filtro_Cli_For()

    Protected MustOverride Sub Configura_Filtro_Vendedor()

    Protected MustOverride Sub Configura_Filtro_Vendedor_2()

    Protected MustOverride Sub Configura_Filtro_Comissionado()

#Region "Inicialização"

    ''' <summary>
    ''' The start of a movement of the screen given, filled with the starting operation, customer (whose
    ''' price table, when it has one, wins over the one given), salespeople, commissioned, price table,
    ''' note model and presence indicator, and the branch's cash registers (the screen's default chosen).
    ''' </summary>
    Protected Sub New(ByVal Tela_Pai As MovementScreenBase,
                      ByVal Ordem_Operacao_Inicial As Integer,
                      ByVal Ordem_Cliente_Inicial As Long,
                      ByVal Ordem_Vendedor_Inicial As Integer,
                      ByVal Ordem_Tabela_Inicial As Integer,
                      ByVal Ordem_Vendedor2_Inicial As Integer,
                      ByVal Ordem_Comissionado_Inicial As Integer,
                      ByVal Cod_Modelo_Nota As String,
                      ByVal Cod_Indicador_Presencial As String)
        ' InitializeComponent builds the named controls before anything below writes to them, and
        ' _Tela_Pai must be set before Controlador_Movimento is first read.
        MyBase.New()
        Me.InitializeComponent()
        Me._Tela_Pai = Tela_Pai

        ' AndAlso skips the lookup for key 0; a successful lookup leaves the operation in the
        ' operations controller's Linha, which is copied to the screen.
        If Ordem_Operacao_Inicial > 0 AndAlso Me.Controlador_Movimento.Controlador_Operacoes.Acha1_Movimento_Ordem(Ordem_Operacao_Inicial) Then
            Dim Operacao = Me.Controlador_Movimento.Controlador_Operacoes.Linha
            Me._Ordem_Operacao = Operacao.Ordem
            Me.Codigo_Operacao = Operacao.Codigo
            Me.Nome_Operacao = Operacao.Nome
            Me.Tipo_Operacao = Operacao.Tipo
        End If
        ' The customer goes in before the table because Seta_Cliente may already set the
        ' customer's own table. Example: customer table 3 and initial table 5 leaves 3; a customer
        ' without a table leaves 0, so 5 is used.
        If Ordem_Cliente_Inicial > 0 Then Me.Seta_Cliente(Ordem_Cliente_Inicial)
        If Ordem_Tabela_Inicial > 0 AndAlso Me.Ordem_Tabela_Preco = 0 Then Me.Ordem_Tabela_Preco = Ordem_Tabela_Inicial

        ' One short-lived context serves the three lookups and is disposed before the rest of the
        ' setup.
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            ' The query runs even for key 0, but the result is used only when the key is positive
            ' and a row came back; otherwise the fields stay empty.
            Dim Vendedor = Contexto.Set(Of Funcionarios)().FirstOrDefault(Function(F) F.Ordem = Ordem_Vendedor_Inicial)
            If Ordem_Vendedor_Inicial > 0 AndAlso Vendedor IsNot Nothing Then
                Me._Ordem_Vendedor = Vendedor.Ordem
                Me.Codigo_Vendedor = CStr(Vendedor.Codigo)
                Me.Nome_Vendedor = Vendedor.Nome
                Me.Apelido_Vendedor = Vendedor.Apelido
            End If
            Dim Vendedor_2 = Contexto.Set(Of Funcionarios)().FirstOrDefault(Function(F) F.Ordem = Ordem_Vendedor2_Inicial)
            If Ordem_Vendedor2_Inicial > 0 AndAlso Vendedor_2 IsNot Nothing Then
                Me._Ordem_Vendedor_2 = Vendedor_2.Ordem
                Me.Codigo_Vendedor_2 = CStr(Vendedor_2.Codigo)
                Me.Nome_Vendedor_2 = Vendedor_2.Nome
                Me.Apelido_Vendedor_2 = Vendedor_2.Apelido
            End If
            Dim Comissionado = Contexto.Set(Of Cli_For)().FirstOrDefault(Function(C) C.Ordem = Ordem_Comissionado_Inicial)
            If Ordem_Comissionado_Inicial > 0 AndAlso Comissionado IsNot Nothing Then
                Me._Ordem_Comissionado = Comissionado.Ordem
                Me.Codigo_Comissionado = CStr(Comissionado.Codigo)
                Me.Nome_Comissionado = Comissionado.Nome
            End If
        End Using

        ' The presence indicator is set after the model, whose change may give it the model's default.
        Me.Modelo_Nota = Cod_Modelo_Nota
        ' Set after the model, so an explicit indicator wins over the model's default, including
        ' an empty or Nothing value.
        Me.Indicador_Presencial = Cod_Indicador_Presencial

        ' With no current branch the key is 0, and the chooser then lists cash registers whose
        ' branch key is 0.
        Dim Ordem_Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        Me.Detalhe_Caixa = New Detalhes_Sub_Tabela(Of Caixas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem", 99999,
                                                              (Function(C) C.Ordem_Filial = Ordem_Filial), "", Nothing)
        ' Preselects the movement controller's default cash register.
        Me.Detalhe_Caixa.Valor_Salvar = Me.Controlador_Movimento.Ordem_Caixa_Padrao
    End Sub

#End Region

#Region "Iniciar movimento"

    ''' <summary>
    ''' The operation is locked to the customer's when the settings demand the customer's default
    ''' operation and the customer has one for the movement's direction.
    ''' </summary>
    Public ReadOnly Property Operacao_Bloqueada_Por_Cliente As Boolean
        Get
            ' _Tela_Pai is Nothing until the constructor assigns it, so bindings read earlier get
            ' False; without the settings requirement there is never a lock.
            If Me._Tela_Pai Is Nothing OrElse Not Me.Controlador_Movimento.Configuracoes_Movimento.EXIGE_OPERACAO_PADRAO_CLIENTE Then Return False
            Dim Cli_For = Me.Controlador_Movimento.Controlador_Cli_For.Linha
            If Cli_For Is Nothing Then Return False
            ' Only the default for the movement's direction counts. Example: an entry movement for
            ' a customer with an entry default of 0 is not locked, even if the exit default is
            ' set.
            If Me.Controlador_Movimento.Entrada_Saida_Enum = Enumerador.Tipos_Operacao.Entrada Then Return Cli_For.Ordem_Operacao_Padrao_Entrada <> 0
            Return Cli_For.Ordem_Operacao_Padrao_Saida <> 0
        End Get
    End Property

    ''' <summary>
    ''' Fills the customer of the start: read by its key (or by its code when the key is 0) into the
    ''' movement's customer and shown on screen; nothing found clears it.
    ''' </summary>
    Public Sub Seta_Cliente(ByVal Ordem As Long, Optional ByVal Codigo As Long = 0)
        Dim Controlador_Cli_For = Me.Controlador_Movimento.Controlador_Cli_For
        Dim Achou As Boolean
        ' The key wins over the code; when both are 0, Achou stays False and the customer is
        ' cleared.
        If Ordem <> 0 Then
            ' CInt throws OverflowException for a key beyond the Integer range.
            Achou = Controlador_Cli_For.Acha1_Movimento_Ordem(CInt(Ordem))
        ElseIf Codigo <> 0 Then
            Achou = Controlador_Cli_For.Acha1_Movimento_Codigo(Codigo)
        End If
        If Not Achou Then
            ' On a miss the controller moves to a new row and the screen fields are emptied;
            ' Terminou_Trocar_Cliente is not run, so the table and operation keep their values.
            Controlador_Cli_For.Nova_Linha()
            Me._Ordem_Cli_For = 0
            Me.Codigo_Cli_For = ""
            Me.Nome_Cli_For = ""
            Exit Sub
        End If
        ' The controller row just found is the source, so Terminou_Trocar_Cliente's key comparison
        ' matches and the customer's table and operation apply.
        Me._Ordem_Cli_For = Controlador_Cli_For.Linha.Ordem
        Me.Codigo_Cli_For = Controlador_Cli_For.Linha.Codigo.ToString()
        Me.Nome_Cli_For = Controlador_Cli_For.Linha.Nome
        Me.Terminou_Trocar_Cliente()
    End Sub

    ''' <summary>
    ''' After the customer changed: tells the screen, announces the operation locks again and takes
    ''' the customer's price table (when it has one) and default operation (when locked to it).
    ''' </summary>
    Private Sub Terminou_Trocar_Cliente()
        ' The screen is told and the lock properties are announced before the row check, so even a
        ' customer not loaded in the controller refreshes the bindings.
        Me.Envia_Trocou_Cliente()
        Me.Envia_Propriedade_Alterada("Habilita_Operacao")
        Me.Envia_Propriedade_Alterada("Operacao_Bloqueada_Por_Cliente")
        Me.Envia_Propriedade_Alterada("Operacao_Bloqueada_Por_Configuracao")
        Dim Cli_For = Me.Controlador_Movimento.Controlador_Cli_For.Linha
        ' Both keys are compared as text, because _Ordem_Cli_For is a string: a row key of 42
        ' matches "42". On a mismatch nothing more is taken from the row.
        If Cli_For Is Nothing OrElse CStr(Cli_For.Ordem) <> CStr(Me._Ordem_Cli_For) Then Exit Sub
        ' A customer table of 0 keeps the current table.
        If Cli_For.Ordem_Tabelas_Preco <> 0 Then Me.Ordem_Tabela_Preco = Cli_For.Ordem_Tabelas_Preco
        If Me.Operacao_Bloqueada_Por_Cliente Then
            ' The default for the movement's direction is stored first, which announces the locks;
            ' the operation fields change only if that operation is found, and otherwise the
            ' previous operation stays shown.
            Me.Operacao_Cli_For = If(Me.Controlador_Movimento.Entrada_Saida_Enum = Enumerador.Tipos_Operacao.Entrada, Cli_For.Ordem_Operacao_Padrao_Entrada, Cli_For.Ordem_Operacao_Padrao_Saida)
            If Me.Controlador_Movimento.Controlador_Operacoes.Acha1_Movimento_Ordem(Me.Operacao_Cli_For) Then
                Me._Ordem_Operacao = Me.Operacao_Cli_For
                Me.Codigo_Operacao = Me.Controlador_Movimento.Controlador_Operacoes.Linha.Codigo
                Me.Nome_Operacao = Me.Controlador_Movimento.Controlador_Operacoes.Linha.Nome
                Me.Tipo_Operacao = Me.Controlador_Movimento.Controlador_Operacoes.Linha.Tipo
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the main database does not answer and an offline one is set, the program goes on
    ''' offline (the movement's controllers switch to it). Once offline nothing switches back here.
    ''' </summary>
    Protected Overridable Sub Verifica_Conexao_Base_Dados()
        ' Offline is one-way: once the flag is set, this returns at once and never tries the main
        ' database again.
        If Ambiente.Sistema.Instancia.Utilizando_Base_Offline Then Exit Sub
        If Me.Controlador_Movimento.Existe_Conexao(Ambiente.Banco_Dados.Conexao_Shop9) Then Exit Sub
        ' Without an offline connection string the program stays on the main connection even when
        ' it does not answer.
        If String.IsNullOrEmpty(Ambiente.Banco_Dados.Conexao_Shop9_Offline) Then Exit Sub
        ' The global flags are set before the controllers switch, so later checks here and
        ' elsewhere see offline mode.
        Ambiente.Sistema.Instancia.Utilizando_Base_Offline = True
        Ambiente.Banco_Dados.Base_OffLine = True
        Me.Controlador_Movimento.Trocar_Conexao_Controladores(Ambiente.Banco_Dados.Conexao_Shop9_Offline)
    End Sub

    ''' <summary>
    ''' Starts a movement: the customer, operation, salesperson and price table shown must be chosen
    ''' (the first missing one is marked and takes the focus), a blocked customer is refused, and the
    ''' screen is told the choices (Novo_Movimento).
    ''' </summary>
    Protected Overridable Sub B_Nova_Click() Handles B_Nova.Click
        ' Checks run in screen order, and each applies only when its grid is visible. Val turns ""
        ' or "0" into 0, so a cleared customer fails here.
        If Me.Grid_Cliente.IsVisible AndAlso Val(Me._Ordem_Cli_For) = 0 Then
            Me.Cliente.Mensagem_Erro = "Por favor, escolha o cliente."
            Me.Cliente.Focus()
            Exit Sub
        End If
        If Me.Grid_Operacao.IsVisible AndAlso Me._Ordem_Operacao = 0 Then
            Me.Operacao.Mensagem_Erro = "Por favor, escolha a operação."
            Me.Operacao.Focus()
            Exit Sub
        End If
        If Me.Grid_Vendedor.IsVisible AndAlso Me._Ordem_Vendedor = 0 Then
            Me.Vendedor.Mensagem_Erro = "Por favor, escolha o vendedor."
            Me.Vendedor.Focus()
            Exit Sub
        End If
        ' A price table counts as chosen only when the combo has a selected item (index -1 means
        ' none).
        If Me.Grid_Tabela.IsVisible AndAlso Me.Tabela_Preco.SelectedIndex < 0 Then
            Me.Tabela_Preco.Mensagem_Erro = "Por favor, escolha a tabela de preços."
            Me.Tabela_Preco.Focus()
            Exit Sub
        End If

        Dim Ordem_Cli_For = CInt(Val(Me._Ordem_Cli_For))
        Dim Cli_For = Me.Controlador_Movimento.Controlador_Cli_For
        ' The customer controller is reloaded when its row is not the chosen customer, which
        ' happens after a choice made in the lookup window, so the blocked flag below is read from
        ' the right row.
        If Ordem_Cli_For <> 0 AndAlso (Cli_For.Linha Is Nothing OrElse Cli_For.Linha.Ordem <> Ordem_Cli_For) Then Cli_For.Acha1_Movimento_Ordem(Ordem_Cli_For)
        If Cli_For.Linha IsNot Nothing AndAlso Cli_For.Linha.Bloqueado Then
            ' {0} is the movement word in lower case; {1} names a supplier for entries and a
            ' customer otherwise. The message is shown in a dialog and also kept on the customer
            ' field.
            Dim Mensagem = String.Format("Atenção, esse {1} está bloqueado e não será possível gravar a {0}.", Me.Controlador_Movimento.Entrada_Saida_Minusculo, If(Me.Controlador_Movimento.Entrada_Saida_Enum = Enumerador.Tipos_Operacao.Entrada, "fornecedor", "cliente"))
            Dialogo.Exibir(Me.Grid_Raiz, Me.Tela_Em_Si, "Atenção", Mensagem)
            Me.Cliente.Mensagem_Erro = Mensagem
            Exit Sub
        End If

        ' A missing chooser or a non-numeric saved value sends cash register 0.
        Dim Ordem_Caixa As Integer = 0
        If Me.Detalhe_Caixa IsNot Nothing AndAlso IsNumeric(Me.Detalhe_Caixa.Valor_Salvar) Then Ordem_Caixa = CInt(Me.Detalhe_Caixa.Valor_Salvar)
        ' Codes go through Val and CInt, so "" and "0" both become 0, and "15" becomes 15.
        Me.Envia_Novo_Movimento(Me._Ordem_Operacao, Ordem_Cli_For, Me._Ordem_Vendedor, CInt(Val(Me._Codigo_Vendedor)), Me._Nome_Vendedor,
                                Me._Ordem_Tabela_Preco, Me.Tabela_Preco.Text, Me._Ordem_Vendedor_2, CInt(Val(Me._Codigo_Vendedor_2)), Me._Nome_Vendedor_2,
                                Me._Ordem_Comissionado, CInt(Val(Me._Codigo_Comissionado)), Me._Nome_Comissionado, Ordem_Caixa)
    End Sub

    ''' <summary>
    ''' Opens the movement of the number typed (of the current branch), when the user may find it
    ''' (Validar_Permissao_Busca_Sequencia); otherwise says why.
    ''' </summary>
    Private Sub B_Ok_Seq_Click() Handles B_Ok_Seq.Click
        Dim Sequencia As Integer
        ' Text that is not a whole number, such as "12a", or a number of 0 or less, only puts the
        ' focus back in the box.
        If Not Integer.TryParse(Me.Busca_Sequencia.Text, Sequencia) OrElse Sequencia <= 0 Then
            Me.Busca_Sequencia.Focus()
            Exit Sub
        End If
        Me.Verifica_Conexao_Base_Dados()
        Try
            ' The movement direction's code is compared as text with each movement's Entrada_Saida
            ' column.
            Dim Tipo = CStr(Ex_Enumeradores.Ler_Codigo(Me.Controlador_Movimento.Entrada_Saida_Enum))
            ' A branch key of 0 turns the branch condition off, so movements of any branch match.
            Dim Ordem_Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
            Dim Ordem As Integer
            Using Contexto As New S9DbContext(S9DbContext.Conexao)
                ' FirstOrDefault yields 0 when no movement matches, which the next line turns into
                ' the "none found" message.
                Ordem = Contexto.Set(Of Movimento)().Where(Function(M) M.Sequencia = Sequencia AndAlso M.Entrada_Saida = Tipo AndAlso (Ordem_Filial = 0 OrElse M.Ordem_Filial = Ordem_Filial)).
                            Select(Function(M) M.Ordem).FirstOrDefault()
                If Ordem = 0 Then Throw New Exception("Nenhuma " & Me.Controlador_Movimento.Entrada_Saida_Minusculo & " com a sequência " & Sequencia & ".")
                Me.Validar_Permissao_Busca_Sequencia(Contexto, Ordem)
            End Using
            ' Opening happens after the context is disposed; any exception from the lookup, the
            ' permission check or Editar is shown in a dialog instead.
            Me._Tela_Pai.Editar(Ordem, True, 0, True)
        Catch ex As Exception
            Dialogo.Exibir(Me.Grid_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message)
        End Try
    End Sub

#End Region

End Class
