Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Avisos_Testes

    <Fact>
    Public Sub Proximo_aniversario_do_funcionario_conta_de_hoje_e_passa_29_de_fevereiro_para_marco()
        Dim Hoje As New Date(2025, 6, 10)
        Assert.Equal(New Date(2025, 6, 10), Classe_Aviso_Funcionarios_Aniversariantes.Proximo_Aniversario(New Date(1990, 6, 10), Hoje))
        Assert.Equal(New Date(2026, 6, 9), Classe_Aviso_Funcionarios_Aniversariantes.Proximo_Aniversario(New Date(1990, 6, 9), Hoje))
        Assert.Equal(New Date(2026, 3, 1), Classe_Aviso_Funcionarios_Aniversariantes.Proximo_Aniversario(New Date(2000, 2, 29), Hoje))
    End Sub

    <Fact>
    Public Sub Totais_dos_avisos_financeiros_somam_o_valor_das_contas_de_cada_lista()
        Dim Totais As New Classe_Aviso_Totais
        Dim Receber As New List(Of View_Contas_Receber_Pagar) From {
            New View_Contas_Receber_Pagar With {.Valor_Total = 10.5D}, New View_Contas_Receber_Pagar With {.Valor_Total = 4.5D}}
        Totais.Pesquisas_Terminadas(Nothing, New List(Of View_Contas_Receber_Pagar), New List(Of View_Contas_Receber_Pagar) From {New View_Contas_Receber_Pagar With {.Valor_Total = 7D}}, Receber)
        Assert.Equal(0D, Totais.Total_Cartoes_Receber)
        Assert.Equal(7D, Totais.Total_Contas_Pagar)
        Assert.Equal(15D, Totais.Total_Contas_Receber)
    End Sub

End Class
