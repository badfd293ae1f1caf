Imports S9_Funcoes.Funcoes.Financeiras_Matematicas
Imports Xunit

Public Class Juros_Multa_Desconto_Testes

    Private Shared ReadOnly Vencimento As New Date(2026, 3, 10)

    <Fact>
    Public Sub Atraso_Alem_Da_Carencia_Cobra_Juros_Por_Dia_Desde_O_Vencimento_E_Multa_Uma_Vez()
        Dim Desconto, Juros, Multa As Decimal
        ' 10 days late, 3 days of grace: 0.1 % a day for 10 days and a 2 % fine on 1000.
        Calcular_Valores_Juros_Multa_Desconto_Novo(1000D, Vencimento, Vencimento.AddDays(10), Desconto, Juros, Multa, 3, 2D, 0.1D, 5D, 0, True, True, True)
        Assert.Equal(10D, Juros)
        Assert.Equal(20D, Multa)
        Assert.Equal(0D, Desconto)

        ' Within the grace period nothing is charged.
        Calcular_Valores_Juros_Multa_Desconto_Novo(1000D, Vencimento, Vencimento.AddDays(3), Desconto, Juros, Multa, 3, 2D, 0.1D, 5D, 0, True, True, True)
        Assert.Equal(0D, Juros)
        Assert.Equal(0D, Multa)
    End Sub

    <Fact>
    Public Sub Desconto_So_Quando_Pago_Com_A_Antecedencia_Pedida()
        Dim Desconto, Juros, Multa As Decimal
        Calcular_Valores_Juros_Multa_Desconto_Novo(333.33D, Vencimento, Vencimento, Desconto, Juros, Multa, 0, 0D, 0D, 3D, 0, True, True, True)
        Assert.Equal(10D, Desconto)

        ' Five days ahead asked, only two given.
        Calcular_Valores_Juros_Multa_Desconto_Novo(333.33D, Vencimento, Vencimento.AddDays(-2), Desconto, Juros, Multa, 0, 0D, 0D, 3D, 5, True, True, True)
        Assert.Equal(0D, Desconto)
    End Sub

    <Fact>
    Public Sub Valor_Nao_Calculado_Fica_Como_Veio()
        Dim Desconto As Decimal = 7D, Juros As Decimal = 8D, Multa As Decimal = 9D
        Calcular_Valores_Juros_Multa_Desconto_Novo(1000D, Vencimento, Vencimento.AddDays(30), Desconto, Juros, Multa, 0, 2D, 1D, 0D, 0, False, True, False)
        Assert.Equal(7D, Desconto)
        Assert.Equal(300D, Juros)
        Assert.Equal(9D, Multa)
    End Sub

End Class
