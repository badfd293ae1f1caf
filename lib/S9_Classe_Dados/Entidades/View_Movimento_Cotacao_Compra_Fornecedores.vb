Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Movimento_Cotacao_Compra_Fornecedores.
''' </summary>
Public Class View_Movimento_Cotacao_Compra_Fornecedores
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

    Private _Cli_For_Codigo As String
    Public Property Cli_For_Codigo As String
        Get
            Return _Cli_For_Codigo
        End Get
        Set(value As String)
            SetProperty(_Cli_For_Codigo, value)
        End Set
    End Property

    Private _Cli_For_Email As String
    Public Property Cli_For_Email As String
        Get
            Return _Cli_For_Email
        End Get
        Set(value As String)
            SetProperty(_Cli_For_Email, value)
        End Set
    End Property

    Private _Cli_For_Nome As String
    Public Property Cli_For_Nome As String
        Get
            Return _Cli_For_Nome
        End Get
        Set(value As String)
            SetProperty(_Cli_For_Nome, value)
        End Set
    End Property

    Private _Email_Enviado As Boolean
    Public Property Email_Enviado As Boolean
        Get
            Return _Email_Enviado
        End Get
        Set(value As Boolean)
            SetProperty(_Email_Enviado, value)
        End Set
    End Property

    Private _Ordem_Fornecedor As Integer
    Public Property Ordem_Fornecedor As Integer
        Get
            Return _Ordem_Fornecedor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Fornecedor, value)
        End Set
    End Property

    Private _Ordem_Cotacao As Integer
    Public Property Ordem_Cotacao As Integer
        Get
            Return _Ordem_Cotacao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cotacao, value)
        End Set
    End Property

    Private _Cli_For_Fone_1 As String
    Public Property Cli_For_Fone_1 As String
        Get
            Return _Cli_For_Fone_1
        End Get
        Set(value As String)
            SetProperty(_Cli_For_Fone_1, value)
        End Set
    End Property

    Private _Cli_For_Fone_2 As String
    Public Property Cli_For_Fone_2 As String
        Get
            Return _Cli_For_Fone_2
        End Get
        Set(value As String)
            SetProperty(_Cli_For_Fone_2, value)
        End Set
    End Property

End Class
