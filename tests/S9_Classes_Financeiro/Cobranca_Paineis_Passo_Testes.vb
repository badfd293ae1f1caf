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

    <Fact>
    Public Sub Passo_Nao_Se_Prorroga_Para_Antes_De_Hoje()
        Dim Prorrogar = New Classe_Cobranca_Manutencao().Detalhe_Passo_Prorrogar
        Prorrogar.Passo.Historico = "Cliente pediu prazo"
        Prorrogar.Passo.Prorrogado_Para = Date.Today.AddDays(-1)
        Assert.Throws(Of Campo_Incorreto)(Sub() Prorrogar.Passo.Cobrancas.Prorrogar_Data_Prevista_Cobrancas_Passo(Prorrogar.Passo))
    End Sub

End Class
