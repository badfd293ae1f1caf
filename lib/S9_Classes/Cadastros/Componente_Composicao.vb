Imports JaltaRio_Classe_Dados

''' <summary>A component of a composite product as the composition screen lists it: the product, its quantity and price.</summary>
Public Class Componente_Composicao
    Inherits BindableBase

    Public Property Ordem_Prod_Serv_Componente As Integer
    Public Property Codigo As String
    Public Property Nome As String

    Private _Quantidade As Decimal
    ''' <summary>The units that go into one unit of the composite product.</summary>
    Public Property Quantidade As Decimal
        Get
            Return _Quantidade
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade, value)
            Envia_Propriedade_Alterada("Preco_Total")
        End Set
    End Property

    Private _Preco_Unitario As Decimal
    ''' <summary>The component's price in the price table chosen.</summary>
    Public Property Preco_Unitario As Decimal
        Get
            Return _Preco_Unitario
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Unitario, value)
            Envia_Propriedade_Alterada("Preco_Total")
        End Set
    End Property

    Public ReadOnly Property Preco_Total As Decimal
        Get
            Return Quantidade * Preco_Unitario
        End Get
    End Property

End Class
