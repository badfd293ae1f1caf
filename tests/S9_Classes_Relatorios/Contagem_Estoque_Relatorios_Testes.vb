Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Contagem_Estoque_Relatorios_Testes

    <Fact>
    Public Sub Contagem_Lista_Os_Produtos_Por_Nome_Com_A_Diferenca_Do_Contado_Ao_Existente()
        Dim Linhas = Classe_Contagem_Estoque_Relatorio.Montar_Linhas({New View_Contagem_Estoque_Itens With {.Nome = "PARAFUSO", .Qtde_Existente = 10D, .Qtde_Digitada = 7D},
                                                                     New View_Contagem_Estoque_Itens With {.Nome = "ARRUELA", .Qtde_Existente = 2D, .Qtde_Digitada = 5D}})
        Assert.Equal({"ARRUELA", "PARAFUSO"}, Linhas.Select(Function(L) L.Nome))
        Assert.Equal({3D, -3D}, Linhas.Select(Function(L) L.Diferenca))
    End Sub

End Class
