Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Cheques_Relatorio_Testes

    <Fact>
    Public Sub Cheque_Sai_Sob_O_Grupo_Escolhido_E_Sem_Vendedor_Ou_Caixa_Num_Grupo_Proprio()
        Dim Emissao As Date? = New Date(2026, 4, 7)
        Assert.Equal("ANA", Classe_Cheques_Relatorio.Grupo_Do_Cheque(Classe_Cheques_Relatorio.Agrupamentos.Cliente, "ANA", "BETO", "01", Emissao))
        Assert.Equal("Sem vendedor", Classe_Cheques_Relatorio.Grupo_Do_Cheque(Classe_Cheques_Relatorio.Agrupamentos.Vendedor, "ANA", "", "01", Emissao))
        Assert.Equal("Sem caixa", Classe_Cheques_Relatorio.Grupo_Do_Cheque(Classe_Cheques_Relatorio.Agrupamentos.Caixa, "ANA", "BETO", Nothing, Emissao))
        Assert.Equal("07/04/2026", Classe_Cheques_Relatorio.Grupo_Do_Cheque(Classe_Cheques_Relatorio.Agrupamentos.Data_Emissao, "ANA", "BETO", "01", Emissao))
    End Sub

    ''' <summary>The situation boxes keep their cheques: open ones, and a settled cheque as passed on (settled by a payment) or received.</summary>
    <Fact>
    Public Sub Situacoes_Marcadas_Separam_Repassados_De_Recebidos()
        Dim Codigo = Function(S As Situacao_Conta) Classe_Financeiro_Contas_Filtros_v2.Codigo(S)
        Dim Cheques = {New Financeiro_Contas With {.Ordem = 1, .Situacao = Codigo(Situacao_Conta.Em_Aberto)},
                       New Financeiro_Contas With {.Ordem = 2, .Situacao = Codigo(Situacao_Conta.Efetivada), .Ordem_Formas_Recebimento_Pagamento = 7},
                       New Financeiro_Contas With {.Ordem = 3, .Situacao = Codigo(Situacao_Conta.Efetivada), .Ordem_Formas_Recebimento_Pagamento = 8},
                       New Financeiro_Contas With {.Ordem = 4, .Situacao = Codigo(Situacao_Conta.EM_CUSTODIA)}}.AsQueryable()
        Dim Registros = {New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Ordem = 7, .Pagar_Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Pagar)},
                         New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Ordem = 8, .Pagar_Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)}}.AsQueryable()
        Dim Relatorio As New Classe_Cheques_Relatorio

        Assert.Equal(4, Relatorio.Filtrar_Situacoes(Cheques, Registros).Count())
        Relatorio.Em_Aberto = True
        Relatorio.Repassado = True
        Assert.Equal({1, 2}, Relatorio.Filtrar_Situacoes(Cheques, Registros).Select(Function(C) C.Ordem))
        Relatorio.Repassado = False
        Relatorio.Recebido = True
        Assert.Equal({1, 3}, Relatorio.Filtrar_Situacoes(Cheques, Registros).Select(Function(C) C.Ordem))
    End Sub

    ''' <summary>A discounted cheque (the situation the discount leaves, the return and the write-off take) is open until its write-off dates it.</summary>
    <Fact>
    Public Sub Descontados_Abertos_E_Baixados_Se_Separam_Pela_Baixa()
        Dim Descontado = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.DESCONTADO)
        Assert.Equal(Descontado, Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Aberto_Descontado))
        Dim Cheques = {New Financeiro_Contas With {.Ordem = 5, .Situacao = Descontado},
                       New Financeiro_Contas With {.Ordem = 6, .Situacao = Descontado, .Data_Pagamento = #5/4/2026#}}.AsQueryable()
        Dim Registros = New List(Of Financeiro_Formas_Recebimento_Pagamento_v2)().AsQueryable()
        Assert.Equal({5}, (New Classe_Cheques_Relatorio With {.Descontado = True}).Filtrar_Situacoes(Cheques, Registros).Select(Function(C) C.Ordem))
        Assert.Equal({6}, (New Classe_Cheques_Relatorio With {.Descontado_Baixado = True}).Filtrar_Situacoes(Cheques, Registros).Select(Function(C) C.Ordem))
    End Sub

    ''' <summary>A cheque received in a sale's receipt keeps its kind in Tipo (Tipo_Conta left empty): the search picks the cheques by Tipo.</summary>
    <Fact>
    Public Sub Cheques_Sao_Lidos_Pelo_Tipo_Da_Conta()
        Dim Busca = Consultas_Traduzidas_Testes.Comandos(
            Sub()
                Dim Relatorio As New Classe_Cheques_Relatorio With {.Data_Inicial = #12/11/2026#, .Data_Final = #12/22/2026#}
                Relatorio.Detalhe_Filial.Desabilita_Buscas = True
                Relatorio.Detalhe_Filial.Valor_Salvar = 3
                Relatorio.Pesquisar_Cheques()
            End Sub).First(Function(C) C.Contains("[dbo].[Financeiro_Contas]"))
        Assert.Contains("[Tipo] IN (", Busca)
    End Sub

End Class
