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

    ''' <summary>The screen takes the first table on loading: a new database (no table) offers a blank one and the report runs without one; with tables, one is required.</summary>
    <Fact>
    Public Sub Sem_Tabela_De_Preco_O_Relatorio_Roda_Sem_Tabela()
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Relatorio As New Classe_Vendas_Analise_Fornecedor_Relatorio With {.Data_Inicial = #3/1/2026#, .Data_Final = #3/31/2026#}
                                                 Relatorio.Ordem_Tabela = Relatorio.Controlador_Tabelas.FirstOrDefault.Ordem
                                                 Relatorio.Validar()
                                             End Sub)
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Relatorio As New Classe_Vendas_Analise_Fornecedor_Relatorio With {.Data_Inicial = #3/1/2026#, .Data_Final = #3/31/2026#}
                                                 Assert.Equal(4, Relatorio.Controlador_Tabelas.FirstOrDefault.Ordem)
                                                 Assert.Equal("Tabela", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Relatorio.Validar()).Nome_Campo)
                                             End Sub, New Dictionary(Of String, IEnumerable) From {{"Tabelas_Preco", {New S9_Classe_Dados.Tabelas_Preco With {.Ordem = 4, .Nome = "Varejo"}}}})
    End Sub

End Class
