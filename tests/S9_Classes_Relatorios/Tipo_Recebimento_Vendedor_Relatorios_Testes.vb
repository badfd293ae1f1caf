Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Tipo_Recebimento_Vendedor_Relatorios_Testes

    <Fact>
    Public Sub Recebimentos_Somados_Por_Vendedor_Da_Venda_Escolhido()
        Dim Venda As New Movimento With {.Ordem_Vendedor1 = 3, .Ordem_Vendedor2 = 4, .Ordem_Comissionado = 9}
        Assert.Equal(3, Classe_Vendas_Por_Tipo_De_Recebimento_Por_Vendedor.Vendedor_Da_Venda(Venda, Vendedor_Relatorio_Comissoes.Vendedor1))
        Assert.Equal(9, Classe_Vendas_Por_Tipo_De_Recebimento_Por_Vendedor.Vendedor_Da_Venda(Venda, Vendedor_Relatorio_Comissoes.Comissionado))

        Dim Recebimentos = {Tuple.Create("BIA", New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Ordem = 1, .Dinheiro_Valor = 50D, .Troco = 10D}),
                            Tuple.Create("ANA", New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Ordem = 2, .Dinheiro_Valor = 30D}),
                            Tuple.Create("BIA", New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Ordem = 3, .Credito_Valor = 20D})}
        ' The instalments of ANA's sale, tied to its settlement as the sale writes them (by origin).
        Dim Parcelas = {New Financeiro_Contas With {.Ordem_Formas_Recebimento_Pagamento_Origem = 2, .Valor_Total = 12.45D}}
        Dim Por_Vendedor = Classe_Vendas_Por_Tipo_De_Recebimento_Por_Vendedor.Totalizar(Recebimentos, Parcelas, Layout_Tipo_Recebimento_Vendedor.Por_Vendedor)
        Assert.Equal({"ANA", "ANA", "BIA", "BIA"}, Por_Vendedor.Select(Function(L) L.Vendedor))
        Assert.Equal({30D, 12.45D, 40D, 20D}, Por_Vendedor.Select(Function(L) L.Valor))
        Dim Resumido = Classe_Vendas_Por_Tipo_De_Recebimento_Por_Vendedor.Totalizar(Recebimentos, Parcelas, Layout_Tipo_Recebimento_Vendedor.Resumido)
        Assert.Equal({42.45D, 60D}, Resumido.Select(Function(L) L.Valor))
    End Sub

End Class
