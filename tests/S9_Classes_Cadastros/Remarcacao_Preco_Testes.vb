Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Remarcacao_Preco_Testes

    <Fact>
    Public Sub A_regra_aumenta_por_percentual_arredondando_e_diminui_por_valor_sem_passar_de_zero()
        Dim Aumento As New View_Remarcacao_Precos_Regras With {.Aum_Dim = 0, .Perc_Val = 0, .Valor = 12.5D, .Arredonda_Valor = 2}
        Assert.Equal(11.25D, Classe_Remarcacao_Preco_Regra.Calcular_Preco(Aumento, 10D))
        Assert.Equal(1.13D, Classe_Remarcacao_Preco_Regra.Calcular_Preco(Aumento, 1D))

        Dim Desconto As New View_Remarcacao_Precos_Regras With {.Aum_Dim = 1, .Perc_Val = 1, .Valor = 3D, .Arredonda_Valor = 0}
        Assert.Equal(7D, Classe_Remarcacao_Preco_Regra.Calcular_Preco(Desconto, 9.6D))
        Assert.Equal(0D, Classe_Remarcacao_Preco_Regra.Calcular_Preco(Desconto, 2D))
    End Sub

End Class
