Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Cadastros_Geral_Relatorio_Testes

    <Fact>
    Public Sub Parcelas_Lista_As_Contas_A_Receber_Em_Aberto_E_Vencidas_As_Ja_Vencidas()
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(S9_Ambiente.Enumerador.Financeiro.Situacao_Conta.Em_Aberto)
        Dim Efetivada = Classe_Financeiro_Contas_Filtros_v2.Codigo(S9_Ambiente.Enumerador.Financeiro.Situacao_Conta.Efetivada)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber)
        Dim Pagar = Classe_Financeiro_Contas_Filtros_v2.Codigo(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Pagar)
        Dim Contas = {New Financeiro_Contas With {.Ordem = 1, .Situacao = Aberto, .Pagar_Receber = Receber, .Data_Vencimento = #3/1/2026#},
                      New Financeiro_Contas With {.Ordem = 2, .Situacao = Aberto, .Pagar_Receber = Receber, .Data_Vencimento = #3/20/2026#},
                      New Financeiro_Contas With {.Ordem = 3, .Situacao = Efetivada, .Pagar_Receber = Receber, .Data_Vencimento = #3/1/2026#},
                      New Financeiro_Contas With {.Ordem = 4, .Situacao = Aberto, .Pagar_Receber = Pagar, .Data_Vencimento = #3/1/2026#}}

        Assert.Equal({1, 2}, Classe_Cadastros_Geral_Relatorio.Parcelas_Abertas(Contas, False, #3/10/2026#).Select(Function(C) C.Ordem))
        Assert.Equal({1}, Classe_Cadastros_Geral_Relatorio.Parcelas_Abertas(Contas, True, #3/10/2026#).Select(Function(C) C.Ordem))
    End Sub

    <Fact>
    Public Sub Ordem_Decrescente_Inverte_Os_Nomes()
        Dim Linhas = {New Linha_Cadastro_Geral With {.Codigo = "1", .Nome = "BETA"}, New Linha_Cadastro_Geral With {.Codigo = "2", .Nome = "ALFA"}}
        Assert.Equal({"ALFA", "BETA"}, Classe_Cadastros_Geral_Relatorio.Ordenar(Linhas, CStr(Ex_Enumeradores.Ler_Adicional(Tipo_Ordenacao.Crescente))).Select(Function(L) L.Nome))
        Assert.Equal({"BETA", "ALFA"}, Classe_Cadastros_Geral_Relatorio.Ordenar(Linhas, CStr(Ex_Enumeradores.Ler_Adicional(Tipo_Ordenacao.Decrescente))).Select(Function(L) L.Nome))
    End Sub

End Class
