Imports S9_Classes
Imports Xunit

Public Class Promocao_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Promocoes_Do_Relatorio_Sao_As_Que_Tocam_O_Periodo_Na_Situacao_Pedida()
        Dim Promocoes = {New Linha_Promocao_Relatorio With {.Codigo = "3", .Nome = "ARROZ", .Data_Inicial = #1/1/2026#, .Data_Final = #1/10/2026#},
                         New Linha_Promocao_Relatorio With {.Codigo = "1", .Nome = "FEIJAO", .Data_Inicial = #1/5/2026#, .Data_Final = #2/28/2026#},
                         New Linha_Promocao_Relatorio With {.Codigo = "2", .Nome = "CAFE", .Data_Inicial = #3/1/2026#},
                         New Linha_Promocao_Relatorio With {.Codigo = "4", .Nome = "SAL", .Data_Inicial = #12/1/2025#, .Data_Final = #12/31/2025#}}
        Dim Escolher = Function(Situacao As String, Ordem As String) Classe_Prod_Serv_Promocional_Relatorio.Escolher(Promocoes, #1/8/2026#, #1/20/2026#, Situacao, Ordem).Select(Function(P) P.Codigo)

        Assert.Equal({"1", "3"}, Escolher(Classe_Prod_Serv_Promocional_Relatorio.Situacao_Todas, Classe_Prod_Serv_Promocional_Relatorio.Ordem_Codigo))
        Assert.Equal({"3", "1"}, Escolher(Classe_Prod_Serv_Promocional_Relatorio.Situacao_Todas, Classe_Prod_Serv_Promocional_Relatorio.Ordem_Nome))
        Assert.Equal({"1"}, Escolher(Classe_Prod_Serv_Promocional_Relatorio.Situacao_Vigentes, Classe_Prod_Serv_Promocional_Relatorio.Ordem_Codigo))
        Assert.Equal({"3"}, Escolher(Classe_Prod_Serv_Promocional_Relatorio.Situacao_Encerradas, Classe_Prod_Serv_Promocional_Relatorio.Ordem_Codigo))
    End Sub

End Class
