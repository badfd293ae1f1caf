Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv_Composicao: one component of a composite product of the industry (Ordem_Prod_Serv),
''' the product Ordem_Prod_Serv_Componente, of which Quantidade units go into one unit of the composite product.
''' </summary>
Public Class Prod_Serv_Composicao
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

    Private _Ordem_Prod_Serv_Componente As Integer
    Public Property Ordem_Prod_Serv_Componente As Integer
        Get
            Return _Ordem_Prod_Serv_Componente
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Prod_Serv_Componente, value)
        End Set
    End Property

    Private _Quantidade As Decimal
    Public Property Quantidade As Decimal
        Get
            Return _Quantidade
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade, value)
        End Set
    End Property

End Class
