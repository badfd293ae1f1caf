Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Contagem_Estoque_Relatorios_Testes

    <Fact>
    Public Sub Contagem_Lista_Os_Produtos_Por_Nome_Com_A_Diferenca_Do_Contado_Ao_Existente()
        Dim Itens = {New View_Contagem_Estoque_Itens With {.Nome = "PARAFUSO", .Codigo = "1", .Ordem_Prod_Serv = 1, .Qtde_Existente = 10D, .Qtde_Digitada = 7D},
                     New View_Contagem_Estoque_Itens With {.Nome = "ARRUELA", .Codigo = "2", .Ordem_Prod_Serv = 2, .Qtde_Existente = 2D, .Qtde_Digitada = 5D, .Nome_Cor = "AZUL"},
                     New View_Contagem_Estoque_Itens With {.Nome = "PORCA", .Codigo = "3", .Qtde_Existente = 4D, .Qtde_Digitada = 4D}}
        Dim Relatorio As New Classe_Contagem_Estoque_Relatorio
        Dim Linhas = Relatorio.Montar_Linhas(Itens)
        Assert.Equal({"ARRUELA", "PARAFUSO", "PORCA"}, Linhas.Select(Function(L) L.Nome))
        Assert.Equal({3D, -3D, 0D}, Linhas.Select(Function(L) L.Diferenca))

        ' Only the items with a difference, by code, with the grade and the difference valued.
        Relatorio.Tipo = Relatorio.Lista_Tipos(1)
        Relatorio.Ordem = "Código"
        Relatorio.Mostrar_Grade = True
        Linhas = Relatorio.Montar_Linhas(Itens, New Dictionary(Of Integer, Decimal) From {{1, 2.5D}, {2, 4D}})
        Assert.Equal({"PARAFUSO", "ARRUELA - AZUL"}, Linhas.Select(Function(L) L.Nome))
        Assert.Equal({-7.5D, 12D}, Linhas.Select(Function(L) L.Valor_Diferenca))
    End Sub

End Class
