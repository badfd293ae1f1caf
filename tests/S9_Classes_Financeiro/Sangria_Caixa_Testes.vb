Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Sangria_Caixa_Testes

    <Fact>
    Public Sub Sangria_Retira_Algo_Sem_Passar_Do_Dinheiro_Do_Caixa()
        Dim Sangria As New Classe_Sangria_Caixa_v2 With {.Valor_Disponivel = 100D, .Valor_Cheques = 50D}
        Assert.Equal("Valor", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Sangria.Validar()).Nome_Campo)

        Sangria.Valor_Retirar = 100.01D
        Assert.Throws(Of Valor_Fora_Limites)(Sub() Sangria.Validar())

        ' Only the cheques, no money.
        Sangria.Valor_Retirar = 0
        Sangria.Retirar_Cheques = True
        Sangria.Validar()
    End Sub

End Class
