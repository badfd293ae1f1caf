Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Tabelas_Preco_Testes

    <Fact>
    Public Sub Busca_De_Tabelas_Acha_Pelo_Nome_Ou_Pelo_Numero_Em_Ordem_De_Nome()
        Dim Tabelas = {New Tabelas_Preco With {.Ordem = 1, .Nome = "Varejo"},
                       New Tabelas_Preco With {.Ordem = 2, .Nome = "Atacado"},
                       New Tabelas_Preco With {.Ordem = 3, .Nome = "Atacado 2"}}.AsQueryable()

        Assert.Equal({2, 3, 1}, Classe_Tabelas_Preco.Filtrar(Tabelas, " ").Select(Function(T) T.Ordem).ToArray())
        Assert.Equal({2, 3}, Classe_Tabelas_Preco.Filtrar(Tabelas, "Atac").Select(Function(T) T.Ordem).ToArray())
        Assert.Equal({1}, Classe_Tabelas_Preco.Filtrar(Tabelas, "1").Select(Function(T) T.Ordem).ToArray())
    End Sub

End Class
