Imports S9_Classes
Imports Xunit

Public Class Geracao_Contas_Pagar_Testes

    <Fact>
    Public Sub Valor_Total_Dividido_E_Vencimentos_Mensais_No_Dia_Escolhido()
        Assert.Equal({33.33D, 33.33D, 33.34D}, Classe_Financeiro_Contas_Lancamento_Geracao_Pagar_v2.Valores_Parcelas(100D, 3, False).ToArray())
        Assert.Equal({#1/31/2027#, #2/28/2027#, #3/31/2027#},
                     Classe_Financeiro_Contas_Lancamento_Geracao_Pagar_v2.Vencimentos(#1/31/2027#, 3, False, 0).ToArray())
        Assert.Equal({#1/10/2027#, #2/9/2027#}, Classe_Financeiro_Contas_Lancamento_Geracao_Pagar_v2.Vencimentos(#1/10/2027#, 2, True, 30).ToArray())
    End Sub

End Class
