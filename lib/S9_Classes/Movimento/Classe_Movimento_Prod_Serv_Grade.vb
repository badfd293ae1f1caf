Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The grade list of a product (Tela_Detalhe_Tipo_Prod_Grade): its items of size and colour (Ordem_Prod_Serv), each with
''' the names of its size and colour and its stock at the current branch (what the effected movements left, as the stock
''' detail counts it), by size and colour.
''' </summary>
Public Class Classe_Movimento_Prod_Serv_Grade
    Inherits S9Classe_Dados(Of Prod_Serv_Grade)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public Property Ordem_Prod_Serv As Integer

    ''' <summary>With no search given, reads the product's grade with the names and stock (the page Pagina).</summary>
    Public Overrides Sub Executa_Pesquisa(Optional Consulta As IQueryable = Nothing, Optional Pagina As Integer = 0, Optional Atualizar As Boolean = False,
                                          Optional Sem_Rastreamento As Boolean = False, Optional Acrescentar As Boolean = False,
                                          Optional Selecionar_Primeira As Boolean = False, Optional Sem_Evento As Boolean = False)
        If Consulta Is Nothing Then Consulta = Ler_Grade().AsQueryable()
        MyBase.Executa_Pesquisa(Consulta, Pagina, Atualizar, Sem_Rastreamento, Acrescentar, Selecionar_Primeira, Sem_Evento)
    End Sub

    Private Function Ler_Grade() As List(Of Prod_Serv_Grade)
        Dim Produto As Integer? = Ordem_Prod_Serv
        Dim Filial = Ordem_Filial_Atual()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Estoques = Estoques_Filial(Contexto, Ordem_Prod_Serv, Filial)
            Dim Itens = Contexto.Set(Of Prod_Serv_Grade)().AsNoTracking().Where(Function(G) G.Ordem_Prod_Serv = Produto).ToList()
            Dim Nomes_Tamanhos = Contexto.Set(Of Tamanhos)().AsNoTracking().ToDictionary(Function(T) T.Ordem, Function(T) T.Nome)
            Dim Nomes_Cores = Contexto.Set(Of Cores)().AsNoTracking().ToDictionary(Function(C) C.Ordem, Function(C) C.Nome)
            Return Montar_Grade(Itens, Nomes_Tamanhos, Nomes_Cores, Estoques)
        End Using
    End Function

    ''' <summary>The branch's stock of the product by size and colour, as the stock detail counts it (Saldos, 3 places), without the other branches.</summary>
    Public Shared Function Estoques_Filial(Contexto As S9DbContext, Ordem_Prod_Serv As Integer, Filial As Integer) As List(Of Classe_ProdServ_Detalhe_Estoque.Retorno_Busca)
        Return Classe_ProdServ_Detalhe_Estoque.Saldos(Classe_ProdServ_Detalhe_Estoque.Movimentacoes_Efetivadas(Contexto, Ordem_Prod_Serv, Filial).Where(Function(M) M.Ordem_Filial = Filial),
                                                      Enumerable.Empty(Of Integer)(), Ordem_Prod_Serv, 3)
    End Function

    ''' <summary>The stock of a size and colour among the lines given.</summary>
    Public Shared Function Estoque(Estoques As IEnumerable(Of Classe_ProdServ_Detalhe_Estoque.Retorno_Busca), Ordem_Tamanho As Integer, Ordem_Cor As Integer) As Decimal
        Return Estoques.Where(Function(E) E.Ordem_Tamanho = Ordem_Tamanho AndAlso E.Ordem_Cor = Ordem_Cor).Sum(Function(E) E.Estoque_Atual)
    End Function

    ''' <summary>The items with the names of their size and colour and their stock (of the lines given), by size and colour.</summary>
    Public Shared Function Montar_Grade(Itens As IEnumerable(Of Prod_Serv_Grade), Tamanhos As IDictionary(Of Integer, String), Cores As IDictionary(Of Integer, String),
                                        Estoques As IEnumerable(Of Classe_ProdServ_Detalhe_Estoque.Retorno_Busca)) As List(Of Prod_Serv_Grade)
        For Each Item In Itens
            Dim Nome As String = Nothing
            Item.Nome_Tamanho = If(Tamanhos.TryGetValue(Item.Ordem_Tamanho, Nome), Nome, "")
            Item.Nome_Cor = If(Cores.TryGetValue(Item.Ordem_Cor, Nome), Nome, "")
            Item.Estoque = Estoque(Estoques, Item.Ordem_Tamanho, Item.Ordem_Cor)
        Next
        Return Itens.OrderBy(Function(I) I.Nome_Tamanho).ThenBy(Function(I) I.Nome_Cor).ToList()
    End Function

End Class
