Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class ProdServ_Grade_Testes

    <Fact>
    Public Sub Grade_acrescenta_cada_tamanho_e_cor_que_falta_e_aponta_as_repetidas()
        Dim Tamanhos As New List(Of Tamanhos) From {New Tamanhos With {.Ordem = 1, .Codigo = "P"}, New Tamanhos With {.Ordem = 2, .Codigo = "M"}}
        Dim Cores As New List(Of Cores) From {New Cores With {.Ordem = 5, .Codigo = "AZ"}}
        Dim Existentes As New List(Of View_Prod_Serv_Grade) From {New View_Prod_Serv_Grade With {.Ordem_Tamanho = 1, .Ordem_Cor = 5, .Codigo_Tamanho = "P", .Codigo_Cor = "AZ"}}
        Dim Repetidas As New List(Of String)

        Dim Novas = Classe_ProdServ_Grade.Novas_Grades(9, Tamanhos, Cores, Existentes, Repetidas)

        Assert.Equal({"P/AZ"}, Repetidas.ToArray())
        Assert.Single(Novas)
        Assert.Equal(2, Novas(0).Ordem_Tamanho)
        Assert.Equal(9, Novas(0).Ordem_Prod_Serv.Value)
        Assert.Equal(1, Classe_ProdServ_Grade.Filtrar(Existentes.Concat(Novas), "m").Count)
    End Sub

End Class
