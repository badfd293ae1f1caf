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

    ''' <summary>The office screen opened (its first search) shows the tree of the user's folders, as its other searches do.</summary>
    <Fact>
    Public Sub Tela_Do_Escritorio_Aberta_Mostra_A_Arvore_Das_Pastas()
        Dim Mensagens As Classe_Mensagens = Nothing
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Mensagens = New Classe_Mensagens
                Mensagens.Executa_Consultas_Iniciais()
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Funcionarios_Pastas_Mensagens", {New S9_Classe_Dados.Funcionarios_Pastas_Mensagens With {.Ordem_Funcionario = 2, .Nome = "Clientes"}}}})

        Dim Arvore = Mensagens.Estrutura_Escritorio_Mensagens.Itens
        Assert.Equal({"Meu E-mail", "A enviar", "Enviadas", "Rascunhos", "Lixeira", "Minhas Pastas"}, Arvore.Select(Function(P) P.Pasta))
        Assert.Equal({"Clientes"}, Arvore.Last().Itens.Select(Function(P) P.Pasta))
    End Sub

End Class
