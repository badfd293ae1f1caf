Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Prod_Serv_Altera_Preco.
''' </summary>
Public Class View_Prod_Serv_Altera_Preco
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

    Private _Nova As String
    Public Property Nova As String
        Get
            Return _Nova
        End Get
        Set(value As String)
            SetProperty(_Nova, value)
        End Set
    End Property

    Private _Novo_Preco As Decimal
    Public Property Novo_Preco As Decimal
        Get
            Return _Novo_Preco
        End Get
        Set(value As Decimal)
            SetProperty(_Novo_Preco, value)
        End Set
    End Property

    Private _Preco As Decimal
    Public Property Preco As Decimal
        Get
            Return _Preco
        End Get
        Set(value As Decimal)
            SetProperty(_Preco, value)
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

    Private _Ordem_Tabela_Preco As Integer
    Public Property Ordem_Tabela_Preco As Integer
        Get
            Return _Ordem_Tabela_Preco
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tabela_Preco, value)
        End Set
    End Property

    Private _Nome_Tabela_Preco As String
    Public Property Nome_Tabela_Preco As String
        Get
            Return _Nome_Tabela_Preco
        End Get
        Set(value As String)
            SetProperty(_Nome_Tabela_Preco, value)
        End Set
    End Property

End Class
