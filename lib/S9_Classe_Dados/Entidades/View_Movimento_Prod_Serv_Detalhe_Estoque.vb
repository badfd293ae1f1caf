Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Movimento_Prod_Serv_Detalhe_Estoque.
''' </summary>
Public Class View_Movimento_Prod_Serv_Detalhe_Estoque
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

    Private _Codigo_Prod_Serv As String
    Public Property Codigo_Prod_Serv As String
        Get
            Return _Codigo_Prod_Serv
        End Get
        Set(value As String)
            SetProperty(_Codigo_Prod_Serv, value)
        End Set
    End Property

    ''' <summary>The lots chosen for the quantity delivered now.</summary>
    <NotMapped>
    Public Property Lista_Utilizados_Lotes As New List(Of View_Movimento_Prod_Serv_Lote)

    ''' <summary>The serial numbers chosen for the quantity delivered now.</summary>
    <NotMapped>
    Public Property Lista_Utilizados_Series As New List(Of View_Movimento_Prod_Serv_Serie)

    Private _Nome_Prod_Serv As String
    Public Property Nome_Prod_Serv As String
        Get
            Return _Nome_Prod_Serv
        End Get
        Set(value As String)
            SetProperty(_Nome_Prod_Serv, value)
        End Set
    End Property

    Private _Nova_Entrega As Decimal
    ''' <summary>The quantity delivered (or cancelled) now, typed in the grid.</summary>
    <NotMapped>
    Public Property Nova_Entrega As Decimal
        Get
            Return _Nova_Entrega
        End Get
        Set(value As Decimal)
            SetProperty(_Nova_Entrega, value)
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

    Private _Ordem_Edicao As Integer?
    Public Property Ordem_Edicao As Integer?
        Get
            Return _Ordem_Edicao
        End Get
        Set(value As Integer?)
            SetProperty(_Ordem_Edicao, value)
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

    Private _Ordem_Tamanho As Integer
    Public Property Ordem_Tamanho As Integer
        Get
            Return _Ordem_Tamanho
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tamanho, value)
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

    Private _Sequencia As Integer
    Public Property Sequencia As Integer
        Get
            Return _Sequencia
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia, value)
        End Set
    End Property

    Private _Tipo_Prod_Serv As String
    Public Property Tipo_Prod_Serv As String
        Get
            Return _Tipo_Prod_Serv
        End Get
        Set(value As String)
            SetProperty(_Tipo_Prod_Serv, value)
        End Set
    End Property

    ''' <summary>The future-delivery sale of the item (Movimento.Ordem) and its customer.</summary>
    Public Property Ordem_Movimento As Integer
    Public Property Ordem_Cli_For As Integer
    Public Property Nome_Fornecedor_Cliente As String
    Public Property Complemento As String
    Public Property Data_Hora As Date?
    Public Property Codigo_Cor As String
    Public Property Nome_Cor As String
    Public Property Codigo_Tamanho As String
    Public Property Nome_Tamanho As String
    Public Property Codigo_Edicao As String
    Public Property Nome_Edicao As String
    Public Property Valor_Un As Decimal
    ''' <summary>The quantity sold.</summary>
    Public Property Quantidade As Decimal

    Private _Qtd_Entregue As Decimal
    ''' <summary>What was delivered of the item so far.</summary>
    Public Property Qtd_Entregue As Decimal
        Get
            Return _Qtd_Entregue
        End Get
        Set(value As Decimal)
            SetProperty(_Qtd_Entregue, value)
        End Set
    End Property

    Private _Qtd_Falta_Entregar As Decimal
    ''' <summary>What is still to deliver of the item (neither delivered nor cancelled).</summary>
    Public Property Qtd_Falta_Entregar As Decimal
        Get
            Return _Qtd_Falta_Entregar
        End Get
        Set(value As Decimal)
            SetProperty(_Qtd_Falta_Entregar, value)
        End Set
    End Property

End Class
