Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Financeiro_Ver_Plano_Contas_Testes

    <Fact>
    Public Sub Arvore_Do_Plano_Mostra_Os_Niveis_E_A_Busca_Guarda_Os_Pais()
        Dim Receitas As New Plano_Contas1 With {.Ordem = 1, .Codigo = "1", .Nome = "Receitas"}
        Dim Despesas As New Plano_Contas1 With {.Ordem = 2, .Codigo = "2", .Nome = "Despesas"}
        Dim Vendas As New Plano_Contas2 With {.Ordem = 10, .Codigo = "11", .Nome = "Vendas", .Ordem_Plano_Contas1 = 1}
        Dim Fixas As New Plano_Contas2 With {.Ordem = 20, .Codigo = "21", .Nome = "Fixas", .Ordem_Plano_Contas1 = 2}
        Dim Nivel3 = {New Plano_Contas3 With {.Ordem = 100, .Codigo = "111", .Nome = "Vendas à vista", .Ordem_Plano_Contas2 = 10},
                      New Plano_Contas3 With {.Ordem = 200, .Codigo = "211", .Nome = "Aluguel", .Ordem_Plano_Contas2 = 20},
                      New Plano_Contas3 With {.Ordem = 201, .Codigo = "212", .Nome = "Energia", .Ordem_Plano_Contas2 = 20}}

        Dim Arvore = Classe_Ver_Plano_Contas.Montar({Despesas, Receitas}, {Vendas, Fixas}, Nivel3)
        Assert.Equal({"Receitas", "Despesas"}, Arvore.Select(Function(N) N.Nome).ToArray())
        Assert.Equal(2, Arvore(1).Plano_Contas_Filhos(0).Plano_Contas_Filhos.Count)

        Dim Busca = Classe_Ver_Plano_Contas.Montar({Despesas, Receitas}, {Vendas, Fixas}, Nivel3, "energia")
        Assert.Equal("Despesas", Busca.Single().Nome)
        Assert.Equal("Energia", Busca.Single().Plano_Contas_Filhos.Single().Plano_Contas_Filhos.Single().Nome)
    End Sub

    <Fact>
    Public Sub Cadastro_Basico_Do_Nivel2_Lista_As_Contas_E_Acha_O_Codigo_Digitado_Pelo_Codigo()
        ' The code typed (3) in a new account, its box left, is looked up as the code, not as the row's key; found nowhere,
        ' it stays in the new account, which the save writes under it.
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Contas As New Classe_Plano_Contas2
                                                                Contas.Nova_Linha()
                                                                Contas.Linha.Codigo = "3"
                                                                Assert.False(Contas.Acha1(3, False))
                                                                Contas.Linha.Nome = "Impostos"
                                                                Contas.Detalhe_Plano_Contas1.Valor_Salvar = 2
                                                                Contas.Gravar_Linha()
                                                            End Sub)
        Dim Busca = Servidor.Comandos.FindIndex(Function(C) C.Contains("WHERE ([Extent1].[Codigo] = @p__linq__0)"))
        Assert.Equal("3", Servidor.Valores(Busca)("@p__linq__0"))
        Assert.Equal({"3", "Impostos"}, {"Codigo", "Nome"}.Select(Function(C) Servidor.Inserida("Plano_Contas2")(C)))

        ' The list shows the accounts the search reads, by members they have.
        Dim Tela = Campos_Ligados_Testes.Fonte("Tela_Plano_Contas_Nivel2_Basico.xaml")
        Assert.Contains("ItemsSource=""{Binding Lista}""", Tela)
        Dim Membros = Text.RegularExpressions.Regex.Matches(Tela, "DisplayMemberBinding=""\{Binding (\w+)\}""").Cast(Of Text.RegularExpressions.Match)().
            Select(Function(M) M.Groups(1).Value).Where(Function(M) M <> "Ordem_Filial").ToList()
        Assert.Equal(2, Membros.Count)
        Assert.All(Membros, Sub(M) Assert.NotNull(GetType(Plano_Contas2).GetProperty(M)))
    End Sub

    <Fact>
    Public Sub Cadastro_Basico_Do_Nivel3_De_Despesas_Propoe_O_Codigo_Livre_Entre_Todas_As_Contas()
        ' Expense accounts 1 to 5 and revenue account 6: opened for expenses, the register proposes 7, which no account has.
        Dim Contas = Enumerable.Range(1, 6).Select(Function(C) New Plano_Contas3 With {.Ordem = C, .Codigo = CStr(C), .Rec_Desp = If(C = 6, "R", "D")}).ToList()
        Dim Proposto As Long
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub() Proposto = New Classe_Plano_Contas3("D").Proximo_Codigo(9999, "Codigo", False, 0, "Ordem_Filial", "", False),
                                                            New Dictionary(Of String, IEnumerable) From {{"Plano_Contas3", Contas}})
        Assert.Equal(7L, Proposto)
        ' The server here answers every row whatever the query filters: the query itself must read all level 3 accounts.
        Assert.DoesNotContain("WHERE", Servidor.Comandos.Single())
    End Sub

    <Fact>
    Public Sub Cadastro_Basico_Do_Nivel3_De_Despesas_Acha_Repetidos_O_Codigo_E_O_Nome_De_Uma_Conta_De_Receitas()
        ' Revenue account 6 exists: opened for expenses, 6 typed is a repeated code (GRAVAR then loads it), its name a repeated name.
        Dim Repetido As Boolean, Codigo_Nome As Long
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Contas As New Classe_Plano_Contas3("D")
                                                                Repetido = Contas.Busca_Codigo_Repitido(6)
                                                                Codigo_Nome = Contas.Busca_Nome_Repetido("Juros recebidos")
                                                            End Sub, New Dictionary(Of String, IEnumerable) From {{"Plano_Contas3", {New Plano_Contas3 With {.Ordem = 6, .Codigo = "6", .Nome = "Juros recebidos", .Rec_Desp = "R"}}}})
        Assert.True(Repetido)
        Assert.Equal(6L, Codigo_Nome)
        Assert.All(Servidor.Comandos, Sub(C) Assert.DoesNotMatch("WHERE[\s\S]*Rec_Desp", C))
    End Sub

    <Fact>
    Public Sub Conta_Do_Nivel1_Grava_Receita_Marcada_Como_R_E_Desmarcada_Como_D()
        ' The basic register's RECEITA is the row's kind; left unchecked, the account is an expense one.
        Assert.Equal("Linha.Rec_Desp", Campos_Ligados_Testes.Caminho("Tela_Plano_Contas_Nivel1_Basico", "Receita", "IsChecked"))
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                For Each Tipo In {"R", Nothing}
                                                                    Dim Contas As New Classe_Plano_Contas1
                                                                    Contas.Nova_Linha()
                                                                    Contas.Linha.Codigo = "4"
                                                                    Contas.Linha.Nome = "Outras Receitas"
                                                                    Contas.Linha.Rec_Desp = Tipo
                                                                    Contas.Gravar_Linha()
                                                                Next
                                                            End Sub)
        Assert.Equal({"R", "D"}, Servidor.Valores.Where(Function(V, I) Servidor.Comandos(I).StartsWith("INSERT [dbo].[Plano_Contas1](")).Select(Function(V) V("Rec_Desp")))
    End Sub

End Class
