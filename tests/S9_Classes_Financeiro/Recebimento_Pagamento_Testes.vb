Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Recebimento_Pagamento_Testes

    Private Shared Function Conta(Valor As Decimal, Vencimento As Date, Optional Retencao As Decimal = 0) As Informacoes_Contas_Recebimento_Pagamento
        Return New Informacoes_Contas_Recebimento_Pagamento With {.Valor_Conta = Valor, .Valor_Retencao = Retencao, .Data_Vencimento = Vencimento, .Ordem_Cli_For = 1}
    End Function

    Private Shared Function Recebimento(ParamArray Contas As Informacoes_Contas_Recebimento_Pagamento()) As Classe_Formas_Recebimento_Pagamento_v2
        Return New Classe_Formas_Recebimento_Pagamento_v2(Pagar_Receber.Receber, Tela_De_Origem.Contas_A_Receber, 0, 0, 0,
                                                          New ObservableCollection(Of Informacoes_Contas_Recebimento_Pagamento)(Contas))
    End Function

    <Fact>
    Public Sub Total_Faltante_E_Troco_Seguem_O_Que_Foi_Pago()
        ' 100 + 50 less 10 withheld, 5 of interest and 3 of discount: 142 to receive.
        Dim Controlador = Recebimento(Conta(100D, Date.Today), Conta(50D, Date.Today, 10D))
        Controlador.Juros = 5D
        Controlador.Desconto = 3D
        Assert.Equal(142D, Controlador.Total_Geral)

        Controlador.Linha.Dinheiro_Valor = 100D
        Assert.Equal(42D, Controlador.Valor_Faltante)
        Assert.Equal(0D, Controlador.Troco)

        Controlador.Adiciona_Lista_Cheque_Cliente({New Financeiro_Contas With {.Valor_Total = 50D}})
        Assert.Equal(0D, Controlador.Valor_Faltante)
        Assert.Equal(8D, Controlador.Troco)
    End Sub

    <Fact>
    Public Sub Receber_Hoje_Cobra_Juros_E_Multa_Da_Filial_So_Com_Calculo_Automatico()
        Dim Anterior = Ambiente.Filial_Atual.Instancia
        Try
            Ambiente.Filial_Atual.Instancia = New Filiais With {.Financeiro_Carencia = 2, .Financeiro_Juros = 0.5D, .Financeiro_Multa = 2D}
            ' 10 days late: 5 % of interest and 2 % of fine on 200; the one still to fall due has none.
            Dim Controlador = Recebimento(Conta(200D, Date.Today.AddDays(-10)), Conta(300D, Date.Today.AddDays(5)))

            Controlador.Recebimento_Hoje()
            Assert.Equal(10D, Controlador.Juros_Calculado)
            Assert.Equal(4D, Controlador.Multa_Calculado)
            Assert.Equal(0D, Controlador.Juros)

            Controlador.Configuracoes.Calcular_Desconto_Juros_Multa_Automaticamente = True
            Controlador.Recebimento_Hoje()
            Assert.Equal(514D, Controlador.Total_Geral)

            Controlador.Recebimento_No_Vencimento()
            Assert.Equal(500D, Controlador.Total_Geral)
        Finally
            Ambiente.Filial_Atual.Instancia = Anterior
        End Try
    End Sub

    <Fact>
    Public Sub Juros_Acima_Do_Limite_Da_Tela_E_Recusado()
        Dim Controlador = Recebimento(Conta(1000D, Date.Today))
        Controlador.Configuracoes.Limite_Percentual_Juros = 2D
        Controlador.Juros = 20D
        Controlador.Valida_Juros_Acima_Limite()

        Controlador.Juros = 20.01D
        Assert.Throws(Of Valor_Fora_Limites)(Sub() Controlador.Valida_Juros_Acima_Limite())
    End Sub

    <Fact>
    Public Sub Recebimento_Parcial_So_Onde_A_Tela_Permite()
        Dim Controlador = Recebimento(Conta(100D, Date.Today))
        Controlador.Linha.Credito_Valor = 60D
        Controlador.Configuracoes.Permite_Recebimento_Parcial = False
        Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Confirmar_Recebimento(True))

        Controlador.Configuracoes.Permite_Recebimento_Parcial = True
        Controlador.Confirmar_Recebimento(True)
        Assert.Equal(100D, Controlador.Linha.Valor_Total)
    End Sub

    <Fact>
    Public Sub Juros_Digitado_E_Rateado_Pelo_Valor_E_O_Pago_Quita_Pela_Ordem_De_Vencimento()
        Dim Vence_Depois = Conta(50D, Date.Today.AddDays(5))
        Dim Vencida = Conta(100D, Date.Today.AddDays(-10))
        Dim Controlador = Recebimento(Vence_Depois, Vencida)
        Controlador.Juros = 3D
        Controlador.Permite_Rateio_Juros = True
        Controlador.Linha.Dinheiro_Valor = 120D

        Controlador.Ratear_Valores()

        Assert.Equal(2D, Vencida.Valor_Juros)
        Assert.Equal(1D, Vence_Depois.Valor_Juros)
        Assert.Equal(102D, Vencida.Valor_Recebido)
        Assert.Equal(18D, Vence_Depois.Valor_Recebido)
        Assert.Equal(33D, Vence_Depois.Valor_Restante)
    End Sub

    <Fact>
    Public Sub Pagamento_Da_Baixa_Com_Cheques_De_Clientes_E_Deposito_Nao_Identificado_Nao_Os_Oferece_De_Novo()
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Pagamento As New Classe_Formas_Recebimento_Pagamento_v2(Pagar_Receber.Pagar, Tela_De_Origem.Contas_A_Pagar)
        Dim Repassado As New Financeiro_Contas With {.Ordem = 7, .Valor_Total = 80D, .Situacao = Aberto}
        Dim Outro As New Financeiro_Contas With {.Ordem = 8, .Valor_Total = 50D, .Situacao = Aberto}
        Dim Deposito As New Financeiro_Contas_Bancarias_Lancamentos With {.Ordem = 3, .Valor = 20D}
        Pagamento.Adiciona_Lista_Cheque_Cliente({Repassado})
        Pagamento.Adiciona_Lista_Lancamento({New View_Financeiro_Contas_Bancarias_Lancamentos With {.Ordem = 3, .Valor = 20D}})

        Classe_Financeiro_Contas_Manutencao_v2.Repassar_Cheques_E_Lancamentos(Pagamento, {Repassado, Outro}.AsQueryable(), {Deposito}.AsQueryable(), 12, 5, #5/4/2026#)

        Assert.Equal(Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada), Repassado.Situacao)
        Assert.Equal(80D, Repassado.Valor_Pago)
        Assert.Equal(12, Repassado.Ordem_Formas_Recebimento_Pagamento)
        Assert.Equal(Aberto, Outro.Situacao)
        Assert.Equal(5, Deposito.Ordem_Cli_For)
        Assert.Equal(12, Deposito.Ordem_Formas_Recebimento_Pagamento)
    End Sub

    <Fact>
    Public Sub Parcelas_E_Cheque_Da_Venda_Viram_Contas_Abertas_Do_Movimento_Sem_Duplicar_Ao_Regravar()
        Dim Codigo As Func(Of [Enum], String) = Function(E) Classe_Financeiro_Contas_Filtros_v2.Codigo(E)
        Dim Venda As New Classe_Formas_Recebimento_Pagamento_v2(Pagar_Receber.Receber, Tela_De_Origem.Movimento, 5, 2)
        Venda.Linha.Ordem = 9
        Venda.Linha.Dinheiro_Valor = 20D
        Venda.Controlador_Parcelamento.Lista_Formas_Contas.Add(New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {.Tipo = Codigo(Tipos_Conta.Carne), .Valor = 50D, .Data_Vencimento = #6/10/2026#})
        Venda.Controlador_Parcelamento.Lista_Formas_Contas.Add(New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {.Tipo = Codigo(Tipos_Conta.Carne), .Valor = 50D, .Data_Vencimento = #7/10/2026#})
        Venda.Controlador_Cheques.Lista_Formas_Contas.Add(New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {.Tipo = Codigo(Tipos_Conta.Cheque_Pre), .Valor = 80D, .Data_Vencimento = #6/20/2026#, .Cheque_Numero = "123"})
        Dim Movimento As New Movimento With {.Ordem = 1, .Ordem_Cli_For = 5, .Ordem_Filial = 2, .Ordem_Vendedor1 = 4}
        Dim Contas As New List(Of Financeiro_Contas) From {New Financeiro_Contas With {.Ordem = 1, .Ordem_Pai = 1}}
        Dim Gravar As Action = Sub()
                                   For Each Nova In Contas.Where(Function(C) C.Ordem = 0)
                                       Nova.Ordem = Contas.Max(Function(C) C.Ordem) + 1
                                   Next
                               End Sub

        Classe_Formas_Recebimento_Pagamento_v2.Gerar_Contas_Movimento(Venda, Movimento, 3, Contas, Gravar)
        Classe_Formas_Recebimento_Pagamento_v2.Gerar_Contas_Movimento(Venda, Movimento, 3, Contas, Gravar)

        Dim Da_Venda = Contas.Where(Function(C) C.Ordem_Pai = Movimento.Ordem_Financeiro).ToList()
        Assert.Equal(4, Contas.Count)
        Assert.Equal(3, Da_Venda.Count)
        Assert.Equal(Da_Venda(0).Ordem, Movimento.Ordem_Financeiro)
        Assert.All(Da_Venda, Sub(C) Assert.True(C.Situacao = Codigo(Situacao_Conta.Em_Aberto) AndAlso C.Pagar_Receber = Codigo(Pagar_Receber.Receber) AndAlso
                                                C.Ordem_Cli_For = 5 AndAlso C.Ordem_Filial = 2 AndAlso C.Ordem_Vendedor1 = 4 AndAlso C.Ordem_Formas_Recebimento_Pagamento_Origem = 9))
        Assert.Equal({Codigo(Tipos_Conta.Cheque_Pre), Codigo(Tipos_Conta.Carne), Codigo(Tipos_Conta.Carne)}, Da_Venda.Select(Function(C) C.Tipo))
        Assert.Equal({80D, 50D, 50D}, Da_Venda.Select(Function(C) C.Valor_Total))
        Assert.Equal({#6/20/2026#, #6/10/2026#, #7/10/2026#}, Da_Venda.Select(Function(C) C.Data_Vencimento.Value))
    End Sub

    <Fact>
    Public Sub Baixa_Que_Gerou_Conta_Paga_Do_Cartao_Pode_Ser_Desfeita_Enquanto_Nada_Foi_Baixado_Depois()
        Dim Conta_Paga = New Classe_Formas_Recebimento_Pagamento_Conta_Paga_Cartao With {.Valor = 50D, .Descricao = "Fatura", .Validou_Dados = True}.
            Gerar_Conta(1, 1, #5/4/2026#, Tela_De_Origem.Contas_A_Pagar)
        Dim Cheque As New Financeiro_Contas With {.Valor_Total = 80D, .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)}
        Assert.False(Classe_Financeiro_Contas_Lancamento_v2.Baixadas_Desde({Conta_Paga, Cheque}))

        ' The cheque made by it was settled by a later settlement.
        Cheque.Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada)
        Cheque.Valor_Pago = 80D
        Cheque.Ordem_Formas_Recebimento_Pagamento = 9
        Assert.True(Classe_Financeiro_Contas_Lancamento_v2.Baixadas_Desde({Conta_Paga, Cheque}))
    End Sub

    Private Shared Function Credito(Ordem As Integer, Valor As Decimal, Tipo As Pagar_Receber) As Financeiro_Contas
        Return New Financeiro_Contas With {.Ordem = Ordem, .Valor_Total = Valor, .Pagar_Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo), .Data_Emissao = #1/1/2026#,
                                           .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)}
    End Function

    ''' <summary>
    ''' The credit a receipt uses leaves the customer's credit (payables) one entry per account touched; a payment's leaves
    ''' the company's credit with the supplier (receivables).
    ''' </summary>
    <Fact>
    Public Sub Credito_Usado_Na_Baixa_Sai_Do_Credito_Do_Cliente_Ou_Da_Empresa_No_Pagamento()
        Dim Antigo = Credito(4, 20D, Pagar_Receber.Pagar), Novo = Credito(6, 100D, Pagar_Receber.Pagar), Da_Empresa = Credito(8, 50D, Pagar_Receber.Receber)
        Dim Contas = {Antigo, Novo, Da_Empresa}.AsQueryable()
        Dim Entradas = {4, 6, 8}.Select(Function(O) New View_Financeiro_Credito With {.Ordem_Cli_For = 5, .Ordem_Financeiro_Contas = O}).AsQueryable()
        Dim Recebimento_Com_Credito = Recebimento(Conta(30D, Date.Today))
        Recebimento_Com_Credito.Linha.Credito_Valor = 30D

        Dim Usados = Classe_Financeiro_Contas_Manutencao_v2.Retirar_Credito_Usado(Recebimento_Com_Credito, Contas, Entradas, 5, 1, #5/4/2026#, "Baixa")

        Assert.Equal({4, 6}, Usados.Select(Function(E) E.Ordem_Financeiro_Contas))
        Assert.Equal({20D, 10D}, Usados.Select(Function(E) E.Valor))
        Assert.All(Usados, Sub(E) Assert.Equal(CInt(Credito_Fornecedor_Acao_Valor_Movimentado.Retirada_Empresa_Para_Cliente).ToString(), E.Acao))
        Assert.Equal(0D, Da_Empresa.Valor_Pago)

        Dim Pagamento As New Classe_Formas_Recebimento_Pagamento_v2(Pagar_Receber.Pagar, Tela_De_Origem.Contas_A_Pagar)
        Pagamento.Linha.Credito_Valor = 15D
        Assert.Equal(8, Assert.Single(Classe_Financeiro_Contas_Manutencao_v2.Retirar_Credito_Usado(Pagamento, Contas, Entradas, 5, 1, #5/4/2026#, "Baixa")).Ordem_Financeiro_Contas)
        Assert.Equal(15D, Da_Empresa.Valor_Pago)
    End Sub

    ''' <summary>
    ''' The change kept as credit leaves the cash: in a receipt it becomes the customer's credit (a payable), in a payment
    ''' the mirror, the supplier's debt (a receivable).
    ''' </summary>
    <Theory>
    <InlineData(Pagar_Receber.Receber, Pagar_Receber.Pagar)>
    <InlineData(Pagar_Receber.Pagar, Pagar_Receber.Receber)>
    Public Sub Troco_Transformado_Em_Credito_Vira_Credito_Do_Cliente_E_Nao_Sai_Do_Caixa(Tipo As Pagar_Receber, Tipo_Credito As Pagar_Receber)
        Dim Com_Troco As New Classe_Formas_Recebimento_Pagamento_v2(Tipo, If(Tipo = Pagar_Receber.Pagar, Tela_De_Origem.Contas_A_Pagar, Tela_De_Origem.Contas_A_Receber), 0, 0, 0,
                                                                     New ObservableCollection(Of Informacoes_Contas_Recebimento_Pagamento)({Conta(90D, Date.Today)}))
        Com_Troco.Linha.Dinheiro_Valor = 100D
        Com_Troco.Confirmar_Recebimento(False)
        Assert.Null(Classe_Financeiro_Contas_Manutencao_v2.Troco_Em_Credito(Com_Troco, 5, 1, #5/4/2026#, "Baixa"))
        Assert.Equal(10D, Com_Troco.Linha.Troco)

        Com_Troco.Transforma_Troco_Em_Credito = True
        Dim Credito = Classe_Financeiro_Contas_Manutencao_v2.Troco_Em_Credito(Com_Troco, 5, 1, #5/4/2026#, "Baixa")

        Assert.Equal(10D, Credito.Valor_Total)
        Assert.Equal(Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo_Credito), Credito.Pagar_Receber)
        Assert.Equal(5, Credito.Ordem_Cli_For)
        Assert.Equal(0D, Com_Troco.Linha.Troco)
    End Sub

    ''' <summary>
    ''' Undoing a settlement reverses what it wrote besides its accounts: the credit it used goes back to its account, its
    ''' credit, tab and bank entries go, the unidentified entry it took in is unidentified again; not once its tab entry was paid.
    ''' </summary>
    <Fact>
    Public Sub Desfazer_Baixa_Devolve_Credito_E_Apaga_Lancamentos_Caderno_E_Bancario()
        Dim Retirada = CInt(Credito_Fornecedor_Acao_Valor_Movimentado.Retirada_Empresa_Para_Cliente).ToString()
        Dim Usado = Credito(4, 50D, Pagar_Receber.Pagar)
        Usado.Valor_Pago = 50D
        Usado.Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada)
        Dim Creditos As New List(Of View_Financeiro_Credito) From {
            New View_Financeiro_Credito With {.Ordem_Financeiro_Contas = 4, .Valor = 30D, .Acao = Retirada, .Ordem_Formas_Recebimento_Pagamento_Origem = 9},
            New View_Financeiro_Credito With {.Ordem_Financeiro_Contas = 7, .Valor = 5D, .Acao = "1", .Ordem_Formas_Recebimento_Pagamento_Origem = 9},
            New View_Financeiro_Credito With {.Ordem_Financeiro_Contas = 4, .Valor = 20D, .Acao = Retirada, .Ordem_Formas_Recebimento_Pagamento_Origem = 3}}
        Dim Cadernos As New List(Of View_Financeiro_Contas_Busca_Conta_Caderno) From {New View_Financeiro_Contas_Busca_Conta_Caderno With {.Valor_Base = 10D, .Ordem_Formas_Recebimento_Pagamento_Origem = 9}}
        Dim Feito As New Financeiro_Contas_Bancarias_Lancamentos With {.Valor = 40D, .Ordem_Formas_Recebimento_Pagamento_Origem = 9}
        Dim Tomado As New Financeiro_Contas_Bancarias_Lancamentos With {.Valor = 15D, .Ordem_Cli_For = 5, .Ordem_Formas_Recebimento_Pagamento = 9}
        Dim Bancarios As New List(Of Financeiro_Contas_Bancarias_Lancamentos) From {Feito, Tomado}

        Cadernos(0).Valor_Pago = 10D
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Formas_Recebimento_Pagamento_v2.Desfazer_Lancamentos(9, {Usado}.AsQueryable(), Creditos, Cadernos, Bancarios))
        Cadernos(0).Valor_Pago = 0D
        Classe_Formas_Recebimento_Pagamento_v2.Desfazer_Lancamentos(9, {Usado}.AsQueryable(), Creditos, Cadernos, Bancarios)

        Assert.Equal(20D, Usado.Valor_Pago)
        Assert.Equal(Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto), Usado.Situacao)
        Assert.Equal(3, Assert.Single(Creditos).Ordem_Formas_Recebimento_Pagamento_Origem)
        Assert.Empty(Cadernos)
        Assert.Same(Tomado, Assert.Single(Bancarios))
        Assert.Equal(0, Tomado.Ordem_Cli_For)
    End Sub

    ''' <summary>
    ''' The goods given back in a simple exchange pay as money does; what they are worth above the sale is the customer's
    ''' credit under the exchange's account, not change.
    ''' </summary>
    <Fact>
    Public Sub Produtos_Trocados_Acima_Da_Venda_Viram_Credito_Do_Cliente()
        Dim Venda = Recebimento(Conta(100D, Date.Today))
        Venda.Valor_Produtos_Trocados = 60D
        Assert.Equal(40D, Venda.Valor_Faltante)
        Assert.Null(Classe_Financeiro_Contas_Manutencao_v2.Credito_Da_Troca(Venda, 5, 1, #5/4/2026#, "Troca"))

        Venda.Valor_Produtos_Trocados = 130D
        Venda.Linha.Dinheiro_Valor = 10D
        Venda.Ordem_Plano_Contas3_Troca = 8
        Assert.Equal(30D, Venda.Credito_Troca)
        Assert.Equal(10D, Venda.Troco)
        Dim Credito = Classe_Financeiro_Contas_Manutencao_v2.Credito_Da_Troca(Venda, 5, 1, #5/4/2026#, "Troca")
        Assert.Equal(30D, Credito.Valor_Total)
        Assert.Equal(8, Credito.Ordem_Plano_Contas3)
        Assert.Equal(Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Pagar), Credito.Pagar_Receber)
    End Sub

    ''' <summary>
    ''' The tab and bank amounts become entries: in a receipt a purchase on the customer's tab and a bank credit, in a
    ''' payment the mirror, a return the company owes the supplier and a bank debit.
    ''' </summary>
    <Theory>
    <InlineData(Pagar_Receber.Receber, "S", Credito_Debito.Credito)>
    <InlineData(Pagar_Receber.Pagar, "E", Credito_Debito.Debito)>
    Public Sub Valores_Em_Conta_Caderno_E_Conta_Bancaria_Viram_Lancamentos(Tipo As Pagar_Receber, Operacao_Caderno As String, Bancario_Credito_Debito As Credito_Debito)
        Dim Controlador As New Classe_Formas_Recebimento_Pagamento_v2(Tipo, If(Tipo = Pagar_Receber.Pagar, Tela_De_Origem.Contas_A_Pagar, Tela_De_Origem.Contas_A_Receber), 0, 0, 0,
                                                                       New ObservableCollection(Of Informacoes_Contas_Recebimento_Pagamento)({Conta(100D, Date.Today)}))
        Controlador.Linha.Conta_Caderno_Valor = 60D
        Controlador.Linha.Conta_Bancaria_Valor = 40D
        Assert.Equal("Conta Bancária", Assert.Throws(Of Campo_Obrigatorio_Branco)(
            Sub() Classe_Financeiro_Contas_Manutencao_v2.Lancamento_Bancario(Controlador, 5, 1, #5/4/2026#, "Baixa", Tela_De_Origem.Contas_A_Receber)).Nome_Campo)

        Dim Caderno = Classe_Financeiro_Contas_Manutencao_v2.Lancamento_Conta_Caderno(Controlador, 5, 1, #5/4/2026#, "Baixa")
        Controlador.Detalhe_Conta_Bancaria.Valor_Salvar = 3
        Dim Bancario = Classe_Financeiro_Contas_Manutencao_v2.Lancamento_Bancario(Controlador, 5, 1, #5/4/2026#, "Baixa", Tela_De_Origem.Contas_A_Receber)

        Assert.Equal(60D, Caderno.Valor_Base)
        Assert.Equal(5, Caderno.Ordem_Cli_For)
        Assert.Equal(Operacao_Caderno, Caderno.Tipo_Operacao)
        Assert.Equal(40D, Bancario.Valor)
        Assert.Equal(3, Bancario.Ordem_Conta_Bancaria)
        Assert.Equal(Classe_Financeiro_Contas_Filtros_v2.Codigo(Bancario_Credito_Debito), Bancario.Credito_Debito)
    End Sub

    ''' <summary>
    ''' A sale put on the tab account makes the tab entry of the sale, with its sellers and number, as the tab accounts
    ''' report filters and shows it.
    ''' </summary>
    <Fact>
    Public Sub Venda_Na_Conta_Caderno_Lanca_Com_Os_Vendedores_E_A_Sequencia_Da_Venda()
        Dim Venda As New Movimento With {.Ordem = 5, .Sequencia = 5, .Ordem_Cli_For = 9, .Ordem_Filial = 1, .Ordem_Vendedor1 = 2, .Ordem_Vendedor2 = 3}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Formas As New Classe_Formas_Recebimento_Pagamento_v2(Pagar_Receber.Receber, Tela_De_Origem.Movimento, 9, 1)
                Formas.Linha.Ordem_Movimento = 5
                Formas.Linha.Conta_Caderno_Valor = 150D
                Formas.Gravar_Linha()
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Movimento", {Venda}}})
        Dim Caderno = Servidor.Inserida("View_Financeiro_Contas_Busca_Conta_Caderno")
        Assert.Equal({CObj(2), 3, 5, "5"}, {Caderno("Ordem_Vendedor1"), Caderno("Ordem_Vendedor2"), Caderno("Ordem_Movimento"), Caderno("Codigo_Sequencia")})
    End Sub

    ''' <summary>
    ''' A partial settlement's new account of the rest falls due on the date typed on the partial panel, with the
    ''' description typed there; the panel refuses a blank due date under its "Vencimento". The settlement is written for what
    ''' came in, so the cash register report counts the rest, open in the new account, as no other form.
    ''' </summary>
    <Fact>
    Public Sub Baixa_Parcial_Gera_A_Nova_Conta_Com_O_Vencimento_E_A_Descricao_Do_Painel()
        Dim B = Credito(4, 200D, Pagar_Receber.Receber)
        B.Ordem_Cli_For = 7
        B.Descricao = "Conta B"
        B.Data_Vencimento = Date.Today.AddDays(-30)
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Manutencao As New Classe_Financeiro_Contas_Manutencao_v2(Pagar_Receber.Receber, Tela_De_Origem.Manutencao_Contas)
                Dim Formas = Manutencao.Formas_Recebimento_Pagamento
                Formas.Insere_Conta_Forma_Pagamento({B})
                Formas.Configuracoes.Permite_Recebimento_Parcial = True
                Formas.Detalhe_Caixa.Desabilita_Buscas = True
                Formas.Detalhe_Caixa.Valor_Salvar = 1
                Formas.Linha.Dinheiro_Valor = 150D
                Assert.Equal("Vencimento", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Formas.Validar_Tela_Parcial()).Nome_Campo)
                Formas.Vencimento_Parcial = Date.Today.AddDays(30)
                Formas.Descricao_Parcial = "Saldo conta B"
                Formas.Validar_Tela_Parcial()
                Assert.True(Manutencao.Receber({B}).Result)
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Financeiro_Contas", {B}}})
        Dim Nova = Servidor.Inserida("Financeiro_Contas")
        Assert.Equal({CObj(50D), Date.Today.AddDays(30), "Saldo conta B"}, {Nova("Valor_Total"), Nova("Data_Vencimento"), Nova("Descricao")})
        Assert.Equal(150D, CDec(Servidor.Inserida("Financeiro_Formas_Recebimento_Pagamento_v2")("Valor_Total")))
    End Sub

    ''' <summary>
    ''' A part paid of two accounts that settles only part of the first, the second staying open as it was, writes the
    ''' payment for what went out, so the cash register report shows none of the rest as another form.
    ''' </summary>
    <Fact>
    Public Sub Pagamento_Parcial_De_Duas_Contas_Grava_So_O_Que_Foi_Pago()
        Dim A = Credito(4, 100D, Pagar_Receber.Pagar), B = Credito(5, 50D, Pagar_Receber.Pagar)
        A.Ordem_Cli_For = 7
        B.Ordem_Cli_For = 7
        A.Data_Vencimento = Date.Today
        B.Data_Vencimento = Date.Today.AddDays(5)
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Manutencao As New Classe_Financeiro_Contas_Manutencao_v2(Pagar_Receber.Pagar, Tela_De_Origem.Manutencao_Contas)
                Dim Formas = Manutencao.Formas_Recebimento_Pagamento
                Formas.Insere_Conta_Forma_Pagamento({A, B})
                Formas.Detalhe_Caixa.Desabilita_Buscas = True
                Formas.Detalhe_Caixa.Valor_Salvar = 1
                Formas.Linha.Dinheiro_Valor = 30D
                Formas.Vencimento_Parcial = Date.Today.AddDays(30)
                Assert.True(Manutencao.Receber({A, B}).Result)
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Financeiro_Contas", {A, B}}})
        Assert.Equal(70D, CDec(Servidor.Inserida("Financeiro_Contas")("Valor_Total")))
        Assert.Equal(30D, CDec(Servidor.Inserida("Financeiro_Formas_Recebimento_Pagamento_v2")("Valor_Total")))
    End Sub

    ''' <summary>
    ''' Accounts paid in new installments are renegotiated: the installments are of the person of the accounts paid (the
    ''' settlement names none) and make one group with them, the first installment's; a cheque of the settlement does not.
    ''' </summary>
    <Fact>
    Public Sub Baixa_Em_Parcelas_Grava_As_Parcelas_Do_Fornecedor_Das_Contas_E_As_Agrupa_Com_Elas()
        Dim Codigo As Func(Of [Enum], String) = Function(E) Classe_Financeiro_Contas_Filtros_v2.Codigo(E)
        Dim Pagas = {New Financeiro_Contas With {.Ordem = 4, .Ordem_Cli_For = 7, .Valor_Total = 200D}, New Financeiro_Contas With {.Ordem = 5, .Ordem_Cli_For = 7, .Valor_Total = 100D}}
        Dim Baixa As New Classe_Formas_Recebimento_Pagamento_v2(Pagar_Receber.Pagar, Tela_De_Origem.Contas_A_Pagar)
        Baixa.Insere_Conta_Forma_Pagamento(Pagas)
        Baixa.Controlador_Cheques.Lista_Formas_Contas.Add(New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {.Tipo = Codigo(Tipos_Conta.Cheque_Pre), .Valor = 50D})
        For Each Vencimento In {#6/10/2026#, #7/10/2026#}
            Baixa.Controlador_Parcelamento.Lista_Formas_Contas.Add(New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {.Tipo = Codigo(Tipos_Conta.Carteira), .Valor = 125D, .Data_Vencimento = Vencimento})
        Next
        Baixa.Confirmar_Recebimento(True)

        Using Servidor As New Sem_Servidor, Contexto As New S9DbContext(Sem_Servidor.Conexao)
            Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Add(Baixa.Linha)
            Contexto.SaveChanges()
            Dim Novas = Baixa.Adicionar_Formas_Contas(Contexto, "Renegociação", 1, 3, 0, 0, #5/4/2026#, Tela_De_Origem.Contas_A_Pagar)
            Contexto.SaveChanges()
            Classe_Financeiro_Contas_Manutencao_v2.Agrupar_Renegociacao(Pagas, Novas)

            Assert.Equal(7, Baixa.Linha.Ordem_Cli_For)
            Assert.All(Novas, Sub(C) Assert.Equal(7, C.Ordem_Cli_For))
            Dim Parcelas = Novas.Skip(1).ToList()
            Assert.Equal({125D, 125D}, Parcelas.Select(Function(C) C.Valor_Total))
            Assert.All(Pagas.Concat(Parcelas), Sub(C) Assert.Equal(Parcelas(0).Ordem, C.Ordem_Renegociado_Agrupado))
            Assert.Null(Novas(0).Ordem_Renegociado_Agrupado)
        End Using
    End Sub

End Class
