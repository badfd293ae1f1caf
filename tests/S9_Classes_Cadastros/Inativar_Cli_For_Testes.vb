Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Inativar_Cli_For_Testes

    <Fact>
    Public Sub Lista_Os_Ativos_Dos_Tipos_Sem_Compra_Desde_A_Data_Na_Filial()
        Dim Clientes = New List(Of Cli_For) From {
            New Cli_For With {.Ordem = 1, .Codigo = "1", .Nome = "Bruno", .Tipo = "C", .Status = 1, .Ordem_Filial = 1},
            New Cli_For With {.Ordem = 2, .Codigo = "2", .Nome = "Ana", .Tipo = "C", .Status = 1, .Ordem_Filial = 1},
            New Cli_For With {.Ordem = 3, .Codigo = "3", .Nome = "Carla", .Tipo = "C", .Status = 1, .Ordem_Filial = 1},
            New Cli_For With {.Ordem = 4, .Codigo = "4", .Nome = "Davi", .Tipo = "C", .Status = 0, .Ordem_Filial = 1},
            New Cli_For With {.Ordem = 5, .Codigo = "5", .Nome = "Eva", .Tipo = "F", .Status = 1, .Ordem_Filial = 1},
            New Cli_For With {.Ordem = 6, .Codigo = "6", .Nome = "Fábio", .Tipo = "C", .Status = 1, .Ordem_Filial = 2}}.AsQueryable()
        Dim Movimentos = New List(Of Movimento) From {
            New Movimento With {.Ordem_Cli_For = 1, .Ordem_Filial = 1, .Data = #2025-03-10#},
            New Movimento With {.Ordem_Cli_For = 1, .Ordem_Filial = 2, .Data = #2026-11-01#},
            New Movimento With {.Ordem_Cli_For = 3, .Ordem_Filial = 1, .Data = #2026-10-01#}}.AsQueryable()

        Dim Linhas = Classe_Inativar_Cli_For.Buscar(Clientes, Movimentos, New List(Of String) From {"C"}, 1, 1, #2026-01-01#, 100)
        ' Ana never bought, Bruno's last purchase at branch 1 is older than the date; Carla bought after it.
        Assert.Equal({"Ana", "Bruno"}, Linhas.Select(Function(L) L.Nome).ToArray())
        Assert.Equal(CType(#2025-03-10#, Date?), Linhas(1).Data_Ultima_Compra)

        ' Any branch: Bruno's purchase at branch 2 counts; without a date only those who never bought.
        Assert.Equal({"Ana", "Fábio"}, Classe_Inativar_Cli_For.Buscar(Clientes, Movimentos, New List(Of String) From {"C"}, 0, 0, Nothing, 100).Select(Function(L) L.Nome).ToArray())
        Assert.Single(Classe_Inativar_Cli_For.Buscar(Clientes, Movimentos, New List(Of String) From {"C", "F"}, 0, 0, Nothing, 1))
    End Sub

End Class
