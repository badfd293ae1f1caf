Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Prod_Serv_Remarcacao_Precos.
''' </summary>
Public Class View_Prod_Serv_Remarcacao_Precos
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

    Private _Codigo_Prod_Serv As String
    Public Property Codigo_Prod_Serv As String
        Get
            Return _Codigo_Prod_Serv
        End Get
        Set(value As String)
            SetProperty(_Codigo_Prod_Serv, value)
        End Set
    End Property

    Private _Nome_Prod_Serv As String
    Public Property Nome_Prod_Serv As String
        Get
            Return _Nome_Prod_Serv
        End Get
        Set(value As String)
            SetProperty(_Nome_Prod_Serv, value)
        End Set
    End Property

    Private _Remarcar As Boolean = True
    Public Property Remarcar As Boolean
        Get
            Return _Remarcar
        End Get
        Set(value As Boolean)
            SetProperty(_Remarcar, value)
        End Set
    End Property

    Private _Preco_Origem As Decimal
    Public Property Preco_Origem As Decimal
        Get
            Return _Preco_Origem
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Origem, value)
        End Set
    End Property

    Private _Preco_Atual As Decimal
    Public Property Preco_Atual As Decimal
        Get
            Return _Preco_Atual
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Atual, value)
        End Set
    End Property

    Private _Preco_Novo As Decimal
    Public Property Preco_Novo As Decimal
        Get
            Return _Preco_Novo
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Novo, value)
        End Set
    End Property

End Class
