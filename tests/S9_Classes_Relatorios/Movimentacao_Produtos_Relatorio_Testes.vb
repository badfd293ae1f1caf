Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classes
Imports Xunit

Public Class Movimentacao_Produtos_Relatorio_Testes

    <Fact>
    Public Sub Movimentos_Levam_O_Saldo_E_Reajuste_Mostra_So_Os_De_Preco_Mudado()
        Dim Movimentos = Classe_Movimentacao_Produtos_Relatorio.Com_Saldo({
            New Linha_Movimentacao_Produto With {.Data = #3/2/2026#, .Sequencia = 2, .Tipo = "Saída", .Saida = 4, .Preco_Unitario = 10, .Ordem_Cli_For = 7},
            New Linha_Movimentacao_Produto With {.Data = #3/1/2026#, .Sequencia = 1, .Tipo = "Entrada", .Entrada = 10, .Preco_Unitario = 6},
            New Linha_Movimentacao_Produto With {.Data = #3/3/2026#, .Sequencia = 3, .Tipo = "Saída", .Saida = 1, .Preco_Unitario = 12, .Ordem_Cli_For = 7}}, 5)
        Assert.Equal({15D, 11D, 10D}, Movimentos.Select(Function(M) M.Saldo).ToArray())
        Dim Reajustes = Classe_Movimentacao_Produtos_Relatorio.Escolher(Movimentos, 7, 0, Tipo_Relatorio_Movimentacao_Produto.Reajuste)
        Assert.Equal(3, Reajustes.Single().Sequencia)
        Assert.Equal(20D, Reajustes.Single().Variacao_Percentual)
    End Sub

End Class
