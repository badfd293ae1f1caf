Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Contas_Receber_Pagar.
''' </summary>
Public Class View_Contas_Receber_Pagar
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

    Private _Pagar_Receber As String
    Public Property Pagar_Receber As String
        Get
            Return _Pagar_Receber
        End Get
        Set(value As String)
            SetProperty(_Pagar_Receber, value)
        End Set
    End Property

    Private _Tipo_Conta As String
    Public Property Tipo_Conta As String
        Get
            Return _Tipo_Conta
        End Get
        Set(value As String)
            SetProperty(_Tipo_Conta, value)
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

    Private _Data_Vencimento As Date?
    Public Property Data_Vencimento As Date?
        Get
            Return _Data_Vencimento
        End Get
        Set(value As Date?)
            SetProperty(_Data_Vencimento, value)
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

    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
        End Set
    End Property

    Private _Nome_Cli_For As String
    Public Property Nome_Cli_For As String
        Get
            Return _Nome_Cli_For
        End Get
        Set(value As String)
            SetProperty(_Nome_Cli_For, value)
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

End Class
