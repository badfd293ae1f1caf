Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The settings of the customer orders, kept per branch: whether the stock is checked when an order
''' is written, whether the manager's notes on the customer are shown, whether an order equal to one
''' still open is pointed out, and the entry operation and price table of the purchase orders made
''' from the orders. Salvar_Configuracoes writes them; Cancela_Alteracoes drops the changes.
''' </summary>
Public Class Classe_Movimento_Encomendas_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public ReadOnly Property Detalhe_Operacao As New Detalhes_Sub_Tabela(Of Operacoes)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem)), 0, "ENCOMENDAS", "", True)
        Carregar_Detalhes()
    End Sub

    Private Sub Carregar_Detalhes()
        Dim Ordem = ORDEM_MOVIMENTO_PEDIDO_COMPRA
        If Ordem = 0 Then Detalhe_Operacao.Inicializar() Else Detalhe_Operacao.Valor_Salvar = Ordem
    End Sub

    ''' <summary>The stock of the product is checked when an order is written.</summary>
    Public Property VERIFICAR_ESTOQUE As Boolean
        Get
            Return Valor_Campo_Tipado("VERIFICAR_ESTOQUE", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("VERIFICAR_ESTOQUE") = value
        End Set
    End Property

    ''' <summary>The manager's notes on the customer are shown when the customer is chosen.</summary>
    Public Property EXIBE_OBSERVACAO_GERENTE As Boolean
        Get
            Return Valor_Campo_Tipado("EXIBE_OBSERVACAO_GERENTE", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("EXIBE_OBSERVACAO_GERENTE") = value
        End Set
    End Property

    ''' <summary>An order of the same product for the same customer, still open, is pointed out.</summary>
    Public Property VERIFICA_ENCOMENDAS_IGUAIS As Boolean
        Get
            Return Valor_Campo_Tipado("VERIFICA_ENCOMENDAS_IGUAIS", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("VERIFICA_ENCOMENDAS_IGUAIS") = value
        End Set
    End Property

    ''' <summary>The entry operation of the purchase orders made from the orders (0: none set).</summary>
    Public ReadOnly Property ORDEM_MOVIMENTO_PEDIDO_COMPRA As Integer
        Get
            Return Valor_Campo_Tipado("ORDEM_MOVIMENTO_PEDIDO_COMPRA", 0)
        End Get
    End Property

    ''' <summary>The price tables a purchase order may take its prices from.</summary>
    Public ReadOnly Property Itens_Tabelas_Preco As List(Of Tabelas_Preco)
        Get
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Return Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList()
            End Using
        End Get
    End Property

    ''' <summary>The price table of the purchase orders (0: the products' last cost).</summary>
    Public Property Tabela_Preco_Selecionada As Integer
        Get
            Return Valor_Campo_Tipado("ORDEM_TABELA_PRECO", 0)
        End Get
        Set(value As Integer)
            Valor_Campo("ORDEM_TABELA_PRECO") = value
        End Set
    End Property

    ''' <summary>Writes the settings; with Validar the purchase orders' operation is required.</summary>
    Public Sub Salvar_Configuracoes(Validar As Boolean)
        Dim Operacao = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhe_Operacao)
        If Validar AndAlso Operacao = 0 Then Throw New Campo_Obrigatorio_Branco("Operação", "Informe a operação de entrada dos pedidos de compra.")
        Valor_Campo("ORDEM_MOVIMENTO_PEDIDO_COMPRA") = Operacao
        Gravar_Lista_Sync()
    End Sub

    ''' <summary>Drops the unsaved changes, the operation chosen included.</summary>
    Public Overrides Sub Cancela_Alteracoes()
        MyBase.Cancela_Alteracoes()
        Carregar_Detalhes()
    End Sub

End Class
