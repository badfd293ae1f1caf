Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Contagem_Estoque_Itens_Lotes: a lot counted of an item of a stock count (Ordem_Contagem_Estoque_Item).
''' </summary>
Public Class Contagem_Estoque_Itens_Lotes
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

    Private _Ordem_Contagem_Estoque_Item As Integer
    Public Property Ordem_Contagem_Estoque_Item As Integer
        Get
            Return _Ordem_Contagem_Estoque_Item
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Contagem_Estoque_Item, value)
        End Set
    End Property

    Private _Lote As String
    Public Property Lote As String
        Get
            Return _Lote
        End Get
        Set(value As String)
            SetProperty(_Lote, value)
        End Set
    End Property

    Private _Data_Fabricacao As Date?
    Public Property Data_Fabricacao As Date?
        Get
            Return _Data_Fabricacao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Fabricacao, value)
        End Set
    End Property

    Private _Data_Validade As Date?
    Public Property Data_Validade As Date?
        Get
            Return _Data_Validade
        End Get
        Set(value As Date?)
            SetProperty(_Data_Validade, value)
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
