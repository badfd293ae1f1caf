Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Comissoes_Por_Venda_Relatorio_Testes

    Private Shared ReadOnly Ana As New Funcionarios With {.Ordem = 1, .Nome = "ANA", .Comissao_Vendas_Padrao_Vista = 5D, .Comissao_Vendas_Padrao_Prazo = 3D,
                                                         .Comissao_Servicos_Padrao_Vista = 10D, .Comissao_Vendas_2_Vista = 2D, .Comissao_Servicos_2_Vista = 4D}
    Private Shared ReadOnly Bia As New Funcionarios With {.Ordem = 2, .Nome = "BIA", .Comissao_Vendas_Padrao_Vista = 6D, .Comissao_Vendas_2_Vista = 1D, .Comissao_Servicos_2_Vista = 2D}

    Private Shared Function Vendas() As Tuple(Of Movimento, Boolean)()
        Return {Tuple.Create(New Movimento With {.Sequencia = 10, .Ordem_Vendedor1 = 1, .Ordem_Vendedor2 = 2, .Preco_Total_Prod = 200D, .Preco_Total_Serv = 50D}, False),
                Tuple.Create(New Movimento With {.Sequencia = 11, .Ordem_Vendedor1 = 2, .Ordem_Vendedor2 = 1, .Preco_Total_Prod = 100D, .Preco_Total_Serv = 20D}, True)}
    End Function

    <Fact>
    Public Sub Comissao_De_Cada_Vendedor_Pelas_Taxas_Do_Cadastro()
        Dim Vendedores = {Ana, Bia}.ToDictionary(Function(F) F.Ordem)
        Dim Linhas = Classe_Comissoes_Por_Venda_Relatorio.Calcular(Vendas(), Vendedores, New Dictionary(Of Integer, Cli_For), 0, Classe_Comissoes_Por_Venda_Relatorio.Ambas)
        ' ANA: 1st seller at once 200*5% + 50*10%; 2nd seller in instalments: no products, 20*4%. BIA: 2nd at once 200*1% + 50*2%; 1st in instalments 100*0% + 20*0%.
        Assert.Equal({"ANA", "ANA", "BIA", "BIA"}, Linhas.Select(Function(L) L.Vendedor))
        Assert.Equal({10, 11, 10, 11}, Linhas.Select(Function(L) L.Sequencia))
        Assert.Equal({15D, 0.8D, 3D, 0D}, Linhas.Select(Function(L) L.Comissao))

        ' Only the sales of the kind and of the seller chosen.
        Linhas = Classe_Comissoes_Por_Venda_Relatorio.Calcular(Vendas(), Vendedores, New Dictionary(Of Integer, Cli_For), 2, Classe_Comissoes_Por_Venda_Relatorio.A_Prazo)
        Assert.Equal({11}, Linhas.Select(Function(L) L.Sequencia))
        Assert.Equal("A Prazo", Linhas.Single().Forma)
    End Sub

    <Fact>
    Public Sub Comissionado_Filtrado_E_Lido_Pelos_Itens()
        Versao_Fixa.Registrar()
        Using Contexto As New S9DbContext(Sem_Servidor.Conexao)
            ' The movement keeps no commissioned person: the search asks its items (it translates, and reads them).
            Dim Sql = Classe_Comissoes_Por_Venda_Relatorio.Consulta_Vendas(Contexto, 1, Date.Today, Date.Today.AddDays(1), 0, 9).ToString()
            Assert.Contains("View_Movimento_Prod_Serv", Sql)
        End Using
        ' The one chosen when the items name him, else the first they name.
        Assert.Equal(9, Classe_Comissoes_Por_Venda_Relatorio.Comissionado_Dos_Itens({0, 4, 9}, 9))
        Assert.Equal(4, Classe_Comissoes_Por_Venda_Relatorio.Comissionado_Dos_Itens({0, 4, 9}, 0))
    End Sub

    ''' <summary>An open instalment keeps the receipt that made it in Ordem_Formas_Recebimento_Pagamento_Origem (the other is its settlement's): a sale is in instalments by it.</summary>
    <Fact>
    Public Sub Venda_A_Prazo_Pelas_Contas_Que_O_Recebimento_Gerou()
        Dim Relatorio As New Classe_Comissoes_Por_Venda_Relatorio
        Relatorio.Inicializacao()
        Relatorio.Detalhe_Filial.Desabilita_Buscas = True
        Relatorio.Detalhe_Filial.Valor_Salvar = 3
        Dim Busca = Consultas_Traduzidas_Testes.Servidor(AddressOf Relatorio.Pesquisar, New Dictionary(Of String, IEnumerable) From {
            {"Movimento JOIN", {New Movimento With {.Ordem = 4, .Sequencia = 4, .Data = Date.Today, .Ordem_Vendedor1 = 1}}}}).
            Comandos.Single(Function(C) C.Contains("[dbo].[Financeiro_Contas]"))
        Assert.Contains("[Ordem_Formas_Recebimento_Pagamento_Origem]", Busca)
    End Sub

End Class
