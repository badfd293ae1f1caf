Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Movimento_Cotacao_Compra_Prod_Serv: a product (with its colour and size)
''' of a purchase quotation and the quantity quoted.
''' </summary>
Public Class View_Movimento_Cotacao_Compra_Prod_Serv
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

    Private _Ordem_Cotacao As Integer
    Public Property Ordem_Cotacao As Integer
        Get
            Return _Ordem_Cotacao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cotacao, value)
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

    Private _Prod_Serv_Codigo As String
    Public Property Prod_Serv_Codigo As String
        Get
            Return _Prod_Serv_Codigo
        End Get
        Set(value As String)
            SetProperty(_Prod_Serv_Codigo, value)
        End Set
    End Property

    Private _Prod_Serv_Nome As String
    Public Property Prod_Serv_Nome As String
        Get
            Return _Prod_Serv_Nome
        End Get
        Set(value As String)
            SetProperty(_Prod_Serv_Nome, value)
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

    Private _Cores_Codigo As String
    Public Property Cores_Codigo As String
        Get
            Return _Cores_Codigo
        End Get
        Set(value As String)
            SetProperty(_Cores_Codigo, value)
        End Set
    End Property

    Private _Cores_Nome As String
    Public Property Cores_Nome As String
        Get
            Return _Cores_Nome
        End Get
        Set(value As String)
            SetProperty(_Cores_Nome, value)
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

    Private _Tamanhos_Codigo As String
    Public Property Tamanhos_Codigo As String
        Get
            Return _Tamanhos_Codigo
        End Get
        Set(value As String)
            SetProperty(_Tamanhos_Codigo, value)
        End Set
    End Property

    Private _Tamanhos_Nome As String
    Public Property Tamanhos_Nome As String
        Get
            Return _Tamanhos_Nome
        End Get
        Set(value As String)
            SetProperty(_Tamanhos_Nome, value)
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

    Private _Qtde_Fracionada_Casas_Decimais As Decimal
    Public Property Qtde_Fracionada_Casas_Decimais As Decimal
        Get
            Return _Qtde_Fracionada_Casas_Decimais
        End Get
        Set(value As Decimal)
            SetProperty(_Qtde_Fracionada_Casas_Decimais, value)
        End Set
    End Property

End Class
