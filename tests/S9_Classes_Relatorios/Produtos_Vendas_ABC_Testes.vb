Imports S9_Classes
Imports Xunit

Public Class Produtos_Vendas_ABC_Testes

    <Fact>
    Public Sub Curva_ABC_Ordena_Os_Produtos_Pelo_Valor_Vendido_E_Os_Classifica()
        Dim Vendidos = {New Linha_Produto_ABC With {.Nome = "Caneta", .Total = 5D}, New Linha_Produto_ABC With {.Nome = "Mesa", .Total = 70D},
                        New Linha_Produto_ABC With {.Nome = "Cadeira", .Total = 15D}, New Linha_Produto_ABC With {.Nome = "Lápis", .Total = 10D}}

        Dim Linhas = Classe_Produtos_Vendas_ABC.Classificar(Vendidos, 80D, 15D)

        Assert.Equal({"Mesa", "Cadeira", "Lápis", "Caneta"}, Linhas.Select(Function(L) L.Nome))
        Assert.Equal({70D, 85D, 95D, 100D}, Linhas.Select(Function(L) L.Percentual_Acumulado))
        Assert.Equal({"A", "A", "B", "C"}, Linhas.Select(Function(L) L.Curva))
    End Sub

End Class
