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
                        Classe_Funcionarios_Relatorio.Escolher(Funcionarios, New Funcionarios_Filiais() {}.AsQueryable(), Ordem_Funcionario, 0, Vendedor, Tecnico, Ativo, Ordem).Select(Function(F) F.Nome).ToArray()

        Assert.Equal({"ANA", "BETO", "CARLOS"}, Nomes(0, 0, 0, 0, 0))
        Assert.Equal({"BETO", "ANA", "CARLOS"}, Nomes(0, 0, 0, 0, 1))
        Assert.Equal({"CARLOS", "ANA", "BETO"}, Nomes(0, 0, 0, 0, 2))
        Assert.Equal({"CARLOS"}, Nomes(0, 1, 0, 1, 0))
        Assert.Equal({"BETO"}, Nomes(0, 2, 1, 0, 0))
        Assert.Equal({"ANA"}, Nomes(0, 0, 0, 2, 0))
        Assert.Equal({"BETO"}, Nomes(2, 0, 0, 0, 0))
    End Sub

    <Fact>
    Public Sub Funcionarios_Da_Filial_Escolhida()
        Dim Funcionarios = {New Funcionarios With {.Ordem = 1, .Nome = "ANA", .Filial_Todas = True},
                            New Funcionarios With {.Ordem = 2, .Nome = "BETO", .Filial_Todas = True},
                            New Funcionarios With {.Ordem = 3, .Nome = "CARLOS"},
                            New Funcionarios With {.Ordem = 4, .Nome = "DORA"},
                            New Funcionarios With {.Ordem = 5, .Nome = "EVA", .Superusuario = True}}
        Dim Regras = {New Funcionarios_Filiais With {.Ordem_Funcionario = 2, .Ordem_Filial = 7, .Permitido = False},
                      New Funcionarios_Filiais With {.Ordem_Funcionario = 3, .Ordem_Filial = 7, .Permitido = True},
                      New Funcionarios_Filiais With {.Ordem_Funcionario = 4, .Ordem_Filial = 8, .Permitido = True}}
        ' Every branch but one restricted (BETO), allowed this one (CARLOS), another one only (DORA), the superuser (EVA).
        Assert.Equal({"ANA", "CARLOS", "EVA"}, Classe_Funcionarios_Relatorio.Escolher(Funcionarios.AsQueryable(), Regras.AsQueryable(), 0, 7, 0, 0, 0, 0).Select(Function(F) F.Nome))

        Versao_Fixa.Registrar()
        Using Contexto As New S9DbContext(Sem_Servidor.Conexao)
            Dim Sql = Classe_Funcionarios_Relatorio.Escolher(Contexto.Set(Of Funcionarios)(), Contexto.Set(Of Funcionarios_Filiais)(), 0, 7, 0, 0, 0, 0).ToString()
            Assert.Contains("Funcionarios_Filiais", Sql)
        End Using
    End Sub

End Class
