Imports S9_Classes
Imports Xunit

Public Class Analise_Contas_Receber_Relatorio_Testes

    <Fact>
    Public Sub Uma_Conta_Cai_Na_Primeira_Faixa_Que_Nao_Ultrapassa_E_Soma_No_Total_Do_Cliente()
        Dim Limites = {15, 30, 45, 60, 90, 120, 180}
        Assert.Equal({0, 0, 1, 1, 2, 7, 8}, {-3, 0, 1, 15, 16, 180, 181}.Select(Function(Dias) Classe_Analise_Contas_Receber_Recebidas_Relatorio.Faixa(Dias, Limites)))

        Dim Cliente As New Linha_Analise_Contas_Receber With {.Cliente = "1 - Ana"}
        Cliente.Somar(0, 100D)
        Cliente.Somar(2, 50D)
        Cliente.Somar(8, 25D)
        Assert.Equal({100D, 50D, 25D, 175D}, {Cliente.Faixa_0, Cliente.Faixa_2, Cliente.Faixa_8, Cliente.Total})
    End Sub

End Class
