Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' A form of payment paid in installments (cheques, cards, the installments of a receivable): Valor is divided
''' into Quantidade_Parcelas installments, the first due on Data_Inicial (today when empty) and each next one
''' Intervalo_Parcelas days or months (Tipo_Intervalo) later; the installments go to Lista_Formas_Contas.
''' </summary>
Public Class Classe_Formas_Recebimento_Pagamento_Parcela_v2
    Inherits BindableBase

    Private _Valor As Decimal
    Private _Quantidade_Parcelas As Integer = 1
    Private _Intervalo_Parcelas As Integer = 30
    Private _Tipo_Intervalo As Unidade_Medida_Intervalo = Unidade_Medida_Intervalo.Dias
    Private _Data_Inicial As Date?

    Public ReadOnly Property Tipo_RecPag As Pagar_Receber
    ''' <summary>The settings of the settlement screen (limits and defaults), when there is one.</summary>
    Public Property Configuracoes As Classe_Financeiro_Contas_Configuracoes_v2
    ''' <summary>The kind of account the installments of a receivable are made as (boleto, carnê, carteira ...).</summary>
    Public Property Tipo_Parcelamento As Tipos_Conta = Tipos_Conta.Carteira
    ''' <summary>The installments are forecast accounts (not yet due for real).</summary>
    Public Property Conta_Prevista As Boolean
    Public ReadOnly Property Detalhe_Conta_Bancaria As New Detalhes_Sub_Tabela(Of Contas_Bancarias, Financeiro_Formas_Recebimento_Pagamento_Contas_v2)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Private _Lista_Formas_Contas As ObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2) = New JaltaRio_Funcoes.JaltaRio.Async.AsyncObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)

    Public Sub New(Tipo_RecPag As Pagar_Receber)
        Me.Tipo_RecPag = Tipo_RecPag
        AddHandler PropertyChanged, Sub(O, E) If E.PropertyName = "Total" Then Envia_Propriedade_Alterada("Total_Formas_Contas")
    End Sub

    ''' <summary>The forms of payment the customer may buy with (its register's Compra_* fields).</summary>
    Public ReadOnly Property Permissoes_Cli_For As New Permissoes_Formas_Recebimento
    ''' <summary>The forms of payment the price tables of the sale allow (off until a sale's tables are given).</summary>
    Public ReadOnly Property Permissoes_Tabela_Preco As New Permissoes_Formas_Recebimento With {.Validar = False}

    ''' <summary>Raises Campo_Incorreto (field Tipo) when the customer or the sale's price tables do not allow the kind of account Tipo.</summary>
    Protected Sub Verificar_Permissoes(Tipo As Tipos_Conta)
        Dim Nome = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Tipo)
        If Not Permissoes_Cli_For.Permite(Tipo) Then Throw New Campo_Incorreto("Tipo", "O cliente não pode comprar com " & Nome & ".")
        If Not Permissoes_Tabela_Preco.Permite(Tipo) Then Throw New Campo_Incorreto("Tipo", "A tabela de preço da venda não permite " & Nome & ".")
    End Sub

    ''' <summary>The installments entered (a screen may hand its own collection to edit).</summary>
    Public Property Lista_Formas_Contas As ObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)
        Get
            Return _Lista_Formas_Contas
        End Get
        Set(value As ObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2))
            SetProperty(_Lista_Formas_Contas, value)
            Envia_Propriedade_Alterada("Total")
        End Set
    End Property

    Public Property Valor As Decimal
        Get
            Return _Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Valor, value)
        End Set
    End Property

    Public Property Quantidade_Parcelas As Integer
        Get
            Return _Quantidade_Parcelas
        End Get
        Set(value As Integer)
            SetProperty(_Quantidade_Parcelas, value)
        End Set
    End Property

    Public Property Intervalo_Parcelas As Integer
        Get
            Return _Intervalo_Parcelas
        End Get
        Set(value As Integer)
            SetProperty(_Intervalo_Parcelas, value)
        End Set
    End Property

    Public Property Tipo_Intervalo As Unidade_Medida_Intervalo
        Get
            Return _Tipo_Intervalo
        End Get
        Set(value As Unidade_Medida_Intervalo)
            SetProperty(_Tipo_Intervalo, value)
        End Set
    End Property

    Public Property Data_Inicial As Date?
        Get
            Return _Data_Inicial
        End Get
        Set(value As Date?)
            SetProperty(_Data_Inicial, value)
        End Set
    End Property

    ''' <summary>The units Tipo_Intervalo offers, as the cheques panel lists them: the unit (Id) by its name (Nome_Exibicao).</summary>
    Public ReadOnly Property Tipos_De_Intervalo As List(Of Tipo_De_Intervalo)
        Get
            Return [Enum].GetValues(GetType(Unidade_Medida_Intervalo)).Cast(Of Unidade_Medida_Intervalo)().
                Select(Function(U) New Tipo_De_Intervalo With {.Id = U, .Nome_Exibicao = U.ToString()}).ToList()
        End Get
    End Property

    Public Class Tipo_De_Intervalo
        Public Property Id As Unidade_Medida_Intervalo
        Public Property Nome_Exibicao As String
    End Class

    ''' <summary>The total of the installments entered.</summary>
    Public ReadOnly Property Total As Decimal
        Get
            Return Lista_Formas_Contas.Sum(Function(P) P.Valor)
        End Get
    End Property

    ''' <summary>The same total, as the add screens of the cash register movement bind it (notified with Total).</summary>
    Public ReadOnly Property Total_Formas_Contas As Decimal
        Get
            Return Total
        End Get
    End Property

    ''' <summary>Whether installments were entered.</summary>
    Public ReadOnly Property Tem_Parcelas As Boolean
        Get
            Return Lista_Formas_Contas IsNot Nothing AndAlso Lista_Formas_Contas.Count > 0
        End Get
    End Property

    ''' <summary>Clears what is being typed (value, installments, first due date), keeping the installments entered.</summary>
    Public Overridable Sub Limpar_Propriedades()
        Valor = 0
        Quantidade_Parcelas = 1
        Data_Inicial = Nothing
    End Sub

    ''' <summary>
    ''' Checks what is being typed: a value above zero and at least one installment, no more than Maximo_Parcelas
    ''' and the last one due no more than Maximo_Dias days from today (0: no limit). Raises Campo_Obrigatorio_Branco
    ''' or Valor_Fora_Limites.
    ''' </summary>
    Protected Sub Validar_Parcelas(Maximo_Parcelas As Integer, Optional Maximo_Dias As Integer = 0)
        If Valor <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor")
        If Quantidade_Parcelas < 1 OrElse (Maximo_Parcelas > 0 AndAlso Quantidade_Parcelas > Maximo_Parcelas) Then
            Throw New Valor_Fora_Limites("Qtde.", 1, If(Maximo_Parcelas > 0, Maximo_Parcelas, Integer.MaxValue))
        End If
        If Maximo_Dias > 0 AndAlso (Vencimento(Quantidade_Parcelas) - Date.Today).TotalDays > Maximo_Dias Then
            Throw New Valor_Fora_Limites("Vencimento", Date.Today, Date.Today.AddDays(Maximo_Dias),
                                         "A última parcela não pode vencer depois de " & Maximo_Dias & " dias.")
        End If
    End Sub

    ''' <summary>The due date of installment Numero (1 and up).</summary>
    Private Function Vencimento(Numero As Integer) As Date
        Dim Primeira = If(Data_Inicial, Date.Today).Date
        Return If(Tipo_Intervalo = Unidade_Medida_Intervalo.Meses,
                  Primeira.AddMonths((Numero - 1) * Intervalo_Parcelas),
                  Primeira.AddDays((Numero - 1) * Intervalo_Parcelas))
    End Function

    ''' <summary>
    ''' Takes the installment defaults of the settings: the interval and its unit, the kind of account, and the
    ''' first installment due one interval from today.
    ''' </summary>
    Public Sub Aplica_Valores_Padrao()
        If Configuracoes Is Nothing Then Exit Sub
        Intervalo_Parcelas = Configuracoes.Parcelamento_Prazo
        Tipo_Intervalo = Configuracoes.Parcelamento_Tipo_Intervalo
        Tipo_Parcelamento = Configuracoes.Parcelamento_Tipo_Parcelamento
        Data_Inicial = If(Tipo_Intervalo = Unidade_Medida_Intervalo.Meses, Date.Today.AddMonths(Intervalo_Parcelas), Date.Today.AddDays(Intervalo_Parcelas))
        Envia_Propriedade_Alterada("Tipo_Parcelamento")
    End Sub

    ''' <summary>Raises Campo_Incorreto (field Valor) unless there is a value above zero to divide.</summary>
    Public Sub Validar_Valor_Parcelamento()
        If Valor <= 0 Then Throw New Campo_Incorreto("Valor", "Informe o valor a parcelar.")
    End Sub

    ''' <summary>
    ''' Adds the installments of a receivable: Valor in Quantidade_Parcelas accounts of the kind Tipo_Parcelamento,
    ''' within the most installments and days of the settings, on the bank account chosen, forecast when
    ''' Conta_Prevista.
    ''' </summary>
    Public Sub Adiciona_Parcelamento()
        If Tipo_RecPag = Pagar_Receber.Receber Then Verificar_Permissoes(Tipo_Parcelamento)
        Validar_Parcelas(If(Configuracoes Is Nothing, 0, Configuracoes.Parcelamento_Maxima_Parcelas),
                         If(Configuracoes Is Nothing, 0, Configuracoes.Parcelamento_Maxima_Dias))
        For Each Parcela In Gerar_Parcelas(Tipo_Parcelamento)
            Parcela.Conta_Prevista = Conta_Prevista
            Parcela.Ordem_Conta_Bancaria = CInt(Val(If(Detalhe_Conta_Bancaria.Valor_Salvar, 0)))
        Next
        Limpar_Propriedades()
    End Sub

    ''' <summary>
    ''' Divides Valor into Quantidade_Parcelas installments of the account kind Tipo and adds them to
    ''' Lista_Formas_Contas: each gets the value rounded down to the cent, the first one also the cents left over;
    ''' the first is due on Data_Inicial (today when empty), each next one Intervalo_Parcelas days or months later.
    ''' Returns the installments added.
    ''' </summary>
    Protected Function Gerar_Parcelas(Tipo As System.Enum) As List(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)
        Dim Quantidade = Math.Max(Quantidade_Parcelas, 1)
        Dim Valor_Parcela = Math.Floor(Valor * 100D / Quantidade) / 100D
        Dim Geradas As New List(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)
        For Numero = 1 To Quantidade
            Geradas.Add(New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {
                .Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo),
                .Numero_Parcela = Numero,
                .Quantidade_Parcelas = Quantidade,
                .Data_Vencimento = Vencimento(Numero),
                .Valor = If(Numero = 1, Valor - Valor_Parcela * (Quantidade - 1), Valor_Parcela)})
        Next
        For Each Parcela In Geradas
            Lista_Formas_Contas.Add(Parcela)
        Next
        Envia_Propriedade_Alterada("Total")
        Return Geradas
    End Function

    Private _Ordem_Tabela_Preco As Integer
    ''' <summary>The price table whose payment plan the value may be divided by (Dividir_Pela_Tabela_Preco).</summary>
    Public Property Ordem_Tabela_Preco As Integer
        Get
            Return _Ordem_Tabela_Preco
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tabela_Preco, value)
            Envia_Propriedade_Alterada("Tabela_De_Preco_Habilitada")
        End Set
    End Property

    ''' <summary>The division by the price table is offered only when a price table is given.</summary>
    Public ReadOnly Property Tabela_De_Preco_Habilitada As System.Windows.Visibility
        Get
            Return If(Ordem_Tabela_Preco <> 0, System.Windows.Visibility.Visible, System.Windows.Visibility.Collapsed)
        End Get
    End Property

    ''' <summary>The payment plan of the price table Ordem_Tabela: its installments in order.</summary>
    Public Shared Function Plano_Tabela(Ordem_Tabela As Integer) As List(Of View_Configuracoes_Tabelas_Divisao)
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Return Contexto.Set(Of View_Configuracoes_Tabelas_Divisao)().Where(Function(D) D.Ordem_Configuracao_Tabela = Ordem_Tabela).
                OrderBy(Function(D) D.Numero_Parcela).ToList()
        End Using
    End Function

    ''' <summary>
    ''' Divides Valor by a price table's payment plan into installments of the account kind Tipo and adds them to
    ''' Lista_Formas_Contas: each takes its share of the plan's total, rounded to the cent, the last one what is left;
    ''' each is due its interval (days "D" or months "M") after the one before, the first counted from Data_Inicial
    ''' (today when empty); a fixed due one ("V") falls on the date of the one before. Raises Campo_Incorreto when the
    ''' table has no plan. Returns the installments added.
    ''' </summary>
    Public Function Dividir_Pelo_Plano(Plano As IEnumerable(Of View_Configuracoes_Tabelas_Divisao), Tipo As System.Enum) As List(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)
        Dim Parcelas = Plano.OrderBy(Function(P) P.Numero_Parcela).ToList()
        Dim Total_Plano = Parcelas.Sum(Function(P) P.Percentual_Sobre_Total)
        If Parcelas.Count = 0 OrElse Total_Plano <= 0 Then Throw New Campo_Incorreto("Tabela de Preço", "A tabela de preço não tem plano de pagamento.")
        Dim Data = If(Data_Inicial, Date.Today).Date
        Dim Restante = Valor
        Dim Geradas As New List(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)
        For Indice = 0 To Parcelas.Count - 1
            Dim Parcela = Parcelas(Indice)
            Select Case If(Parcela.Tipo_Intervalo, "").Trim().ToUpperInvariant()
                Case "M" : Data = Data.AddMonths(Parcela.Qtde_Intervalo)
                Case "D" : Data = Data.AddDays(Parcela.Qtde_Intervalo)
            End Select
            Dim Valor_Parcela = If(Indice = Parcelas.Count - 1, Restante, Math.Round(Valor * Parcela.Percentual_Sobre_Total / Total_Plano, 2))
            Restante -= Valor_Parcela
            Geradas.Add(New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {
                .Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo),
                .Numero_Parcela = Indice + 1,
                .Quantidade_Parcelas = Parcelas.Count,
                .Data_Vencimento = Data,
                .Valor = Valor_Parcela})
        Next
        For Each Parcela In Geradas
            Lista_Formas_Contas.Add(Parcela)
        Next
        Envia_Propriedade_Alterada("Total")
        Return Geradas
    End Function

    ''' <summary>
    ''' Adds the installments of a receivable divided by the payment plan of the price table Ordem_Tabela (of the
    ''' kind Tipo_Parcelamento, on the bank account chosen, forecast when Conta_Prevista).
    ''' </summary>
    Public Sub Adicionar_Divisao_Tabela(Ordem_Tabela As Integer)
        If Tipo_RecPag = Pagar_Receber.Receber Then Verificar_Permissoes(Tipo_Parcelamento)
        For Each Parcela In Dividir_Pelo_Plano(Plano_Tabela(Ordem_Tabela), Tipo_Parcelamento)
            Parcela.Conta_Prevista = Conta_Prevista
            Parcela.Ordem_Conta_Bancaria = CInt(Val(If(Detalhe_Conta_Bancaria.Valor_Salvar, 0)))
        Next
        Limpar_Propriedades()
    End Sub

    ''' <summary>Takes the installments given out of Lista_Formas_Contas.</summary>
    Public Sub Remover_Contas(Parcelas As IEnumerable(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2))
        For Each Parcela In Parcelas.ToList()
            Lista_Formas_Contas.Remove(Parcela)
        Next
        Envia_Propriedade_Alterada("Total")
    End Sub

End Class
