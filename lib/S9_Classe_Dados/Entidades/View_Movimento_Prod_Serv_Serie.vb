Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Movimento_Prod_Serv_Serie.
''' </summary>
Public Class View_Movimento_Prod_Serv_Serie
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

    Private _Efetivado_Financeiro As Boolean
    Public Property Efetivado_Financeiro As Boolean
        Get
            Return _Efetivado_Financeiro
        End Get
        Set(value As Boolean)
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

    Private _Ordem_Movimento As Integer
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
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

    Private _Sequencia_Referenciada As Integer
    Public Property Sequencia_Referenciada As Integer
        Get
            Return _Sequencia_Referenciada
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia_Referenciada, value)
        End Set
    End Property

    Private _Ordem_Movimento_Prod_Serv As Integer
    Public Property Ordem_Movimento_Prod_Serv As Integer
        Get
            Return _Ordem_Movimento_Prod_Serv
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento_Prod_Serv, value)
        End Set
    End Property

    Private _Serie As String
    Public Property Serie As String
        Get
            Return _Serie
        End Get
        Set(value As String)
            SetProperty(_Serie, value)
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

    Private _Ordem_Prod_Serv_Serie As Integer
    Public Property Ordem_Prod_Serv_Serie As Integer
        Get
            Return _Ordem_Prod_Serv_Serie
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Prod_Serv_Serie, value)
        End Set
    End Property

    Private _Ordem_Funcionario_Alteracao As Integer
    Public Property Ordem_Funcionario_Alteracao As Integer
        Get
            Return _Ordem_Funcionario_Alteracao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario_Alteracao, value)
        End Set
    End Property

End Class
