Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Custodia_Desconto_Testes

    <Fact>
    Public Sub Envio_Ao_Banco_Pede_Banco_Conta_E_Plano_Das_Tarifas_Que_Nao_Passam_Do_Valor()
        Dim Controlador As New Classe_Financeiro_Contas_Manutencao_Custodia_Cheques_v2(Pagar_Receber.Receber, Tela_De_Origem.Custodia) With {.Valor_Total = 500D, .Valor_Taxa_Reais = 12D}
        Assert.Equal("Fornecedor", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Validar_Dados()).Nome_Campo)

        Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        Controlador.Detalhe_Cli_For.Valor_Salvar = 8
        Controlador.Detalhe_Conta_Bancaria.Desabilita_Buscas = True
        Controlador.Detalhe_Conta_Bancaria.Valor_Salvar = 2
        Assert.Equal("Plano 3", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Validar_Dados()).Nome_Campo)

        Controlador.Detalhe_Plano_Contas3_Conta_Pagar.Desabilita_Buscas = True
        Controlador.Detalhe_Plano_Contas3_Conta_Pagar.Valor_Salvar = 31
        Controlador.Validar_Dados()

        Controlador.Valor_Taxa_Reais = 500.01D
        Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Validar_Dados())
    End Sub

    <Fact>
    Public Sub Custodia_E_Desconto_Aceitam_Somente_Contas_Abertas_Ou_Devolvidas()
        Dim Conta = Function(Situacao As Situacao_Conta) CType(New View_Financeiro_Contas_Busca With {.Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao)}, IFinanceiro_Contas)
        Assert.True(Classe_Financeiro_Contas_Manutencao_Desconto_Custodia_v2.Abertas_Ou_Devolvidas({Conta(Situacao_Conta.Em_Aberto), Conta(Situacao_Conta.Devolvido)}))
        Assert.False(Classe_Financeiro_Contas_Manutencao_Desconto_Custodia_v2.Abertas_Ou_Devolvidas({Conta(Situacao_Conta.Em_Aberto), Conta(Situacao_Conta.Aberto_Descontado)}))
    End Sub

    Private Shared Function Cheques_Escolhidos(ParamArray Valores() As Decimal) As List(Of IFinanceiro_Contas)
        Return Valores.Select(Function(V, I) CType(New View_Financeiro_Contas_Busca With {.Ordem = I + 1, .Valor_Total = V}, IFinanceiro_Contas)).ToList()
    End Function

    <Fact>
    Public Sub Custodia_Dos_Cheques_Escolhidos_Limita_A_Tarifa_Ao_Valor_Deles()
        Dim Controlador As New Classe_Financeiro_Contas_Manutencao_Custodia_Cheques_v2(Pagar_Receber.Receber, Tela_De_Origem.Custodia) With {.Valor_Total = 1000D, .Valor_Taxa_Reais = 150D}
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        Controlador.Detalhe_Cli_For.Valor_Salvar = 8
        Controlador.Detalhe_Conta_Bancaria.Desabilita_Buscas = True
        Controlador.Detalhe_Conta_Bancaria.Valor_Salvar = 2
        Controlador.Detalhe_Plano_Contas3_Conta_Pagar.Desabilita_Buscas = True
        Controlador.Detalhe_Plano_Contas3_Conta_Pagar.Valor_Salvar = 31
        Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Custodiar_Cheques_Selecionados(Cheques_Escolhidos(60D, 40D)).GetAwaiter().GetResult())
        Assert.Equal(100D, Controlador.Valor_Total)
    End Sub

    ''' <summary>
    ''' The second batch sent in custody on the screen starts as a new custody: its fee payable takes the custody's own
    ''' description and today's date, not the history and date typed for the batch before.
    ''' </summary>
    <Fact>
    Public Sub Segundo_Lote_Da_Custodia_Nao_Leva_O_Historico_Do_Anterior()
        Dim Cheques As New List(Of Financeiro_Contas) From {New Financeiro_Contas With {.Ordem = 90, .Ordem_Filial = 3, .Valor_Total = 400D}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Custodia As New Classe_Financeiro_Contas_Manutencao_Custodia_Cheques_v2(Pagar_Receber.Receber, Tela_De_Origem.Custodia) With {
                    .Valor_Taxa_Reais = 2.5D, .Descricao_Historico = "Custodia lote 1", .Data_Quitacao = #3/2/2026#}
                For Each Detalhe As S9_Utilitarios_Dados.Detalhes_Sub_Tabela In {Custodia.Detalhe_Cli_For, Custodia.Detalhe_Conta_Bancaria, Custodia.Detalhe_Plano_Contas3_Conta_Pagar}
                    Detalhe.Desabilita_Buscas = True
                    Detalhe.Valor_Salvar = 1
                Next
                Assert.True(Custodia.Custodiar_Cheques_Selecionados(Cheques).Result)
                Assert.True(Custodia.Custodiar_Cheques_Selecionados(Cheques).Result)
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Financeiro_Contas", Cheques}})
        Dim Tarifas = Servidor.Valores.Where(Function(V, I) Servidor.Comandos(I).StartsWith("INSERT [dbo].[Financeiro_Contas](")).ToList()
        Assert.Equal({"Custodia lote 1", "Tarifa de custódia de cheques"}, Tarifas.Select(Function(T) CStr(T("Descricao"))))
        Assert.Equal({#3/2/2026#, Date.Today}, Tarifas.Select(Function(T) CDate(T("Data_Emissao"))))
    End Sub

    <Fact>
    Public Sub Desconto_Das_Contas_Escolhidas_Vai_Ao_Banco_E_Nao_Ao_Recebimento()
        Dim Controlador As New Classe_Financeiro_Contas_Manutencao_Desconto_Cheques_Duplicatas_v2(Pagar_Receber.Receber, Tela_De_Origem.Custodia)
        Assert.Equal("Fornecedor", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Receber(Cheques_Escolhidos(80D), True)).Nome_Campo)
    End Sub

    ''' <summary>
    ''' The bank's charge on a discount is taken off what it pays (the settlement's discount, paid into the bank account)
    ''' and not owed again as a payable; the custody's charge, paid by no one, is.
    ''' </summary>
    <Fact>
    Public Sub Tarifa_Do_Desconto_Sai_Do_Que_O_Banco_Paga_Uma_Vez_So()
        Dim Desconto As New Classe_Financeiro_Contas_Manutencao_Desconto_Cheques_Duplicatas_v2(Pagar_Receber.Receber, Tela_De_Origem.Contas_A_Receber) With {.Valor_Taxa_Reais = 25D}
        Dim Faturas As New List(Of Financeiro_Contas) From {New Financeiro_Contas With {.Ordem = 1, .Ordem_Cli_For = 7, .Valor_Total = 400D},
                                                            New Financeiro_Contas With {.Ordem = 2, .Ordem_Cli_For = 7, .Valor_Total = 100D}}
        Desconto.Preparar_Recebimento(Faturas)
        For Each Detalhe As S9_Utilitarios_Dados.Detalhes_Sub_Tabela In {Desconto.Detalhe_Cli_For, Desconto.Detalhe_Conta_Bancaria, Desconto.Formas_Recebimento_Pagamento.Detalhe_Conta_Bancaria}
            Detalhe.Desabilita_Buscas = True
            Detalhe.Valor_Salvar = 1
        Next
        Dim Pago = Desconto.Formas_Recebimento_Pagamento
        Pago.Linha.Conta_Bancaria_Valor = Pago.Total_Geral
        Pago.Confirmar_Recebimento(True)

        Assert.Equal(475D, Classe_Financeiro_Contas_Manutencao_v2.Lancamento_Bancario(Pago, 1, 1, #5/4/2026#, "Desconto", Tela_De_Origem.Contas_A_Receber).Valor)
        Assert.Null(Desconto.Enviar_Contas(Faturas, Situacao_Conta.DESCONTADO, #5/4/2026#, "Tarifa", True))
        Assert.All(Faturas, Sub(F) Assert.Equal({Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.DESCONTADO), "1"}, {F.Situacao, F.Ordem_Fornecedor_Custodia_Desconto.ToString()}))
        Assert.Equal(25D, Desconto.Enviar_Contas(Faturas, Situacao_Conta.EM_CUSTODIA, #5/4/2026#, "Tarifa", False).Valor_Total)
    End Sub

    ''' <summary>A second discount on the screen is settled with its own titles only, less its own charges.</summary>
    <Fact>
    Public Sub Segundo_Desconto_Leva_So_Os_Seus_Titulos()
        Dim Desconto As New Classe_Financeiro_Contas_Manutencao_Desconto_Cheques_Duplicatas_v2(Pagar_Receber.Receber, Tela_De_Origem.Contas_A_Receber) With {.Valor_Taxa_Reais = 10D}
        Desconto.Preparar_Recebimento(Cheques_Escolhidos(400D, 100D))
        Desconto.Formas_Recebimento_Pagamento.Linha.Conta_Bancaria_Valor = Desconto.Formas_Recebimento_Pagamento.Total_Geral

        Desconto.Valor_Taxa_Reais = 4D
        Desconto.Preparar_Recebimento(Cheques_Escolhidos(200D))
        Dim Pago = Desconto.Formas_Recebimento_Pagamento
        Assert.Equal({200D}, Pago.Lista_Informacoes_Contas.Select(Function(C) C.Valor_Conta))
        Assert.Equal({196D, 0D}, {Pago.Total_Geral, Pago.Linha.Conta_Bancaria_Valor})
    End Sub

End Class
