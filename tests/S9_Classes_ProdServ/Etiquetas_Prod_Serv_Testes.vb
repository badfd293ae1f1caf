Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Etiquetas_Prod_Serv_Testes

    <Fact>
    Public Sub Itens_de_uma_entrada_dao_uma_etiqueta_por_produto_cor_e_tamanho()
        Dim Itens As New List(Of View_Movimento_Prod_Serv) From {
            New View_Movimento_Prod_Serv With {.Ordem_Prod_Serv = 7, .Ordem_Cor = 1, .Ordem_Tamanho = 2, .Quantidade = 3, .Codigo = "A7", .Nome = "Camisa"},
            New View_Movimento_Prod_Serv With {.Ordem_Prod_Serv = 7, .Ordem_Cor = 1, .Ordem_Tamanho = 2, .Quantidade = 2},
            New View_Movimento_Prod_Serv With {.Ordem_Prod_Serv = 7, .Ordem_Cor = 1, .Ordem_Tamanho = 3, .Quantidade = 1},
            New View_Movimento_Prod_Serv With {.Ordem_Prod_Serv = Nothing, .Quantidade = 4},
            New View_Movimento_Prod_Serv With {.Ordem_Prod_Serv = 8, .Quantidade = 0}}

        Dim Etiquetas = Classe_Etiquetas_Prod_Serv.Etiquetas_Dos_Itens(Itens)

        Assert.Equal(2, Etiquetas.Count)
        Assert.Equal(5D, Etiquetas.Single(Function(E) E.Ordem_Tamanho = 2).Quantidade)
        Assert.Equal("Camisa", Etiquetas(0).Prod_Serv_Nome)
    End Sub

End Class
