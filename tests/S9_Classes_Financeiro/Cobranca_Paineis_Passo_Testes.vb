Imports S9_Classes
Imports S9_Classes.Extensoes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Cobranca_Paineis_Passo_Testes

    <Fact>
    Public Sub Desconto_Sem_Valor_Ou_Sem_Validade_E_Recusado_No_Campo_Que_Falta()
        Dim Desconto = New Classe_Cobranca_Manutencao().Detalhe_Desconto
        Assert.Equal("Valor do Desconto", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Desconto.Concede_Desconto(Nothing)).Nome_Campo)
        Desconto.Valor_Desconto = 10D
        Assert.Equal("Data de Validade", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Desconto.Concede_Desconto(Nothing)).Nome_Campo)
    End Sub

    ''' <summary>
    ''' The skip-step panel: without its history the step is not skipped (refused as "Histórico", the box's name); with it the
    ''' account's open step is closed with that history and the step of its group that follows is opened.
    ''' </summary>
    <Fact>
    Public Sub Pular_Passo_Pede_O_Historico_E_Abre_O_Passo_Seguinte()
        Dim Passo As New S9_Classe_Dados.View_Financeiro_Cobranca_Passos With {.Ordem = 2, .Ordem_Conta = 10, .Ordem_Grupo_Item = 5, .Data_Vencimento = Date.Today.AddDays(-20)}
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"View_Financeiro_Cobranca_Passos", {Passo}},
            {"Grupos_Passos_Cobranca_Itens", {New S9_Classe_Dados.Grupos_Passos_Cobranca_Itens With {.Ordem = 6, .Ordem_Grupo = 1, .Sequencia = 2, .Dias_Atraso = 10, .Descricao = "Visitar"}}}}
        Dim Pular As Classe_Cobranca_Manutencao_Pular_Passo = Nothing
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Pular = New Classe_Cobranca_Manutencao With {.Passo_Selecionado = Passo}.Detalhe_Passo_Pular_Passo
                Pular.Preencher_Passos_Cobranca().Wait()
                Assert.Equal("Histórico", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Pular.Pular()).Nome_Campo)
                Pular.Historico = "Cliente viajando"
                Pular.Pular().Wait()
            End Sub, Linhas)
        Assert.Equal({"Visitar"}, Pular.Lista_Passos_Cobranca.Select(Function(I) I.Descricao))
        Assert.Contains("Cliente viajando", Servidor.Atualizada("View_Financeiro_Cobranca_Passos").Values)
        Dim Novo = Servidor.Inserida("View_Financeiro_Cobranca_Passos")
        Assert.Equal(New Object() {10, 6, False, Date.Today.AddDays(-10)}, {Novo("Ordem_Conta"), Novo("Ordem_Grupo_Item"), Novo("Concluido"), Novo("Data_Prevista")})
    End Sub

    <Fact>
    Public Sub Passo_Nao_Se_Prorroga_Para_Antes_De_Hoje()
        Dim Prorrogar = New Classe_Cobranca_Manutencao().Detalhe_Passo_Prorrogar
        Prorrogar.Passo.Historico = "Cliente pediu prazo"
        Prorrogar.Passo.Prorrogado_Para = Date.Today.AddDays(-1)
        Assert.Throws(Of Campo_Incorreto)(Sub() Prorrogar.Passo.Cobrancas.Prorrogar_Data_Prevista_Cobrancas_Passo(Prorrogar.Passo))
    End Sub

End Class
