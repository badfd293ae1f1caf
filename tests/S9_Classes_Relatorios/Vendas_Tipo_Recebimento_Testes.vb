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

End Class
