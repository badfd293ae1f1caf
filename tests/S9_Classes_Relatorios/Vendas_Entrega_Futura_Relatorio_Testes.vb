Imports S9_Classes
Imports Xunit

Public Class Vendas_Entrega_Futura_Relatorio_Testes

    <Fact>
    Public Sub O_Que_Falta_Entregar_Sai_Da_Quantidade_Nao_Entregue_E_Soma_Por_Produto()
        Dim Linhas = {Classe_Vendas_Entrega_Futura_Relatorio.Nova_Linha(#3/2/2026#, 10, "1 - Ana", "7 - Mesa", 4D, 1D, 200D),
                      Classe_Vendas_Entrega_Futura_Relatorio.Nova_Linha(#3/3/2026#, 11, "2 - Bia", "7 - Mesa", 2D, 5D, 100D),
                      Classe_Vendas_Entrega_Futura_Relatorio.Nova_Linha(#3/3/2026#, 11, "2 - Bia", "8 - Cadeira", 3D, 0D, 90D)}

        Assert.Equal({3D, 0D, 3D}, Linhas.Select(Function(L) L.Quantidade_Pendente))
        Assert.Equal({150D, 0D, 90D}, Linhas.Select(Function(L) L.Valor_Pendente))
        Assert.Equal(2D, Linhas(1).Quantidade_Entregue)

        Dim Por_Produto = Classe_Vendas_Entrega_Futura_Relatorio.Por_Produto(Linhas)
        Assert.Equal({"7 - Mesa", "8 - Cadeira"}, Por_Produto.Select(Function(L) L.Produto))
        Assert.Equal({6D, 3D}, Por_Produto.Select(Function(L) L.Quantidade))
        Assert.Equal({150D, 90D}, Por_Produto.Select(Function(L) L.Valor_Pendente))
    End Sub

End Class
