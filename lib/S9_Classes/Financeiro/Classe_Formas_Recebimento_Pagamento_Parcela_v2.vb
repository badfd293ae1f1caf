Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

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
    Private _Lista_Formas_Contas As ObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2) = New JaltaRio_Funcoes.JaltaRio.Async.AsyncObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)

    Public Sub New(Tipo_RecPag As Pagar_Receber)
        Me.Tipo_RecPag = Tipo_RecPag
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

    ''' <summary>The units Tipo_Intervalo offers.</summary>
    Public ReadOnly Property Tipos_De_Intervalo As Array
        Get
            Return [Enum].GetValues(GetType(Unidade_Medida_Intervalo))
        End Get
    End Property

    ''' <summary>The total of the installments entered.</summary>
    Public ReadOnly Property Total As Decimal
        Get
            Return Lista_Formas_Contas.Sum(Function(P) P.Valor)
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
    ''' (0: no limit). Raises Campo_Obrigatorio_Branco or Valor_Fora_Limites.
    ''' </summary>
    Protected Sub Validar_Parcelas(Maximo_Parcelas As Integer)
        If Valor <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor")
        If Quantidade_Parcelas < 1 OrElse (Maximo_Parcelas > 0 AndAlso Quantidade_Parcelas > Maximo_Parcelas) Then
            Throw New Valor_Fora_Limites("Parcelas", 1, If(Maximo_Parcelas > 0, Maximo_Parcelas, Integer.MaxValue))
        End If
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
        Dim Primeira = If(Data_Inicial, Date.Today).Date
        Dim Geradas As New List(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)
        For Numero = 1 To Quantidade
            Dim Vencimento = If(Tipo_Intervalo = Unidade_Medida_Intervalo.Meses,
                                Primeira.AddMonths((Numero - 1) * Intervalo_Parcelas),
                                Primeira.AddDays((Numero - 1) * Intervalo_Parcelas))
            Geradas.Add(New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {
                .Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo),
                .Numero_Parcela = Numero,
                .Quantidade_Parcelas = Quantidade,
                .Data_Vencimento = Vencimento,
                .Valor = If(Numero = 1, Valor - Valor_Parcela * (Quantidade - 1), Valor_Parcela)})
        Next
        For Each Parcela In Geradas
            Lista_Formas_Contas.Add(Parcela)
        Next
        Envia_Propriedade_Alterada("Total")
        Return Geradas
    End Function

    ''' <summary>Takes the installments given out of Lista_Formas_Contas.</summary>
    Public Sub Remover_Contas(Parcelas As IEnumerable(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2))
        For Each Parcela In Parcelas.ToList()
            Lista_Formas_Contas.Remove(Parcela)
        Next
        Envia_Propriedade_Alterada("Total")
    End Sub

End Class
