Imports System.Collections.ObjectModel
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Financeiro_Formas_Alteracao_Testes

    <Fact>
    Public Sub Mudar_Uma_Forma_De_Pagamento_Marca_A_Alteracao()
        Dim Controlador As New Classe_Formas_Recebimento_Pagamento_v2(Pagar_Receber.Receber, Tela_De_Origem.Contas_A_Receber, 0, 0, 0,
                                                                      New ObservableCollection(Of Informacoes_Contas_Recebimento_Pagamento))
        Controlador.Insere_Conta_Forma_Pagamento(New IFinanceiro_Contas() {New Financeiro_Contas With {.Ordem = 1, .Valor_Total = 50D, .Data_Vencimento = Date.Today}})
        Assert.False(Controlador.Ocorreu_Alteracao)

        Controlador.Linha.Dinheiro_Valor = 50D
        Assert.True(Controlador.Ocorreu_Alteracao)
    End Sub

End Class
