Imports JaltaRio_Classe_Dados

''' <summary>
''' An account being settled on the receipt/payment screen: its value, the taxes withheld from it (not received),
''' its due date, its customer/supplier and, when it is a stored account, its Ordem. Ratear_Valores of the
''' settlement fills its share of the interest, fine, discount and adjustment and what was paid of it.
''' </summary>
Public Class Informacoes_Contas_Recebimento_Pagamento
    Inherits BindableBase

    Public Property Ordem_Conta As Integer
    Public Property Ordem_Cli_For As Integer
    Public Property Valor_Conta As Decimal
    Public Property Valor_Retencao As Decimal
    Public Property Data_Vencimento As Date?
    Public Property Valor_Juros As Decimal
    Public Property Valor_Multa As Decimal
    Public Property Valor_Desconto As Decimal
    Public Property Valor_Ajuste As Decimal
    ''' <summary>What was paid of this account.</summary>
    Public Property Valor_Recebido As Decimal
    ''' <summary>The movement the account comes from, once received (Receber_Parcela); Nothing for an account of no movement.</summary>
    Public Property Ordem_Mov_Prim As Integer?
    ''' <summary>The sequence of that movement.</summary>
    Public Property Sequencia_Conta_Financeiro As Integer
    ''' <summary>How many accounts the receipt settled, and this one's place among them (parcel Sub_Seq of QTDE_Parc).</summary>
    Public Property QTDE_Parc As Integer
    Public Property Sub_Seq As Integer
    ''' <summary>The receipt (Recibos) issued for the account, 0 while none.</summary>
    Public Property Ordem_Recibo As Integer

    ''' <summary>What the account comes to: its value less the withheld taxes, with its share of the charges.</summary>
    Public ReadOnly Property Valor_Devido As Decimal
        Get
            Return Valor_Conta - Valor_Retencao + Valor_Juros + Valor_Multa + Valor_Ajuste - Valor_Desconto
        End Get
    End Property

    ''' <summary>What is still owed of this account after the settlement.</summary>
    Public ReadOnly Property Valor_Restante As Decimal
        Get
            Return Math.Max(Valor_Devido - Valor_Recebido, 0D)
        End Get
    End Property

End Class
