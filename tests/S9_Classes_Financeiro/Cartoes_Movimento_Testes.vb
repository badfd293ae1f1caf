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

    ''' <summary>The slips take the kind of the card chosen: a debit card where debit is not allowed is refused.</summary>
    <Fact>
    Public Sub Cartao_Escolhido_Da_Seu_Tipo_Aos_Lancamentos()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Cartoes As New Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2(Pagar_Receber.Receber) With {.Permite_Cartao_Debito = False, .Valor = 30D}
                Cartoes.Detalhe_Cartao.Desabilita_Buscas = True
                Cartoes.Detalhe_Cartao.Valor_Salvar = 3
                Assert.Equal(Tipos_Conta.Cart_o_de_D_bito, Cartoes.Tipo_Conta)
                Assert.Throws(Of Campo_Incorreto)(Sub() Cartoes.Adicionar_Cartao())
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Administradoras_Cartao", {New Administradoras_Cartao With {.Ordem = 3, .Tipo = "7"}}}})
    End Sub

End Class
