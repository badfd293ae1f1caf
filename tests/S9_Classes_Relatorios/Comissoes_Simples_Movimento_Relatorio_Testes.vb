Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Comissoes_Simples_Movimento_Relatorio_Testes

    <Fact>
    Public Sub Comissao_Sobre_Os_Itens_Escolhidos_Da_Venda()
        Dim Ana As New Funcionarios With {.Ordem = 1, .Nome = "ANA", .Comissao_Vendas_Padrao_Vista = 5D, .Comissao_Servicos_Padrao_Vista = 10D}
        Dim Venda As New Movimento With {.Ordem = 7, .Sequencia = 10, .Ordem_Vendedor1 = 1, .Preco_Total_Prod = 500D, .Preco_Total_Serv = 90D}
        Dim Itens = {New View_Movimento_Prod_Serv With {.Tipo = "G", .Preco_Total_Com_Desconto = 200D, .Numero_Linha = 1},
                     New View_Movimento_Prod_Serv With {.Tipo = "V", .Preco_Total_Com_Desconto = 50D, .Numero_Linha = 2, .Ordem_Comissionado = 6}}
        Dim Dos_Itens = Classe_Comissoes_Simples_Movimento_Relatorio.Venda_Dos_Itens(Venda, Itens)
        ' The sale's commissioned person (its name column) is the one its items name.
        Assert.Equal(6, Dos_Itens.Ordem_Comissionado)
        Dim Linhas = Classe_Comissoes_Por_Venda_Relatorio.Calcular({Tuple.Create(Dos_Itens, False)}, {Ana}.ToDictionary(Function(F) F.Ordem),
                                                                   New Dictionary(Of Integer, Cli_For), 0, Classe_Comissoes_Por_Venda_Relatorio.Ambas)
        ' 200 of products at 5% and 50 of services at 10%, not the sale's whole totals.
        Assert.Equal(15D, Linhas.Single().Comissao)
    End Sub

End Class
