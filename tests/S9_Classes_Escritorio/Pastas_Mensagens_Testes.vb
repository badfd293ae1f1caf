Imports S9_Classes
Imports Xunit

Public Class Pastas_Mensagens_Testes

    <Fact>
    Public Sub Pasta_Do_Funcionario_Nao_Toma_O_Nome_De_Uma_Pasta_Do_Sistema()
        Assert.True(Classe_Funcionarios_Pastas_Mensagens.Nome_Reservado("Lixeira"))
        Assert.True(Classe_Funcionarios_Pastas_Mensagens.Nome_Reservado(" enviadas "))
        Assert.True(Classe_Funcionarios_Pastas_Mensagens.Nome_Reservado("Minhas Pastas"))
        Assert.False(Classe_Funcionarios_Pastas_Mensagens.Nome_Reservado("Fornecedores"))
    End Sub

    <Fact>
    Public Sub Arvore_Da_Manutencao_Poe_As_Pastas_Do_Funcionario_Sob_Minhas_Pastas_Com_A_Soma()
        Dim Arvore = Classe_Mensagens.Arvore_Pastas({
            New Classe_Mensagens.Pasta_Gerenciador With {.Pasta = "Lixeira", .Quantidade = 4},
            New Classe_Mensagens.Pasta_Gerenciador With {.Pasta = "Fornecedores", .Quantidade = 2},
            New Classe_Mensagens.Pasta_Gerenciador With {.Pasta = "Bancos", .Quantidade = 5}})

        Assert.Equal(4, Arvore.Single(Function(P) P.Nome = "Lixeira").Total)
        Assert.Equal(0, Arvore.Single(Function(P) P.Nome = "Enviadas").Total)
        Dim Minhas = Arvore.Last()
        Assert.Equal("Minhas Pastas", Minhas.Nome)
        Assert.Equal({"Bancos", "Fornecedores"}, Minhas.Sub_Pastas.Select(Function(P) P.Nome))
        Assert.Equal(7, Minhas.Total)
    End Sub

    <Fact>
    Public Sub Arvore_Do_Escritorio_Conta_As_Nao_Lidas_E_Poe_As_Pastas_Do_Usuario_Sob_Minhas_Pastas()
        Dim Estrutura = Classe_Mensagens.Estrutura({
            New Classe_Mensagens.Pasta_Gerenciador With {.Pasta = "Meu E-mail", .Quantidade = 3},
            New Classe_Mensagens.Pasta_Gerenciador With {.Pasta = "Bancos", .Quantidade = 1}}, {"Bancos", "Agenda"})

        Dim Entrada = Estrutura.Itens.First()
        Assert.Equal("Meu E-mail", Entrada.Pasta)
        Assert.True(Entrada.Mostrar_Contador)
        Assert.False(Estrutura.Itens.Single(Function(P) P.Pasta = "Lixeira").Mostrar_Contador)
        Dim Minhas = Estrutura.Itens.Last()
        Assert.Equal({"Agenda", "Bancos"}, Minhas.Itens.Select(Function(P) P.Pasta))
        Assert.Equal(1, Minhas.Quantidade)
        ' The screen takes the folder clicked as the employee's folder and lists the messages of its Nome.
        Assert.Equal("Bancos", DirectCast(CObj(Minhas.Itens(1)), S9_Classe_Dados.Funcionarios_Pastas_Mensagens).Nome)
    End Sub

End Class
