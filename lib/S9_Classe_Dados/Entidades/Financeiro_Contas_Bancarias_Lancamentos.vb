Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Financeiro_Contas_Bancarias_Lancamentos.
''' </summary>
Public Class Financeiro_Contas_Bancarias_Lancamentos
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

    Private _Ordem_Conta_Bancaria As Integer
    Public Property Ordem_Conta_Bancaria As Integer
        Get
            Return _Ordem_Conta_Bancaria
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Conta_Bancaria, value)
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

    ''' <summary>Who the entry is from or to, once identified.</summary>
    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
        End Set
    End Property

    ''' <summary>The date of the entry in the bank.</summary>
    Private _Data_Emissao As Date?
    Public Property Data_Emissao As Date?
        Get
            Return _Data_Emissao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Emissao, value)
        End Set
    End Property

    ''' <summary>The date the entry was written.</summary>
    Private _Data_Gravacao As Date?
    Public Property Data_Gravacao As Date?
        Get
            Return _Data_Gravacao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Gravacao, value)
        End Set
    End Property

    Private _Numero_Documento As String
    Public Property Numero_Documento As String
        Get
            Return _Numero_Documento
        End Get
        Set(value As String)
            SetProperty(_Numero_Documento, value)
        End Set
    End Property

    ''' <summary>The number of the cheque the entry pays or deposits (the bank entries report's cheques).</summary>
    Private _Cheque_Numero As String
    Public Property Cheque_Numero As String
        Get
            Return _Cheque_Numero
        End Get
        Set(value As String)
            SetProperty(_Cheque_Numero, value)
        End Set
    End Property

    Private _Tipo_Documento As String
    Public Property Tipo_Documento As String
        Get
            Return _Tipo_Documento
        End Get
        Set(value As String)
            SetProperty(_Tipo_Documento, value)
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

    Private _Valor As Decimal
    Public Property Valor As Decimal
        Get
            Return _Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Valor, value)
        End Set
    End Property

    ''' <summary>The Credito_Debito code of the entry: money into the account (Credito) or out of it (Debito).</summary>
    Private _Credito_Debito As String
    Public Property Credito_Debito As String
        Get
            Return _Credito_Debito
        End Get
        Set(value As String)
            SetProperty(_Credito_Debito, value)
        End Set
    End Property

    ''' <summary>The entry was matched with the bank statement.</summary>
    Private _Consolidado As Boolean
    Public Property Consolidado As Boolean
        Get
            Return _Consolidado
        End Get
        Set(value As Boolean)
            SetProperty(_Consolidado, value)
        End Set
    End Property

    Private _Tela_Origem As String
    Public Property Tela_Origem As String
        Get
            Return _Tela_Origem
        End Get
        Set(value As String)
            SetProperty(_Tela_Origem, value)
        End Set
    End Property

    ''' <summary>When the entry was last changed.</summary>
    Private _Data_Alteracao As Date?
    Public Property Data_Alteracao As Date?
        Get
            Return _Data_Alteracao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Alteracao, value)
        End Set
    End Property

    ''' <summary>The user who wrote the entry.</summary>
    Private _Ordem_Usuario_Gravacao As Integer
    Public Property Ordem_Usuario_Gravacao As Integer
        Get
            Return _Ordem_Usuario_Gravacao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Usuario_Gravacao, value)
        End Set
    End Property

    Private _Ordem_Formas_Recebimento_Pagamento_Origem As Integer
    ''' <summary>The settlement whose bank-account amount the entry is; undoing it deletes the entry.</summary>
    Public Property Ordem_Formas_Recebimento_Pagamento_Origem As Integer
        Get
            Return _Ordem_Formas_Recebimento_Pagamento_Origem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Formas_Recebimento_Pagamento_Origem, value)
        End Set
    End Property

    Private _Ordem_Formas_Recebimento_Pagamento As Integer
    ''' <summary>The settlement that took the unidentified entry in; undoing it leaves the entry unidentified again.</summary>
    Public Property Ordem_Formas_Recebimento_Pagamento As Integer
        Get
            Return _Ordem_Formas_Recebimento_Pagamento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Formas_Recebimento_Pagamento, value)
        End Set
    End Property

    ''' <summary>The value of the entry (Valor), as the statement screens name it.</summary>
    <NotMapped>
    Public Property Valor_Lancamento As Decimal
        Get
            Return Valor
        End Get
        Set(value As Decimal)
            Valor = value
        End Set
    End Property

    ''' <summary>The branch whose cash flow the entry counts in (Ordem_Filial).</summary>
    <NotMapped>
    Public Property Ordem_Filial_Fluxo As Integer
        Get
            Return Ordem_Filial
        End Get
        Set(value As Integer)
            Ordem_Filial = value
        End Set
    End Property

    ''' <summary>When written as new, a money coming in also makes an open account to receive of the value, with no customer yet, for the identification of bank entries.</summary>
    <NotMapped>
    Public Property Gera_Conta_Nao_Identificada As Boolean

End Class
