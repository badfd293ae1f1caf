Imports S9_Classe_Dados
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

    ''' <summary>The installments listed are written as one group, which the screen's Gravar (click or F2) shows as saved; with none listed nothing is.</summary>
    <Fact>
    Public Sub Parcelas_Listadas_Sao_Gravadas_E_Sem_Parcelas_Nada()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Geracao As New Classe_Financeiro_Contas_Lancamento_Geracao_Pagar_v2
                Assert.False(Geracao.Gravar_Lista())
                For Each Valor In {33.33D, 33.33D, 33.34D}
                    Geracao.Lista.Add(New Financeiro_Contas With {.Valor_Total = Valor})
                Next
                Assert.True(Geracao.Gravar_Lista())
                Assert.Empty(Geracao.Lista)
            End Sub)
        Assert.Equal(3, Servidor.Comandos.Where(Function(C) C.StartsWith("INSERT [dbo].[Financeiro_Contas](")).Count())
    End Sub

End Class
