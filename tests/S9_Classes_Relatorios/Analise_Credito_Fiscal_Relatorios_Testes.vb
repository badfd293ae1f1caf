Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Analise_Credito_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Analise_De_Credito_Escolhe_A_Validade_No_Periodo_E_As_Pendencias()
        Dim Clientes = {New Cli_For With {.Nome = "B", .Limite_Credito_Validade = #3/10/2026#, .Ficha_Credito_Pendente = True},
                        New Cli_For With {.Nome = "A", .Limite_Credito_Validade = #3/20/2026#},
                        New Cli_For With {.Nome = "C", .Limite_Credito_Validade = #4/2/2026#},
                        New Cli_For With {.Nome = "D"}}
        Dim Todos = Classe_Cli_For_Analise_Credito.Escolher(Clientes, #3/1/2026#, #3/31/2026#, Classe_Cli_For_Analise_Credito.Todas, Classe_Cli_For_Analise_Credito.Por_Validade)
        Assert.Equal({"B", "A"}, Todos.Select(Function(C) C.Nome))
        Dim Por_Nome = Classe_Cli_For_Analise_Credito.Escolher(Clientes, #3/1/2026#, #3/31/2026#, Classe_Cli_For_Analise_Credito.Todas, Classe_Cli_For_Analise_Credito.Por_Nome)
        Assert.Equal({"A", "B"}, Por_Nome.Select(Function(C) C.Nome))
        Dim Pendentes = Classe_Cli_For_Analise_Credito.Escolher(Clientes, #3/1/2026#, #3/31/2026#, Classe_Cli_For_Analise_Credito.Com_Pendencias, Classe_Cli_For_Analise_Credito.Por_Validade)
        Assert.Equal({"B"}, Pendentes.Select(Function(C) C.Nome))
    End Sub

End Class
