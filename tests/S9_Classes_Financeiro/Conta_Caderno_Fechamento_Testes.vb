Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Conta_Caderno_Fechamento_Testes

    <Fact>
    Public Sub Fechamento_Faz_Uma_Conta_A_Receber_Por_Cliente_E_Fecha_Os_Lancamentos()
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Fechamento As New Classe_Financeiro_Conta_Caderno_Fecha_Conta_v2 With {
            .Data_Compras_Ate = New Date(2026, 6, 30), .Descricao = "Conta de junho", .Tipo_Parcelamento = Tipos_Conta.Boleto, .Data_Type_Fechamento = 2, .Dia_Fechamento_Conta = 10, .Gerar_Receber = True}
        Fechamento.Detalhe_Plano_Contas3.Desabilita_Buscas = True
        Fechamento.Detalhe_Plano_Contas3.Valor_Salvar = 9
        Dim Pao As New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem_Cli_For = 7, .Ordem_Filial = 1, .Tipo_Operacao = "S", .Ordem_Prod_Serv = 3, .Qtde_Base = 10D, .Valor_Base = 5D, .Situacao = Aberto}
        Dim Leite As New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem_Cli_For = 7, .Ordem_Filial = 1, .Tipo_Operacao = "S", .Valor_Base = 40D, .Valor_Pago = 10D, .Situacao = Aberto}
        Dim Devolucao As New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem_Cli_For = 7, .Ordem_Filial = 1, .Tipo_Operacao = "E", .Valor_Base = 6D, .Situacao = Aberto}
        Dim Credor As New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem_Cli_For = 8, .Tipo_Operacao = "E", .Valor_Base = 2D, .Situacao = Aberto}

        Dim Contas = Fechamento.Fechar({Pao, Leite, Devolucao, Credor}, New Dictionary(Of Integer, Decimal) From {{3, 0.8D}}, New Date(2026, 7, 1))

        Dim Conta = Assert.Single(Contas)
        Assert.Equal(8D + 30D - 6D, Conta.Valor_Total)
        Assert.Equal({7, 1, 9}, {Conta.Ordem_Cli_For, Conta.Ordem_Filial, Conta.Ordem_Plano_Contas3})
        Assert.Equal(Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Boleto), Conta.Tipo)
        Assert.Equal(New Date(2026, 7, 10), Conta.Data_Vencimento.Value)
        Assert.Equal({Aberto, "Conta de junho"}, {Conta.Situacao, Conta.Descricao})
        Assert.All({Pao, Leite, Devolucao}, Sub(L)
                                                Assert.Equal(Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada), L.Situacao)
                                                Assert.Equal(L.Valor_Base, L.Valor_Pago)
                                            End Sub)
        Assert.Equal(Aberto, Credor.Situacao)
        Assert.Empty(Fechamento.Lancamentos_Bancarios)
    End Sub

    <Fact>
    Public Sub Fechamento_Faz_O_Que_Cada_Opcao_Diz_No_Dia_Do_Cliente()
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Fechamento As New Classe_Financeiro_Conta_Caderno_Fecha_Conta_v2 With {.Data_Compras_Ate = New Date(2026, 6, 30), .Data_Type_Fechamento = 1, .Gerar_Saida = True}
        Fechamento.Detalhe_Conta_Bancaria.Desabilita_Buscas = True
        Fechamento.Detalhe_Conta_Bancaria.Valor_Salvar = 4
        Dim Lancamentos = {New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem_Cli_For = 7, .Ordem_Filial = 1, .Tipo_Operacao = "S", .Valor_Base = 25D, .Situacao = Aberto},
                           New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem_Cli_For = 8, .Ordem_Filial = 1, .Tipo_Operacao = "S", .Valor_Base = 15D, .Situacao = Aberto}}

        Assert.Empty(Fechamento.Fechar(Lancamentos, New Dictionary(Of Integer, Decimal), New Date(2026, 7, 1), New Dictionary(Of Integer, Integer) From {{7, 20}}))
        Assert.Equal({New Date(2026, 7, 20), New Date(2026, 6, 30)}, Fechamento.Fechamentos.Select(Function(C) C.Data_Vencimento.Value))
        Assert.Equal({25D, 15D}, Fechamento.Lancamentos_Bancarios.Select(Function(L) L.Valor))
        Assert.All(Fechamento.Lancamentos_Bancarios, Sub(L) Assert.Equal({4, 1}, {L.Ordem_Conta_Bancaria, L.Ordem_Filial}))
        Assert.All(Lancamentos, Sub(L) Assert.Equal(L.Valor_Base, L.Valor_Pago))
        Assert.All(Fechamento.Fechamentos, Sub(C) Assert.Equal({Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada), C.Valor_Total.ToString()},
                                                               {C.Situacao, C.Valor_Pago.ToString()}))
    End Sub

    ''' <summary>
    ''' A close that makes the receivable and the exit movement joins them as a movement's accounts are joined (the
    ''' movement's Ordem_Financeiro heads them, Ordem_Pai), and the movement takes the branch's next number.
    ''' </summary>
    <Fact>
    Public Sub Saida_Do_Fechamento_E_Ligada_A_Sua_Conta_E_Numerada()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"View_Financeiro_Contas_Busca_Conta_Caderno", {New View_Financeiro_Contas_Busca_Conta_Caderno With {
                .Ordem = 1, .Ordem_Cli_For = 7, .Ordem_Filial = 3, .Tipo_Operacao = "S", .Valor_Base = 25D, .Data_Emissao = New Date(2026, 6, 5),
                .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)}}}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Fechamento As New Classe_Financeiro_Conta_Caderno_Fecha_Conta_v2 With {
                                                                    .Data_Compras_De = New Date(2026, 6, 1), .Data_Compras_Ate = New Date(2026, 6, 30), .Data_Type_Fechamento = 2,
                                                                    .Gerar_Receber = True, .Gerar_Saida = True}
                                                                Fechamento.Fechar_Contas()
                                                            End Sub, Linhas)
        Dim Conta = CInt(Servidor.Inserida("Financeiro_Contas")("Ordem"))
        Dim Movimento = Servidor.Inserida("Movimento")
        Assert.Equal({Conta, 1}, {CInt(Movimento("Ordem_Financeiro")), CInt(Movimento("Sequencia"))})
        Dim Ligacao = Servidor.Comandos.FindIndex(Function(C) C.StartsWith("UPDATE [dbo].[Financeiro_Contas]") AndAlso C.Contains("[Ordem_Pai]"))
        Assert.Contains(CObj(Conta), Servidor.Valores(Ligacao).Values)
    End Sub

    ''' <summary>
    ''' A chart-of-accounts code typed that finds no plan is no plan given, so the screen refuses the close ("O Plano de
    ''' Contas deve ser informado."); a code typed next that finds one is the plan given.
    ''' </summary>
    <Fact>
    Public Sub Plano_De_Contas_Que_Nao_Existe_Nao_E_Informado()
        Dim Planos As New List(Of Plano_Contas3), Codigos As New List(Of Object)
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Fechamento As New Classe_Financeiro_Conta_Caderno_Fecha_Conta_v2
                Fechamento.Detalhe_Plano_Contas3.Valor_Chave = "100"
                Codigos.Add(Fechamento.Plano3_Codigo)
                Planos.Add(New Plano_Contas3 With {.Ordem = 5, .Codigo = "7", .Nome = "Vendas a prazo"})
                Fechamento.Detalhe_Plano_Contas3.Valor_Chave = "7"
                Codigos.Add(Fechamento.Plano3_Codigo)
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Plano_Contas3", Planos}})
        Assert.Equal({Nothing, "7"}, Codigos)
    End Sub

    ''' <summary>The closing day gives the due date offered: the day typed, or the chosen customer's own, of the month after the period.</summary>
    <Fact>
    Public Sub Dia_De_Fechamento_Da_O_Vencimento_Das_Contas()
        Dim Fechamento As New Classe_Financeiro_Conta_Caderno_Fecha_Conta_v2 With {.Dia_Fechamento_Conta = 31, .Data_Compras_Ate = New Date(2026, 1, 31)}
        Assert.Equal(New Date(2026, 2, 28), Fechamento.Vencimento.Value)

        Fechamento.Filtro.Detalhe_Cli_For.Desabilita_Buscas = True
        Fechamento.Filtro.Detalhe_Cli_For.Linha_Detalhe = New Cli_For With {.Ordem = 7, .Conta_Fecha_Dia = 10}
        Fechamento.Filtro.Detalhe_Cli_For.Valor_Salvar = 7
        Assert.Equal(New Date(2026, 2, 10), Fechamento.Vencimento.Value)
    End Sub

    ''' <summary>
    ''' Two customers chosen in a row in the screen's search (key, code and name set with the lookups off) are each
    ''' offered their own closing day's due date: C1 (day 31) the month's last day, C2 (day 10) the 10th.
    ''' </summary>
    <Fact>
    Public Sub Clientes_Escolhidos_Na_Busca_Tem_Cada_Um_O_Seu_Vencimento()
        Dim Cadastro As New List(Of Cli_For)
        Dim Vencimentos As New List(Of Date)
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Fechamento As New Classe_Financeiro_Conta_Caderno_Fecha_Conta_v2 With {.Data_Compras_Ate = New Date(2027, 1, 31)}
                For Each Cliente In {New Cli_For With {.Ordem = 1, .Codigo = "1", .Nome = "C1", .Conta_Fecha_Dia = 31},
                                     New Cli_For With {.Ordem = 2, .Codigo = "2", .Nome = "C2", .Conta_Fecha_Dia = 10}}
                    Cadastro.Clear()
                    Cadastro.Add(Cliente)
                    With Fechamento.Filtro.Detalhe_Cli_For
                        .Desabilita_Buscas = True
                        .Valor_Salvar = Cliente.Ordem
                        .Valor_Chave = Cliente.Codigo
                        .Valor_Detalhe = Cliente.Nome
                        .Desabilita_Buscas = False
                    End With
                    Vencimentos.Add(Fechamento.Vencimento.GetValueOrDefault())
                Next
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Cli_For", Cadastro}})
        Assert.Equal({New Date(2027, 2, 28), New Date(2027, 2, 10)}, Vencimentos)
    End Sub

End Class
