Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv_Filial.
''' </summary>
Public Class Prod_Serv_Filial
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

    Private _Ordem_Prod_Serv As Integer
    Public Property Ordem_Prod_Serv As Integer
        Get
            Return _Ordem_Prod_Serv
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Prod_Serv, value)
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

    Private _Preco_Custo As Decimal
    Public Property Preco_Custo As Decimal
        Get
            Return _Preco_Custo
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Custo, value)
        End Set
    End Property

    Private _Preco_Custo_Medio As Decimal
    Public Property Preco_Custo_Medio As Decimal
        Get
            Return _Preco_Custo_Medio
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Custo_Medio, value)
        End Set
    End Property

End Class
