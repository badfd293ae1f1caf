Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Simulador_Desconto_Testes

    <Fact>
    Public Sub Desconto_Cobra_Juros_Pelos_Dias_Ate_O_Vencimento_E_Tarifa_Por_Titulo()
        Dim Simulador As New Classe_Financeiro_Simulador_Desconto With {.Data_Troca = New Date(2026, 3, 1), .Taxa_Juros_Mensal = 3D, .Tarifa_Por_Titulo = 2D}
        Simulador.Informar_Contas(New List(Of Financeiro_Contas) From {
            New Financeiro_Contas With {.Valor_Total = 1000D, .Data_Vencimento = New Date(2026, 3, 31)},
            New Financeiro_Contas With {.Valor_Total = 500D, .Data_Vencimento = New Date(2026, 4, 15)},
            New Financeiro_Contas With {.Valor_Total = 200D, .Data_Vencimento = New Date(2026, 2, 20)}})

        Simulador.Recalcular(True)

        ' 30 + 22.50 of interest (none on the title already due) and 2 a title.
        Assert.Equal(58.5D, Simulador.Valor_Total_Descontos)
        Assert.Equal(1641.5D, Simulador.Valor_Liquido)
        Assert.Equal(30.9D, Simulador.Prazo_Medio)
    End Sub

End Class
