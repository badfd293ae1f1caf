Imports S9_Classe_Dados
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento.Telas

''' <summary>
''' The movement of the service order screens: an exit movement whose items are the services done
''' and the parts used.
''' </summary>
Public Class Classe_Saida_Tela_Ordem_Servico
    Inherits Classe_Movimento(Of Movimento_Item_Saida, Classe_Movimento_Item_Saida_Tela_Ordem_Servico)

    ''' <summary>The eight descriptive details of a service order (Movimento_Ordem_Servico.Detalhe_1 ...).</summary>
    Public Enum Detalhes_OS
        Detalhe_1 = 1
        Detalhe_2 = 2
        Detalhe_3 = 3
        Detalhe_4 = 4
        Detalhe_5 = 5
        Detalhe_6 = 6
        Detalhe_7 = 7
        Detalhe_8 = 8
    End Enum

    Private _Controlador_Movimento_Ordem_Servico As Classe_Movimento_Ordem_Servico

    ''' <summary>The service order data of the movement.</summary>
    Public ReadOnly Property Controlador_Movimento_Ordem_Servico As Classe_Movimento_Ordem_Servico
        Get
            If _Controlador_Movimento_Ordem_Servico Is Nothing Then _Controlador_Movimento_Ordem_Servico = New Classe_Movimento_Ordem_Servico
            Return _Controlador_Movimento_Ordem_Servico
        End Get
    End Property

    ''' <summary>
    ''' Whether another service order, not yet closed, already has the text in the detail (the same
    ''' equipment brought in twice).
    ''' </summary>
    Public Function Existe_OS_Detalhe(Detalhe As Detalhes_OS, Texto As String) As Boolean
        If String.IsNullOrWhiteSpace(Texto) Then Return False
        Dim Valor = Texto.Trim
        Dim Atual = If(Linha Is Nothing, 0, Linha.Ordem)
        Dim Abertas = Contexto_Lista.Set(Of Movimento_Ordem_Servico)().Where(Function(O) O.Ordem_Movimento <> Atual AndAlso Not O.Fechada)
        Select Case Detalhe
            Case Detalhes_OS.Detalhe_1 : Return Abertas.Any(Function(O) O.Detalhe_1 = Valor)
            Case Detalhes_OS.Detalhe_2 : Return Abertas.Any(Function(O) O.Detalhe_2 = Valor)
            Case Detalhes_OS.Detalhe_3 : Return Abertas.Any(Function(O) O.Detalhe_3 = Valor)
            Case Detalhes_OS.Detalhe_4 : Return Abertas.Any(Function(O) O.Detalhe_4 = Valor)
            Case Detalhes_OS.Detalhe_5 : Return Abertas.Any(Function(O) O.Detalhe_5 = Valor)
            Case Detalhes_OS.Detalhe_6 : Return Abertas.Any(Function(O) O.Detalhe_6 = Valor)
            Case Detalhes_OS.Detalhe_7 : Return Abertas.Any(Function(O) O.Detalhe_7 = Valor)
            Case Else : Return Abertas.Any(Function(O) O.Detalhe_8 = Valor)
        End Select
    End Function

    ''' <summary>
    ''' The movement search, kept to the service orders (those whose details hold the texts of the filters'
    ''' Detalhe_1 ... Detalhe_8 given).
    ''' </summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Consulta = DirectCast(MyBase.Monta_Query_Pro(Contexto_Pesquisa), IQueryable(Of View_Movimento_Pesquisa))
        Dim Ordens As IQueryable(Of Movimento_Ordem_Servico) = Contexto_Pesquisa.Set(Of Movimento_Ordem_Servico)()
        Dim F = Controlador_Filtros
        Dim D1 = F.Detalhe_1, D2 = F.Detalhe_2, D3 = F.Detalhe_3, D4 = F.Detalhe_4, D5 = F.Detalhe_5, D6 = F.Detalhe_6, D7 = F.Detalhe_7, D8 = F.Detalhe_8
        If D1 <> "" Then Ordens = Ordens.Where(Function(O) O.Detalhe_1.Contains(D1))
        If D2 <> "" Then Ordens = Ordens.Where(Function(O) O.Detalhe_2.Contains(D2))
        If D3 <> "" Then Ordens = Ordens.Where(Function(O) O.Detalhe_3.Contains(D3))
        If D4 <> "" Then Ordens = Ordens.Where(Function(O) O.Detalhe_4.Contains(D4))
        If D5 <> "" Then Ordens = Ordens.Where(Function(O) O.Detalhe_5.Contains(D5))
        If D6 <> "" Then Ordens = Ordens.Where(Function(O) O.Detalhe_6.Contains(D6))
        If D7 <> "" Then Ordens = Ordens.Where(Function(O) O.Detalhe_7.Contains(D7))
        If D8 <> "" Then Ordens = Ordens.Where(Function(O) O.Detalhe_8.Contains(D8))
        Dim Movimentos = Ordens.Select(Function(O) O.Ordem_Movimento)
        Return Consulta.Where(Function(M) Movimentos.Contains(M.Ordem_Movimento))
    End Function

    ''' <summary>
    ''' Turns each service given from done to not done or back (the item's Servico_Concluido); the
    ''' change goes with the next Gravar_Linha.
    ''' </summary>
    Public Sub Passar_Servicos_Concluido_Nao_Concluido(Itens As IEnumerable(Of Movimento_Item_Saida))
        For Each Item In Itens
            Item.Linha_Banco_Dados.Servico_Concluido = Not Item.Linha_Banco_Dados.Servico_Concluido
        Next
        Movimento_Alterado = True
    End Sub

    ''' <summary>A new service order: the movement and its order data, with no customer shown.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Controlador_Movimento_Ordem_Servico.Nova_Linha()
        Codigo_Cli_For = 0
        Nome_Cli_For = ""
    End Sub

    ''' <summary>Reads the movement with its items and its order data; the general tab shows the customer read with it.</summary>
    Public Overrides Function Acha1(Ordem As Long, Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        If Not MyBase.Acha1(Ordem, Incluir, Novo_Contexto) Then Return False
        Controlador_Movimento_Ordem_Servico.Acha1_Movimento(Linha.Ordem)
        Codigo_Cli_For = If(Linha.Ordem_Cli_For = 0, 0, CLng(Val(Controlador_Cli_For.Linha.Codigo)))
        Nome_Cli_For = If(Linha.Ordem_Cli_For = 0, "", Controlador_Cli_For.Linha.Nome)
        ' Its next service takes the order's services price table, as on a new order (its movement keeps none).
        Controlador_Itens.Inicializa_Padroes_Linha(Ordem_Tabela_Preco_Servico)
        Return True
    End Function

    ''' <summary>Writes the movement and then its order data, tied to it; a new order is numbered by its movement's number.</summary>
    Public Overrides Sub Gravar_Linha()
        MyBase.Gravar_Linha()
        If Linha.Ordem <> 0 AndAlso Controlador_Movimento_Ordem_Servico.Linha IsNot Nothing Then
            If String.IsNullOrEmpty(Controlador_Movimento_Ordem_Servico.Linha.Numero) Then Controlador_Movimento_Ordem_Servico.Linha.Numero = CStr(Linha.Sequencia)
            Controlador_Movimento_Ordem_Servico.Gravar_Linha(Linha.Ordem)
        End If
    End Sub

    ''' <summary>Removes the products or services given from the order (those already written are marked and go with the next Gravar_Linha) and totals it again.</summary>
    Public Sub Remover_Produtos_Servicos_OS(Itens As IEnumerable(Of Movimento_Item))
        For Each Item In Itens.ToList()
            Controlador_Itens.Marca_Linha_Excluida(Item)
        Next
        Calcula_Campos_Totalizadores(Nothing)
        Movimento_Alterado = True
    End Sub

    Public Sub New()
        MyBase.New(Telas_Movimento.Saida_Servico, New Classe_Movimento_Item_Saida_Tela_Ordem_Servico)
    End Sub

    ''' <summary>The filters of the service order search.</summary>
    Public ReadOnly Property Controlador_Filtro As Classe_Configuracoes_Filtros_Movimento
        Get
            Return Controlador_Filtros
        End Get
    End Property

    Private _Ordem_Tabela_Preco_Produto As Integer
    Private _Ordem_Tabela_Preco_Servico As Integer

    ''' <summary>
    ''' After the settings change or their changes are dropped, the order's price tables follow the
    ''' settings' defaults again.
    ''' </summary>
    Public Sub Carrega_Valor_Configuracao()
        _Ordem_Tabela_Preco_Produto = 0
        _Ordem_Tabela_Preco_Servico = 0
        Envia_Propriedade_Alterada("Ordem_Tabela_Preco_Produto")
        Envia_Propriedade_Alterada("Ordem_Tabela_Preco_Servico")
    End Sub

    ''' <summary>The price table of the order's parts (the settings' default until changed).</summary>
    Public Property Ordem_Tabela_Preco_Produto As Integer
        Get
            If _Ordem_Tabela_Preco_Produto = 0 Then Return Controlador_Configuracao.TABELA_PRECO_PADRAO_PRODUTO_OS
            Return _Ordem_Tabela_Preco_Produto
        End Get
        Set(value As Integer)
            _Ordem_Tabela_Preco_Produto = value
            Envia_Propriedade_Alterada("Ordem_Tabela_Preco_Produto")
        End Set
    End Property

    ''' <summary>The price tables the employee may give the order's parts (Tabelas_Preco_Disponiveis), by code and name as the parts' item header lists them.</summary>
    Public ReadOnly Property Tabelas_Preco_Disponiveis_Produto As List(Of S9_Ambiente.Item_Lista)
        Get
            Return Tabelas_Preco_Disponiveis.Cast(Of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)().Select(Function(T) New S9_Ambiente.Item_Lista(T.Ordem, T.Nome)).ToList()
        End Get
    End Property

    ''' <summary>The price table of the order's services (the settings' default until changed).</summary>
    Public Property Ordem_Tabela_Preco_Servico As Integer
        Get
            If _Ordem_Tabela_Preco_Servico = 0 Then Return Controlador_Configuracao.TABELA_PRECO_PADRAO_SERVICO_OS
            Return _Ordem_Tabela_Preco_Servico
        End Get
        Set(value As Integer)
            _Ordem_Tabela_Preco_Servico = value
            Envia_Propriedade_Alterada("Ordem_Tabela_Preco_Servico")
        End Set
    End Property

    ''' <summary>Reads the service order of the number (its movement with items and order data).</summary>
    Public Function Acha1_Numero(Numero As Object) As Boolean
        Dim Texto = CStr(If(Numero, "")).Trim
        If Texto = "" Then Return False
        Dim Ordem_Movimento = Contexto_Lista.Set(Of Movimento_Ordem_Servico)().Where(Function(O) O.Numero = Texto).Select(Function(O) O.Ordem_Movimento).FirstOrDefault
        If Ordem_Movimento = 0 Then Return False
        Return Acha1(Ordem_Movimento)
    End Function

    ''' <summary>Closes the order and writes it.</summary>
    Public Sub Fechar_OS()
        Controlador_Movimento_Ordem_Servico.Linha.Fechada = True
        Gravar_Linha()
    End Sub

    ''' <summary>Opens a closed order again and writes it.</summary>
    Public Sub Reabrir_OS()
        Controlador_Movimento_Ordem_Servico.Linha.Fechada = False
        Gravar_Linha()
    End Sub

    ''' <summary>The customer's key; setting it makes him the order's customer.</summary>
    Public Property Ordem_Cli_For As Integer
        Get
            Return If(Linha Is Nothing, 0, Linha.Ordem_Cli_For)
        End Get
        Set(value As Integer)
            If Linha IsNot Nothing Then Linha.Ordem_Cli_For = value
            Envia_Propriedade_Alterada("Ordem_Cli_For")
            Envia_Propriedade_Alterada("AlertaDebito")
        End Set
    End Property

    ''' <summary>Whether the order's customer has overdue receivables (counted when he was read), for the debt warning.</summary>
    Public ReadOnly Property AlertaDebito As Boolean
        Get
            Return Controlador_Cli_For.Contas_Atrasadas > 0
        End Get
    End Property

    Private _Codigo_Cli_For As Long
    Private _Nome_Cli_For As String = ""

    ''' <summary>The customer's code and name, as the general tab shows them.</summary>
    Public Property Codigo_Cli_For As Long
        Get
            Return _Codigo_Cli_For
        End Get
        Set(value As Long)
            SetProperty(_Codigo_Cli_For, value)
        End Set
    End Property

    Public Property Nome_Cli_For As String
        Get
            Return _Nome_Cli_For
        End Get
        Set(value As String)
            SetProperty(_Nome_Cli_For, value)
        End Set
    End Property

    Private _Controlador_Configuracao_Geral As Classe_Configuracoes_Gerais_Ordem_Servico

    ''' <summary>The general settings of the service orders (names of the details, situations, kinds).</summary>
    Public ReadOnly Property Controlador_Configuracao_Geral As Classe_Configuracoes_Gerais_Ordem_Servico
        Get
            If _Controlador_Configuracao_Geral Is Nothing Then _Controlador_Configuracao_Geral = New Classe_Configuracoes_Gerais_Ordem_Servico
            Return _Controlador_Configuracao_Geral
        End Get
    End Property


    ''' <summary>
    ''' The current employee's permissions on the service order screens. Permissoes_Alteradas marks
    ''' that the permissions changed while the order was open (a supervisor's release); it is cleared
    ''' when the list is read again (Inicia_Lista_Validacao_Permissoes_Funcionarios).
    ''' </summary>
    Public Class Permissoes_Ordem_Servico
        Inherits Permissoes

        Public Sub New(Ordem_Funcionario As Integer)
            MyBase.New("Ordem_Servico", Ordem_Funcionario)
        End Sub

        Public Property Permissoes_Alteradas As Boolean

        ''' <summary>Reads the employee's permissions again, dropping the releases given.</summary>
        Public Sub Inicia_Lista_Validacao_Permissoes_Funcionarios()
            Itens.Clear()
            For Each Item In New Permissoes(Tela, Ordem_Funcionario).Itens
                Itens.Add(Item)
            Next
            Permissoes_Alteradas = False
        End Sub

        Public ReadOnly Property CLI_FOR_INFO_VER_CONTAS_PAGAR As Boolean
            Get
                Return Valor_Boolean("CLI_FOR_INFO_VER_CONTAS_PAGAR")
            End Get
        End Property

        Public ReadOnly Property CLI_FOR_INFO_VER_CONTAS_RECEBER As Boolean
            Get
                Return Valor_Boolean("CLI_FOR_INFO_VER_CONTAS_RECEBER")
            End Get
        End Property

        Public ReadOnly Property CLI_FOR_INFO_VER_CONTATOS As Boolean
            Get
                Return Valor_Boolean("CLI_FOR_INFO_VER_CONTATOS")
            End Get
        End Property

        Public ReadOnly Property CLI_FOR_INFO_VER_CONTA_CLIENTE As Boolean
            Get
                Return Valor_Boolean("CLI_FOR_INFO_VER_CONTA_CLIENTE")
            End Get
        End Property

        Public ReadOnly Property CLI_FOR_INFO_VER_CREDITO As Boolean
            Get
                Return Valor_Boolean("CLI_FOR_INFO_VER_CREDITO")
            End Get
        End Property

        Public ReadOnly Property CLI_FOR_INFO_VER_OS As Boolean
            Get
                Return Valor_Boolean("CLI_FOR_INFO_VER_OS")
            End Get
        End Property

        Public ReadOnly Property CLI_FOR_INFO_VER_VENDAS As Boolean
            Get
                Return Valor_Boolean("CLI_FOR_INFO_VER_VENDAS")
            End Get
        End Property

        Public ReadOnly Property NAO_PODE_ENCONTRAR As Boolean
            Get
                Return Valor_Boolean("NAO_PODE_ENCONTRAR")
            End Get
        End Property

        Public ReadOnly Property PODE_ALTERAR_INFORMACOES_ORCAMENTO As Boolean
            Get
                Return Valor_Boolean("PODE_ALTERAR_INFORMACOES_ORCAMENTO")
            End Get
        End Property

        Public ReadOnly Property PODE_ALTERAR_PROBLEMA_ENCONTRADO As Boolean
            Get
                Return Valor_Boolean("PODE_ALTERAR_PROBLEMA_ENCONTRADO")
            End Get
        End Property

        Public ReadOnly Property PODE_ALTERAR_PROBLEMA_RELATADO As Boolean
            Get
                Return Valor_Boolean("PODE_ALTERAR_PROBLEMA_RELATADO")
            End Get
        End Property

        Public ReadOnly Property PODE_ALTERAR_PRODUTOS As Boolean
            Get
                Return Valor_Boolean("PODE_ALTERAR_PRODUTOS")
            End Get
        End Property

        Public ReadOnly Property PODE_ALTERAR_SERVICOS As Boolean
            Get
                Return Valor_Boolean("PODE_ALTERAR_SERVICOS")
            End Get
        End Property

        Public ReadOnly Property PODE_ALTERAR_SERVICOS_EXECUTADOS As Boolean
            Get
                Return Valor_Boolean("PODE_ALTERAR_SERVICOS_EXECUTADOS")
            End Get
        End Property

        Public ReadOnly Property PODE_FECHAR As Boolean
            Get
                Return Valor_Boolean("PODE_FECHAR")
            End Get
        End Property

        Public ReadOnly Property PODE_REABRIR As Boolean
            Get
                Return Valor_Boolean("PODE_REABRIR")
            End Get
        End Property
    End Class

    Private _Controlador_Permissoes As Permissoes_Ordem_Servico

    ''' <summary>The current employee's permissions on the service order screens.</summary>
    Public ReadOnly Property Controlador_Permissoes As Permissoes_Ordem_Servico
        Get
            If _Controlador_Permissoes Is Nothing Then
                _Controlador_Permissoes = New Permissoes_Ordem_Servico(If(S9_Ambiente.Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem)))
            End If
            Return _Controlador_Permissoes
        End Get
    End Property

    ''' <summary>The settings of the service order screens.</summary>
    Public ReadOnly Property Controlador_Configuracao As Classe_Saida_Tela_Ordem_Servico_Configuracoes
        Get
            Return DirectCast(Configuracoes_Movimento, Classe_Saida_Tela_Ordem_Servico_Configuracoes)
        End Get
    End Property

    Protected Overrides Function Criar_Configuracoes() As Classe_Configuracoes_Tela_Saida
        Return New Classe_Saida_Tela_Ordem_Servico_Configuracoes
    End Function

    Public Overrides ReadOnly Property Entrada_Saida_Enum As Tipos_Operacao
        Get
            Return Tipos_Operacao.Saida
        End Get
    End Property

    ''' <summary>Reads the movement of the key as the screens pass it (a whole number), with its items and order data.</summary>
    Public Overloads Function Acha1(Ordem As Integer, Incluir As String(), Novo_Contexto As Boolean) As Boolean
        Return Acha1(CLng(Ordem), Incluir, Novo_Contexto)
    End Function

    ''' <summary>Whether the discount of the order's items may be given: the screen shows the items' discount (in percent or in value).</summary>
    Public ReadOnly Property Habilita_Desconto As Boolean
        Get
            Return Controlador_Configuracao.VISUALIZAR_PROD_SERV_DESCONTO_PERC OrElse Controlador_Configuracao.VISUALIZAR_PROD_SERV_DESCONTO_VALOR
        End Get
    End Property

    ''' <summary>Checks an item being entered in the order: its product, then the rules of the order's items.</summary>
    Public Sub Validar_Item(Item As Movimento_Item)
        If If(Item.Linha_Banco_Dados.Ordem_Prod_Serv, 0) = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Produto")
        Controlador_Itens.Validar_Item(Item)
    End Sub

    ''' <summary>Frees the order's movement that reading it took for the current employee (Acha1), as a screen that only looked at it leaves.</summary>
    Public Sub Libera_Movimento_Checkout()
        If Linha IsNot Nothing AndAlso Linha.Ordem <> 0 Then Controlador_Checkout.Fechou_Movimento(Linha.Ordem)
    End Sub

End Class
