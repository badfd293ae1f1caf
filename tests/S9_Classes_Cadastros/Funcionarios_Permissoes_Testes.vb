Imports S9_Classes
Imports Xunit

Public Class Funcionarios_Permissoes_Testes

    <Fact>
    Public Sub O_Editor_De_Permissoes_Lista_As_Permissoes_Que_As_Telas_Consultam_Na_Pasta_Da_Sua_Tela()
        Dim Catalogo = Classe_Permissoes_Funcionario.Catalogo()

        Assert.Contains(Catalogo, Function(C) C.Tela = "Tela_Funcionarios" AndAlso C.Pasta = "Tela_Funcionarios" AndAlso C.ID = "ABA_PERMISSOES")
        Assert.Contains(Catalogo, Function(C) C.Tela = "Tela_Operacoes" AndAlso C.ID = "OPERACOES_ENTRADA_PODE_ALTERAR_CODIGO")
        Assert.DoesNotContain(Catalogo, Function(C) C.ID = "Superusuario" OrElse C.ID = "Tela")
        Assert.Equal(Catalogo.Count, Catalogo.Select(Function(C) C.Tela & "|" & C.ID).Distinct().Count())
    End Sub

End Class
