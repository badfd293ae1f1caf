Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados

''' <summary>
''' An item of a stock count as the count's screens show it: the stored item (Contagem_Estoque_Itens) with the
''' product's code and name, its grid colour and size or edition, and its lots and series typed (read by
''' Classe_Contagem_Estoque_Produtos).
''' </summary>
Public Class View_Contagem_Estoque_Itens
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

    Private _Corrigir As Boolean?
    Public Property Corrigir As Boolean?
        Get
            Return _Corrigir
        End Get
        Set(value As Boolean?)
            SetProperty(_Corrigir, value)
        End Set
    End Property

    Private _DataContext As Date?
    Public Property DataContext As Date?
        Get
            Return _DataContext
        End Get
        Set(value As Date?)
            SetProperty(_DataContext, value)
        End Set
    End Property

    Private _Diferenca As Decimal
    Public Property Diferenca As Decimal
        Get
            Return _Diferenca
        End Get
        Set(value As Decimal)
            SetProperty(_Diferenca, value)
        End Set
    End Property

    Private _NContagem_Estoque_Itens_Lotes As ICollection(Of Contagem_Estoque_Itens_Lotes) = New ObservableCollection(Of Contagem_Estoque_Itens_Lotes)
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property NContagem_Estoque_Itens_Lotes As ICollection(Of Contagem_Estoque_Itens_Lotes)
        Get
            Return _NContagem_Estoque_Itens_Lotes
        End Get
        Set(value As ICollection(Of Contagem_Estoque_Itens_Lotes))
            SetProperty(_NContagem_Estoque_Itens_Lotes, value)
        End Set
    End Property

    Private _NContagem_Estoque_Itens_Series As ICollection(Of Contagem_Estoque_Itens_Series) = New ObservableCollection(Of Contagem_Estoque_Itens_Series)
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property NContagem_Estoque_Itens_Series As ICollection(Of Contagem_Estoque_Itens_Series)
        Get
            Return _NContagem_Estoque_Itens_Series
        End Get
        Set(value As ICollection(Of Contagem_Estoque_Itens_Series))
            SetProperty(_NContagem_Estoque_Itens_Series, value)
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

    Private _Qtde_Digitada As Decimal?
    Public Property Qtde_Digitada As Decimal?
        Get
            Return _Qtde_Digitada
        End Get
        Set(value As Decimal?)
            SetProperty(_Qtde_Digitada, value)
        End Set
    End Property

    Private _Qtde_Existente As Decimal
    Public Property Qtde_Existente As Decimal
        Get
            Return _Qtde_Existente
        End Get
        Set(value As Decimal)
            SetProperty(_Qtde_Existente, value)
        End Set
    End Property

    Private _Qtde_Fracionada_Casas_Decimais As Decimal
    Public Property Qtde_Fracionada_Casas_Decimais As Decimal
        Get
            Return _Qtde_Fracionada_Casas_Decimais
        End Get
        Set(value As Decimal)
            SetProperty(_Qtde_Fracionada_Casas_Decimais, value)
        End Set
    End Property

    ''' <summary>The quantity of the lots typed for the item.</summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public ReadOnly Property Quantidade_Lotes_Lancados As Decimal
        Get
            Return If(NContagem_Estoque_Itens_Lotes Is Nothing, 0D, NContagem_Estoque_Itens_Lotes.Sum(Function(L) L.Quantidade))
        End Get
    End Property

    Private _Ordem_Contagem_Estoque As Integer
    ''' <summary>The stock count the item belongs to.</summary>
    Public Property Ordem_Contagem_Estoque As Integer
        Get
            Return _Ordem_Contagem_Estoque
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Contagem_Estoque, value)
        End Set
    End Property

    Private _Codigo As String
    ''' <summary>The code of the product counted.</summary>
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            SetProperty(_Codigo, value)
        End Set
    End Property

    Private _Nome As String
    ''' <summary>The name of the product counted.</summary>
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
        End Set
    End Property

    Private _Ordem_Cor As Integer
    Public Property Ordem_Cor As Integer
        Get
            Return _Ordem_Cor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cor, value)
        End Set
    End Property

    Private _Ordem_Tamanho As Integer
    Public Property Ordem_Tamanho As Integer
        Get
            Return _Ordem_Tamanho
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tamanho, value)
        End Set
    End Property

    Private _Ordem_Edicao As Integer
    Public Property Ordem_Edicao As Integer
        Get
            Return _Ordem_Edicao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Edicao, value)
        End Set
    End Property

    Private _Nome_Cor As String
    Public Property Nome_Cor As String
        Get
            Return _Nome_Cor
        End Get
        Set(value As String)
            SetProperty(_Nome_Cor, value)
        End Set
    End Property

    Private _Nome_Tamanho As String
    Public Property Nome_Tamanho As String
        Get
            Return _Nome_Tamanho
        End Get
        Set(value As String)
            SetProperty(_Nome_Tamanho, value)
        End Set
    End Property

    Private _Nome_Edicao As String
    Public Property Nome_Edicao As String
        Get
            Return _Nome_Edicao
        End Get
        Set(value As String)
            SetProperty(_Nome_Edicao, value)
        End Set
    End Property

End Class
