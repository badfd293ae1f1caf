Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv_Preco_Faixa_Qtde: the unit price of a product (Ordem_Prod_Serv) when it is sold in a
''' quantity from Qtde_De to Qtde_Ate; Faixa (1 to 6) is the range's place on the product's quantity range tab.
''' </summary>
Public Class Prod_Serv_Preco_Faixa_Qtde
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

    Private _Faixa As Integer
    Public Property Faixa As Integer
        Get
            Return _Faixa
        End Get
        Set(value As Integer)
            SetProperty(_Faixa, value)
        End Set
    End Property

    Private _Qtde_De As Decimal
    Public Property Qtde_De As Decimal
        Get
            Return _Qtde_De
        End Get
        Set(value As Decimal)
            SetProperty(_Qtde_De, value)
        End Set
    End Property

    Private _Qtde_Ate As Decimal
    Public Property Qtde_Ate As Decimal
        Get
            Return _Qtde_Ate
        End Get
        Set(value As Decimal)
            SetProperty(_Qtde_Ate, value)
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

End Class
