Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Prod_Serv_Gerar_FCI_Externo: a product marked to have its FCI generated outside
''' (Prod_Serv.Gerar_FCI_Externo), with its sale price in a price table and the imported share of that price.
''' </summary>
Public Class View_Prod_Serv_Gerar_FCI_Externo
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

    Private _Codigo_NCM As String
    Public Property Codigo_NCM As String
        Get
            Return _Codigo_NCM
        End Get
        Set(value As String)
            SetProperty(_Codigo_NCM, value)
        End Set
    End Property

    Private _Unidade As String
    Public Property Unidade As String
        Get
            Return _Unidade
        End Get
        Set(value As String)
            SetProperty(_Unidade, value)
        End Set
    End Property

    Private _Origem As Integer
    Public Property Origem As Integer
        Get
            Return _Origem
        End Get
        Set(value As Integer)
            SetProperty(_Origem, value)
        End Set
    End Property

    Private _FCI_Perc_Importado As Decimal
    Public Property FCI_Perc_Importado As Decimal
        Get
            Return _FCI_Perc_Importado
        End Get
        Set(value As Decimal)
            SetProperty(_FCI_Perc_Importado, value)
        End Set
    End Property

    Private _Preco_Venda As Decimal
    Public Property Preco_Venda As Decimal
        Get
            Return _Preco_Venda
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Venda, value)
        End Set
    End Property

    Private _FCI_Valor As Decimal
    Public Property FCI_Valor As Decimal
        Get
            Return _FCI_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_FCI_Valor, value)
        End Set
    End Property

End Class
