Imports JaltaRio_Classe_Dados

''' <summary>A line of a product's initial stock: its quantity and, as the kind of product asks, its series or its batch with the dates.</summary>
Public Class Classe_ProdServ_Estoque_Inicial_Tipos
    Inherits BindableBase

    Private _Serie As String
    Private _Lote As String
    Private _Fabricacao As Date?
    Private _Validade As Date?
    Private _Quantidade As Decimal

    Public Property Serie As String
        Get
            Return _Serie
        End Get
        Set(value As String)
            SetProperty(_Serie, value)
        End Set
    End Property

    Public Property Lote As String
        Get
            Return _Lote
        End Get
        Set(value As String)
            SetProperty(_Lote, value)
        End Set
    End Property

    Public Property Fabricacao As Date?
        Get
            Return _Fabricacao
        End Get
        Set(value As Date?)
            SetProperty(_Fabricacao, value)
        End Set
    End Property

    Public Property Validade As Date?
        Get
            Return _Validade
        End Get
        Set(value As Date?)
            SetProperty(_Validade, value)
        End Set
    End Property

    Public Property Quantidade As Decimal
        Get
            Return _Quantidade
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade, value)
        End Set
    End Property

End Class
