Imports S9_Classes
Imports Xunit

Public Class Analise_Fornecedor_Relatorio_Testes

    <Fact>
    Public Sub Vendas_Do_Produto_Somam_Custo_Lucro_E_Margem()
        Dim Linhas = Classe_Vendas_Analise_Fornecedor_Relatorio.Somar({
            New Linha_Analise_Fornecedor With {.Fornecedor = "F", .Produto = "P", .Quantidade = 2, .Venda = 30, .Custo_Unitario = 10, .Preco_Tabela = 15},
            New Linha_Analise_Fornecedor With {.Fornecedor = "F", .Produto = "P", .Quantidade = 3, .Venda = 45, .Custo_Unitario = 10, .Preco_Tabela = 15}})
        Dim Linha = Linhas.Single()
        Assert.Equal({5D, 75D, 50D, 25D, 33.33D}, {Linha.Quantidade, Linha.Venda, Linha.Custo, Linha.Lucro, Linha.Margem})
    End Sub

End Class
