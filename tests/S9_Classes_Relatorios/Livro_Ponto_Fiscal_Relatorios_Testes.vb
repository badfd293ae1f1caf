Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Livro_Ponto_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Horas_Trabalhadas_Somam_Os_Periodos_Completos_Do_Dia()
        Dim Dia As New Livro_Ponto With {.Entrada_Manha = "08:00", .Saida_Manha = "12:00", .Entrada_Tarde = "13:30", .Saida_Tarde = "18:15",
                                         .Entrada_Noite = "19:00", .Entrada_Extra = "22:00", .Saida_Extra = "21:00"}
        Assert.Equal(8.75D, Classe_Livro_Ponto_Relatorio.Horas_Trabalhadas(Dia))
    End Sub

End Class
