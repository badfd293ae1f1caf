Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Funcionarios_Relatorios_Testes

    <Fact>
    Public Sub Funcionarios_Do_Relatorio_Pelos_Vendedores_Tecnicos_E_Ativos_Na_Ordem_Escolhida()
        Dim Funcionarios = {New Funcionarios With {.Ordem = 1, .Codigo = "3", .Nome = "CARLOS", .Apelido = "A", .Vendedor = True},
                            New Funcionarios With {.Ordem = 2, .Codigo = "1", .Nome = "BETO", .Apelido = "C", .Tecnico = True},
                            New Funcionarios With {.Ordem = 3, .Codigo = "2", .Nome = "ANA", .Apelido = "B", .Vendedor = True, .Inativo = True}}.AsQueryable()
        Dim Nomes = Function(Ordem_Funcionario As Integer, Vendedor As Integer, Tecnico As Integer, Ativo As Integer, Ordem As Integer) _
                        Classe_Funcionarios_Relatorio.Escolher(Funcionarios, Ordem_Funcionario, Vendedor, Tecnico, Ativo, Ordem).Select(Function(F) F.Nome).ToArray()

        Assert.Equal({"ANA", "BETO", "CARLOS"}, Nomes(0, 0, 0, 0, 0))
        Assert.Equal({"BETO", "ANA", "CARLOS"}, Nomes(0, 0, 0, 0, 1))
        Assert.Equal({"CARLOS", "ANA", "BETO"}, Nomes(0, 0, 0, 0, 2))
        Assert.Equal({"CARLOS"}, Nomes(0, 1, 0, 1, 0))
        Assert.Equal({"BETO"}, Nomes(0, 2, 1, 0, 0))
        Assert.Equal({"ANA"}, Nomes(0, 0, 0, 2, 0))
        Assert.Equal({"BETO"}, Nomes(2, 0, 0, 0, 0))
    End Sub

End Class
