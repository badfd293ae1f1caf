Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Documentos_Informacoes_Testes

    Private Shared Function Conta(Situacao As Situacao_Conta, Vencimento As Date, Valor As Decimal, Pago As Decimal, Optional Juros As Decimal = 0, Optional Desconto As Decimal = 0) As Financeiro_Contas
        Return New Financeiro_Contas With {.Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao), .Data_Vencimento = Vencimento,
                                           .Valor_Total = Valor, .Valor_Pago = Pago, .Valor_Juros = Juros, .Valor_Desconto = Desconto}
    End Function

    <Fact>
    Public Sub Quadros_das_contas_somam_total_pago_aberto_vencido_e_cada_situacao()
        Dim Hoje As New Date(2024, 5, 10)
        Dim Contas = {Conta(Situacao_Conta.Em_Aberto, Hoje.AddDays(-1), 100D, 30D, Juros:=5D),
                      Conta(Situacao_Conta.Em_Aberto, Hoje, 50D, 0D),
                      Conta(Situacao_Conta.Efetivada, Hoje.AddDays(-20), 80D, 80D, Desconto:=10D)}

        Dim Totais = Classe_Cli_For_Informacoes.Totais_Contas(Contas, Hoje)

        Assert.Equal(225D, Totais("Total_Geral"))
        Assert.Equal(110D, Totais("Pagas_Recebidas"))
        Assert.Equal(125D, Totais("Abertas"))
        Assert.Equal(75D, Totais("Vencidas"))
        Assert.Equal(155D, Totais("Situacao_" & Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)))
    End Sub

    <Fact>
    Public Sub Busca_das_contas_segue_a_situacao_e_os_tipos_escolhidos()
        Dim Hoje As New Date(2024, 5, 10)
        Dim Aberta = Conta(Situacao_Conta.Em_Aberto, Hoje, 50D, 0D)
        Dim Quitada = Conta(Situacao_Conta.Efetivada, Hoje, 80D, 80D)
        Dim Cheque_Com_Desconto = Conta(Situacao_Conta.Efetivada, Hoje, 80D, 60D)
        Cheque_Com_Desconto.Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Cheque)
        Dim Contas = {Aberta, Quitada, Cheque_Com_Desconto}.AsQueryable()

        ' Recebidas / Liquidadas: the settled ones paid in full; Parcela: neither cards nor cheques.
        Assert.Equal({Quitada}, Classe_Cli_For_Informacoes.Filtrar_Situacao(Contas, True, False, True, False, False, False, False, False))
        Assert.Equal({Aberta, Quitada}, Classe_Cli_For_Informacoes.Filtrar_Situacao(Contas, False, False, False, False, False, True, False, False))
        Assert.Equal({Cheque_Com_Desconto}, Classe_Cli_For_Informacoes.Filtrar_Situacao(Contas, True, False, False, True, False, False, False, True))
    End Sub

    <Fact>
    Public Sub Movimentos_por_mes_do_mais_recente_sem_os_sem_data()
        Dim Movimentos = {New Movimento With {.Data = New Date(2024, 3, 2), .Preco_Final_Somado = 10D},
                          New Movimento With {.Data = New Date(2024, 4, 9), .Preco_Final_Somado = 7D},
                          New Movimento With {.Data = New Date(2024, 3, 30), .Preco_Final_Somado = 5D},
                          New Movimento With {.Data = Nothing, .Preco_Final_Somado = 99D}}

        Dim Meses = Classe_Cli_For_Informacoes.Agrupar_Por_Mes(Movimentos)

        Assert.Equal({"04/2024", "03/2024"}, Meses.Select(Function(M) M.Grupo))
        Assert.Equal(2, Meses(1).Quantidade)
        Assert.Equal(15D, Meses(1).Total)
    End Sub

    <Fact>
    Public Sub Extrato_lista_o_que_resta_de_cada_conta_por_cliente_e_vencimento()
        Dim Ana As New Cli_For With {.Codigo = "2", .Nome = "Ana"}
        Dim Bia As New Cli_For With {.Codigo = "1", .Nome = "Bia"}
        Dim Contas = {Tuple.Create(Ana, New Financeiro_Contas With {.Descricao = "b", .Data_Vencimento = New Date(2024, 6, 1), .Valor_Total = 40D, .Valor_Pago = 10D}),
                      Tuple.Create(Bia, New Financeiro_Contas With {.Descricao = "c", .Data_Vencimento = New Date(2024, 1, 1), .Valor_Total = 5D, .Valor_Pago = 0D}),
                      Tuple.Create(Ana, New Financeiro_Contas With {.Descricao = "a", .Data_Vencimento = New Date(2024, 5, 1), .Valor_Total = 20D, .Valor_Pago = 0D}),
                      Tuple.Create(Ana, New Financeiro_Contas With {.Descricao = "quitada", .Data_Vencimento = New Date(2024, 4, 1), .Valor_Total = 9D, .Valor_Pago = 9D})}

        Dim Linhas = Classe_Documentos_Relatorio.Extrato(Contas)

        Assert.Equal({"c", "a", "b"}, Linhas.Select(Function(L) L.Descricao))
        Assert.Equal("1 - Bia", Linhas(0).Cli_For)
        Assert.Equal(30D, Linhas(2).Saldo)
    End Sub

End Class
