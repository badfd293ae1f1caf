Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Encomendas: a customer's order of a product (colour, size) the branch has to obtain, with its supplier, its situation, the customer's notice and the purchase order it went into. The codes and the purchase order's number are read with it, not kept.
''' </summary>
Public Class Encomendas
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

    Private _Sequencia As Integer
    Public Property Sequencia As Integer
        Get
            Return _Sequencia
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia, value)
        End Set
    End Property

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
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

    Private _Quantidade As Decimal
    Public Property Quantidade As Decimal
        Get
            Return _Quantidade
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade, value)
        End Set
    End Property

    Private _Quantidade_Disponivel As Decimal
    Public Property Quantidade_Disponivel As Decimal
        Get
            Return _Quantidade_Disponivel
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade_Disponivel, value)
        End Set
    End Property

    Private _Reservado As Boolean
    Public Property Reservado As Boolean
        Get
            Return _Reservado
        End Get
        Set(value As Boolean)
            SetProperty(_Reservado, value)
        End Set
    End Property

    Private _Data As Date?
    Public Property Data As Date?
        Get
            Return _Data
        End Get
        Set(value As Date?)
            SetProperty(_Data, value)
        End Set
    End Property

    Private _Ordem_Fornecedor As Integer
    Public Property Ordem_Fornecedor As Integer
        Get
            Return _Ordem_Fornecedor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Fornecedor, value)
        End Set
    End Property

    Private _Data_Pedido_Fornecedor As Date?
    Public Property Data_Pedido_Fornecedor As Date?
        Get
            Return _Data_Pedido_Fornecedor
        End Get
        Set(value As Date?)
            SetProperty(_Data_Pedido_Fornecedor, value)
        End Set
    End Property

    Private _Observacao As String
    Public Property Observacao As String
        Get
            Return _Observacao
        End Get
        Set(value As String)
            SetProperty(_Observacao, value)
        End Set
    End Property

    Private _Situacao As String
    Public Property Situacao As String
        Get
            Return _Situacao
        End Get
        Set(value As String)
            SetProperty(_Situacao, value)
        End Set
    End Property

    Private _Cliente_Avisado As Boolean
    Public Property Cliente_Avisado As Boolean
        Get
            Return _Cliente_Avisado
        End Get
        Set(value As Boolean)
            SetProperty(_Cliente_Avisado, value)
        End Set
    End Property

    Private _Data_Aviso As Date?
    Public Property Data_Aviso As Date?
        Get
            Return _Data_Aviso
        End Get
        Set(value As Date?)
            SetProperty(_Data_Aviso, value)
        End Set
    End Property

    Private _Tipo_Aviso As String
    Public Property Tipo_Aviso As String
        Get
            Return _Tipo_Aviso
        End Get
        Set(value As String)
            SetProperty(_Tipo_Aviso, value)
        End Set
    End Property

    Private _Ordem_Credito_Cli_For As Integer
    Public Property Ordem_Credito_Cli_For As Integer
        Get
            Return _Ordem_Credito_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Credito_Cli_For, value)
        End Set
    End Property

    Private _Ordem_Movimento_Pedido As Integer
    Public Property Ordem_Movimento_Pedido As Integer
        Get
            Return _Ordem_Movimento_Pedido
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento_Pedido, value)
        End Set
    End Property

    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
        End Set
    End Property

    Private _Data_Gravacao As Date?
    Public Property Data_Gravacao As Date?
        Get
            Return _Data_Gravacao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Gravacao, value)
        End Set
    End Property

    Private _Codigo_Filial As String
    <NotMapped>
    Public Property Codigo_Filial As String
        Get
            Return _Codigo_Filial
        End Get
        Set(value As String)
            SetProperty(_Codigo_Filial, value)
        End Set
    End Property

    Private _Codigo_Cliente As String
    <NotMapped>
    Public Property Codigo_Cliente As String
        Get
            Return _Codigo_Cliente
        End Get
        Set(value As String)
            SetProperty(_Codigo_Cliente, value)
        End Set
    End Property

    Private _Codigo_Prod_Serv As String
    <NotMapped>
    Public Property Codigo_Prod_Serv As String
        Get
            Return _Codigo_Prod_Serv
        End Get
        Set(value As String)
            SetProperty(_Codigo_Prod_Serv, value)
        End Set
    End Property

    Private _Sequencia_Movimento_Pedido As Integer
    <NotMapped>
    Public Property Sequencia_Movimento_Pedido As Integer
        Get
            Return _Sequencia_Movimento_Pedido
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia_Movimento_Pedido, value)
        End Set
    End Property

End Class
