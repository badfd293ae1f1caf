Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento.Telas
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Movimento

''' <summary>
''' The cashier's receipt of pending sales: the sales of the current branch whose stock was posted and
''' whose payment was not, all of them (Pesquisar), one by its sequence number (Texto_Sequencia,
''' Pesquisar_Sequencia) or those of the sequences just delivered (Sequencias, Pesquisar_Saidas_Apos_Entrega).
''' The sale chosen (Item_Selecionado) is held by the cashier while being received (Inicia_Checkout /
''' Libera_Movimento_Checkout) and read by Controlador_Movimento, whose settings are those of the exit screen
''' chosen in the screen's own settings (Controlador_Configuracao_Receb_Avulso).
''' </summary>
Public Class Classe_Recebimento_Avulso
    Inherits S9Classe_Dados(Of Movimento)

    ''' <summary>A sale waiting for its payment, as the list shows it.</summary>
    Public Class Venda_Pendente
        ''' <summary>The movement (Movimento.Ordem).</summary>
        Public Property Ordem As Integer
        Public Property Sequencia As Integer
        Public Property Data As Date?
        Public Property Codigo_Cli_For As String
        Public Property Nome_Cli_For As String
    End Class

    ''' <summary>
    ''' The receipt screen's own settings, kept per branch: the exit screen whose settings it follows
    ''' (Recib_Saida, a key of Saidas) and how slips are shown (by e-mail, without a printer).
    ''' </summary>
    Public Class Configuracoes_Recebimento_Avulso
        Inherits Classe_Configuracoes_Filtros

        Public Sub New()
            MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID,
                       If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem)), 0, "RECEBIMENTO_AVULSO", "", True)
        End Sub

        Public ReadOnly Property Dados_Configuracoes As Configuracoes_Recebimento_Avulso
            Get
                Return Me
            End Get
        End Property

        ''' <summary>The exit screens whose settings may be followed (key: the screen, value: its name).</summary>
        Public ReadOnly Property Saidas As Dictionary(Of String, String)
            Get
                Return New Dictionary(Of String, String) From {
                    {Telas_Movimento.Saida.ToString(), "Saída"}, {Telas_Movimento.Saida_1.ToString(), "Saída 1"},
                    {Telas_Movimento.Saida_2.ToString(), "Saída 2"}, {Telas_Movimento.Saida_3.ToString(), "Saída 3"}}
            End Get
        End Property

        Public Property Recib_Saida As String
            Get
                Return Valor_Campo_Tipado("RECIB_SAIDA", Telas_Movimento.Saida.ToString())
            End Get
            Set(value As String)
                Valor_Campo("RECIB_SAIDA") = value
            End Set
        End Property

        Public Property Recebab_Visualizar_Boleto_Email As Boolean
            Get
                Return Valor_Campo_Tipado("RECEBAB_VISUALIZAR_BOLETO_EMAIL", False)
            End Get
            Set(value As Boolean)
                Valor_Campo("RECEBAB_VISUALIZAR_BOLETO_EMAIL") = value
            End Set
        End Property

        Public Property Recebab_Visualizar_Boleto_Sem_Impressora As Boolean
            Get
                Return Valor_Campo_Tipado("RECEBAB_VISUALIZAR_BOLETO_SEM_IMPRESSORA", False)
            End Get
            Set(value As Boolean)
                Valor_Campo("RECEBAB_VISUALIZAR_BOLETO_SEM_IMPRESSORA") = value
            End Set
        End Property

        ''' <summary>
        ''' The note sending's steps for features this program keeps no data for, each off unless its setting is
        ''' stored: the cost sharing by person (the cost centre the sale's accounts take), the freight replication over
        ''' the items, the standalone-note customer (no observation screen), the economic group's classification, the
        ''' single slip after an NFC-e, and the collection regime's percentage on the net price (0: none).
        ''' </summary>
        Public ReadOnly Property RATEIO_POR_PESSOA As Boolean
            Get
                Return Ler(False)
            End Get
        End Property

        Public ReadOnly Property FRETE_REPLICA_MODAL As Boolean
            Get
                Return Ler(False)
            End Get
        End Property

        Public ReadOnly Property CLIENTE_NOTA_AVULSA As Boolean
            Get
                Return Ler(False)
            End Get
        End Property

        Public ReadOnly Property GRUPO_ECONOMICO_VALIDACAO As Boolean
            Get
                Return Ler(False)
            End Get
        End Property

        Public ReadOnly Property BOLETO_UNICO As Boolean
            Get
                Return Ler(False)
            End Get
        End Property

        Public ReadOnly Property REGIME_RECOLHIMENTO_PERCENTUAL_PRECO_LIQUIDO As Decimal
            Get
                Return Ler(0D)
            End Get
        End Property

        ''' <summary>The exit screen chosen, Saida when the one stored is unknown.</summary>
        Public ReadOnly Property Tela_Saida As Telas_Movimento
            Get
                Dim Tela As Telas_Movimento
                Return If([Enum].TryParse(Recib_Saida, Tela) AndAlso Saidas.ContainsKey(Tela.ToString()), Tela, Telas_Movimento.Saida)
            End Get
        End Property

        ''' <summary>Writes the settings changed (Validar: the exit screen must be one of Saidas).</summary>
        Public Sub Salvar_Configuracoes(Validar As Boolean)
            If Validar AndAlso Not Saidas.ContainsKey(If(Recib_Saida, "")) Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Recib_Saida", "Escolha a tela de saída cujas configurações o recebimento segue.")
            End If
            Gravar_Lista_Sync()
        End Sub

        ''' <summary>Forgets the changes not written: the stored settings are read again.</summary>
        Public Overrides Sub Cancela_Alteracoes()
            Contexto_Lista = Nothing
            Inicia_Lista_Editavel()
            Carregar_Campos()
        End Sub
    End Class

    Private Enum Filtro
        Todas
        Sequencia
        Sequencias
    End Enum

    Private _Filtro As Filtro = Filtro.Todas
    Private _Item_Selecionado As Venda_Pendente
    Private _Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida
    Private _Controlador_Configuracao As Configuracoes_Recebimento_Avulso

    Public Sub New()
        Me.New(False)
    End Sub

    Public Sub New(Pesquisar_Ao_Abrir As Boolean)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        If Pesquisar_Ao_Abrir Then Pesquisar()
    End Sub

    Public Property Item_Selecionado As Venda_Pendente
        Get
            Return _Item_Selecionado
        End Get
        Set(value As Venda_Pendente)
            _Item_Selecionado = value
            Envia_Propriedade_Alterada("Item_Selecionado")
        End Set
    End Property

    ''' <summary>The sequence number typed to search one sale.</summary>
    Public Property Texto_Sequencia As String
    ''' <summary>The sequences of the sales just delivered (Pesquisar_Saidas_Apos_Entrega).</summary>
    Public Property Sequencias As IEnumerable(Of Integer)

    Public ReadOnly Property Controlador_Configuracao_Receb_Avulso As Configuracoes_Recebimento_Avulso
        Get
            If _Controlador_Configuracao Is Nothing Then _Controlador_Configuracao = New Configuracoes_Recebimento_Avulso
            Return _Controlador_Configuracao
        End Get
    End Property

    Public ReadOnly Property ConfiguracaoesRecebAvulso As Configuracoes_Recebimento_Avulso
        Get
            Return Controlador_Configuracao_Receb_Avulso
        End Get
    End Property

    ''' <summary>The sale being received, with its items, customer and settlement.</summary>
    Public ReadOnly Property Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida
        Get
            If _Controlador_Movimento Is Nothing Then _Controlador_Movimento = New Classe_Movimento_Saida_Tela_Saida(False, Controlador_Configuracao_Receb_Avulso.Tela_Saida)
            Return _Controlador_Movimento
        End Get
    End Property

    ''' <summary>The settings of the exit screen the receipt follows (kinds of payment allowed, default cash desk ...).</summary>
    Public ReadOnly Property Configuracao_Saida As Classe_Configuracoes_Tela_Saida
        Get
            Return Controlador_Movimento.Configuracoes_Movimento
        End Get
    End Property

    ''' <summary>Reads again the settings of the exit screen chosen (they may have changed since the screen opened).</summary>
    Public Sub Carrega_Configuracoes_Tela_Recebimento()
        If _Controlador_Movimento IsNot Nothing AndAlso _Controlador_Movimento.Tipo_Tela <> Controlador_Configuracao_Receb_Avulso.Tela_Saida Then
            _Controlador_Movimento = Nothing
        End If
        Configuracao_Saida.Carregar_Campos()
    End Sub

    ''' <summary>Lists every pending sale of the branch.</summary>
    Public Shadows Function Pesquisar() As Task
        Return Pesquisar_Por(Filtro.Todas)
    End Function

    ''' <summary>Lists the pending sale of the sequence typed (all of them when none is typed).</summary>
    Public Function Pesquisar_Sequencia() As Task
        Return Pesquisar_Por(If(String.IsNullOrWhiteSpace(Texto_Sequencia), Filtro.Todas, Filtro.Sequencia))
    End Function

    ''' <summary>Lists the pending sales among the sequences just delivered.</summary>
    Public Function Pesquisar_Saidas_Apos_Entrega() As Task
        Return Pesquisar_Por(Filtro.Sequencias)
    End Function

    Private Function Pesquisar_Por(Qual As Filtro) As Task
        _Filtro = Qual
        Return Task.Run(Sub() Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, True, True))
    End Function

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        Dim Consulta = Contexto_Pesquisa.Set(Of View_Movimento_Pesquisa)().
            Where(Function(M) M.Entrada_Saida = Saida AndAlso M.Estoque_Efetivado AndAlso Not M.Financeiro_Efetivado AndAlso
                              Not M.Desefetivado AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial))
        Select Case _Filtro
            Case Filtro.Sequencia
                Dim Numero As Integer
                Integer.TryParse(JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(Texto_Sequencia), Numero)
                Consulta = Consulta.Where(Function(M) M.Sequencia = Numero)
            Case Filtro.Sequencias
                Dim Lista_Sequencias = If(Sequencias, New Integer() {}).ToList()
                Consulta = Consulta.Where(Function(M) Lista_Sequencias.Contains(M.Sequencia))
        End Select
        Return Consulta.OrderBy(Function(M) M.Sequencia).
            Select(Function(M) New Venda_Pendente With {.Ordem = M.Ordem_Movimento, .Sequencia = M.Sequencia, .Data = M.Data,
                                                       .Codigo_Cli_For = M.Codigo, .Nome_Cli_For = M.Nome})
    End Function

    ''' <summary>
    ''' Holds the sale chosen for the current employee while it is received: refused when another employee is
    ''' receiving it (Movimento_Checkout_Exception).
    ''' </summary>
    Public Sub Inicia_Checkout()
        If Item_Selecionado Is Nothing Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Item Selecionado")
        Dim Funcionario = Funcionario_Atual()
        Marcar_Checkout(Sub(Venda)
                            If Venda.Ordem_Funcionario_Checkout <> 0 AndAlso Venda.Ordem_Funcionario_Checkout <> Funcionario Then
                                Throw New Movimento_Checkout_Exception("A venda " & Venda.Sequencia & " está sendo recebida por outro funcionário.")
                            End If
                            Venda.Ordem_Funcionario_Checkout = Funcionario
                        End Sub)
    End Sub

    ''' <summary>Releases the sale held by Inicia_Checkout (the receipt was cancelled).</summary>
    Public Sub Libera_Movimento_Checkout()
        If Item_Selecionado Is Nothing Then Exit Sub
        Marcar_Checkout(Sub(Venda) Venda.Ordem_Funcionario_Checkout = 0)
    End Sub

    Private Sub Marcar_Checkout(Marcar As Action(Of Movimento))
        Dim Ordem = Item_Selecionado.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Venda = Contexto.Set(Of Movimento)().FirstOrDefault(Function(M) M.Ordem = Ordem)
            If Venda Is Nothing Then Throw New Movimento_Checkout_Exception("A venda não foi encontrada.")
            Marcar(Venda)
            Contexto.SaveChanges()
        End Using
    End Sub

    Private Shared Function Funcionario_Atual() As Integer
        Return If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem))
    End Function

End Class
