Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Manutencao_Fiscal_Testes

    <Fact>
    Public Sub Manutencao_Fiscal_Nao_Recebe_As_Contas_Escolhidas_Sem_Valor_Recebido()
        Dim Controlador As New Classe_Financeiro_Contas_Manutencao_v2_Fiscal(Pagar_Receber.Receber, Tela_De_Origem.Manutencao_Contas)
        Dim Contas As New List(Of IFinanceiro_Contas) From {New View_Financeiro_Contas_Busca With {.Ordem = 1, .Valor_Total = 80D}}
        Assert.Equal("Valor", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Receber(Contas, True)).Nome_Campo)
    End Sub

End Class
