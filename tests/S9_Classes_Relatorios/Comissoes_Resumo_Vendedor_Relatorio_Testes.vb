Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Comissoes_Resumo_Vendedor_Relatorio_Testes

    <Fact>
    Public Sub Soma_Das_Vendas_E_Comissoes_Por_Vendedor()
        Dim Ana As New Funcionarios With {.Ordem = 1, .Nome = "ANA", .Comissao_Vendas_Padrao_Vista = 5D, .Comissao_Servicos_Padrao_Vista = 10D, .Comissao_Vendas_2_Vista = 2D}
        Dim Bia As New Funcionarios With {.Ordem = 2, .Nome = "BIA", .Comissao_Vendas_Padrao_Vista = 6D}
        Dim Vendas = {Tuple.Create(New Movimento With {.Sequencia = 10, .Ordem_Vendedor1 = 1, .Preco_Total_Prod = 200D, .Preco_Total_Serv = 50D}, False),
                      Tuple.Create(New Movimento With {.Sequencia = 11, .Ordem_Vendedor1 = 2, .Ordem_Vendedor2 = 1, .Preco_Total_Prod = 100D}, False)}
        Dim Linhas_Venda = Classe_Comissoes_Por_Venda_Relatorio.Calcular(Vendas, {Ana, Bia}.ToDictionary(Function(F) F.Ordem),
                                                                         New Dictionary(Of Integer, Cli_For), 0, Classe_Comissoes_Por_Venda_Relatorio.Ambas)
        Dim Resumo = Classe_Comissoes_Resumo_Vendedor_Relatorio.Resumir(Linhas_Venda)
        ' ANA: 250 (15) as first seller and 100 (2) as second; BIA: 100 (6).
        Assert.Equal({"ANA", "BIA"}, Resumo.Select(Function(L) L.Vendedor))
        Assert.Equal({350D, 100D}, Resumo.Select(Function(L) L.Vendas))
        Assert.Equal({17D, 6D}, Resumo.Select(Function(L) L.Comissao))
    End Sub

End Class
