Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Carne_Codigo_Barras_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Carne_Numera_As_Parcelas_Por_Vencimento_Com_A_Chave_Da_Conta_No_Codigo_De_Barras()
        Dim Contas = {New Financeiro_Contas With {.Ordem = 57, .Data_Vencimento = #3/10/2026#, .Valor_Total = 50D},
                      New Financeiro_Contas With {.Ordem = 56, .Data_Vencimento = #2/10/2026#, .Valor_Total = 50D}}

        Dim Linhas = Classe_Emissao_Carne_Codigo_Barras_Saidas_Relatorio.Montar_Linhas(Contas, 1234)

        Assert.Equal({"1/2", "2/2"}, Linhas.Select(Function(L) L.Parcela))
        Assert.Equal({"000000000056", "000000000057"}, Linhas.Select(Function(L) L.Codigo_Barras))
        Assert.Equal("1234", Linhas(0).Documento)
    End Sub

End Class
