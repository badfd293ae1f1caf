Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Cotacao_Compra: a purchase quotation (its description, period and
''' branch; Fechada once closed, when it can no longer change).
''' </summary>
Public Class Movimento_Cotacao_Compra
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

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Data_Inicio As Date?
    Public Property Data_Inicio As Date?
        Get
            Return _Data_Inicio
        End Get
        Set(value As Date?)
            SetProperty(_Data_Inicio, value)
        End Set
    End Property

    Private _Data_Fim As Date?
    Public Property Data_Fim As Date?
        Get
            Return _Data_Fim
        End Get
        Set(value As Date?)
            SetProperty(_Data_Fim, value)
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

    Private _Fechada As Boolean
    Public Property Fechada As Boolean
        Get
            Return _Fechada
        End Get
        Set(value As Boolean)
            SetProperty(_Fechada, value)
        End Set
    End Property

End Class
