Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Vendas_Tipo_Recebimento_Testes

    <Fact>
    Public Sub Tipos_De_Recebimento_Somam_Dinheiro_Sem_Troco_E_Contas_Pelo_Tipo_Com_Percentual()
        Dim Recebimentos = {New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Dinheiro_Valor = 100D, .Troco = 10D, .Vale_Valor = 30D},
                            New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Dinheiro_Valor = 20D}}
        Dim Cheque = CStr(Ex_Enumeradores.Ler_Codigo(Tipos_Conta.Cheque))
        Dim Contas = {New Financeiro_Contas With {.Tipo = Cheque, .Valor_Total = 40D}, New Financeiro_Contas With {.Tipo = Cheque, .Valor_Total = 10D}}

        Dim Linhas = Classe_Vendas_Tipo_Recebimento_Relatorio.Totalizar(Recebimentos, Contas)

        Assert.Equal({"Dinheiro", Ex_Enumeradores.Ler_Nome(Tipos_Conta.Cheque), "Vale"}, Linhas.Select(Function(L) L.Tipo))
        Assert.Equal({110D, 50D, 30D}, Linhas.Select(Function(L) L.Valor))
        Assert.Equal({57.89D, 26.32D, 15.79D}, Linhas.Select(Function(L) L.Percentual))
    End Sub

    <Fact>
    Public Sub Tipos_De_Cartao_Saem_Com_Os_Seus_Nomes()
        Dim Contas = {Tipos_Conta.Cart_o_de_Cr_dito, Tipos_Conta.Cart_o_de_D_bito, Tipos_Conta.Cart_o_de_Conv_nio}.
            Select(Function(T, I) New Financeiro_Contas With {.Tipo = CStr(Ex_Enumeradores.Ler_Codigo(T)), .Valor_Total = 30D - I})

        Dim Linhas = Classe_Vendas_Tipo_Recebimento_Relatorio.Totalizar({}, Contas)

        Assert.Equal({"Cartão de Crédito", "Cartão de Débito", "Cartão de Convênio"}, Linhas.Select(Function(L) L.Tipo))
    End Sub

    ''' <summary>
    ''' A sale of 32,45 paid 20,00 in cash and 12,45 in two installments, the accounts its settlement made tied to it as
    ''' their origin (as the sale writes them): the report and the PAF-ECF file's A2 give the installments under their kind
    ''' beside the cash, the sale's whole value.
    ''' </summary>
    <Fact>
    Public Sub Venda_Em_Dinheiro_E_Parcelas_Da_As_Parcelas_No_Relatorio_E_No_A2()
        Dim Arquivo = IO.Path.Combine(IO.Path.GetTempPath(), "Registros_PAF_" & Guid.NewGuid().ToString("N") & ".txt")
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber), Carteira = CStr(Ex_Enumeradores.Ler_Codigo(Tipos_Conta.Carteira))
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"Financeiro_Formas_Recebimento_Pagamento_v2 JOIN", {New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Ordem = 2, .Ordem_Movimento = 8, .Pagar_Receber = Receber, .Data = #5/10/2026#, .Dinheiro_Valor = 20D}}},
            {"Financeiro_Contas", {6.23D, 6.22D}.Select(Function(V) New Financeiro_Contas With {.Ordem_Formas_Recebimento_Pagamento_Origem = 2, .Pagar_Receber = Receber, .Tipo = Carteira, .Valor_Total = V}).ToList()}}
        Dim Relatorio As New Classe_Vendas_Tipo_Recebimento_Relatorio With {.Data_Inicial = #5/1/2026#, .Data_Final = #5/31/2026#}
        Dim PAF As New Classe_Registros_PAF With {.Data_Inicial = #5/1/2026#, .Data_Final = #5/31/2026#, .Arquivo = Arquivo, .Impressora = New Parametros_Fiscal}
        Try
            Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                    Relatorio.Detalhe_Filial.Valor_Salvar = 3
                                                                    Relatorio.Pesquisar_Vendas_Tipo()
                                                                    PAF.Gerar_Arquivo()
                                                                End Sub, Linhas)
            Assert.Equal(2, Servidor.Comandos.Where(Function(C) C.Contains("WHERE ([Extent1].[Ordem_Formas_Recebimento_Pagamento_Origem] IN (2))")).Count())
            Assert.Equal({"Dinheiro", Ex_Enumeradores.Ler_Nome(Tipos_Conta.Carteira)}, Relatorio.Linhas.Select(Function(L) L.Tipo))
            Assert.Equal({20D, 12.45D}, Relatorio.Linhas.Select(Function(L) L.Valor))
            Assert.Equal({"A220260510" & "Dinheiro".PadRight(25) & "2000000002000", "A220260510" & "Carteira".PadRight(25) & "2000000001245"},
                         IO.File.ReadAllLines(Arquivo).Where(Function(L) L.StartsWith("A2")))
        Finally
            IO.File.Delete(Arquivo)
        End Try
    End Sub

End Class
