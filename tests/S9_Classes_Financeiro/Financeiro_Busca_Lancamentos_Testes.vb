Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Financeiro_Busca_Lancamentos_Testes

    <Fact>
    Public Sub Busca_De_Nao_Identificados_Lista_So_Entradas_Sem_Cliente_E_Soma_A_Escolha()
        Dim Credito = Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Credito)
        Dim Debito = Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Debito)
        Dim Lancamentos = {
            New Financeiro_Contas_Bancarias_Lancamentos With {.Ordem = 1, .Credito_Debito = Credito, .Valor = 100, .Data_Emissao = New Date(2026, 5, 3)},
            New Financeiro_Contas_Bancarias_Lancamentos With {.Ordem = 2, .Credito_Debito = Credito, .Valor = 40, .Data_Emissao = New Date(2026, 5, 2)},
            New Financeiro_Contas_Bancarias_Lancamentos With {.Ordem = 3, .Credito_Debito = Credito, .Valor = 70, .Ordem_Cli_For = 8, .Data_Emissao = New Date(2026, 5, 1)},
            New Financeiro_Contas_Bancarias_Lancamentos With {.Ordem = 4, .Credito_Debito = Debito, .Valor = 300, .Data_Emissao = New Date(2026, 5, 1)}}.AsQueryable()
        Dim Busca As New Classe_Financeiro_Busca_Lancamentos_Bancarios

        Assert.Equal({2, 1}, Busca.Filtrar(Lancamentos).Select(Function(L) L.Ordem).ToArray())
        Busca.Valor = 50D
        Busca.Valor_Opcao = Classe_Financeiro_Busca_Lancamentos_Bancarios.Opcoes_Valor.Maior_Ou_Igual
        Assert.Equal({1}, Busca.Filtrar(Lancamentos).Select(Function(L) L.Ordem).ToArray())

        Busca.Valor_Maximo = 150D
        Busca.Atualizar_Valor_Selecionado(New ObjectModel.ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos) From {
            New View_Financeiro_Contas_Bancarias_Lancamentos With {.Ordem = 1, .Valor = 100}, New View_Financeiro_Contas_Bancarias_Lancamentos With {.Ordem = 2, .Valor = 40}})
        Assert.Equal(140D, Busca.Valor_Selecionados)
        Assert.Equal(10D, Busca.Valor_A_Identificar)
        Assert.Equal(140D, Busca.Confirmou().Cast(Of IFinanceiro_Contas).Sum(Function(C) C.Valor_Total))
    End Sub

End Class
