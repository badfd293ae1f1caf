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

End Class
