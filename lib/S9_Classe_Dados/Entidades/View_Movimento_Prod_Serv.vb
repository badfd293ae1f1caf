Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Movimento_Prod_Serv.
''' </summary>
Public Class View_Movimento_Prod_Serv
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

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            SetProperty(_Codigo, value)
        End Set
    End Property

    Private _Desconto_Percentual As Decimal
    Public Property Desconto_Percentual As Decimal
        Get
            Return _Desconto_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Percentual, value)
        End Set
    End Property

    Private _Efetivado_Financeiro As String
    Public Property Efetivado_Financeiro As String
        Get
            Return _Efetivado_Financeiro
        End Get
        Set(value As String)
            SetProperty(_Efetivado_Financeiro, value)
        End Set
    End Property

    Private _Estoque_Efetivado As Decimal
    Public Property Estoque_Efetivado As Decimal
        Get
            Return _Estoque_Efetivado
        End Get
        Set(value As Decimal)
            SetProperty(_Estoque_Efetivado, value)
        End Set
    End Property

    Private _Foto_Produto As String
    Public Property Foto_Produto As String
        Get
            Return _Foto_Produto
        End Get
        Set(value As String)
            SetProperty(_Foto_Produto, value)
        End Set
    End Property

    Private _Nome As String
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
        End Set
    End Property

    Private _Ordem_Movimento As Integer
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    Private _Ordem_Prod_Serv As Integer?
    Public Property Ordem_Prod_Serv As Integer?
        Get
            Return _Ordem_Prod_Serv
        End Get
        Set(value As Integer?)
            SetProperty(_Ordem_Prod_Serv, value)
        End Set
    End Property

    Private _Preco_Unitario As Decimal
    Public Property Preco_Unitario As Decimal
        Get
            Return _Preco_Unitario
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Unitario, value)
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

    Private _Quantidade_Itens As Decimal
    Public Property Quantidade_Itens As Decimal
        Get
            Return _Quantidade_Itens
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade_Itens, value)
        End Set
    End Property

    Private _Retornar_View As String
    Public Property Retornar_View As String
        Get
            Return _Retornar_View
        End Get
        Set(value As String)
            SetProperty(_Retornar_View, value)
        End Set
    End Property

    Private _Sequencia_Referenciada As Integer
    Public Property Sequencia_Referenciada As Integer
        Get
            Return _Sequencia_Referenciada
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia_Referenciada, value)
        End Set
    End Property

    Private _Tipo As String
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

End Class
