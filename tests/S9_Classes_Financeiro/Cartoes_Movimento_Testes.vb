Imports System.Collections.ObjectModel
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Cartoes_Movimento_Testes

    <Fact>
    Public Sub Parcela_De_Cartao_Do_Movimento_Precisa_Do_Cartao_E_De_Valor()
        Dim Controlador As New Classe_Formas_Recebimento_Pagamento_v2(Pagar_Receber.Receber, Tela_De_Origem.Contas_A_Receber, 0, 0, 0,
                                                                      New ObservableCollection(Of Informacoes_Contas_Recebimento_Pagamento))
        Controlador.Verificar_Forma_Pagamento_Cartao()

        Dim Parcela As New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {.Valor = 30D}
        Controlador.Controlador_Cartoes.Lista_Formas_Contas.Add(Parcela)
        Assert.Equal("Cartão", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Verificar_Forma_Pagamento_Cartao()).Nome_Campo)

        Parcela.Ordem_Administradora_Cartao = 4
        Controlador.Verificar_Forma_Pagamento_Cartao()
        Parcela.Valor = 0D
        Assert.Equal("Valor", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Verificar_Forma_Pagamento_Cartao()).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Pagamento_So_Passa_Quando_Cobre_O_Que_Falta()
        Dim Conta As New Informacoes_Contas_Recebimento_Pagamento With {.Valor_Conta = 80D, .Data_Vencimento = Date.Today, .Ordem_Cli_For = 1}
        Dim Controlador As New Classe_Formas_Recebimento_Pagamento_v2(Pagar_Receber.Pagar, Tela_De_Origem.Contas_A_Pagar, 0, 0, 0,
                                                                      New ObservableCollection(Of Informacoes_Contas_Recebimento_Pagamento) From {Conta})
        Assert.Equal("Valor", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Validar_Dados()).Nome_Campo)
        Controlador.Linha.Dinheiro_Valor = 80D
        Controlador.Validar_Dados()
    End Sub

End Class
