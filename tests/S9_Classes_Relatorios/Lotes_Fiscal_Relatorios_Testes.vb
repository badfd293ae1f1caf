Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Lotes_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Relatorio_De_Lotes_Escolhe_Filial_Validade_E_Estoque()
        Dim Lotes = {New View_Prod_Serv_Lotes With {.Lote = "A", .Ordem_Filial = 1, .Data_Validade = #3/20/2026#, .Quantidade = 2},
                     New View_Prod_Serv_Lotes With {.Lote = "B", .Ordem_Filial = 1, .Data_Validade = #3/5/2026#, .Quantidade = 0},
                     New View_Prod_Serv_Lotes With {.Lote = "C", .Ordem_Filial = 2, .Data_Validade = #3/6/2026#, .Quantidade = 1},
                     New View_Prod_Serv_Lotes With {.Lote = "D", .Ordem_Filial = 1, .Data_Validade = #4/6/2026#, .Quantidade = 1}}
        Assert.Equal({"B", "A"}, Classe_Lotes_Relatorio.Escolher(Lotes, 1, #3/1/2026#, #3/31/2026#, False).Select(Function(L) L.Lote))
        Assert.Equal({"A"}, Classe_Lotes_Relatorio.Escolher(Lotes, 1, #3/1/2026#, #3/31/2026#, True).Select(Function(L) L.Lote))
    End Sub

End Class
