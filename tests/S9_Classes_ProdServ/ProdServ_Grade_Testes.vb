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

        Dim Novas = Classe_ProdServ_Grade.Novas_Grades(9, "123", Tamanhos, Cores, Existentes, Repetidas)

        Assert.Equal({"P/AZ"}, Repetidas.ToArray())
        Assert.Single(Novas)
        Assert.Equal(2, Novas(0).Ordem_Tamanho)
        Assert.Equal(9, Novas(0).Ordem_Prod_Serv.Value)
        Assert.Equal(1, Classe_ProdServ_Grade.Filtrar(Existentes.Concat(Novas), "m").Count)
    End Sub

    <Fact>
    Public Sub Item_Acrescentado_Grava_Seu_Codigo_Os_Nomes_E_Os_Codigos_Digitados()
        Dim Item = Classe_ProdServ_Grade.Novas_Grades(9, "123", {New Tamanhos With {.Ordem = 2, .Codigo = "M", .Nome = "Médio"}},
                                                      {New Cores With {.Ordem = 5, .Codigo = "AZ", .Nome = "Azul"}}, {}, New List(Of String)).Single()
        Item.Codigo_Barra = "7891000100103"
        Item.Codigo_Adicional5 = "REF-5"

        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Grade As New Classe_ProdServ_Grade(9, False)
                                                                Grade.Lista.Add(Item)
                                                                Grade.Gravar_Lista()
                                                            End Sub)

        ' The code the stock count and the F4 grade list read, the names and the codes typed on the grade tab.
        Dim Gravado = Servidor.Valores.Single(Function(V) V.ContainsKey("Codigo_Barra"))
        Assert.Equal({"12300M0AZ", "Médio", "Azul", "7891000100103", "REF-5"},
                     {"Codigo", "Nome_Tamanho", "Nome_Cor", "Codigo_Barra", "Codigo_Adicional5"}.Select(Function(Coluna) Gravado(Coluna)))
    End Sub

End Class
