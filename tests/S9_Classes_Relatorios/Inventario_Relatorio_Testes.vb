Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Inventario_Relatorio_Testes

    Private ReadOnly Movimentos As New List(Of Movimento) From {
        New Movimento With {.Ordem = 1, .Ordem_Filial = 1, .Entrada_Saida = "E", .Data = #3/1/2026#},
        New Movimento With {.Ordem = 2, .Ordem_Filial = 1, .Entrada_Saida = "S", .Data = #3/10/2026#, .Data_Passou_Efetivacao_Estoque = #3/20/2026#},
        New Movimento With {.Ordem = 3, .Ordem_Filial = 1, .Entrada_Saida = "S", .Data = #4/5/2026#},
        New Movimento With {.Ordem = 4, .Ordem_Filial = 2, .Entrada_Saida = "E", .Data = #3/1/2026#}}
    Private ReadOnly Itens As New List(Of View_Movimento_Prod_Serv) From {
        New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Ordem_Prod_Serv = 9, .Quantidade = 10, .Estoque_Efetivado = 10},
        New View_Movimento_Prod_Serv With {.Ordem_Movimento = 2, .Ordem_Prod_Serv = 9, .Quantidade = 3, .Estoque_Efetivado = 3},
        New View_Movimento_Prod_Serv With {.Ordem_Movimento = 3, .Ordem_Prod_Serv = 9, .Quantidade = 4, .Estoque_Efetivado = 4},
        New View_Movimento_Prod_Serv With {.Ordem_Movimento = 4, .Ordem_Prod_Serv = 9, .Quantidade = 50, .Estoque_Efetivado = 50}}

    <Fact>
    Public Sub Estoque_Na_Data_Retroativa_Valorizado_Pelo_Custo_Medio()
        Dim Relatorio As New Classe_Inventario_Relatorio With {.Tabela_Preco = Classe_Inventario_Relatorio.Preco_Custo_Medio}
        Dim Saldos = Classe_Inventario_Relatorio.Saldos(Itens.AsQueryable(), Movimentos.AsQueryable(), 1, #3/31/2026#, False)
        Dim Custos = New List(Of Prod_Serv_Filial) From {
            New Prod_Serv_Filial With {.Ordem_Prod_Serv = 9, .Ordem_Filial = 1, .Preco_Custo = 5D, .Preco_Custo_Medio = 2.5D},
            New Prod_Serv_Filial With {.Ordem_Prod_Serv = 9, .Ordem_Filial = 2, .Preco_Custo = 9D, .Preco_Custo_Medio = 9D}}
        Dim Valores = Classe_Inventario_Relatorio.Valores(Relatorio.Tabela_Preco, 1, Custos.AsQueryable(), New List(Of Prod_Serv_Precos)().AsQueryable())

        Dim Linha = Relatorio.Montar_Linhas({New Prod_Serv With {.Ordem = 9, .Codigo = "9", .Nome = "PREGO"}}, New Dictionary(Of Integer, String),
                                            Saldos, Valores, New List(Of Linha_Ultima_Compra)).Single()
        Assert.Equal(7D, Linha.Estoque)
        Assert.Equal(2.5D, Linha.Valor_Unitario)
        Assert.Equal(17.5D, Linha.Valor_Total)
    End Sub

    <Fact>
    Public Sub Estoque_Fisico_Conta_A_Saida_Na_Data_Da_Efetivacao()
        Assert.Equal(10D, Classe_Inventario_Relatorio.Saldos(Itens.AsQueryable(), Movimentos.AsQueryable(), 1, #3/15/2026#, True)(9))
        Assert.Equal(7D, Classe_Inventario_Relatorio.Saldos(Itens.AsQueryable(), Movimentos.AsQueryable(), 1, #3/15/2026#, False)(9))
        Assert.Equal(3D, Classe_Inventario_Relatorio.Saldos(Itens.AsQueryable(), Movimentos.AsQueryable(), 1, Nothing, True)(9))
    End Sub

    ''' <summary>The reports' Trocar choice prints the supplier code chosen for the product's, its own when it has none.</summary>
    <Fact>
    Public Sub Trocar_Imprime_O_Codigo_Do_Fornecedor_Escolhido()
        Dim Produtos = {New Prod_Serv With {.Codigo = "100", .Cod_Fornec2 = "F-2"}, New Prod_Serv With {.Codigo = "200"}}.AsQueryable()
        Dim Codigo = Classe_Inventario_Relatorio.Trocador(Produtos, {"100", "200", "300"}, True, 2)
        Assert.Equal({"F-2", "200", "300"}, {"100", "200", "300"}.Select(Codigo))
        Assert.Equal("100", Classe_Inventario_Relatorio.Trocador(Produtos, {"100"}, False, 2)("100"))
    End Sub

End Class
