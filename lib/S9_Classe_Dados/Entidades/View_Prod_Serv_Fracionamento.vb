Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Prod_Serv_Fracionamento.
''' </summary>
Public Class View_Prod_Serv_Fracionamento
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

    Private _Codigo_Prod_Serv_Fracionado As String
    Public Property Codigo_Prod_Serv_Fracionado As String
        Get
            Return _Codigo_Prod_Serv_Fracionado
        End Get
        Set(value As String)
            SetProperty(_Codigo_Prod_Serv_Fracionado, value)
        End Set
    End Property

    Private _Ordem_Prod_Serv_Fracionado As Integer
    Public Property Ordem_Prod_Serv_Fracionado As Integer
        Get
            Return _Ordem_Prod_Serv_Fracionado
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Prod_Serv_Fracionado, value)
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

    Private _Nome_Prod_Serv_Fracionado As String
    Public Property Nome_Prod_Serv_Fracionado As String
        Get
            Return _Nome_Prod_Serv_Fracionado
        End Get
        Set(value As String)
            SetProperty(_Nome_Prod_Serv_Fracionado, value)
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

    Private _Casas_Decimais As Decimal
    Public Property Casas_Decimais As Decimal
        Get
            Return _Casas_Decimais
        End Get
        Set(value As Decimal)
            SetProperty(_Casas_Decimais, value)
        End Set
    End Property

End Class
