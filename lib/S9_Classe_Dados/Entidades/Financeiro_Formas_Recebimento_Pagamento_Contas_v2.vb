Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Financeiro_Formas_Recebimento_Pagamento_Contas_v2.
''' </summary>
Public Class Financeiro_Formas_Recebimento_Pagamento_Contas_v2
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

    Private _Ordem_Formas_Recebimento_Pagamento As Integer
    Public Property Ordem_Formas_Recebimento_Pagamento As Integer
        Get
            Return _Ordem_Formas_Recebimento_Pagamento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Formas_Recebimento_Pagamento, value)
        End Set
    End Property

    Private _Tipo As String
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

    Private _Numero_Parcela As Integer
    Public Property Numero_Parcela As Integer
        Get
            Return _Numero_Parcela
        End Get
        Set(value As Integer)
            SetProperty(_Numero_Parcela, value)
        End Set
    End Property

    Private _Quantidade_Parcelas As Integer
    Public Property Quantidade_Parcelas As Integer
        Get
            Return _Quantidade_Parcelas
        End Get
        Set(value As Integer)
            SetProperty(_Quantidade_Parcelas, value)
        End Set
    End Property

    Private _Data_Vencimento As Date?
    Public Property Data_Vencimento As Date?
        Get
            Return _Data_Vencimento
        End Get
        Set(value As Date?)
            SetProperty(_Data_Vencimento, value)
        End Set
    End Property

    Private _Valor As Decimal
    Public Property Valor As Decimal
        Get
            Return _Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Valor, value)
        End Set
    End Property

    Private _Ordem_Banco As Integer
    Public Property Ordem_Banco As Integer
        Get
            Return _Ordem_Banco
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Banco, value)
        End Set
    End Property

    Private _Agencia As String
    Public Property Agencia As String
        Get
            Return _Agencia
        End Get
        Set(value As String)
            SetProperty(_Agencia, value)
        End Set
    End Property

    Private _Conta As String
    Public Property Conta As String
        Get
            Return _Conta
        End Get
        Set(value As String)
            SetProperty(_Conta, value)
        End Set
    End Property

    Private _Cheque_Numero As String
    Public Property Cheque_Numero As String
        Get
            Return _Cheque_Numero
        End Get
        Set(value As String)
            SetProperty(_Cheque_Numero, value)
        End Set
    End Property

    Private _Cheque_Chave_Unica As String
    Public Property Cheque_Chave_Unica As String
        Get
            Return _Cheque_Chave_Unica
        End Get
        Set(value As String)
            SetProperty(_Cheque_Chave_Unica, value)
        End Set
    End Property

    Private _Ordem_Administradora_Cartao As Integer
    Public Property Ordem_Administradora_Cartao As Integer
        Get
            Return _Ordem_Administradora_Cartao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Administradora_Cartao, value)
        End Set
    End Property

    Private _Cartao_Numero As String
    Public Property Cartao_Numero As String
        Get
            Return _Cartao_Numero
        End Get
        Set(value As String)
            SetProperty(_Cartao_Numero, value)
        End Set
    End Property

    Private _Ordem_Conta_Bancaria As Integer
    Public Property Ordem_Conta_Bancaria As Integer
        Get
            Return _Ordem_Conta_Bancaria
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Conta_Bancaria, value)
        End Set
    End Property

    Private _Conta_Prevista As Boolean
    Public Property Conta_Prevista As Boolean
        Get
            Return _Conta_Prevista
        End Get
        Set(value As Boolean)
            SetProperty(_Conta_Prevista, value)
        End Set
    End Property

    Private _Valor_Taxa As Decimal
    Public Property Valor_Taxa As Decimal
        Get
            Return _Valor_Taxa
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Taxa, value)
        End Set
    End Property

End Class
