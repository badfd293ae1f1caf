Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Financeiro_Contas_Busca_Conta_Caderno: one entry of a customer's tab account (Ordem_Cli_For), a purchase
''' on credit (or a return) of the branch Ordem_Filial, closed and charged later; Ordem_Movimento is the exit it came from.
''' </summary>
Public Class View_Financeiro_Contas_Busca_Conta_Caderno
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

    Private _Codigo_Sequencia As String
    Public Property Codigo_Sequencia As String
        Get
            Return _Codigo_Sequencia
        End Get
        Set(value As String)
            SetProperty(_Codigo_Sequencia, value)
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

    Private _Ordem_Movimento As Integer
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    Private _Sequencia_Movimento_Conta_Caderno As Integer
    Public Property Sequencia_Movimento_Conta_Caderno As Integer
        Get
            Return _Sequencia_Movimento_Conta_Caderno
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia_Movimento_Conta_Caderno, value)
        End Set
    End Property

    ''' <summary>The customer whose account book it is.</summary>
    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    ''' <summary>The day of the purchase on the account.</summary>
    Private _Data_Emissao As Date?
    Public Property Data_Emissao As Date?
        Get
            Return _Data_Emissao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Emissao, value)
        End Set
    End Property

    ''' <summary>The value of the purchase.</summary>
    Private _Valor_Base As Decimal
    Public Property Valor_Base As Decimal
        Get
            Return _Valor_Base
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Base, value)
        End Set
    End Property

    ''' <summary>The quantity bought.</summary>
    Private _Qtde_Base As Decimal
    Public Property Qtde_Base As Decimal
        Get
            Return _Qtde_Base
        End Get
        Set(value As Decimal)
            SetProperty(_Qtde_Base, value)
        End Set
    End Property

    Private _Data_Pagamento As Date?
    Public Property Data_Pagamento As Date?
        Get
            Return _Data_Pagamento
        End Get
        Set(value As Date?)
            SetProperty(_Data_Pagamento, value)
        End Set
    End Property

    ''' <summary>The part of the value already paid (charged when the account is closed).</summary>
    Private _Valor_Pago As Decimal
    Public Property Valor_Pago As Decimal
        Get
            Return _Valor_Pago
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Pago, value)
        End Set
    End Property

    ''' <summary>The part of the quantity that value pays.</summary>
    Private _Qtde_Paga As Decimal
    Public Property Qtde_Paga As Decimal
        Get
            Return _Qtde_Paga
        End Get
        Set(value As Decimal)
            SetProperty(_Qtde_Paga, value)
        End Set
    End Property

    ''' <summary>The situation as Financeiro_Contas stores it (Situacao_Conta's code).</summary>
    Private _Situacao As String
    Public Property Situacao As String
        Get
            Return _Situacao
        End Get
        Set(value As String)
            SetProperty(_Situacao, value)
        End Set
    End Property

    ''' <summary>Saida: a purchase that adds to the account; Entrada: a return that takes from it.</summary>
    Private _Tipo_Operacao As String
    Public Property Tipo_Operacao As String
        Get
            Return _Tipo_Operacao
        End Get
        Set(value As String)
            SetProperty(_Tipo_Operacao, value)
        End Set
    End Property

    Private _Ordem_Vendedor1 As Integer
    Public Property Ordem_Vendedor1 As Integer
        Get
            Return _Ordem_Vendedor1
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Vendedor1, value)
        End Set
    End Property

    Private _Ordem_Vendedor2 As Integer
    Public Property Ordem_Vendedor2 As Integer
        Get
            Return _Ordem_Vendedor2
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Vendedor2, value)
        End Set
    End Property

    Private _Ordem_Prod_Serv As Integer
    Public Property Ordem_Prod_Serv As Integer
        Get
            Return _Ordem_Prod_Serv
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Prod_Serv, value)
        End Set
    End Property

    Private _Ordem_Cor As Integer
    Public Property Ordem_Cor As Integer
        Get
            Return _Ordem_Cor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cor, value)
        End Set
    End Property

    Private _Ordem_Tamanho As Integer
    Public Property Ordem_Tamanho As Integer
        Get
            Return _Ordem_Tamanho
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tamanho, value)
        End Set
    End Property

    Private _Prod_Serv_Codigo As String
    Public Property Prod_Serv_Codigo As String
        Get
            Return _Prod_Serv_Codigo
        End Get
        Set(value As String)
            SetProperty(_Prod_Serv_Codigo, value)
        End Set
    End Property

    Private _Ordem_Formas_Recebimento_Pagamento_Origem As Integer
    ''' <summary>The settlement whose tab-account amount the entry is; undoing it deletes the entry.</summary>
    Public Property Ordem_Formas_Recebimento_Pagamento_Origem As Integer
        Get
            Return _Ordem_Formas_Recebimento_Pagamento_Origem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Formas_Recebimento_Pagamento_Origem, value)
        End Set
    End Property

    ''' <summary>The customer's code and name (read by the maintenance's search through Ordem_Cli_For; not kept).</summary>
    Private _Codigo_Cliente As String
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Codigo_Cliente As String
        Get
            Return _Codigo_Cliente
        End Get
        Set(value As String)
            SetProperty(_Codigo_Cliente, value)
        End Set
    End Property

    Private _Nome_Cliente As String
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Nome_Cliente As String
        Get
            Return _Nome_Cliente
        End Get
        Set(value As String)
            SetProperty(_Nome_Cliente, value)
        End Set
    End Property

    ''' <summary>
    ''' The name of the cash register of the sale the entry came from (read by the maintenance's search through the
    ''' register order of the exit movement's settlement; not kept).
    ''' </summary>
    Private _Descricao_Caixa As String
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Descricao_Caixa As String
        Get
            Return _Descricao_Caixa
        End Get
        Set(value As String)
            SetProperty(_Descricao_Caixa, value)
        End Set
    End Property

    ''' <summary>The value of the entry as an account: its value (a tab entry has no interest, fine or discount).</summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public ReadOnly Property Valor_Total As Decimal
        Get
            Return Valor_Base
        End Get
    End Property

End Class
