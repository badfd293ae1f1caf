Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Financeiro_Contas_Busca_Conta_Caderno.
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

End Class
