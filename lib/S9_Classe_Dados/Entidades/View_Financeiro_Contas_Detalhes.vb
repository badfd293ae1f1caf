Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Financeiro_Contas_Detalhes.
''' </summary>
Public Class View_Financeiro_Contas_Detalhes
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

    Private _Cidade_Cli_For_Cob As String
    Public Property Cidade_Cli_For_Cob As String
        Get
            Return _Cidade_Cli_For_Cob
        End Get
        Set(value As String)
            SetProperty(_Cidade_Cli_For_Cob, value)
        End Set
    End Property

    Private _Ordem_Lancamento_Bancario As Integer
    Public Property Ordem_Lancamento_Bancario As Integer
        Get
            Return _Ordem_Lancamento_Bancario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Lancamento_Bancario, value)
        End Set
    End Property

    Private _Ordem_Pai As Integer
    Public Property Ordem_Pai As Integer
        Get
            Return _Ordem_Pai
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Pai, value)
        End Set
    End Property

    Private _Ordem_Renegociado_Agrupado As Integer
    Public Property Ordem_Renegociado_Agrupado As Integer
        Get
            Return _Ordem_Renegociado_Agrupado
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Renegociado_Agrupado, value)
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

    Private _Ordem_Financeiro_Relacao As Integer
    Public Property Ordem_Financeiro_Relacao As Integer
        Get
            Return _Ordem_Financeiro_Relacao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Financeiro_Relacao, value)
        End Set
    End Property

End Class
