Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit
Imports Erros = S9_Classes.Classe_Verificacao_Logica_Banco_Dados_Erros_Existentes

Public Class Verificacao_Logica_Banco_Dados_Testes

    ''' <summary>
    ''' Effected sales with neither accounts nor a settlement record are listed (of the period chosen); a sale all in cash
    ''' (no account, its settlement record there), one with its accounts and a deleted one are not.
    ''' </summary>
    <Fact>
    Public Sub Sequencias_Efetivadas_Sem_Financeiro_Deixam_De_Fora_As_Liquidadas()
        Dim Dia = New Date(2024, 3, 10)
        Dim Movimentos = {
            New Movimento With {.Ordem = 1, .Sequencia = 101, .Data = Dia, .Preco_Final_Somado = 50D, .Efetivado_Financeiro = True},
            New Movimento With {.Ordem = 2, .Sequencia = 102, .Data = Dia, .Preco_Final_Somado = 30D, .Efetivado_Financeiro = True},
            New Movimento With {.Ordem = 3, .Sequencia = 103, .Data = Dia, .Preco_Final_Somado = 80D, .Efetivado_Financeiro = True, .Ordem_Financeiro = 10},
            New Movimento With {.Ordem = 4, .Sequencia = 104, .Data = Dia.AddDays(5), .Preco_Final_Somado = 20D, .Efetivado_Financeiro = True, .Ordem_Financeiro = 11},
            New Movimento With {.Ordem = 5, .Sequencia = 105, .Data = Dia, .Preco_Final_Somado = 70D, .Efetivado_Financeiro = True, .Apagado = True}}.AsQueryable()
        Dim Contas = {New Financeiro_Contas With {.Ordem = 1, .Ordem_Pai = 10}}.AsQueryable()
        Dim Registros = {New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Ordem = 1, .Ordem_Movimento = 2, .Dinheiro_Valor = 30D}}.AsQueryable()

        Assert.Equal({101, 104}, Erros.Sequencias_Efetivadas_Sem_Financeiro_De(Movimentos, Contas, Registros, Nothing, Nothing).Select(Function(S) S.Sequencia))
        Assert.Equal({104}, Erros.Sequencias_Efetivadas_Sem_Financeiro_De(Movimentos, Contas, Registros, Dia.AddDays(1), Dia.AddDays(5)).Select(Function(S) S.Sequencia))

        Using Contexto As New S9DbContext(Sem_Servidor.Conexao)
            Dim Sql = Erros.Sequencias_Efetivadas_Sem_Financeiro_De(Contexto.Set(Of Movimento)(), Contexto.Set(Of Financeiro_Contas)(),
                                                                    Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)(), Dia, Dia).ToString()
            Assert.Contains("Ordem_Movimento", Sql)
        End Using
    End Sub

    ''' <summary>
    ''' A sale unmarked on the screen of the sequences effected with no finance is unmarked on its search row too, so the
    ''' searches show it and the cashier lists it to receive.
    ''' </summary>
    <Fact>
    Public Sub Sequencia_Desmarcada_Desmarca_A_Linha_De_Pesquisa()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"Movimento", {New Movimento With {.Ordem = 5, .Sequencia = 15, .Efetivado_Financeiro = True}}},
            {"View_Movimento_Pesquisa", {New View_Movimento_Pesquisa With {.Ordem = 5, .Ordem_Movimento = 5, .Sequencia = 15, .Financeiro_Efetivado = True}}}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub() Call New Classe_Exibir_Sequencias_Efetivadas_Sem_Financeiro({New Erros.Sequencias_Efetivadas_Sem_Financeiro With {.Ordem = 5, .Sequencia = 15}}).Desmarcar_Efetivado_Financeiro_Lista_Sequencias(), Linhas)

        Dim Desmarcada = Servidor.Comandos.FindIndex(Function(C) C.StartsWith("UPDATE [dbo].[View_Movimento_Pesquisa]"))
        Assert.Contains("[Financeiro_Efetivado] = @0", Servidor.Comandos(Desmarcada))
        Assert.Equal(False, Servidor.Valores(Desmarcada)("@0"))
    End Sub

End Class
