Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Agenda_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Agenda_Do_Periodo_Por_Area_E_Mes_De_Aniversario_Por_Nome_Ou_Cidade()
        Dim Entradas = {New Agenda With {.Nome = "CARLOS", .Cidade = "SANTOS", .Data_Cadastro = #1/5/2026#, .Ordem_Area = 1, .Nascimento = #3/2/1980#},
                        New Agenda With {.Nome = "ANA", .Cidade = "RIO", .Data_Cadastro = #1/6/2026#, .Ordem_Area = 2},
                        New Agenda With {.Nome = "BETO", .Cidade = "ARARAS", .Data_Cadastro = #1/6/2026#, .Ordem_Area = 1, .Nascimento = #5/9/1990#},
                        New Agenda With {.Nome = "FORA", .Cidade = "RIO", .Data_Cadastro = #1/9/2026#, .Ordem_Area = 1}}
        Dim Escolher = Function(Area As Integer, Mes As Integer, Ordem As String) Classe_Agenda_Relatorio.Escolher(Entradas, #1/5/2026#, #1/6/2026#, Area, Mes, Ordem).Select(Function(A) A.Nome)

        Assert.Equal({"ANA", "BETO", "CARLOS"}, Escolher(0, 0, Classe_Agenda_Relatorio.Por_Nome))
        Assert.Equal({"BETO", "ANA", "CARLOS"}, Escolher(0, 0, Classe_Agenda_Relatorio.Por_Cidade))
        Assert.Equal({"CARLOS"}, Escolher(1, 3, Classe_Agenda_Relatorio.Por_Nome))
    End Sub

End Class
