Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Compromissos_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Compromissos_Do_Periodo_Todos_Ou_Do_Usuario_Por_Data_Ou_Assunto()
        Dim Compromissos = {New View_Compromissos With {.Assunto = "VISITA", .Hora_Inicial = #1/5/2026 9:00:00 AM#, .Ordem_Funcionario = 1},
                            New View_Compromissos With {.Assunto = "BANCO", .Hora_Inicial = #1/6/2026 8:00:00 AM#, .Ordem_Funcionario = 2},
                            New View_Compromissos With {.Assunto = "REUNIAO", .Hora_Inicial = #1/9/2026 10:00:00 AM#, .Ordem_Funcionario = 1},
                            New View_Compromissos With {.Assunto = "SEM HORA", .Ordem_Funcionario = 1}}
        Dim Escolher = Function(Funcionario As Integer, Ordem As String) Classe_Compromissos_Relatorio.Escolher(Compromissos, #1/5/2026#, #1/6/2026#, Funcionario, Ordem).Select(Function(C) C.Assunto)

        Assert.Equal({"VISITA", "BANCO"}, Escolher(0, Classe_Compromissos_Relatorio.Por_Data))
        Assert.Equal({"BANCO", "VISITA"}, Escolher(0, Classe_Compromissos_Relatorio.Por_Assunto))
        Assert.Equal({"VISITA"}, Escolher(1, Classe_Compromissos_Relatorio.Por_Data))
    End Sub

End Class
