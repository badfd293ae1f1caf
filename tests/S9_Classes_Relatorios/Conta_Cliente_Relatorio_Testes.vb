Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Conta_Cliente_Relatorio_Testes

    <Fact>
    Public Sub Lancamentos_Do_Periodo_Por_Cliente_E_Totais_Com_Devolucao()
        Dim Lancamento = Function(Ordem As Integer, Cliente As Integer, Operacao As String, Data As Date, Valor As Decimal, Pago As Decimal, Vendedor As Integer) _
                             New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem = Ordem, .Ordem_Cli_For = Cliente, .Ordem_Filial = 1, .Tipo_Operacao = Operacao,
                                                                                 .Data_Emissao = Data, .Valor_Base = Valor, .Valor_Pago = Pago, .Ordem_Vendedor1 = Vendedor}
        Dim Lancamentos = {Lancamento(1, 10, "S", #3/5/2026#, 100D, 40D, 7),
                           Lancamento(2, 10, "E", #3/9/2026#, 30D, 0D, 7),
                           Lancamento(3, 20, "S", #3/8/2026#, 50D, 0D, 8),
                           Lancamento(4, 20, "S", #2/20/2026#, 90D, 0D, 8)}.AsQueryable()
        Dim Clientes = {New Cli_For With {.Ordem = 10, .Codigo = "2", .Nome = "Bia", .Ordem_Classe = 3},
                        New Cli_For With {.Ordem = 20, .Codigo = "1", .Nome = "Ana", .Ordem_Classe = 4}}
        Dim Conta As New Classe_Conta_Cliente_Relatorio With {.Data_Inicial = #3/1/2026#, .Data_Final = #3/31/2026#,
                                                              .Ordem_Total_Cliente = Classe_Conta_Cliente_Relatorio.Ordem_Maior_Saldo}

        Dim Linhas = Conta.Montar_Linhas(Conta.Monta_Query(Lancamentos, Clientes.AsQueryable()), Clientes.ToDictionary(Function(C) C.Ordem))
        Assert.Equal({"1 - Ana", "2 - Bia", "2 - Bia"}, Linhas.Select(Function(L) L.Cliente).ToArray())
        Assert.Equal({50D, 60D, -30D}, Linhas.Select(Function(L) L.Saldo).ToArray())
        Dim Totais = Conta.Totalizar(Linhas)
        Assert.Equal({"Ana", "Bia"}, Totais.Select(Function(T) T.Nome_Cliente).ToArray())
        Assert.Equal({50D, 30D}, Totais.Select(Function(T) T.Saldo).ToArray())
        Assert.Equal(30D, Totais(1).Devolucoes)

        Conta.Detalhe_Vendedor1.Desabilita_Buscas = True
        Conta.Detalhe_Vendedor1.Valor_Salvar = 7
        Conta.Detalhe_Classe_Cliente.Desabilita_Buscas = True
        Conta.Detalhe_Classe_Cliente.Valor_Salvar = 3
        Assert.Equal({1, 2}, Conta.Monta_Query(Lancamentos, Clientes.AsQueryable()).Select(Function(L) L.Ordem).ToArray())
    End Sub

    <Fact>
    Public Sub Filial_Digitada_Inexistente_E_Recusada()
        Dim Conta As New Classe_Conta_Cliente_Relatorio
        Conta.Detalhe_Filial.Desabilita_Buscas = True
        Conta.Detalhe_Filial.Valor_Chave = "99"
        Assert.Equal("Filial Acesso", Assert.Throws(Of Campo_Incorreto)(Sub() Conta.Validar()).Nome_Campo)
    End Sub

End Class
