Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Contagem_Estoque_Itens_Series: a series counted of an item of a stock count (Ordem_Contagem_Estoque_Item).
''' </summary>
Public Class Contagem_Estoque_Itens_Series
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

    Private _Serie As String
    Public Property Serie As String
        Get
            Return _Serie
        End Get
        Set(value As String)
            SetProperty(_Serie, value)
        End Set
    End Property

End Class
