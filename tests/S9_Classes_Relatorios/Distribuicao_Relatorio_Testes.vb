Imports S9_Classes
Imports Xunit

Public Class Distribuicao_Relatorio_Testes

    <Fact>
    Public Sub Filial_Escolhida_Vem_Primeiro_E_Produto_Sem_Estoque_So_Com_Mostrar()
        Dim Estoques = {New Linha_Distribuicao With {.Produto = "A", .Filial = "1 - Centro", .Estoque = 5},
                        New Linha_Distribuicao With {.Produto = "A", .Filial = "2 - Norte", .Estoque = 0},
                        New Linha_Distribuicao With {.Produto = "A", .Filial = "3 - Sul", .Estoque = 2}}
        Dim Linhas = Classe_Distribuicao_Sub_Relatorio.Distribuir({"A", "B"}, Estoques, "3 - Sul", False)
        Assert.Equal({"A 3 - Sul", "A 1 - Centro"}, Linhas.Select(Function(L) L.Produto & " " & L.Filial).ToArray())
        Assert.Equal(3, Classe_Distribuicao_Sub_Relatorio.Distribuir({"A", "B"}, Estoques, "3 - Sul", True).Count)
    End Sub

End Class
