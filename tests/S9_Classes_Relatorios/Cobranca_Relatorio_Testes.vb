Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Cobranca_Relatorio_Testes

    <Fact>
    Public Sub Passo_Concluido_So_Entre_Os_Concluidos_E_Pendente_So_Entre_Os_Pendentes()
        Assert.True(Classe_Cobranca_Relatorio.Na_Situacao(True, Classe_Cobranca_Relatorio.Situacoes.Concluidos))
        Assert.False(Classe_Cobranca_Relatorio.Na_Situacao(True, Classe_Cobranca_Relatorio.Situacoes.Pendentes))
        Assert.True(Classe_Cobranca_Relatorio.Na_Situacao(False, Classe_Cobranca_Relatorio.Situacoes.Pendentes))
        Assert.True(Classe_Cobranca_Relatorio.Na_Situacao(False, Classe_Cobranca_Relatorio.Situacoes.Todos))
    End Sub

    ''' <summary>
    ''' The collection report's step list offers each step of the groups by the name its rows carry (its description); a
    ''' step ticked lists only its rows, and a second choice on the same screen only the rows of that one.
    ''' </summary>
    <Fact>
    Public Sub Passo_Escolhido_Pelo_Nome_Lista_So_As_Suas_Contas()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"Grupos_Passos_Cobranca_Itens", {New Grupos_Passos_Cobranca_Itens With {.Ordem = 1, .Sequencia = 1, .Descricao = "Ligar ao cliente"},
                                              New Grupos_Passos_Cobranca_Itens With {.Ordem = 2, .Sequencia = 2, .Descricao = "Carta de aviso", .Titulo = "Aviso de debito"}}},
            {"View_Financeiro_Cobranca_Passos", {New View_Financeiro_Cobranca_Passos With {.Ordem = 1, .Nome_Cliente = "C1", .Descricao = "A1", .Data_Vencimento = Date.Today, .Passo_Passos_Cobranca = "Carta de aviso"},
                                                 New View_Financeiro_Cobranca_Passos With {.Ordem = 2, .Nome_Cliente = "C2", .Descricao = "B1", .Data_Vencimento = Date.Today, .Passo_Passos_Cobranca = "Ligar ao cliente"}}}}
        Dim Relatorio As Classe_Cobranca_Relatorio = Nothing, Contas As New List(Of String)
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Relatorio = New Classe_Cobranca_Relatorio
                For Each Passo In Relatorio.Passos_Cobranca
                    Passo.Selecionado = True
                    Relatorio.Pesquisar()
                    Contas.Add(String.Join(",", Relatorio.Lista.Select(Function(L) L.Conta)))
                    Passo.Selecionado = False
                Next
            End Sub, Linhas)
        Assert.Equal({"Carta de aviso", "Ligar ao cliente"}, Relatorio.Passos_Cobranca.Select(Function(P) P.Nome))
        Assert.Equal({"A1", "B1"}, Contas)
    End Sub

End Class
