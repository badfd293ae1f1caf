Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Funcionarios_Adicionar_Testes

    Private Shared Function Funcionario(Ordem As Integer) As Funcionarios
        Return New Funcionarios With {.Ordem = Ordem, .Nome = "F" & Ordem, .Apelido = "A" & Ordem}
    End Function

    <Fact>
    Public Sub Escolher_Funcionarios_Os_Passa_Da_Lista_Encontrada_Para_A_Escolhida_Uma_Vez_E_Remover_Os_Devolve()
        Dim Controlador As New Classe_Adicionar_Funcionarios({Funcionario(1)})
        For Each Ordem In {2, 3}
            Controlador.Funcionarios.Add(Funcionario(Ordem))
        Next

        Controlador.Incluir_Lista({Funcionario(2), Funcionario(1)})
        Assert.Equal({1, 2}, Controlador.Lista_Funcionarios_Adicionados.Select(Function(F) F.Ordem).ToArray())
        Assert.Equal({3}, Controlador.Funcionarios.Select(Function(F) F.Ordem).ToArray())
        ' Both lists show each row by its Nome_Guuid (read as the screen's template reads it): the nickname.
        Assert.Equal({"A1", "A2"}, Controlador.Lista_Funcionarios_Adicionados.Select(Function(F) CStr(CObj(F).Nome_Guuid)).ToArray())
        Assert.Equal("A3", CStr(CObj(Controlador.Funcionarios(0)).Nome_Guuid))

        Controlador.Remover_Lista(False, {Controlador.Lista_Funcionarios_Adicionados(0)})
        Assert.Equal({2}, Controlador.Lista_Funcionarios_Adicionados.Select(Function(F) F.Ordem).ToArray())
        Controlador.Remover_Lista(Nothing, True)
        Assert.Empty(Controlador.Lista_Funcionarios_Adicionados)
        Assert.Equal({1, 2, 3}, Controlador.Funcionarios.Select(Function(F) F.Ordem).OrderBy(Function(O) O).ToArray())
    End Sub

    <Fact>
    Public Sub As_Permissoes_Do_Funcionario_Sao_Mostradas_Pela_Pasta_Da_Tela()
        Dim Controlador As New Classe_Permissoes_Funcionario
        Controlador.Inicia_Lista_Nao_Editavel({New Funcionarios_Conf With {.Tela = "Tela_Operacoes", .ID = "A"},
                                               New Funcionarios_Conf With {.Tela = "Tela_Funcionarios", .ID = "B"},
                                               New Funcionarios_Conf With {.Tela = "Tela_Funcionarios", .ID = "C"}})

        Controlador.Filtrar_Pasta("Tela_Funcionarios")

        Assert.Equal({"B", "C"}, Controlador.Lista_Filtrada.Select(Function(C) C.ID).ToArray())
    End Sub

End Class
