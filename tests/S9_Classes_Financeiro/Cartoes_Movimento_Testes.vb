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

    ''' <summary>
    ''' On one card tab (cards in general) a credit administrator, a debit one, then one with no kind: the last 20,00 in 2
    ''' installments are 2 x 10,00 of the tab's kind, not one debit slip.
    ''' </summary>
    <Fact>
    Public Sub Administradora_Sem_Tipo_Deixa_O_Tipo_Da_Aba()
        Dim Linhas As New Dictionary(Of String, IEnumerable)
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Cartoes As New Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2(Pagar_Receber.Receber)
                Cartoes.Detalhe_Cartao.Desabilita_Buscas = True
                For Each Administradora In {New Administradoras_Cartao With {.Ordem = 1, .Tipo = "6"}, New Administradoras_Cartao With {.Ordem = 2, .Tipo = "7"}, New Administradoras_Cartao With {.Ordem = 3}}
                    Linhas("Administradoras_Cartao") = {Administradora}
                    Cartoes.Detalhe_Cartao.Valor_Salvar = Administradora.Ordem
                    Cartoes.Valor = 20D
                    Cartoes.Quantidade_Parcelas = 2
                    Cartoes.Adicionar_Cartao()
                Next
                Dim Da_Aba = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Cartoes)
                Assert.Equal({"6", "6", "7", Da_Aba, Da_Aba}, Cartoes.Lista_Formas_Contas.Select(Function(C) C.Tipo))
                Assert.Equal({10D, 10D}, Cartoes.Lista_Formas_Contas.Skip(3).Select(Function(C) C.Valor))
            End Sub, Linhas)
    End Sub

End Class
