Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Financeiro_Credito.
''' </summary>
Public Class View_Financeiro_Credito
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

    ''' <summary>The account the credit entry made or settled.</summary>
    Private _Ordem_Financeiro_Contas As Integer
    Public Property Ordem_Financeiro_Contas As Integer
        Get
            Return _Ordem_Financeiro_Contas
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Financeiro_Contas, value)
        End Set
    End Property

    ''' <summary>The day of the entry.</summary>
    Private _Data As Date?
    Public Property Data As Date?
        Get
            Return _Data
        End Get
        Set(value As Date?)
            SetProperty(_Data, value)
        End Set
    End Property

    ''' <summary>What the entry refers to, written on the account it makes.</summary>
    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    ''' <summary>What the entry refers to, for the customer's side.</summary>
    Private _Descricao_Destino As String
    Public Property Descricao_Destino As String
        Get
            Return _Descricao_Destino
        End Get
        Set(value As String)
            SetProperty(_Descricao_Destino, value)
        End Set
    End Property

    ''' <summary>Who brought or took the value.</summary>
    Private _Responsavel As String
    Public Property Responsavel As String
        Get
            Return _Responsavel
        End Get
        Set(value As String)
            SetProperty(_Responsavel, value)
        End Set
    End Property

    ''' <summary>The value moved.</summary>
    Private _Valor As Decimal
    Public Property Valor As Decimal
        Get
            Return _Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Valor, value)
        End Set
    End Property

    ''' <summary>Added to the credit (1) or taken from it (0): Credito_Fornecedor_Acao_Valor_Movimentado.</summary>
    Private _Acao As String
    Public Property Acao As String
        Get
            Return _Acao
        End Get
        Set(value As String)
            SetProperty(_Acao, value)
        End Set
    End Property

    Private _Ordem_Formas_Recebimento_Pagamento_Origem As Integer
    ''' <summary>The settlement that wrote the entry (the credit it used or gave); undoing it reverses the entry.</summary>
    Public Property Ordem_Formas_Recebimento_Pagamento_Origem As Integer
        Get
            Return _Ordem_Formas_Recebimento_Pagamento_Origem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Formas_Recebimento_Pagamento_Origem, value)
        End Set
    End Property

End Class
