Imports S9_Classes
Imports Xunit

Public Class Funcionarios_Permissoes_Testes

    <Fact>
    Public Sub O_Editor_De_Permissoes_Lista_As_Permissoes_Que_As_Telas_Consultam_Na_Pasta_Da_Sua_Tela()
        Dim Catalogo = Classe_Permissoes_Funcionario.Catalogo()

        Assert.Contains(Catalogo, Function(C) C.Tela = "Tela_Funcionarios" AndAlso Not C.Pasta AndAlso C.ID = "ABA_PERMISSOES")
        Assert.Contains(Catalogo, Function(C) C.Tela = "Tela_Operacoes" AndAlso C.ID = "OPERACOES_ENTRADA_PODE_ALTERAR_CODIGO")
        Assert.DoesNotContain(Catalogo, Function(C) C.ID = "Superusuario" OrElse C.ID = "Tela")
        Assert.Equal(Catalogo.Count, Catalogo.Select(Function(C) C.Tela & "|" & C.ID).Distinct().Count())
    End Sub

    <Fact>
    Public Sub Tela_Ja_Dada_Ao_Funcionario_E_Achada_Pelo_Grupo_Como_A_Aba_De_Seguranca_Procura()
        Dim Dada As New S9_Classe_Dados.Segurancas
        Dada.Seta_Funcionario(7)
        Dada.Initialize_Grupo(3, "Cadastros")
        Dim Lista As IList = New List(Of S9_Classe_Dados.Segurancas) From {Dada}

        Dim Iguais = From O In Lista
                     Where O.Grupo_Sistema IsNot Nothing AndAlso O.Grupo_Sistema.Grupo = "Cadastros" AndAlso O.Grupo_Sistema.Codigo = 3 AndAlso O.Funcionario = 7

        Assert.Equal(1, Iguais.Count())
        Dada.Initialize_Opcao(New S9_Funcoes.Seguranca.Item_Seguranca With {.Codigo = 3, .Grupo = "Cadastros", .Opcao = True})
        Assert.Equal(0, Iguais.Count())
    End Sub

End Class
