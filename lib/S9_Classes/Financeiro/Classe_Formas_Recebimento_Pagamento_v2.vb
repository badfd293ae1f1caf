Imports System.Data.Entity
Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes.Funcoes.Financeiras_Matematicas
Imports S9_Utilitarios_Dados

''' <summary>
''' The settlement of accounts on the receipt/payment screen. The accounts (Lista_Informacoes_Contas) add up to
''' Total_Contas (their value less the taxes withheld); with the interest, fine, adjustment and less the discount
''' they come to Total_Geral. What is paid (cash, tab account, credit in Linha; the cheques, card slips and
''' installments of the sub-controllers; the customer's cheques and unidentified bank entries passed on) comes to
''' Valor_Pago_Recebido_Calculado; Valor_Faltante is what is still missing and Troco the change. The interest, fine
''' and discount a settlement date calls for follow the branch's grace period, fine and daily interest
''' (Financeiras_Matematicas.Calcular_Valores_Juros_Multa_Desconto_Novo).
''' </summary>
Public Class Classe_Formas_Recebimento_Pagamento_v2
    Inherits BindableBase

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Private _Juros, _Multa, _Desconto, _Ajuste As Decimal
    Private _Juros_Calculado, _Multa_Calculado, _Desconto_Calculado As Decimal
    Private _Data_Recebimento_Pagamento As Date? = Date.Today
    Private _Data_Vencimento As Date?
    Private WithEvents _Linha As New Financeiro_Formas_Recebimento_Pagamento_v2
    Private WithEvents _Lista_Informacoes_Contas As ObservableCollection(Of Informacoes_Contas_Recebimento_Pagamento)

    Public ReadOnly Property Tipo_Recebimento_Pagamento As Pagar_Receber
    Public ReadOnly Property Tela_Origem As Tela_De_Origem
    Public ReadOnly Property Configuracoes As Classe_Financeiro_Contas_Configuracoes_v2
    Public ReadOnly Property Controlador_Cheques As Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2
    Public ReadOnly Property Controlador_Cartoes As Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2
    Public ReadOnly Property Controlador_Parcelamento As Classe_Formas_Recebimento_Pagamento_Parcela_v2
    ''' <summary>The settlement's cheques, card slips and installments, in that order.</summary>
    Public ReadOnly Property Formas_Contas As IEnumerable(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)
        Get
            Return Controlador_Cheques.Lista_Formas_Contas.Concat(Controlador_Cartoes.Lista_Formas_Contas).Concat(Controlador_Parcelamento.Lista_Formas_Contas)
        End Get
    End Property
    ''' <summary>The paid account a card settlement generates, written with the settlement when validated.</summary>
    Public ReadOnly Property Controlador_Conta_Paga_Cartao As New Classe_Formas_Recebimento_Pagamento_Conta_Paga_Cartao

    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For, Financeiro_Formas_Recebimento_Pagamento_v2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Caixa As New Detalhes_Sub_Tabela(Of Caixas, Financeiro_Formas_Recebimento_Pagamento_v2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Plano_Contas3 As New Detalhes_Sub_Tabela(Of Plano_Contas3, Financeiro_Formas_Recebimento_Pagamento_v2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Conta_Bancaria As New Detalhes_Sub_Tabela(Of Contas_Bancarias, Financeiro_Formas_Recebimento_Pagamento_v2)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The customer's cheques and the unidentified bank entries passed on in this settlement.</summary>
    Public ReadOnly Property Lista_Cheques_Cliente As New ObservableCollection(Of IFinanceiro_Contas)
    Public ReadOnly Property Lista_Lancamentos_Nao_Identificados As New ObservableCollection(Of IFinanceiro_Contas)

    ''' <summary>The interest, fine, discount or adjustment typed is to be shared among the accounts.</summary>
    Public Property Permite_Rateio_Juros As Boolean
    Public Property Permite_Rateio_Multa As Boolean
    Public Property Permite_Rateio_Desconto As Boolean
    Public Property Permite_Rateio_Ajuste As Boolean
    ''' <summary>The change is kept as the customer's credit instead of being paid out.</summary>
    Public Property Transforma_Troco_Em_Credito As Boolean
    ''' <summary>The settlement was confirmed for less than the total, a new account being made of the rest.</summary>
    Public Property Gerou_Parcial As Boolean
    ''' <summary>The due date and description of that new account (the partial panel's Vencimento and description).</summary>
    Public Property Vencimento_Parcial As Date?
    Public Property Descricao_Parcial As String
    ''' <summary>What a smaller receipt leaves stays open on the accounts settled (a tab account's entries), the settlement written for what came in: taken with partial receipts off.</summary>
    Public Property Resto_Fica_Nas_Contas As Boolean

    ''' <summary>
    ''' What the accounts made by the settlement are described and credited with: the note or coupon number of the
    ''' sale, the sale's sequence, its sellers, or a description given by the screen (Descricao_Historico).
    ''' </summary>
    Public Property Nota As String
    Public Property Cupom As String
    Public Property Sequencia_Movimento_Primario As Integer
    Public Property Ordem_Vendedor1 As Integer
    Public Property Ordem_Vendedor2 As Integer
    Public Property Descricao_Historico As String

    ''' <summary>The description of the accounts the settlement makes.</summary>
    Public ReadOnly Property Descricao_Contas As String
        Get
            If Not String.IsNullOrWhiteSpace(Descricao_Historico) Then Return Descricao_Historico
            If Not String.IsNullOrWhiteSpace(Nota) Then Return "NF " & Nota
            If Not String.IsNullOrWhiteSpace(Cupom) Then Return "Cupom " & Cupom
            If Sequencia_Movimento_Primario <> 0 Then Return "Movimento " & Sequencia_Movimento_Primario
            Return Nothing
        End Get
    End Property

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem,
                   Optional Ordem_Cli_For As Integer = 0, Optional Ordem_Filial As Integer = 0, Optional Valor_Cobrado As Decimal = 0,
                   Optional Lista_Informacoes_Contas As ObservableCollection(Of Informacoes_Contas_Recebimento_Pagamento) = Nothing)
        Tipo_Recebimento_Pagamento = Tipo_RecPag
        Me.Tela_Origem = Tela_Origem
        Credito_Empresa_Com_Fornecedor = Tipo_RecPag = Pagar_Receber.Pagar
        Configuracoes = New Classe_Financeiro_Contas_Configuracoes_v2(Tipo_RecPag, Tela_Origem)
        ' Without a database there are no stored settings: the defaults hold.
        If Not String.IsNullOrWhiteSpace(Conexao) Then Configuracoes.Carregar_Configuracoes_Anteriores()
        Controlador_Cheques = New Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2(Tipo_RecPag, Configuracoes.Permite_Cheque_Cliente) With {
            .Cheques_Quantidade_Maxima = Configuracoes.Cheques_Quantidade_Maxima,
            .Permite_Alterar_Intervalo = Configuracoes.Cheques_Permite_Alterar_Intervalo}
        Controlador_Cartoes = New Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2(Tipo_RecPag)
        Controlador_Parcelamento = New Classe_Formas_Recebimento_Pagamento_Parcela_v2(Tipo_RecPag)
        Controlador_Cheques.Configuracoes = Configuracoes
        Controlador_Cartoes.Configuracoes = Configuracoes
        Controlador_Parcelamento.Configuracoes = Configuracoes
        For Each Lista In {Controlador_Cheques.Lista_Formas_Contas, Controlador_Cartoes.Lista_Formas_Contas, Controlador_Parcelamento.Lista_Formas_Contas}
            AddHandler Lista.CollectionChanged, Sub()
                                                    Ocorreu_Alteracao = True
                                                    Avisar_Totais()
                                                End Sub
        Next
        AddHandler Lista_Cheques_Cliente.CollectionChanged, Sub() Avisar_Totais()
        AddHandler Lista_Lancamentos_Nao_Identificados.CollectionChanged, Sub() Avisar_Totais()

        _Lista_Informacoes_Contas = If(Lista_Informacoes_Contas, New ObservableCollection(Of Informacoes_Contas_Recebimento_Pagamento))
        If Lista_Informacoes_Contas Is Nothing AndAlso Valor_Cobrado <> 0 Then
            _Lista_Informacoes_Contas.Add(New Informacoes_Contas_Recebimento_Pagamento With {.Valor_Conta = Valor_Cobrado, .Ordem_Cli_For = Ordem_Cli_For})
        End If
        _Linha.Ordem_Cli_For = Ordem_Cli_For
        _Linha.Ordem_Filial = Ordem_Filial
        _Linha.Pagar_Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo_RecPag)
        If Ordem_Cli_For <> 0 Then
            Detalhe_Cli_For.Desabilita_Buscas = String.IsNullOrWhiteSpace(Conexao)
            Detalhe_Cli_For.Valor_Salvar = Ordem_Cli_For
            Detalhe_Cli_For.Desabilita_Buscas = False
        End If
        _Ocorreu_Alteracao = False
    End Sub

#Region "Movimento"
    ''' <summary>The settlement belongs to a return (of a sale or of goods bought).</summary>
    Public Property Gerando_Devolucao As Boolean
    ''' <summary>The price table of the movement's items, when they all have one (installments may be divided by it).</summary>
    Public Property Ordem_Tabela_Preco As Integer
        Get
            Return Controlador_Cheques.Ordem_Tabela_Preco
        End Get
        Set(value As Integer)
            Controlador_Cheques.Ordem_Tabela_Preco = value
            Controlador_Parcelamento.Ordem_Tabela_Preco = value
        End Set
    End Property
    ''' <summary>The items of the movement settled, and the tax substitution ICMS and accessory expenses of its exit.</summary>
    Public Property Lista_Itens_Movimento As List(Of View_Movimento_Prod_Serv)
    Public Property ICMS_Substituicao_Referente_Saida As Decimal
    Public Property Despesa_Acessoria_Referente_Saida As Decimal
    ''' <summary>The customer has accounts overdue (the screen that found them says so).</summary>
    Public Property Cliente_Com_Conta_Em_Atraso As Boolean
    ''' <summary>The entity the change is donated to (Linha.Ordem_Entidade_Beneficiaria_Troco), a registered customer/supplier.</summary>
    Public ReadOnly Property Detalhe_Entidade_Beneficiaria As New Detalhes_Sub_Tabela(Of Cli_For, Financeiro_Formas_Recebimento_Pagamento_v2)(Conexao, "Codigo", "Nome", "Ordem")

    Private _Ocorreu_Alteracao As Boolean

    ''' <summary>The forms of payment were changed since the settlement was read or written.</summary>
    Public Property Ocorreu_Alteracao As Boolean
        Get
            Return _Ocorreu_Alteracao
        End Get
        Set(value As Boolean)
            SetProperty(_Ocorreu_Alteracao, value)
        End Set
    End Property

    ''' <summary>
    ''' Whose credit Saldo_Credito_Cli_For is: the company's credit with the supplier (True) or the customer's credit
    ''' with the company (False); a payment's is the company's, a receipt's the customer's, unless the screen says otherwise
    ''' (Instanciar_Controlador_Credito).
    ''' </summary>
    Public Property Credito_Empresa_Com_Fornecedor As Boolean
    ''' <summary>The kind of the accounts that hold the credit the settlement uses: receivable for the company's credit with a supplier, else payable.</summary>
    Public ReadOnly Property Tipo_Credito As Pagar_Receber
        Get
            Return If(Credito_Empresa_Com_Fornecedor, Pagar_Receber.Receber, Pagar_Receber.Pagar)
        End Get
    End Property

    ''' <summary>The open credit of the customer/supplier of the settlement (read by Carrega_Informacoes_Credito_Cli_For).</summary>
    Public Property Saldo_Credito_Cli_For As Decimal

    ''' <summary>Sets whose credit the settlement may use (Credito_Empresa_Com_Fornecedor) and forgets the balance read before.</summary>
    Public Sub Instanciar_Controlador_Credito(Credito_Empresa_Com_Fornecedor As Boolean)
        Me.Credito_Empresa_Com_Fornecedor = Credito_Empresa_Com_Fornecedor
        Saldo_Credito_Cli_For = 0
        Envia_Propriedade_Alterada("Saldo_Credito_Cli_For")
    End Sub

    ''' <summary>
    ''' Reads the open credit of the customer/supplier chosen (Detalhe_Cli_For): the open accounts its credit entries
    ''' made (View_Financeiro_Credito), payable by the company for a customer's credit, receivable for the company's
    ''' credit with a supplier, less what was used of them (each account once, however many entries name it).
    ''' </summary>
    Public Sub Carrega_Informacoes_Credito_Cli_For()
        Dim Cli_For = If(Detalhe_Cli_For.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe_Cli_For.Valor_Salvar), 0, CInt(Detalhe_Cli_For.Valor_Salvar))
        Saldo_Credito_Cli_For = 0
        If Cli_For <> 0 Then
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Saldo_Credito_Cli_For = Classe_Financeiro_Credito_Lancamento.Contas_Credito_Abertas(Contexto.Set(Of Financeiro_Contas)(), Contexto.Set(Of View_Financeiro_Credito)(), Cli_For,
                                                                                                     Tipo_Credito).Sum(Function(C) C.Valor_Total - C.Valor_Pago)
            End Using
        End If
        Envia_Propriedade_Alterada("Saldo_Credito_Cli_For")
    End Sub
#End Region

#Region "Contas"
    Public Property Lista_Informacoes_Contas As ObservableCollection(Of Informacoes_Contas_Recebimento_Pagamento)
        Get
            Return _Lista_Informacoes_Contas
        End Get
        Set(value As ObservableCollection(Of Informacoes_Contas_Recebimento_Pagamento))
            _Lista_Informacoes_Contas = value
            Envia_Propriedade_Alterada("Lista_Informacoes_Contas")
            Avisar_Totais()
        End Set
    End Property

    Private Sub Contas_Alteradas() Handles _Lista_Informacoes_Contas.CollectionChanged
        Avisar_Totais()
    End Sub

    ''' <summary>
    ''' Settles the accounts given: each becomes an account of the list, by what it still has open (its total less what
    ''' was paid of an open one, Financeiro_Contas.Valor_Pago, as a bank entry identified pays it in part) and its due date.
    ''' </summary>
    Public Sub Insere_Conta_Forma_Pagamento(Contas As IEnumerable)
        Dim Lista = Contas.Cast(Of IFinanceiro_Contas)().ToList()
        Dim Ordens = Lista.Select(Function(C) C.Ordem).ToList()
        Dim Pagos As New Dictionary(Of Integer, Decimal)
        If Not String.IsNullOrWhiteSpace(Conexao) AndAlso Ordens.Count > 0 Then
            Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Pagos = Contexto.Set(Of Financeiro_Contas)().Where(Function(C) Ordens.Contains(C.Ordem) AndAlso C.Situacao = Aberto).Select(Function(C) New With {C.Ordem, C.Valor_Pago}).
                    ToList().ToDictionary(Function(C) C.Ordem, Function(C) C.Valor_Pago)
            End Using
        End If
        For Each Conta In Lista
            _Lista_Informacoes_Contas.Add(New Informacoes_Contas_Recebimento_Pagamento With {
                .Ordem_Conta = Conta.Ordem, .Ordem_Cli_For = Conta.Ordem_Cli_For,
                .Valor_Conta = Conta.Valor_Total - If(Pagos.ContainsKey(Conta.Ordem), Pagos(Conta.Ordem), 0D), .Data_Vencimento = Conta.Data_Vencimento})
        Next
        If Data_Vencimento Is Nothing AndAlso _Lista_Informacoes_Contas.Count > 0 Then Data_Vencimento = _Lista_Informacoes_Contas.Min(Function(C) C.Data_Vencimento)
    End Sub

    ''' <summary>How many customers/suppliers the accounts belong to.</summary>
    Public ReadOnly Property Qtde_Cli_For_Contas As Integer
        Get
            Return If(_Lista_Informacoes_Contas Is Nothing, 0, _Lista_Informacoes_Contas.Select(Function(C) C.Ordem_Cli_For).Distinct().Count())
        End Get
    End Property

    Public Sub Adiciona_Lista_Cheque_Cliente(Cheques As IEnumerable(Of IFinanceiro_Contas))
        For Each Cheque In Cheques
            If Not Lista_Cheques_Cliente.Contains(Cheque) Then Lista_Cheques_Cliente.Add(Cheque)
        Next
    End Sub

    Public Sub Limpa_Lista_Cheque_Cliente()
        Lista_Cheques_Cliente.Clear()
    End Sub

    Public Sub Adiciona_Lista_Lancamento(Lancamentos As IEnumerable(Of IFinanceiro_Contas))
        For Each Lancamento In Lancamentos
            If Not Lista_Lancamentos_Nao_Identificados.Contains(Lancamento) Then Lista_Lancamentos_Nao_Identificados.Add(Lancamento)
        Next
    End Sub

    ''' <summary>Clears the register chosen (the screen then takes the employee's default one).</summary>
    Public Sub Inicializar_Detalhe_Caixa()
        Detalhe_Caixa.Inicializar()
    End Sub

    ''' <summary>Clears the customer/supplier chosen.</summary>
    Public Sub Inicializar_Detalhe_Cli_For()
        Detalhe_Cli_For.Inicializar()
    End Sub

    Public Sub Limpa_Lista_Lancamento()
        Lista_Lancamentos_Nao_Identificados.Clear()
    End Sub
#End Region

#Region "Valores"
    ''' <summary>The amounts paid in cash, on the tab account, from credit, by voucher and to the bank account.</summary>
    Public ReadOnly Property Linha As Financeiro_Formas_Recebimento_Pagamento_v2
        Get
            Return _Linha
        End Get
    End Property

    Private Sub Linha_Alterada() Handles _Linha.PropertyChanged
        Ocorreu_Alteracao = True
        Avisar_Totais()
    End Sub

    Public Property Juros As Decimal
        Get
            Return _Juros
        End Get
        Set(value As Decimal)
            _Juros = value
            Avisar_Totais("Juros")
        End Set
    End Property

    Public Property Multa As Decimal
        Get
            Return _Multa
        End Get
        Set(value As Decimal)
            _Multa = value
            Avisar_Totais("Multa")
        End Set
    End Property

    Public Property Desconto As Decimal
        Get
            Return _Desconto
        End Get
        Set(value As Decimal)
            _Desconto = value
            Avisar_Totais("Desconto")
        End Set
    End Property

    Public Property Ajuste As Decimal
        Get
            Return _Ajuste
        End Get
        Set(value As Decimal)
            _Ajuste = value
            Avisar_Totais("Ajuste")
        End Set
    End Property

    ''' <summary>The interest, fine and discount the settlement date calls for (Atualiza_Juros_Multa_Desconto).</summary>
    Public ReadOnly Property Juros_Calculado As Decimal
        Get
            Return _Juros_Calculado
        End Get
    End Property

    Public ReadOnly Property Multa_Calculado As Decimal
        Get
            Return _Multa_Calculado
        End Get
    End Property

    Public ReadOnly Property Desconto_Calculado As Decimal
        Get
            Return _Desconto_Calculado
        End Get
    End Property

    ''' <summary>The accounts less the taxes withheld from them.</summary>
    Public ReadOnly Property Total_Contas As Decimal
        Get
            If _Lista_Informacoes_Contas Is Nothing Then Return 0
            Return _Lista_Informacoes_Contas.Sum(Function(C) C.Valor_Conta - C.Valor_Retencao)
        End Get
    End Property

    ''' <summary>What is to be paid: the accounts with interest, fine and adjustment, less the discount.</summary>
    Public ReadOnly Property Total_Geral As Decimal
        Get
            Return Total_Contas + _Juros + _Multa + _Ajuste - _Desconto
        End Get
    End Property

    Private _Valor_Produtos_Trocados As Decimal

    ''' <summary>
    ''' The value of the goods the customer gives back in the movement's simple exchange (its returns written with it):
    ''' they pay as money does; what they are worth above the total becomes the customer's credit (Credito_Troca).
    ''' </summary>
    Public Property Valor_Produtos_Trocados As Decimal
        Get
            Return _Valor_Produtos_Trocados
        End Get
        Set(value As Decimal)
            _Valor_Produtos_Trocados = value
            Avisar_Totais("Valor_Produtos_Trocados")
        End Set
    End Property

    ''' <summary>The chart of accounts (Plano_Contas3) the exchange's credit goes to (the sale screen's exchange account).</summary>
    Public Property Ordem_Plano_Contas3_Troca As Integer

    ''' <summary>What the goods given back in the exchange are worth above what is to be paid: the customer's credit, not change.</summary>
    Public ReadOnly Property Credito_Troca As Decimal
        Get
            Return Math.Max(_Valor_Produtos_Trocados - Total_Geral, 0D)
        End Get
    End Property

    ''' <summary>Everything paid so far, in every form.</summary>
    Public ReadOnly Property Valor_Pago_Recebido_Calculado As Decimal
        Get
            Return _Linha.Dinheiro_Valor + _Linha.Conta_Caderno_Valor + _Linha.Credito_Valor + _Linha.Vale_Valor + _Linha.Conta_Bancaria_Valor + _Valor_Produtos_Trocados +
                   Controlador_Cheques.Total + Controlador_Cartoes.Total + Controlador_Parcelamento.Total +
                   Lista_Cheques_Cliente.Sum(Function(C) C.Valor_Total) + Lista_Lancamentos_Nao_Identificados.Sum(Function(C) C.Valor_Total)
        End Get
    End Property

    ''' <summary>What is still to be paid (never below zero).</summary>
    Public ReadOnly Property Valor_Faltante As Decimal
        Get
            Return Math.Max(Total_Geral - Valor_Pago_Recebido_Calculado, 0D)
        End Get
    End Property

    ''' <summary>What was paid above the total (never below zero), the exchange's credit left out.</summary>
    Public ReadOnly Property Troco As Decimal
        Get
            Return Math.Max(Valor_Pago_Recebido_Calculado - Total_Geral - Credito_Troca, 0D)
        End Get
    End Property

    Private Sub Avisar_Totais(Optional Propriedade As String = Nothing)
        If Propriedade IsNot Nothing Then Envia_Propriedade_Alterada(Propriedade)
        For Each Nome In {"Total_Contas", "Total_Geral", "Valor_Pago_Recebido_Calculado", "Valor_Faltante", "Troco", "Credito_Troca", "Qtde_Cli_For_Contas"}
            Envia_Propriedade_Alterada(Nome)
        Next
    End Sub
#End Region

#Region "Juros, multa e desconto"
    Public Property Data_Recebimento_Pagamento As Date?
        Get
            Return _Data_Recebimento_Pagamento
        End Get
        Set(value As Date?)
            _Data_Recebimento_Pagamento = value
            Envia_Propriedade_Alterada("Data_Recebimento_Pagamento")
        End Set
    End Property

    ''' <summary>The due date shown (the accounts' earliest, or the only one's).</summary>
    Public Property Data_Vencimento As Date?
        Get
            Return _Data_Vencimento
        End Get
        Set(value As Date?)
            _Data_Vencimento = value
            Envia_Propriedade_Alterada("Data_Vencimento")
        End Set
    End Property

    ''' <summary>The current branch's setting Nome (its interest, fine and grace period: Financeiro_Juros ...), 0 when none.</summary>
    Friend Shared Function Parametro_Filial(Nome As String) As Decimal
        Dim Filial = Ambiente.Filial_Atual.Instancia
        If Filial Is Nothing Then Return 0
        Dim Propriedade = Filial.GetType().GetProperty(Nome)
        If Propriedade Is Nothing Then Return 0
        Return CDec(If(Propriedade.GetValue(Filial, Nothing), 0))
    End Function

    ''' <summary>
    ''' Works out, for the settlement date, the interest, fine and discount of every account into Juros_Calculado,
    ''' Multa_Calculado and Desconto_Calculado: the rates given, or the branch's daily interest and fine (the
    ''' discount has no default rate), within the branch's grace period. Aplicar_Valores puts them into Juros,
    ''' Multa and Desconto; Somente_Se_Automatico does so only when the screen calculates them automatically.
    ''' </summary>
    Public Sub Atualiza_Juros_Multa_Desconto(Optional Perc_Juros As Decimal? = Nothing, Optional Perc_Multa As Decimal? = Nothing, Optional Perc_Desconto As Decimal? = Nothing,
                                             Optional Aplicar_Valores As Boolean = True, Optional Somente_Se_Automatico As Boolean = False)
        Dim Carencia = CInt(Parametro_Filial("Financeiro_Carencia"))
        Dim Taxa_Juros = If(Perc_Juros, Parametro_Filial("Financeiro_Juros"))
        Dim Taxa_Multa = If(Perc_Multa, Parametro_Filial("Financeiro_Multa"))
        Dim Taxa_Desconto = If(Perc_Desconto, 0D)
        Dim Soma_Juros, Soma_Multa, Soma_Desconto As Decimal
        For Each Conta In If(_Lista_Informacoes_Contas, New ObservableCollection(Of Informacoes_Contas_Recebimento_Pagamento))
            Dim D, J, M As Decimal
            Calcular_Valores_Juros_Multa_Desconto_Novo(Conta.Valor_Conta - Conta.Valor_Retencao, Conta.Data_Vencimento, _Data_Recebimento_Pagamento, D, J, M,
                                                       Carencia, Taxa_Multa, Taxa_Juros, Taxa_Desconto, 0, True, True, True)
            Soma_Juros += J
            Soma_Multa += M
            Soma_Desconto += D
        Next
        _Juros_Calculado = Soma_Juros
        _Multa_Calculado = Soma_Multa
        _Desconto_Calculado = Soma_Desconto
        Envia_Propriedade_Alterada("Juros_Calculado")
        Envia_Propriedade_Alterada("Multa_Calculado")
        Envia_Propriedade_Alterada("Desconto_Calculado")

        If Aplicar_Valores AndAlso (Not Somente_Se_Automatico OrElse Configuracoes.Calcular_Desconto_Juros_Multa_Automaticamente) Then
            Juros = Soma_Juros
            Multa = Soma_Multa
            Desconto = Soma_Desconto
        End If
    End Sub

    ''' <summary>Settles today: the interest, fine and discount of today (when calculated automatically).</summary>
    Public Sub Recebimento_Hoje()
        Data_Recebimento_Pagamento = Date.Today
        Atualiza_Juros_Multa_Desconto(Nothing, Nothing, Nothing, True, True)
    End Sub

    ''' <summary>Settles as on the due date: no interest nor fine.</summary>
    Public Sub Recebimento_No_Vencimento()
        Dim Vencimento = If(_Data_Vencimento, If(_Lista_Informacoes_Contas Is Nothing OrElse _Lista_Informacoes_Contas.Count = 0, Nothing,
                                                 _Lista_Informacoes_Contas.Min(Function(C) C.Data_Vencimento)))
        Data_Recebimento_Pagamento = If(Vencimento, Date.Today)
        Atualiza_Juros_Multa_Desconto(Nothing, Nothing, Nothing, True, True)
        Juros = 0
        Multa = 0
    End Sub

    Public Sub Preenche_Valor_Padrao_Juros()
        Juros = _Juros_Calculado
    End Sub

    Public Sub Preenche_Valor_Padrao_Multa()
        Multa = _Multa_Calculado
    End Sub

    Public Sub Preenche_Valor_Padrao_Desconto()
        Desconto = _Desconto_Calculado
    End Sub

    Private Sub Validar_Limite(Valor As Decimal, Limite_Percentual As Decimal, Campo As String)
        If Valor <= 0 OrElse Total_Contas <= 0 Then Exit Sub
        Dim Maximo = Math.Round(Total_Contas * Limite_Percentual / 100D, 2, MidpointRounding.AwayFromZero)
        If Valor > Maximo Then
            Throw New Valor_Fora_Limites(Campo, 0D, Maximo, "O valor de " & Campo.ToLower() & " não pode passar de " & Limite_Percentual.ToString("0.##") &
                                         "% do valor das contas (R$ " & Maximo.ToString("#,##0.00") & ").")
        End If
    End Sub

    ''' <summary>Raises Valor_Fora_Limites when the interest passes Limite_Percentual_Juros % of the accounts.</summary>
    Public Sub Valida_Juros_Acima_Limite()
        Validar_Limite(_Juros, Configuracoes.Limite_Percentual_Juros, "Juros")
    End Sub

    Public Sub Valida_Multa_Acima_Limite()
        Validar_Limite(_Multa, Configuracoes.Limite_Percentual_Multa, "Multa")
    End Sub

    Public Sub Valida_Desconto_Acima_Limite()
        Validar_Limite(_Desconto, Configuracoes.Limite_Percentual_Desconto, "Desconto")
    End Sub
#End Region

#Region "Rateio"
    ''' <summary>
    ''' Shares Total among the accounts in proportion to Pesos, to the cent; the cents left over go to the last
    ''' account with a weight.
    ''' </summary>
    Private Shared Function Proporcional(Total As Decimal, Pesos As IList(Of Decimal)) As Decimal()
        Dim Partes(Pesos.Count - 1) As Decimal
        Dim Soma = Pesos.Sum()
        If Total = 0 OrElse Soma = 0 Then Return Partes
        Dim Distribuido As Decimal = 0
        Dim Ultimo = -1
        For I = 0 To Pesos.Count - 1
            If Pesos(I) = 0 Then Continue For
            Partes(I) = Math.Round(Total * Pesos(I) / Soma, 2, MidpointRounding.AwayFromZero)
            Distribuido += Partes(I)
            Ultimo = I
        Next
        Partes(Ultimo) += Total - Distribuido
        Return Partes
    End Function

    ''' <summary>
    ''' Shares the settlement among its accounts (Lista_Informacoes_Contas): the interest, fine and discount each
    ''' account's own calculation gave while they are the calculated ones, else (typed by hand, or Permite_Rateio_*)
    ''' in proportion to the accounts' values, and so the adjustment; then what was paid (up to the total) settles
    ''' the accounts by due date, each in full while it lasts, into Valor_Recebido.
    ''' </summary>
    Public Sub Ratear_Valores()
        Dim Contas = If(_Lista_Informacoes_Contas, New ObservableCollection(Of Informacoes_Contas_Recebimento_Pagamento)).ToList()
        If Contas.Count = 0 Then Exit Sub
        Dim Pesos As IList(Of Decimal) = Contas.Select(Function(C) C.Valor_Conta - C.Valor_Retencao).ToList()

        Dim Juros_Proprios As Decimal() = Nothing, Multas_Proprias As Decimal() = Nothing, Descontos_Proprios As Decimal() = Nothing
        If Not Permite_Rateio_Juros AndAlso _Juros = _Juros_Calculado OrElse
           Not Permite_Rateio_Multa AndAlso _Multa = _Multa_Calculado OrElse
           Not Permite_Rateio_Desconto AndAlso _Desconto = _Desconto_Calculado Then
            Dim Carencia = CInt(Parametro_Filial("Financeiro_Carencia"))
            Juros_Proprios = New Decimal(Contas.Count - 1) {}
            Multas_Proprias = New Decimal(Contas.Count - 1) {}
            Descontos_Proprios = New Decimal(Contas.Count - 1) {}
            For I = 0 To Contas.Count - 1
                Calcular_Valores_Juros_Multa_Desconto_Novo(Pesos(I), Contas(I).Data_Vencimento, _Data_Recebimento_Pagamento, Descontos_Proprios(I), Juros_Proprios(I), Multas_Proprias(I),
                                                           Carencia, Parametro_Filial("Financeiro_Multa"), Parametro_Filial("Financeiro_Juros"), 0D, 0, True, True, True)
            Next
        End If
        Dim Juros_Contas = If(Not Permite_Rateio_Juros AndAlso _Juros = _Juros_Calculado AndAlso _Juros_Calculado = Juros_Proprios.Sum(), Juros_Proprios, Proporcional(_Juros, Pesos))
        Dim Multas_Contas = If(Not Permite_Rateio_Multa AndAlso _Multa = _Multa_Calculado AndAlso Multas_Proprias IsNot Nothing AndAlso _Multa_Calculado = Multas_Proprias.Sum(), Multas_Proprias, Proporcional(_Multa, Pesos))
        Dim Descontos_Contas = If(Not Permite_Rateio_Desconto AndAlso _Desconto = _Desconto_Calculado AndAlso Descontos_Proprios IsNot Nothing AndAlso _Desconto_Calculado = Descontos_Proprios.Sum(), Descontos_Proprios, Proporcional(_Desconto, Pesos))
        Dim Ajustes_Contas = Proporcional(_Ajuste, Pesos)

        For I = 0 To Contas.Count - 1
            Contas(I).Valor_Juros = Juros_Contas(I)
            Contas(I).Valor_Multa = Multas_Contas(I)
            Contas(I).Valor_Desconto = Descontos_Contas(I)
            Contas(I).Valor_Ajuste = Ajustes_Contas(I)
        Next

        Dim Disponivel = Math.Min(Valor_Pago_Recebido_Calculado, Total_Geral)
        For Each Conta In Contas.OrderBy(Function(C) If(C.Data_Vencimento, Date.MaxValue))
            Conta.Valor_Recebido = Math.Max(Math.Min(Conta.Valor_Devido, Disponivel), 0D)
            Disponivel -= Conta.Valor_Recebido
        Next
    End Sub
#End Region

#Region "Confirmação"
    ''' <summary>
    ''' Checks the settlement and closes its figures in Linha, of the person chosen (else of the first account's, whose
    ''' person the accounts it makes take). With Validar: a register is needed for cash, the
    ''' limits of interest, fine and discount hold, something is paid when something is to be paid (nothing when the
    ''' accounts come to nothing, as a tab account's discount), less than the total only where partial receipts are allowed
    ''' (payments always, and where the rest stays open on the accounts), more than the total only as change from cash or where the screen allows it.
    ''' </summary>
    Public Sub Confirmar_Recebimento(Optional Validar As Boolean = True)
        If Validar Then
            If Total_Geral < 0 Then Throw New Campo_Incorreto("Desconto", "O desconto não pode ser maior que o valor das contas.")
            If _Linha.Dinheiro_Valor > 0 AndAlso (Detalhe_Caixa.Valor_Salvar Is Nothing OrElse Val(Detalhe_Caixa.Valor_Salvar) = 0) Then
                Throw New Campo_Obrigatorio_Branco("Caixa")
            End If
            Valida_Juros_Acima_Limite()
            Valida_Multa_Acima_Limite()
            Valida_Desconto_Acima_Limite()
            If Valor_Pago_Recebido_Calculado <= 0 AndAlso Total_Geral > 0 Then Throw New Campo_Obrigatorio_Branco("Valor", "Informe o valor " & If(Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar, "pago.", "recebido."))
            If Valor_Faltante > 0 AndAlso Tipo_Recebimento_Pagamento <> Pagar_Receber.Pagar AndAlso Not Configuracoes.Permite_Recebimento_Parcial AndAlso Not Resto_Fica_Nas_Contas Then
                Throw New Campo_Incorreto("Valor", "O valor informado é menor que o valor da conta e esta tela não permite recebimento parcial.")
            End If
            Dim Permite_Maior = If(Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar, Configuracoes.Permite_Pagamento_Maior_Que_Total, Configuracoes.Permite_Recebimento_Maior_Que_Total)
            If Troco > 0 AndAlso Troco > _Linha.Dinheiro_Valor AndAlso Not Permite_Maior AndAlso Configuracoes.Nao_Permite_Troco_Forma_Pagamento_Diferente_Dinheiro Then
                Throw New Campo_Incorreto("Valor", "O troco não pode passar do valor pago em dinheiro.")
            End If
        End If

        _Linha.Ordem_Caixa = CInt(Val(If(Detalhe_Caixa.Valor_Salvar, 0)))
        If Ambiente.Usuario_Atual.Instancia IsNot Nothing Then _Linha.Ordem_Usuario_Caixa = CInt(Ambiente.Usuario_Atual.Instancia.Ordem)
        _Linha.Ordem_Cli_For = CInt(Val(If(Detalhe_Cli_For.Valor_Salvar, _Linha.Ordem_Cli_For)))
        If _Linha.Ordem_Cli_For = 0 AndAlso _Lista_Informacoes_Contas IsNot Nothing Then
            _Linha.Ordem_Cli_For = _Lista_Informacoes_Contas.Select(Function(C) C.Ordem_Cli_For).FirstOrDefault(Function(O) O <> 0)
        End If
        _Linha.Data = _Data_Recebimento_Pagamento
        _Linha.Juros = _Juros
        _Linha.Multa = _Multa
        _Linha.Desconto = _Desconto
        _Linha.Ajuste = _Ajuste
        _Linha.Troco = Troco
        _Linha.Valor_Total = If(Resto_Fica_Nas_Contas, Total_Geral - Valor_Faltante, Total_Geral)
    End Sub

    ''' <summary>
    ''' Opens the list of the customers' cheques passed on in this payment (Lista_Cheques_Cliente): number, customer,
    ''' description, due date and value, with whom they were passed on to and the day.
    ''' </summary>
    Public Sub Abrir_Relatorio_Cheques_Repassados()
        If Lista_Cheques_Cliente.Count = 0 Then Exit Sub
        Dim Modelo As New Modelo_Relatorio("Cheques Repassados")
        Modelo.Coluna("Cheque_Numero", "Cheque").Coluna("Codigo_Cliente", "Cliente").Coluna("Descricao", "Descrição").
            Coluna("Data_Vencimento", "Vencimento", "dd/MM/yyyy").Coluna("Valor_Total", "Valor", "#,##0.00", True)
        Modelo.Filtro("Repassados a", If(Detalhe_Cli_For.Valor_Detalhe, ""))
        Modelo.Filtro("Data", If(_Data_Recebimento_Pagamento, Date.Today), "dd/MM/yyyy")
        Modelo.DataSource = Lista_Cheques_Cliente.ToList()
        Relatorio.Abrir1(Modelo, Titulo_Janela:="Cheques Repassados")
    End Sub

    ''' <summary>Checks the partial settlement: something must have been paid and something must be missing, the new account's due date given.</summary>
    Public Sub Validar_Tela_Parcial()
        If Valor_Pago_Recebido_Calculado <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor")
        If Valor_Faltante <= 0 Then Throw New Campo_Incorreto("Valor", "Não há valor restante para gerar uma nova conta.")
        If Vencimento_Parcial Is Nothing Then Throw New Campo_Obrigatorio_Branco("Vencimento")
    End Sub
#End Region

#Region "Gravação"
    ''' <summary>
    ''' Writes the settlement as it stands (its figures closed by Confirmar_Recebimento without the checks) with its
    ''' cheques, card slips and installments. A movement's settlement carries the movement in Linha.Ordem_Movimento;
    ''' its forms then become the movement's open accounts (Gerar_Contas_Movimento), the chart of accounts the
    ''' movement's operation holds (else the one chosen, Detalhe_Plano_Contas3) theirs, and what it takes and gives
    ''' besides its forms is written with it (Gravar_Lancamentos: credit, the exchange's credit, tab and bank amounts;
    ''' what an earlier writing of it wrote reversed first by Desfazer_Lancamentos); not while Gerar_Contas is off (a
    ''' movement whose financial part is not effected, such as a quote). All in one transaction.
    ''' </summary>
    Public Sub Gravar_Linha(Optional Gerar_Contas As Boolean = True)
        Confirmar_Recebimento(False)
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Using Transacao = Contexto.Database.BeginTransaction()
                Dim Existia = _Linha.Ordem <> 0
                If _Linha.Ordem = 0 Then
                    Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Add(_Linha)
                Else
                    Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Attach(_Linha)
                    Contexto.Entry(_Linha).State = Data.Entity.EntityState.Modified
                End If
                Contexto.SaveChanges()
                Dim Registro = _Linha.Ordem
                Dim Formas = Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)()
                Formas.RemoveRange(Formas.Where(Function(F) F.Ordem_Formas_Recebimento_Pagamento = Registro).ToList())
                For Each Forma In Formas_Contas
                    Formas.Add(New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {
                        .Ordem_Formas_Recebimento_Pagamento = Registro, .Ordem_Cli_For = Forma.Ordem_Cli_For, .Tipo = Forma.Tipo,
                        .Numero_Parcela = Forma.Numero_Parcela, .Quantidade_Parcelas = Forma.Quantidade_Parcelas, .Data_Vencimento = Forma.Data_Vencimento,
                        .Valor = Forma.Valor, .Valor_Taxa = Forma.Valor_Taxa, .Ordem_Banco = Forma.Ordem_Banco, .Agencia = Forma.Agencia, .Conta = Forma.Conta,
                        .Cheque_Numero = Forma.Cheque_Numero, .Cheque_Chave_Unica = Forma.Cheque_Chave_Unica,
                        .Ordem_Administradora_Cartao = Forma.Ordem_Administradora_Cartao, .Cartao_Numero = Forma.Cartao_Numero,
                        .Ordem_Conta_Bancaria = Forma.Ordem_Conta_Bancaria, .Conta_Prevista = Forma.Conta_Prevista})
                Next
                Contexto.SaveChanges()
                Dim Ordem_Movimento = _Linha.Ordem_Movimento
                Dim Movimento_Linha = If(Ordem_Movimento = 0, Nothing, Contexto.Set(Of Movimento)().FirstOrDefault(Function(M) M.Ordem = Ordem_Movimento))
                If Movimento_Linha IsNot Nothing AndAlso Gerar_Contas Then
                    Dim Operacao = Contexto.Set(Of View_Movimento_Pesquisa)().Where(Function(M) M.Ordem_Movimento = Ordem_Movimento).Select(Function(M) M.Ordem_Operacao).FirstOrDefault()
                    Dim Plano = CInt(Val(If(Contexto.Set(Of Operacoes)().Where(Function(O) O.Ordem = Operacao).Select(Function(O) O.E_Ordem_Plano_Contas3).FirstOrDefault(), "")))
                    Dim Contas = Contexto.Set(Of Financeiro_Contas)()
                    Contas.Where(Function(C) C.Ordem_Formas_Recebimento_Pagamento_Origem = Registro).Load()
                    Gerar_Contas_Movimento(Me, Movimento_Linha, If(Plano <> 0, Plano, CInt(Val(If(Detalhe_Plano_Contas3.Valor_Salvar, 0)))), Contas.Local, Sub() Contexto.SaveChanges())
                    Contexto.SaveChanges()
                    If Existia Then
                        Desfazer_Lancamentos(Contexto, Registro, False)
                        Contexto.SaveChanges()
                    End If
                    Gravar_Lancamentos(Contexto, If(_Linha.Ordem_Cli_For <> 0, _Linha.Ordem_Cli_For, Movimento_Linha.Ordem_Cli_For), Movimento_Linha.Ordem_Filial, If(_Linha.Data, Date.Today),
                                       If(Descricao_Contas, "Movimento " & Movimento_Linha.Sequencia), Movimento_Linha)
                    Ordem_Financeiro = Movimento_Linha.Ordem_Financeiro
                End If
                Transacao.Commit()
            End Using
        End Using
        Ocorreu_Alteracao = False
    End Sub

    ''' <summary>
    ''' Writes in Contexto what the settlement (Linha, written: its Ordem ties each of them to it by
    ''' Ordem_Formas_Recebimento_Pagamento_Origem, so undoing it reverses them) takes and gives besides its forms, for the
    ''' customer/supplier Ordem_Cli_For of the branch Ordem_Filial on Data: the credit it used taken off the open credit
    ''' (Retirar_Credito_Usado, one entry per credit account touched), the change kept as credit and the exchange's credit
    ''' as credit accounts with their entries (Troco_Em_Credito, Credito_Da_Troca), the tab-account and bank-account amounts
    ''' as entries (Lancamento_Conta_Caderno, Lancamento_Bancario; a sale's tab entry of the Movimento given). What an earlier writing of it wrote is reversed by the
    ''' caller before (Desfazer_Lancamentos; the credit accounts it made go with its open accounts).
    ''' </summary>
    Public Sub Gravar_Lancamentos(Contexto As S9DbContext, Ordem_Cli_For As Integer, Ordem_Filial As Integer, Data As Date, Descricao As String,
                                  Optional Movimento As Movimento = Nothing)
        Dim Registro = _Linha.Ordem
        Dim Contas = Contexto.Set(Of Financeiro_Contas)()
        Dim Creditos = Contexto.Set(Of View_Financeiro_Credito)()
        Dim Cadernos = Contexto.Set(Of View_Financeiro_Contas_Busca_Conta_Caderno)()
        Dim Bancarios = Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)()

        Dim Usados = Classe_Financeiro_Contas_Manutencao_v2.Retirar_Credito_Usado(Me, Contas, Creditos, Ordem_Cli_For, Ordem_Filial, Data, Descricao)
        Dim Contas_Credito = {Classe_Financeiro_Contas_Manutencao_v2.Troco_Em_Credito(Me, Ordem_Cli_For, Ordem_Filial, Data, Descricao),
                              Classe_Financeiro_Contas_Manutencao_v2.Credito_Da_Troca(Me, Ordem_Cli_For, Ordem_Filial, Data, Descricao)}.Where(Function(C) C IsNot Nothing).ToList()
        Dim Caderno = Classe_Financeiro_Contas_Manutencao_v2.Lancamento_Conta_Caderno(Me, Ordem_Cli_For, Ordem_Filial, Data, Descricao, Movimento)
        Dim Bancario = Classe_Financeiro_Contas_Manutencao_v2.Lancamento_Bancario(Me, Ordem_Cli_For, Ordem_Filial, Data, Descricao, Tela_Origem)
        For Each Conta In Contas_Credito
            Conta.Ordem_Formas_Recebimento_Pagamento_Origem = Registro
            Contas.Add(Conta)
        Next
        If Caderno IsNot Nothing Then
            Caderno.Ordem_Formas_Recebimento_Pagamento_Origem = Registro
            Cadernos.Add(Caderno)
        End If
        If Bancario IsNot Nothing Then
            Bancario.Ordem_Formas_Recebimento_Pagamento_Origem = Registro
            Bancarios.Add(Bancario)
        End If
        Contexto.SaveChanges()
        For Each Conta In Contas_Credito
            Usados.Add(New View_Financeiro_Credito With {
                .Ordem_Filial = Ordem_Filial, .Ordem_Cli_For = Ordem_Cli_For, .Ordem_Financeiro_Contas = Conta.Ordem, .Data = Data, .Valor = Conta.Valor_Total,
                .Descricao = Descricao, .Acao = CInt(Credito_Fornecedor_Acao_Valor_Movimentado.Pagamento_Cliente_Para_Empresa).ToString()})
        Next
        For Each Entrada In Usados
            Entrada.Ordem_Formas_Recebimento_Pagamento_Origem = Registro
            Creditos.Add(Entrada)
        Next
        Contexto.SaveChanges()
    End Sub

    ''' <summary>
    ''' Reads in Contexto what the settlement Registro wrote besides its forms (its credit, tab-account and bank entries;
    ''' with Tomados also the unidentified bank entries it took in) and reverses it there (Desfazer_Lancamentos), unsaved.
    ''' </summary>
    Public Shared Sub Desfazer_Lancamentos(Contexto As S9DbContext, Registro As Integer, Tomados As Boolean)
        Dim Creditos = Contexto.Set(Of View_Financeiro_Credito)()
        Dim Cadernos = Contexto.Set(Of View_Financeiro_Contas_Busca_Conta_Caderno)()
        Dim Bancarios = Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)()
        Creditos.Where(Function(C) C.Ordem_Formas_Recebimento_Pagamento_Origem = Registro).Load()
        Cadernos.Where(Function(C) C.Ordem_Formas_Recebimento_Pagamento_Origem = Registro).Load()
        If Tomados Then
            Bancarios.Where(Function(B) B.Ordem_Formas_Recebimento_Pagamento_Origem = Registro OrElse B.Ordem_Formas_Recebimento_Pagamento = Registro).Load()
        Else
            Bancarios.Where(Function(B) B.Ordem_Formas_Recebimento_Pagamento_Origem = Registro).Load()
        End If
        Desfazer_Lancamentos(Registro, Contexto.Set(Of Financeiro_Contas)(), Creditos.Local, Cadernos.Local, Bancarios.Local)
    End Sub

    ''' <summary>
    ''' Reverses what the settlement Registro wrote besides its forms and the accounts it settled or made: each credit
    ''' it took (an entry of Retirada_Empresa_Para_Cliente) goes back to the credit account it came from (Contas), open
    ''' again, and its credit entries, tab-account entries and bank entries (those of Creditos, Cadernos and Bancarios
    ''' it wrote) are removed; the unidentified bank entries it took in are unidentified again. Raises Campo_Incorreto when
    ''' its tab entry was paid or its bank entry reconciled since.
    ''' </summary>
    Public Shared Sub Desfazer_Lancamentos(Registro As Integer, Contas As IQueryable(Of Financeiro_Contas), Creditos As ICollection(Of View_Financeiro_Credito),
                                           Cadernos As ICollection(Of View_Financeiro_Contas_Busca_Conta_Caderno), Bancarios As ICollection(Of Financeiro_Contas_Bancarias_Lancamentos))
        If Registro = 0 Then Exit Sub
        If Cadernos.Any(Function(C) C.Ordem_Formas_Recebimento_Pagamento_Origem = Registro AndAlso C.Valor_Pago <> 0) Then
            Throw New Campo_Incorreto("Situação", "O lançamento na conta caderno feito neste recebimento já foi pago; desfaça-o antes.")
        End If
        If Bancarios.Any(Function(B) B.Ordem_Formas_Recebimento_Pagamento_Origem = Registro AndAlso B.Consolidado) Then
            Throw New Campo_Incorreto("Situação", "O lançamento bancário feito neste recebimento já foi conciliado.")
        End If
        Dim Retirada = CInt(Credito_Fornecedor_Acao_Valor_Movimentado.Retirada_Empresa_Para_Cliente).ToString()
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        For Each Entrada In Creditos.Where(Function(C) C.Ordem_Formas_Recebimento_Pagamento_Origem = Registro).ToList()
            If Entrada.Acao = Retirada Then
                Dim Ordem_Conta = Entrada.Ordem_Financeiro_Contas
                Dim Conta = Contas.Where(Function(C) C.Ordem = Ordem_Conta).FirstOrDefault()
                If Conta IsNot Nothing Then
                    Conta.Valor_Pago -= Entrada.Valor
                    Conta.Situacao = Aberto
                    Conta.Data_Pagamento = Nothing
                End If
            End If
            Creditos.Remove(Entrada)
        Next
        For Each Caderno In Cadernos.Where(Function(C) C.Ordem_Formas_Recebimento_Pagamento_Origem = Registro).ToList()
            Cadernos.Remove(Caderno)
        Next
        For Each Bancario In Bancarios.Where(Function(B) B.Ordem_Formas_Recebimento_Pagamento_Origem = Registro OrElse B.Ordem_Formas_Recebimento_Pagamento = Registro).ToList()
            If Bancario.Ordem_Formas_Recebimento_Pagamento_Origem = Registro Then
                Bancarios.Remove(Bancario)
            Else
                Bancario.Ordem_Cli_For = 0
                Bancario.Ordem_Formas_Recebimento_Pagamento = 0
            End If
        Next
    End Sub

    ''' <summary>The movement's financial order (Movimento.Ordem_Financeiro) its settlement's accounts were last written under.</summary>
    Public Property Ordem_Financeiro As Integer

    ''' <summary>
    ''' The movement's open accounts its settlement (Formas.Linha, written) makes in Contas: its cheques, card slips
    ''' and installments (cash makes none) each become an open account of the settlement's kind (Pagar_Receber), of
    ''' the form's kind, person (else the movement's), due date, value and cheque, card and bank data, of the
    ''' movement's branch and sellers (the settlement's when it names them) and chart of accounts Ordem_Plano_Contas3,
    ''' with the settlement as origin; the open accounts an earlier writing of it made are replaced. Once written
    ''' (Gravar) they make one group, the first one's Ordem (Ordem_Pai), which becomes the movement's Ordem_Financeiro.
    ''' </summary>
    Public Shared Sub Gerar_Contas_Movimento(Formas As Classe_Formas_Recebimento_Pagamento_v2, Movimento As Movimento, Ordem_Plano_Contas3 As Integer,
                                             Contas As ICollection(Of Financeiro_Contas), Gravar As Action)
        Dim Registro = Formas.Linha
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        For Each Anterior In Contas.Where(Function(C) C.Ordem_Formas_Recebimento_Pagamento_Origem = Registro.Ordem AndAlso C.Situacao = Aberto).ToList()
            Contas.Remove(Anterior)
        Next
        Dim Data = If(Registro.Data, Date.Today)
        Dim Novas = Formas.Formas_Contas.Select(Function(Forma) Formas.Conta_Da_Forma(Forma, Registro.Pagar_Receber, "Movimento " & Movimento.Sequencia,
                                                         If(Forma.Ordem_Cli_For <> 0, Forma.Ordem_Cli_For, Movimento.Ordem_Cli_For), Movimento.Ordem_Filial,
                                                         Ordem_Plano_Contas3, Movimento.Ordem_Vendedor1, Movimento.Ordem_Vendedor2, Data, Formas.Tela_Origem)).ToList()
        For Each Conta In Novas
            Contas.Add(Conta)
        Next
        Gravar()
        Dim Pai = If(Novas.Count = 0, 0, Novas(0).Ordem)
        For Each Conta In Novas
            Conta.Ordem_Pai = Pai
        Next
        Movimento.Ordem_Financeiro = Pai
    End Sub

    ''' <summary>
    ''' Adds in Contexto the settlement's forms (Formas_Contas) under the settlement written (Linha.Ordem; of its person
    ''' when a form names none) and the open account each becomes (Conta_Da_Forma, of the settlement's kind, described by
    ''' Descricao, of the branch, chart of accounts and sellers given, issued on Data, from the screen Origem), which are
    ''' returned.
    ''' </summary>
    Public Function Adicionar_Formas_Contas(Contexto As S9DbContext, Descricao As String, Ordem_Filial As Integer, Ordem_Plano_Contas3 As Integer,
                                            Vendedor1 As Integer, Vendedor2 As Integer, Data As Date, Origem As Tela_De_Origem) As List(Of Financeiro_Contas)
        Dim Contas As New List(Of Financeiro_Contas)
        For Each Forma In Formas_Contas.ToList()
            Forma.Ordem_Formas_Recebimento_Pagamento = _Linha.Ordem
            If Forma.Ordem_Cli_For = 0 Then Forma.Ordem_Cli_For = _Linha.Ordem_Cli_For
            Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)().Add(Forma)
            Dim Conta = Conta_Da_Forma(Forma, Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo_Recebimento_Pagamento), Descricao, Forma.Ordem_Cli_For, Ordem_Filial,
                                       Ordem_Plano_Contas3, Vendedor1, Vendedor2, Data, Origem)
            Contexto.Set(Of Financeiro_Contas)().Add(Conta)
            Contas.Add(Conta)
        Next
        Return Contas
    End Function

    ''' <summary>
    ''' The open account a form of this settlement (a cheque, card slip or installment) becomes once the settlement is
    ''' written: of the form's kind, due date, value and cheque, card and bank data, of the person, branch, chart of
    ''' accounts and kind (Pagar_Receber) given, issued on Data, with the settlement's cash register, description (else
    ''' Descricao) and sellers (else Vendedor1, Vendedor2), and the settlement as its origin.
    ''' </summary>
    Public Function Conta_Da_Forma(Forma As Financeiro_Formas_Recebimento_Pagamento_Contas_v2, Pagar_Receber As String, Descricao As String,
                                   Ordem_Cli_For As Integer, Ordem_Filial As Integer, Ordem_Plano_Contas3 As Integer, Vendedor1 As Integer,
                                   Vendedor2 As Integer, Data As Date, Origem As Tela_De_Origem) As Financeiro_Contas
        Return New Financeiro_Contas With {
            .Pagar_Receber = Pagar_Receber, .Tipo = Forma.Tipo, .Descricao = If(Descricao_Contas, Descricao), .Ordem_Cli_For = Ordem_Cli_For,
            .Ordem_Vendedor1 = If(Ordem_Vendedor1 <> 0, Ordem_Vendedor1, Vendedor1), .Ordem_Vendedor2 = If(Ordem_Vendedor2 <> 0, Ordem_Vendedor2, Vendedor2),
            .Ordem_Filial = Ordem_Filial, .Ordem_Plano_Contas3 = Ordem_Plano_Contas3, .Ordem_Caixa = _Linha.Ordem_Caixa, .Data_Emissao = Data,
            .Data_Vencimento = Forma.Data_Vencimento, .Valor_Base = Forma.Valor, .Valor_Total = Forma.Valor, .Valor_Taxa = Forma.Valor_Taxa,
            .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto),
            .Cheque_Numero = Forma.Cheque_Numero, .Cheque_Chave_Unica = Forma.Cheque_Chave_Unica, .Ordem_Banco = Forma.Ordem_Banco,
            .Cartao_Numero = Forma.Cartao_Numero, .Ordem_Administradora_Cartao = Forma.Ordem_Administradora_Cartao,
            .Ordem_Conta_Bancaria = Forma.Ordem_Conta_Bancaria, .Conta_Prevista = Forma.Conta_Prevista, .Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(Origem),
            .Ordem_Formas_Recebimento_Pagamento_Origem = _Linha.Ordem}
    End Function

    ''' <summary>
    ''' Reads the settlement of the movement Ordem_Movimento: its amounts and charges, and its cheques, card slips and
    ''' installments back into the sub-controllers. False when the movement has none, the settlement then empty (Nova_Linha).
    ''' </summary>
    Public Function Acha1(Ordem_Movimento As Integer) As Boolean
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Registro = Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().AsNoTracking().Where(Function(R) R.Ordem_Movimento = Ordem_Movimento).
                OrderByDescending(Function(R) R.Ordem).FirstOrDefault()
            If Registro Is Nothing Then
                Nova_Linha()
                Return False
            End If
            Dim Ordem_Registro = Registro.Ordem
            Dim Formas = Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)().AsNoTracking().
                Where(Function(F) F.Ordem_Formas_Recebimento_Pagamento = Ordem_Registro).OrderBy(Function(F) F.Numero_Parcela).ToList()
            _Linha = Registro
            _Juros = Registro.Juros
            _Multa = Registro.Multa
            _Desconto = Registro.Desconto
            _Ajuste = Registro.Ajuste
            Dim Cheques = Classe_Financeiro_Contas_Filtros_v2.Codigos_Cheque()
            Dim Cartoes = Classe_Financeiro_Contas_Filtros_v2.Codigos_Cartao()
            Controlador_Cheques.Lista_Formas_Contas.Clear()
            Controlador_Cartoes.Lista_Formas_Contas.Clear()
            Controlador_Parcelamento.Lista_Formas_Contas.Clear()
            For Each Forma In Formas
                If Cheques.Contains(Forma.Tipo) Then
                    Controlador_Cheques.Lista_Formas_Contas.Add(Forma)
                ElseIf Cartoes.Contains(Forma.Tipo) Then
                    Controlador_Cartoes.Lista_Formas_Contas.Add(Forma)
                Else
                    Controlador_Parcelamento.Lista_Formas_Contas.Add(Forma)
                End If
            Next
        End Using
        _Ocorreu_Alteracao = False
        Envia_Propriedade_Alterada("")
        Return True
    End Function

    ''' <summary>
    ''' Empties the settlement, as for a movement that has none: nothing paid, no charges, no cheques, card slips or
    ''' installments, of the same branch and kind (the register and person chosen are kept).
    ''' </summary>
    Public Sub Nova_Linha()
        _Linha = New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Ordem_Filial = _Linha.Ordem_Filial, .Pagar_Receber = _Linha.Pagar_Receber}
        _Juros = 0D : _Multa = 0D : _Desconto = 0D : _Ajuste = 0D
        Controlador_Cheques.Lista_Formas_Contas.Clear()
        Controlador_Cartoes.Lista_Formas_Contas.Clear()
        Controlador_Parcelamento.Lista_Formas_Contas.Clear()
        _Ocorreu_Alteracao = False
        Envia_Propriedade_Alterada("")
    End Sub

    ''' <summary>
    ''' Receives the settlement confirmed for the movement it was opened for (Linha.Ordem_Movimento, else the exit of
    ''' the branch of Sequencia_Movimento_Primario still waiting for its payment): writes it as that movement's
    ''' settlement, marks the movement's financial part effected and releases it from the cashier who held it; each
    ''' account then records the movement and its place among the accounts received.
    ''' </summary>
    Public Sub Receber_Parcela()
        Dim Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        If _Linha.Ordem_Movimento = 0 AndAlso Sequencia_Movimento_Primario <> 0 Then
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                _Linha.Ordem_Movimento = Movimento_Primario(Contexto.Set(Of View_Movimento_Pesquisa)().AsNoTracking(), Sequencia_Movimento_Primario, Filial)
            End Using
        End If
        Gravar_Linha()
        Dim Ordem_Movimento = _Linha.Ordem_Movimento
        If Ordem_Movimento <> 0 Then
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Recebido = Contexto.Set(Of Movimento)().FirstOrDefault(Function(M) M.Ordem = Ordem_Movimento)
                If Recebido IsNot Nothing Then
                    Recebido.Efetivado_Financeiro = True
                    Recebido.Ordem_Funcionario_Checkout = 0
                    ' The cashier's list and the movement searches read it from the movement's search row.
                    Dim Pesquisa = Contexto.Set(Of View_Movimento_Pesquisa)().Find(Ordem_Movimento)
                    If Pesquisa IsNot Nothing Then Pesquisa.Financeiro_Efetivado = True
                    Contexto.SaveChanges()
                End If
            End Using
        End If
        Identificar_Contas_Recebidas(If(Ordem_Movimento = 0, CType(Nothing, Integer?), Ordem_Movimento))
    End Sub

    ''' <summary>The exit of the branch with the sequence given whose stock is effected and payment is not (0 when none).</summary>
    Public Shared Function Movimento_Primario(Movimentos As IQueryable(Of View_Movimento_Pesquisa), Sequencia As Integer, Filial As Integer) As Integer
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Return Movimentos.Where(Function(M) M.Entrada_Saida = Saida AndAlso M.Sequencia = Sequencia AndAlso M.Estoque_Efetivado AndAlso
                                            Not M.Financeiro_Efetivado AndAlso Not M.Desefetivado AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial)).
            Select(Function(M) M.Ordem_Movimento).FirstOrDefault()
    End Function

    ''' <summary>Each account received records the movement it came from (with its sequence) and its place among the accounts.</summary>
    Public Sub Identificar_Contas_Recebidas(Ordem_Movimento As Integer?)
        Dim Contas = If(_Lista_Informacoes_Contas, New ObservableCollection(Of Informacoes_Contas_Recebimento_Pagamento)).ToList()
        For I = 0 To Contas.Count - 1
            Contas(I).Ordem_Mov_Prim = Ordem_Movimento
            Contas(I).Sequencia_Conta_Financeiro = Sequencia_Movimento_Primario
            Contas(I).QTDE_Parc = Contas.Count
            Contas(I).Sub_Seq = I + 1
        Next
    End Sub
#End Region

#Region "Verificações do movimento"

    ''' <summary>The installment plan made for the settlement (its installments), Nothing while none was made.</summary>
    Public ReadOnly Property Parcelamento As Classe_Formas_Recebimento_Pagamento_Parcela_v2
        Get
            Return If(Controlador_Parcelamento IsNot Nothing AndAlso Controlador_Parcelamento.Lista_Formas_Contas.Count > 0, Controlador_Parcelamento, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Before a movement is written with its settlement: every card slip must name its card (administrator) and
    ''' carry a value above zero. Raises Campo_Obrigatorio_Branco (Cartão) or Campo_Incorreto (Valor) otherwise.
    ''' </summary>
    Public Sub Verificar_Forma_Pagamento_Cartao()
        For Each Forma In Controlador_Cartoes.Lista_Formas_Contas
            If Forma.Ordem_Administradora_Cartao = 0 Then Throw New Campo_Obrigatorio_Branco("Cartão")
            If Forma.Valor <= 0 Then Throw New Campo_Incorreto("Valor", "Há uma parcela de cartão sem valor.")
        Next
    End Sub

    ''' <summary>
    ''' The payment typed covers what is to be paid: raises Campo_Incorreto (Valor) while some of it has no form of
    ''' payment yet.
    ''' </summary>
    Public Sub Validar_Dados()
        If Valor_Faltante > 0 Then Throw New Campo_Incorreto("Valor", "Falta informar a forma de pagamento de " & Valor_Faltante.ToString("N2") & ".")
    End Sub

    ''' <summary>
    ''' The check of the settlement against the web finance service of the web edition. This edition keeps its
    ''' finance in its own database and has no such service set, so there is nothing to agree with: True, and the
    ''' balloon (Balao) gets no message.
    ''' </summary>
    Public Function Valida_Financeiro_Freesoft_Web(Balao As Object) As Boolean
        Return True
    End Function

#End Region

End Class
