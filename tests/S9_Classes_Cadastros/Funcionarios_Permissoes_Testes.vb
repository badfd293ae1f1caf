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

    ''' <summary>The security tab looks an option already given up by its description, then by its code (late bound, as the tab's list is typed IList).</summary>
    <Fact>
    Public Sub Opcao_Ja_Dada_Ao_Funcionario_E_Achada_Como_A_Aba_De_Seguranca_Procura()
        Dim Dada As New S9_Classe_Dados.Segurancas
        Dada.Seta_Funcionario(7)
        Dada.Initialize_Opcao(New S9_Funcoes.Seguranca.Item_Seguranca With {.Codigo = 90, .Grupo = "Opções", .Descricao = "Alterar preço na venda", .Opcao = True})
        Dim Lista As IList = New List(Of S9_Classe_Dados.Segurancas) From {Dada, New S9_Classe_Dados.Segurancas With {.Funcionario = 7, .Codigo = 91}}

        Dim Pela_Descricao = From O In Lista
                             Where O.Opcao_Sistema IsNot Nothing AndAlso O.Opcao_Sistema.Descricao = "Alterar preço na venda" AndAlso O.Grupo_Sistema Is Nothing AndAlso O.Funcionario = 7
        Dim Pelo_Codigo = From O In Lista
                          Where O.Opcao_Sistema IsNot Nothing AndAlso O.Opcao_Sistema.Codigo = 90 AndAlso O.Grupo_Sistema Is Nothing AndAlso O.Funcionario = 7

        Assert.Equal(1, Pela_Descricao.Count())
        Assert.Equal(1, Pelo_Codigo.Count())   ' the screen group's row (code 91) is no option
    End Sub

    ''' <summary>What is typed in the register's password box is stored protected, so the login check accepts it; the stored one shown again stays.</summary>
    <Fact>
    Public Sub Senha_Digitada_No_Cadastro_E_Guardada_Protegida_E_Confere_No_Login()
        Dim Controlador As New Classe_Funcionarios With {.Linha = New S9_Classe_Dados.Funcionarios With {.Ordem = 3, .Nome = "Ana"}}

        Controlador.Informar_Senha("ana123")
        Dim Guardada = Controlador.Linha.Senha
        Assert.NotEqual("ana123", Guardada)
        Assert.True(S9_Funcoes.Seguranca.Classe_Segurancas.Senha_Confere(Guardada, "ana123"))

        Controlador.Informar_Senha(Guardada)
        Assert.Equal(Guardada, Controlador.Linha.Senha)
    End Sub

    ''' <summary>The register's code box: a code no employee has, typed over a loaded one, is a new employee under it.</summary>
    <Fact>
    Public Sub Codigo_Livre_Digitado_Sobre_O_Funcionario_Carregado_Vira_Novo_Funcionario()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"Funcionarios", {New S9_Classe_Dados.Funcionarios With {.Ordem = 50, .Codigo = "50", .Nome = "Ana"}}}}
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Controlador As New Classe_Funcionarios(False, False)
                                                 Assert.True(Controlador.Acha1(50, True, False))
                                                 Controlador.Linha.Codigo = "999"
                                                 Linhas.Clear() ' no employee has 999
                                                 Assert.False(Controlador.Acha1(999, True, False))
                                                 Assert.Equal({"0", "999"}, {CStr(Controlador.Linha.Ordem), Controlador.Linha.Codigo})
                                             End Sub, Linhas)
    End Sub

End Class
