Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Financeiro_Formas_Recebimento_Pagamento_v2: one settlement of accounts, with the amounts paid
''' in cash, on the tab account and from credit, the interest, fine, discount and adjustment charged and the change
''' given (its cheques, cards and installments are Financeiro_Formas_Recebimento_Pagamento_Contas_v2 rows).
''' </summary>
Public Class Financeiro_Formas_Recebimento_Pagamento_v2
    Inherits BindableBase

    Private _Ordem As Integer
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
        End Set
    End Property

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _Ordem_Caixa As Integer
    Public Property Ordem_Caixa As Integer
        Get
            Return _Ordem_Caixa
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Caixa, value)
        End Set
    End Property

    Private _Pagar_Receber As String
    Public Property Pagar_Receber As String
        Get
            Return _Pagar_Receber
        End Get
        Set(value As String)
            SetProperty(_Pagar_Receber, value)
        End Set
    End Property

    Private _Data As Date?
    Public Property Data As Date?
        Get
            Return _Data
        End Get
        Set(value As Date?)
            SetProperty(_Data, value)
        End Set
    End Property

    Private _Dinheiro_Valor As Decimal
    Public Property Dinheiro_Valor As Decimal
        Get
            Return _Dinheiro_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Dinheiro_Valor, value)
        End Set
    End Property

    Private _Conta_Caderno_Valor As Decimal
    Public Property Conta_Caderno_Valor As Decimal
        Get
            Return _Conta_Caderno_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Conta_Caderno_Valor, value)
        End Set
    End Property

    Private _Credito_Valor As Decimal
    Public Property Credito_Valor As Decimal
        Get
            Return _Credito_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Credito_Valor, value)
        End Set
    End Property

    Private _Juros As Decimal
    Public Property Juros As Decimal
        Get
            Return _Juros
        End Get
        Set(value As Decimal)
            SetProperty(_Juros, value)
        End Set
    End Property

    Private _Multa As Decimal
    Public Property Multa As Decimal
        Get
            Return _Multa
        End Get
        Set(value As Decimal)
            SetProperty(_Multa, value)
        End Set
    End Property

    Private _Desconto As Decimal
    Public Property Desconto As Decimal
        Get
            Return _Desconto
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto, value)
        End Set
    End Property

    Private _Ajuste As Decimal
    Public Property Ajuste As Decimal
        Get
            Return _Ajuste
        End Get
        Set(value As Decimal)
            SetProperty(_Ajuste, value)
        End Set
    End Property

    Private _Troco As Decimal
    Public Property Troco As Decimal
        Get
            Return _Troco
        End Get
        Set(value As Decimal)
            SetProperty(_Troco, value)
        End Set
    End Property

    Private _Valor_Total As Decimal
    Public Property Valor_Total As Decimal
        Get
            Return _Valor_Total
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Total, value)
        End Set
    End Property

    Private _Vale_Valor As Decimal
    Public Property Vale_Valor As Decimal
        Get
            Return _Vale_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Vale_Valor, value)
        End Set
    End Property

    Private _Conta_Bancaria_Valor As Decimal
    Public Property Conta_Bancaria_Valor As Decimal
        Get
            Return _Conta_Bancaria_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Conta_Bancaria_Valor, value)
        End Set
    End Property

    Private _Ordem_Movimento As Integer
    ''' <summary>The movement (sale, entry) the settlement belongs to, when it belongs to one.</summary>
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    Private _Ordem_Entidade_Beneficiaria_Troco As Integer
    Public Property Ordem_Entidade_Beneficiaria_Troco As Integer
        Get
            Return _Ordem_Entidade_Beneficiaria_Troco
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Entidade_Beneficiaria_Troco, value)
        End Set
    End Property

    ''' <summary>The employee who received or paid (the cashier).</summary>
    Private _Ordem_Usuario_Caixa As Integer
    Public Property Ordem_Usuario_Caixa As Integer
        Get
            Return _Ordem_Usuario_Caixa
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Usuario_Caixa, value)
        End Set
    End Property

End Class
