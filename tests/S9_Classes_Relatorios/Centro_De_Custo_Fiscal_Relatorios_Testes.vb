Imports S9_Ambiente
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Centro_De_Custo_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Consumo_Por_Centro_De_Custo_Soma_Por_Centro_E_So_Nas_Versoes_Corporate()
        Dim Contas = {New Linha_Centro_De_Custo With {.Centro_Custo = "1 - ADM", .Valor = 10D, .Data = #1/2/2026#},
                      New Linha_Centro_De_Custo With {.Centro_Custo = "2 - LOJA", .Valor = 50D, .Data = #1/1/2026#},
                      New Linha_Centro_De_Custo With {.Centro_Custo = "1 - ADM", .Valor = 5D, .Data = #1/1/2026#}}
        Dim Sintetico = Classe_Centro_De_Custo_Relatorio.Montar_Linhas(Contas, Classe_Centro_De_Custo_Relatorio.Sintetico)
        Assert.Equal({"2 - LOJA", "1 - ADM"}, Sintetico.Select(Function(L) L.Centro_Custo))
        Assert.Equal({50D, 15D}, Sintetico.Select(Function(L) L.Valor))
        Assert.Equal({1, 2}, Sintetico.Select(Function(L) L.Contas))
        Assert.Equal({5D, 10D, 50D}, Classe_Centro_De_Custo_Relatorio.Montar_Linhas(Contas, Classe_Centro_De_Custo_Relatorio.Analitico).Select(Function(L) L.Valor))

        Dim Corporate = Ambiente.Seguranca.Habilita_Corporate
        Try
            Ambiente.Seguranca.Habilita_Corporate = False
            Dim Sem_Corporate As New Classe_Centro_De_Custo_Relatorio
            Assert.Throws(Of Campo_Corporate)(Sub() Sem_Corporate.Validar())
        Finally
            Ambiente.Seguranca.Habilita_Corporate = Corporate
        End Try
    End Sub

End Class
