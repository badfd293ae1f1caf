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

    Private _Lista_Utilizados_Lotes As String
    Public Property Lista_Utilizados_Lotes As String
        Get
            Return _Lista_Utilizados_Lotes
        End Get
        Set(value As String)
            SetProperty(_Lista_Utilizados_Lotes, value)
        End Set
    End Property

    Private _Lista_Utilizados_Series As String
    Public Property Lista_Utilizados_Series As String
        Get
            Return _Lista_Utilizados_Series
        End Get
        Set(value As String)
            SetProperty(_Lista_Utilizados_Series, value)
        End Set
    End Property

    Private _Nome_Prod_Serv As String
    Public Property Nome_Prod_Serv As String
        Get
            Return _Nome_Prod_Serv
        End Get
        Set(value As String)
            SetProperty(_Nome_Prod_Serv, value)
        End Set
    End Property

    Private _Nova_Entrega As String
    Public Property Nova_Entrega As String
        Get
            Return _Nova_Entrega
        End Get
        Set(value As String)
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

End Class
