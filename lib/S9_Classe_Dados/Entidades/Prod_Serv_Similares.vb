Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv_Similares: a product (Ordem_Prod_Serv) offered in place of another one
''' (Ordem_Prod_Serv_Similar).
''' </summary>
Public Class Prod_Serv_Similares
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

    Private _Ordem_Prod_Serv_Similar As Integer
    Public Property Ordem_Prod_Serv_Similar As Integer
        Get
            Return _Ordem_Prod_Serv_Similar
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Prod_Serv_Similar, value)
        End Set
    End Property

End Class
