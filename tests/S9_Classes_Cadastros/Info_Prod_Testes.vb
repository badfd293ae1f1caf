Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Info_Prod_Testes

    ''' <summary>
    ''' The product information lists, of its size, colour and edition, the purchases (entries) and the loans still out
    ''' (exits of the loan kind with a balance); deleted items, other colours and sales stay out.
    ''' </summary>
    <Fact>
    Public Sub Lista_Compras_E_Emprestimos_Em_Aberto_Do_Item()
        Dim Entrada = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada)), Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Emprestimo = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Emprestimo))
        Dim Movimentos = {New Movimento With {.Ordem = 1, .Entrada_Saida = Entrada, .Sequencia = 10, .Ordem_Cli_For = 7, .Data = #2024-03-01#},
                          New Movimento With {.Ordem = 2, .Entrada_Saida = Saida, .Sequencia = 20, .Ordem_Cli_For = 8, .Data = #2024-03-02#},
                          New Movimento With {.Ordem = 3, .Entrada_Saida = Saida, .Sequencia = 30, .Ordem_Cli_For = 8, .Data = #2024-03-03#},
                          New Movimento With {.Ordem = 4, .Entrada_Saida = Saida, .Sequencia = 40, .Ordem_Cli_For = 8, .Data = #2024-03-04#}}
        Dim Pesquisas = Movimentos.Select(Function(M) New View_Movimento_Pesquisa With {.Ordem_Movimento = M.Ordem, .Ordem_Operacao = If(M.Ordem = 4, 2, 1)})
        Dim Operacoes = {New Operacoes With {.Ordem = 1, .Tipo = Emprestimo}, New Operacoes With {.Ordem = 2, .Tipo = "X"}}
        Dim Pessoas = {New Cli_For With {.Ordem = 7, .Codigo = "F1", .Nome = "Fornecedor"}, New Cli_For With {.Ordem = 8, .Codigo = "C1", .Nome = "Cliente"}}
        Dim Item = Function(Movimento As Integer, Cor As Integer, Saldo As Decimal, Excluida As Boolean) New View_Movimento_Prod_Serv With {
            .Ordem_Movimento = Movimento, .Ordem_Prod_Serv = 5, .Ordem_Tamanho = 1, .Ordem_Cor = Cor, .Quantidade = 3D, .Saldo = Saldo, .Linha_Excluida = Excluida}
        Dim Itens = {Item(1, 2, 0D, False), Item(2, 2, 2D, False), Item(3, 2, 0D, False), Item(4, 2, 3D, False), Item(2, 4, 2D, False), Item(1, 2, 0D, True)}

        Dim Linhas = Classe_Info_Prod.Ler_Linhas(Itens.AsQueryable(), Movimentos.AsQueryable(), Pesquisas.AsQueryable(), Operacoes.AsQueryable(),
                                                 Pessoas.AsQueryable(), 5, 1, 2, 0)

        Assert.Equal("Fornecedor", Assert.Single(Linhas.Item1).Nome_For)
        Dim Emprestado = Assert.Single(Linhas.Item2)
        Assert.Equal(20, Emprestado.Sequencia)
        Assert.Equal("C1", Emprestado.Codigo_Cli)
    End Sub

    ''' <summary>The grade list shows each item's size and colour names and its stock of that size and colour, by size.</summary>
    <Fact>
    Public Sub Grade_Tem_Nomes_E_Estoque_Por_Tamanho_E_Cor()
        Dim Itens = {New Prod_Serv_Grade With {.Codigo = "B", .Ordem_Tamanho = 2, .Ordem_Cor = 1}, New Prod_Serv_Grade With {.Codigo = "A", .Ordem_Tamanho = 1, .Ordem_Cor = 1}}
        Dim Estoques = {New Classe_ProdServ_Detalhe_Estoque.Retorno_Busca With {.Ordem_Tamanho = 2, .Ordem_Cor = 1, .Estoque_Atual = 4D},
                        New Classe_ProdServ_Detalhe_Estoque.Retorno_Busca With {.Ordem_Tamanho = 2, .Ordem_Cor = 1, .Ordem_Edicao = 3, .Estoque_Atual = 1D}}

        Dim Grade = Classe_Movimento_Prod_Serv_Grade.Montar_Grade(Itens, New Dictionary(Of Integer, String) From {{1, "P"}, {2, "M"}},
                                                                  New Dictionary(Of Integer, String) From {{1, "Azul"}}, Estoques)

        Assert.Equal({"B", "A"}, Grade.Select(Function(G) G.Codigo))
        Assert.Equal({"M", "P"}, Grade.Select(Function(G) G.Nome_Tamanho))
        Assert.Equal({5D, 0D}, Grade.Select(Function(G) G.Estoque))
        Assert.Equal("Azul", Grade(0).Nome_Cor)
    End Sub

End Class
