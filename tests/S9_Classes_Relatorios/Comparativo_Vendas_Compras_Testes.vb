Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Comparativo_Vendas_Compras_Testes

    <Fact>
    Public Sub Compras_E_Vendas_Somam_Por_Mes_Na_Ordem_Dos_Meses()
        Dim Movimentos = {New Movimento With {.Data = New Date(2026, 2, 3), .Entrada_Saida = "S", .Preco_Final_Somado = 10D},
                          New Movimento With {.Data = New Date(2026, 1, 9), .Entrada_Saida = "E", .Preco_Final_Somado = 30D},
                          New Movimento With {.Data = New Date(2026, 1, 20), .Entrada_Saida = "S", .Preco_Final_Somado = 5D},
                          New Movimento With {.Data = New Date(2026, 2, 28), .Entrada_Saida = "S", .Preco_Final_Somado = 7D}}

        Dim Meses = Classe_Relatorio_Comparativo_Vendas_Compras.Totalizar(Movimentos, "E", "S")

        Assert.Equal({1, 2}, Meses.Select(Function(M) M.Mes))
        Assert.Equal({30D, 0D}, Meses.Select(Function(M) M.Valor_Entrada))
        Assert.Equal({5D, 17D}, Meses.Select(Function(M) M.Valor_Saida))
    End Sub

End Class
