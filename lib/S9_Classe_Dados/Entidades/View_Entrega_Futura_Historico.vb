Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Entrega_Futura_Historico.
''' </summary>
Public Class View_Entrega_Futura_Historico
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

    Private _Concluido As Boolean
    Public Property Concluido As Boolean
        Get
            Return _Concluido
        End Get
        Set(value As Boolean)
            SetProperty(_Concluido, value)
        End Set
    End Property

    ''' <summary>The delivery's (or cancellation's) date, number and the quantity its item moved.</summary>
    Private _Data As Date?
    Public Property Data As Date?
        Get
            Return _Data
        End Get
        Set(value As Date?)
            SetProperty(_Data, value)
        End Set
    End Property

    Private _Sequencia_Entrega As Integer
    Public Property Sequencia_Entrega As Integer
        Get
            Return _Sequencia_Entrega
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia_Entrega, value)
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

    Private _Numero_Linha As String
    Public Property Numero_Linha As String
        Get
            Return _Numero_Linha
        End Get
        Set(value As String)
            SetProperty(_Numero_Linha, value)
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

    Private _Sequencia As Integer
    Public Property Sequencia As Integer
        Get
            Return _Sequencia
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia, value)
        End Set
    End Property

End Class
