Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Etiquetas_Prod_Serv_Testes

    <Fact>
    Public Sub Itens_de_uma_entrada_dao_uma_etiqueta_por_produto_cor_e_tamanho()
        Dim Itens As New List(Of View_Movimento_Prod_Serv) From {
            New View_Movimento_Prod_Serv With {.Ordem_Prod_Serv = 7, .Ordem_Cor = 1, .Ordem_Tamanho = 2, .Quantidade = 3, .Codigo = "A7", .Nome = "Camisa"},
            New View_Movimento_Prod_Serv With {.Ordem_Prod_Serv = 7, .Ordem_Cor = 1, .Ordem_Tamanho = 2, .Quantidade = 2},
            New View_Movimento_Prod_Serv With {.Ordem_Prod_Serv = 7, .Ordem_Cor = 1, .Ordem_Tamanho = 3, .Quantidade = 1},
            New View_Movimento_Prod_Serv With {.Ordem_Prod_Serv = Nothing, .Quantidade = 4},
            New View_Movimento_Prod_Serv With {.Ordem_Prod_Serv = 8, .Quantidade = 0}}

        Dim Etiquetas = Classe_Etiquetas_Prod_Serv.Etiquetas_Dos_Itens(Itens)

        Assert.Equal(2, Etiquetas.Count)
        Assert.Equal(5D, Etiquetas.Single(Function(E) E.Ordem_Tamanho = 2).Quantidade)
        Assert.Equal("Camisa", Etiquetas(0).Prod_Serv_Nome)
    End Sub

    <Fact>
    Public Sub Etiquetas_do_estoque_dao_o_saldo_da_filial_ou_as_entradas_do_periodo()
        Dim Movimentos As New List(Of Movimento) From {
            New Movimento With {.Ordem = 1, .Ordem_Filial = 1, .Entrada_Saida = "E", .Data = #2026-03-01#},
            New Movimento With {.Ordem = 2, .Ordem_Filial = 1, .Entrada_Saida = "S", .Data = #2026-03-10#},
            New Movimento With {.Ordem = 3, .Ordem_Filial = 2, .Entrada_Saida = "E", .Data = #2026-03-10#},
            New Movimento With {.Ordem = 4, .Ordem_Filial = 1, .Entrada_Saida = "E", .Data = #2026-03-20 15:00:00#}}
        Dim Itens As New List(Of View_Movimento_Prod_Serv) From {
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Ordem_Prod_Serv = 7, .Ordem_Cor = 1, .Quantidade = 10, .Estoque_Efetivado = 10},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Ordem_Prod_Serv = 7, .Ordem_Cor = 2, .Quantidade = 2, .Estoque_Efetivado = 2},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 2, .Ordem_Prod_Serv = 7, .Ordem_Cor = 1, .Quantidade = 4, .Estoque_Efetivado = 4},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 2, .Ordem_Prod_Serv = 7, .Ordem_Cor = 2, .Quantidade = 2, .Estoque_Efetivado = 2},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 3, .Ordem_Prod_Serv = 7, .Ordem_Cor = 1, .Quantidade = 9, .Estoque_Efetivado = 9},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 4, .Ordem_Prod_Serv = 7, .Ordem_Cor = 1, .Quantidade = 3, .Estoque_Efetivado = 3},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 4, .Ordem_Prod_Serv = 8, .Quantidade = 5, .Estoque_Efetivado = 5}}
        Dim Produtos = New List(Of Prod_Serv) From {New Prod_Serv With {.Ordem = 7, .Codigo = "A7", .Nome = "Camisa"}}.AsQueryable()

        Dim Estoque = Classe_Etiquetas_Prod_Serv.Etiquetas_Do_Estoque(Produtos, Itens.AsQueryable(), Movimentos.AsQueryable(), 1, Nothing, Nothing)
        Dim Periodo = Classe_Etiquetas_Prod_Serv.Etiquetas_Do_Estoque(Produtos, Itens.AsQueryable(), Movimentos.AsQueryable(), 1, #2026-03-05#, #2026-03-20#)

        Assert.Equal({9D}, Estoque.Select(Function(E) E.Quantidade).ToArray())
        Assert.Equal("A7", Estoque(0).Prod_Serv_Codigo)
        Assert.Equal({3D}, Periodo.Select(Function(E) E.Quantidade).ToArray())
    End Sub

    <Fact>
    Public Sub Etiquetas_impressas_repetem_pela_quantidade_com_preco_e_codigo_de_barras()
        Dim Pendentes As New List(Of Etiquetas_Pendentes) From {
            New Etiquetas_Pendentes With {.Ordem_Prod_Serv = 7, .Prod_Serv_Codigo = "A7", .Prod_Serv_Nome = "Camisa", .Tamanho_Codigo = "2", .Cor_Codigo = "15", .Quantidade = 1.5D},
            New Etiquetas_Pendentes With {.Ordem_Prod_Serv = 8, .Prod_Serv_Codigo = "B8", .Prod_Serv_Nome = "Meia", .Quantidade = 1}}
        Dim Produtos As New Dictionary(Of Integer, Prod_Serv) From {{7, New Prod_Serv With {.Ordem = 7}}, {8, New Prod_Serv With {.Ordem = 8, .Cod_Fornec6 = "7891234567895"}}}
        Dim Precos As New Dictionary(Of Integer, Decimal) From {{7, 59.9D}}

        Dim Etiquetas = Classe_Etiquetas_Prod_Serv.Etiquetas_Impressas(Pendentes, Produtos, Precos, New List(Of Layout_Impressao_Campos), True)

        Assert.Equal({"A7002015", "A7002015", "7891234567895"}, Etiquetas.Select(Function(E) E.Codigo_Barras).ToArray())
        Assert.Equal(59.9D, Etiquetas(0).Preco)
        Assert.Equal(0D, Etiquetas(2).Preco)
    End Sub

End Class
