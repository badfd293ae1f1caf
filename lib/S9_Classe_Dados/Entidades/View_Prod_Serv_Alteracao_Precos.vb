Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Prod_Serv_Alteracao_Precos: a product (Ordem, Codigo, Nome) of the price change with its
''' stored prices in the two price tables chosen (*_Atual), the prices typed, the percentage of table 2 over table 1
''' and whether table 2 keeps that percentage when the table 1 price changes; bar code and additional codes.
''' </summary>
Public Class View_Prod_Serv_Alteracao_Precos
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

    Private _Nome As String
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
        End Set
    End Property

    Private _Preco_Tabela1_Atual As Decimal
    Public Property Preco_Tabela1_Atual As Decimal
        Get
            Return _Preco_Tabela1_Atual
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Tabela1_Atual, value)
        End Set
    End Property

    Private _Preco_Tabela1 As Decimal
    Public Property Preco_Tabela1 As Decimal
        Get
            Return _Preco_Tabela1
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Tabela1, value)
        End Set
    End Property

    Private _Preco_Tabela2_Atual As Decimal
    Public Property Preco_Tabela2_Atual As Decimal
        Get
            Return _Preco_Tabela2_Atual
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Tabela2_Atual, value)
        End Set
    End Property

    Private _Preco_Tabela2 As Decimal
    Public Property Preco_Tabela2 As Decimal
        Get
            Return _Preco_Tabela2
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Tabela2, value)
        End Set
    End Property

    Private _Percentual_Tabela2 As Decimal
    Public Property Percentual_Tabela2 As Decimal
        Get
            Return _Percentual_Tabela2
        End Get
        Set(value As Decimal)
            SetProperty(_Percentual_Tabela2, value)
        End Set
    End Property

    Private _Manter_Percentual As Boolean
    Public Property Manter_Percentual As Boolean
        Get
            Return _Manter_Percentual
        End Get
        Set(value As Boolean)
            SetProperty(_Manter_Percentual, value)
        End Set
    End Property

    Private _Codigo_Barras As String
    Public Property Codigo_Barras As String
        Get
            Return _Codigo_Barras
        End Get
        Set(value As String)
            SetProperty(_Codigo_Barras, value)
        End Set
    End Property

    Private _Codigo_Adicional1 As String
    Public Property Codigo_Adicional1 As String
        Get
            Return _Codigo_Adicional1
        End Get
        Set(value As String)
            SetProperty(_Codigo_Adicional1, value)
        End Set
    End Property

    Private _Codigo_Adicional2 As String
    Public Property Codigo_Adicional2 As String
        Get
            Return _Codigo_Adicional2
        End Get
        Set(value As String)
            SetProperty(_Codigo_Adicional2, value)
        End Set
    End Property

    Private _Codigo_Adicional3 As String
    Public Property Codigo_Adicional3 As String
        Get
            Return _Codigo_Adicional3
        End Get
        Set(value As String)
            SetProperty(_Codigo_Adicional3, value)
        End Set
    End Property

    Private _Codigo_Adicional4 As String
    Public Property Codigo_Adicional4 As String
        Get
            Return _Codigo_Adicional4
        End Get
        Set(value As String)
            SetProperty(_Codigo_Adicional4, value)
        End Set
    End Property

    Private _Codigo_Adicional5 As String
    Public Property Codigo_Adicional5 As String
        Get
            Return _Codigo_Adicional5
        End Get
        Set(value As String)
            SetProperty(_Codigo_Adicional5, value)
        End Set
    End Property

End Class
