Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' Updates the values of the tab account entries still open (screen Tela_Conta_Caderno_Atualizar_Valores): the
''' entries of the branch (required) and of the customer chosen (every customer when none) that are of a product get
''' the quantity not yet paid valued at the product's price in the price table chosen (required); what is paid stays.
''' </summary>
Public Class Classe_Financeiro_Conta_Caderno_Atualizar_Valores_v2
    Inherits S9Classe_Dados(Of View_Financeiro_Contas_Busca_Conta_Caderno)

    ''' <summary>Tipo_RecPag and Tela_Origem name the screen it serves (the tab accounts are receivables).</summary>
    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The branch and customer of the entries.</summary>
    Public ReadOnly Property Filtro As New Classe_Financeiro_Conta_Caderno_Filtro_v2

    Private _Tabelas_Preco As List(Of Tabelas_Preco)
    ''' <summary>The price tables to choose from, by name.</summary>
    Public ReadOnly Property Tabelas_Preco As List(Of Tabelas_Preco)
        Get
            If _Tabelas_Preco Is Nothing Then
                Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                    _Tabelas_Preco = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList()
                End Using
            End If
            Return _Tabelas_Preco
        End Get
    End Property

    Private _Ordem_Tabela_Preco As Integer
    ''' <summary>The price table the values are taken from.</summary>
    Public Property Ordem_Tabela_Preco As Integer
        Get
            Return _Ordem_Tabela_Preco
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tabela_Preco, value)
        End Set
    End Property

    Private _Mensagem_Atualizacao As String = "Pesquisando as contas..."
    ''' <summary>What the update is doing, shown while it runs.</summary>
    Public Property Mensagem_Atualizacao As String
        Get
            Return _Mensagem_Atualizacao
        End Get
        Set(value As String)
            SetProperty(_Mensagem_Atualizacao, value)
        End Set
    End Property

    ''' <summary>The open entries of products of the branch and customer chosen; the branch and the price table are required.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Aberta = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Return Filtro.Filtrar(Contexto_Pesquisa.Set(Of View_Financeiro_Contas_Busca_Conta_Caderno)()).
            Where(Function(L) L.Situacao = Aberta AndAlso L.Ordem_Prod_Serv <> 0 AndAlso L.Qtde_Base > L.Qtde_Paga)
    End Function

    Public Overrides Sub Pesquisar()
        If Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Filtro.Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial")
        If Ordem_Tabela_Preco = 0 Then Throw New Campo_Obrigatorio_Branco("Tabela de Preço")
        Mensagem_Atualizacao = "Pesquisando as contas..."
        MyBase.Pesquisar()
    End Sub

    ''' <summary>
    ''' The entry's value with the quantity not yet paid at the price given: what is paid plus the open quantity times
    ''' the price.
    ''' </summary>
    Public Shared Sub Atualizar_Valor(Lancamento As View_Financeiro_Contas_Busca_Conta_Caderno, Preco As Decimal)
        Lancamento.Valor_Base = Lancamento.Valor_Pago + Math.Round((Lancamento.Qtde_Base - Lancamento.Qtde_Paga) * Preco, 2)
    End Sub

    ''' <summary>Values the entries found at the prices of the table chosen and writes them; entries of a product without a price stay.</summary>
    Public Overrides Sub Gravar_Lista()
        If Ordem_Tabela_Preco = 0 Then Throw New Campo_Obrigatorio_Branco("Tabela de Preço")
        Mensagem_Atualizacao = "Atualizando as contas..."
        Dim Lancamentos = Lista.Cast(Of View_Financeiro_Contas_Busca_Conta_Caderno)().ToList()
        Dim Produtos = Lancamentos.Select(Function(L) L.Ordem_Prod_Serv).Distinct().ToList()
        Dim Tabela = Ordem_Tabela_Preco
        Dim Precos = Contexto_Lista.Set(Of Prod_Serv_Precos)().AsNoTracking().
            Where(Function(P) P.Ordem_Tabela_Preco = Tabela AndAlso Produtos.Contains(P.Ordem_Prod_Serv)).
            ToList().GroupBy(Function(P) P.Ordem_Prod_Serv).ToDictionary(Function(G) G.Key, Function(G) G.First().Preco)
        For Each Lancamento In Lancamentos
            If Precos.ContainsKey(Lancamento.Ordem_Prod_Serv) Then Atualizar_Valor(Lancamento, Precos(Lancamento.Ordem_Prod_Serv))
        Next
        MyBase.Gravar_Lista()
    End Sub

End Class
