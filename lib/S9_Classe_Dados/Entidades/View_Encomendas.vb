Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Encomendas.
''' </summary>
Public Class View_Encomendas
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

    Private _Data As Date?
    Public Property Data As Date?
        Get
            Return _Data
        End Get
        Set(value As Date?)
            SetProperty(_Data, value)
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

    Private _Sequencia_Movimento_Pedido As Integer
    Public Property Sequencia_Movimento_Pedido As Integer
        Get
            Return _Sequencia_Movimento_Pedido
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia_Movimento_Pedido, value)
        End Set
    End Property

    Private _Codigo_Filial As String
    Public Property Codigo_Filial As String
        Get
            Return _Codigo_Filial
        End Get
        Set(value As String)
            SetProperty(_Codigo_Filial, value)
        End Set
    End Property

    Private _Nome_Filial As String
    Public Property Nome_Filial As String
        Get
            Return _Nome_Filial
        End Get
        Set(value As String)
            SetProperty(_Nome_Filial, value)
        End Set
    End Property

    Private _Codigo_Cliente As String
    Public Property Codigo_Cliente As String
        Get
            Return _Codigo_Cliente
        End Get
        Set(value As String)
            SetProperty(_Codigo_Cliente, value)
        End Set
    End Property

    Private _Nome_Cliente As String
    Public Property Nome_Cliente As String
        Get
            Return _Nome_Cliente
        End Get
        Set(value As String)
            SetProperty(_Nome_Cliente, value)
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

    Private _Nome_Prod_Serv As String
    Public Property Nome_Prod_Serv As String
        Get
            Return _Nome_Prod_Serv
        End Get
        Set(value As String)
            SetProperty(_Nome_Prod_Serv, value)
        End Set
    End Property

    Private _Codigo_Cor As String
    Public Property Codigo_Cor As String
        Get
            Return _Codigo_Cor
        End Get
        Set(value As String)
            SetProperty(_Codigo_Cor, value)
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

    Private _Codigo_Tamanho As String
    Public Property Codigo_Tamanho As String
        Get
            Return _Codigo_Tamanho
        End Get
        Set(value As String)
            SetProperty(_Codigo_Tamanho, value)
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

    Private _Codigo_Fornecedor As String
    Public Property Codigo_Fornecedor As String
        Get
            Return _Codigo_Fornecedor
        End Get
        Set(value As String)
            SetProperty(_Codigo_Fornecedor, value)
        End Set
    End Property

    Private _Nome_Fornecedor As String
    Public Property Nome_Fornecedor As String
        Get
            Return _Nome_Fornecedor
        End Get
        Set(value As String)
            SetProperty(_Nome_Fornecedor, value)
        End Set
    End Property

    Private _Codigo_Operador As String
    Public Property Codigo_Operador As String
        Get
            Return _Codigo_Operador
        End Get
        Set(value As String)
            SetProperty(_Codigo_Operador, value)
        End Set
    End Property

    Private _Nome_Operador As String
    Public Property Nome_Operador As String
        Get
            Return _Nome_Operador
        End Get
        Set(value As String)
            SetProperty(_Nome_Operador, value)
        End Set
    End Property

    ''' <summary>Marked by the screen to be taken into a purchase order (not kept).</summary>
    Private _Selecionada As Boolean
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Selecionada As Boolean
        Get
            Return _Selecionada
        End Get
        Set(value As Boolean)
            SetProperty(_Selecionada, value)
        End Set
    End Property

End Class
