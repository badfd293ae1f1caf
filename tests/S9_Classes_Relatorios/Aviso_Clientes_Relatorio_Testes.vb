Imports S9_Classes
Imports Xunit

Public Class Aviso_Clientes_Relatorio_Testes

    <Fact>
    Public Sub Ordem_Escolhida_Ordena_Por_Produto_Ou_Por_Cliente()
        Dim Linhas = {New Linha_Aviso_Cliente With {.Cliente = "2 - Bia", .Produto = "7 - Mesa", .Data = #3/2/2026#, .Sequencia = 5},
                      New Linha_Aviso_Cliente With {.Cliente = "1 - Ana", .Produto = "8 - Vaso", .Data = #3/1/2026#, .Sequencia = 4},
                      New Linha_Aviso_Cliente With {.Cliente = "1 - Ana", .Produto = "7 - Mesa", .Data = #3/3/2026#, .Sequencia = 6}}
        Assert.Equal({6, 5, 4}, Classe_Aviso_Clientes_Relatorio.Ordenar(Linhas, "Produto").Select(Function(L) L.Sequencia))
        Assert.Equal({4, 6, 5}, Classe_Aviso_Clientes_Relatorio.Ordenar(Linhas, "Cliente").Select(Function(L) L.Sequencia))
    End Sub

End Class
