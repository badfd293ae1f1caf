Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Parcelas_Testes

    <Fact>
    Public Sub Cheques_Dividem_O_Valor_Com_Os_Centavos_Na_Primeira_E_Numeros_Seguidos()
        Dim Cheques As New Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2(Pagar_Receber.Receber)
        Cheques.Detalhe_Banco.Desabilita_Buscas = True
        Cheques.Detalhe_Banco.Valor_Salvar = 7
        Cheques.Valor = 100D
        Cheques.Quantidade_Parcelas = 3
        Cheques.Tipo_Intervalo = Unidade_Medida_Intervalo.Meses
        Cheques.Intervalo_Parcelas = 1
        Cheques.Data_Inicial = New Date(2026, 1, 31)
        Cheques.Codigo_Cheque = "000098"

        Cheques.Adicionar_Cheque()

        Assert.Equal({33.34D, 33.33D, 33.33D}, Cheques.Lista_Formas_Contas.Select(Function(C) C.Valor).ToArray())
        Assert.Equal({New Date(2026, 1, 31), New Date(2026, 2, 28), New Date(2026, 3, 31)}, Cheques.Lista_Formas_Contas.Select(Function(C) C.Data_Vencimento.Value).ToArray())
        Assert.Equal({"000098", "000099", "000100"}, Cheques.Lista_Formas_Contas.Select(Function(C) C.Cheque_Numero).ToArray())
        Assert.Equal(0D, Cheques.Valor)
    End Sub

    ''' <summary>The cheques of a payment are drawn on the bank account chosen (the payment's cheques panel has no bank box).</summary>
    <Fact>
    Public Sub Cheques_Pagos_Saem_Da_Conta_Bancaria_Escolhida()
        Dim Cheques As Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2 = Nothing
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Cheques = New Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2(Pagar_Receber.Pagar) With {
                    .Valor = 200D, .Quantidade_Parcelas = 2, .Data_Inicial = New Date(2026, 7, 10), .Codigo_Cheque = "000101"}
                Assert.Equal("Conta", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Cheques.Adicionar_Cheque()).Nome_Campo)
                Cheques.Detalhe_Conta_Bancaria.Valor_Chave = "001"
                Cheques.Adicionar_Cheque()
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Contas_Bancarias", {New Contas_Bancarias With {.Ordem = 4, .Codigo = "001", .Ordem_Banco = 7, .Agencia = "1234", .Numero_Conta = "5678"}}}})

        Assert.Equal({"000101", "000102"}, Cheques.Lista_Formas_Contas.Select(Function(C) C.Cheque_Numero).ToArray())
        Assert.Equal({New Date(2026, 7, 10), New Date(2026, 8, 9)}, Cheques.Lista_Formas_Contas.Select(Function(C) C.Data_Vencimento.Value).ToArray())
        Assert.All(Cheques.Lista_Formas_Contas, Sub(C) Assert.Equal({"7", "1234", "5678", "4"}, {CStr(C.Ordem_Banco), C.Agencia, C.Conta, CStr(C.Ordem_Conta_Bancaria)}))
    End Sub

    ''' <summary>
    ''' Cheques past the most allowed, and a cheque with no number, are refused under the names by which the settlement panels
    ''' mark their boxes: the count box of the receipt and payment cheques, cards and installments panels, the number box of
    ''' the receipt cheques panel.
    ''' </summary>
    <Fact>
    Public Sub Cheques_Alem_Do_Maximo_Ou_Sem_Numero_Sao_Recusados_Na_Caixa_Do_Painel()
        Dim Cheques As New Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2(Pagar_Receber.Receber) With {.Cheques_Quantidade_Maxima = 2}
        Cheques.Detalhe_Banco.Desabilita_Buscas = True
        Cheques.Detalhe_Banco.Valor_Salvar = 7
        Cheques.Valor = 90D
        Cheques.Quantidade_Parcelas = 3
        Cheques.Codigo_Cheque = "1"
        Dim Quantidade = Assert.Throws(Of Valor_Fora_Limites)(Sub() Cheques.Adicionar_Cheque()).Campo
        Assert.Empty(Cheques.Lista_Formas_Contas)
        For Each Painel In {"UC_Rec_Cheques_v2", "UC_Pag_Cheques_v2", "UC_Rec_Cartoes_v2", "UC_Rec_Parcelamento"}
            Assert.Contains("""" & Quantidade & """", Campos_Ligados_Testes.Fonte(Painel & ".xaml.vb"))
        Next

        Cheques.Quantidade_Parcelas = 2
        Cheques.Codigo_Cheque = ""
        Dim Numero = Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Cheques.Adicionar_Cheque()).Nome_Campo
        Assert.Contains("ex.Nome_Campo = """ & Numero & """ Then", Campos_Ligados_Testes.Fonte("UC_Rec_Cheques_v2.xaml.vb"))
    End Sub

    <Fact>
    Public Sub Cartao_Vence_Mes_A_Mes_A_Partir_Do_Mes_Seguinte_E_Debito_Em_Uma_Parcela()
        Dim Cartoes As New Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2(Pagar_Receber.Receber)
        Cartoes.Detalhe_Cartao.Desabilita_Buscas = True
        Cartoes.Detalhe_Cartao.Valor_Salvar = 3
        Cartoes.Tipo_Conta = Tipos_Conta.Cart_o_de_Cr_dito
        Cartoes.Valor = 50D
        Cartoes.Quantidade_Parcelas = 2
        Cartoes.Data_Inicial = New Date(2026, 5, 10)
        Cartoes.Adicionar_Cartao()
        Assert.Equal({New Date(2026, 6, 10), New Date(2026, 7, 10)}, Cartoes.Lista_Formas_Contas.Select(Function(C) C.Data_Vencimento.Value).ToArray())

        Cartoes.Tipo_Conta = Tipos_Conta.Cart_o_de_D_bito
        Cartoes.Valor = 30D
        Cartoes.Quantidade_Parcelas = 4
        Cartoes.Adicionar_Cartao()
        Assert.Equal(3, Cartoes.Lista_Formas_Contas.Count)
        Assert.Equal(80D, Cartoes.Total)
    End Sub

    <Fact>
    Public Sub Parcelamento_Segue_O_Prazo_Da_Configuracao_Sem_Passar_Dos_Dias_Maximos()
        Dim Configuracoes As New Classe_Financeiro_Contas_Configuracoes_v2(Pagar_Receber.Receber, Tela_De_Origem.Contas_A_Receber) With {
            .Parcelamento_Prazo = 15, .Parcelamento_Tipo_Parcelamento = Tipos_Conta.Boleto, .Parcelamento_Maxima_Dias = 40}
        Dim Parcelamento As New Classe_Formas_Recebimento_Pagamento_Parcela_v2(Pagar_Receber.Receber) With {.Configuracoes = Configuracoes}
        Parcelamento.Aplica_Valores_Padrao()
        Parcelamento.Valor = 90D
        Parcelamento.Quantidade_Parcelas = 3
        Assert.Throws(Of Valor_Fora_Limites)(Sub() Parcelamento.Adiciona_Parcelamento())

        Parcelamento.Quantidade_Parcelas = 2
        Parcelamento.Adiciona_Parcelamento()
        Assert.Equal({Date.Today.AddDays(15), Date.Today.AddDays(30)}, Parcelamento.Lista_Formas_Contas.Select(Function(P) P.Data_Vencimento.Value).ToArray())
        Assert.All(Parcelamento.Lista_Formas_Contas, Sub(P) Assert.Equal(Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Boleto), P.Tipo))
    End Sub

End Class
