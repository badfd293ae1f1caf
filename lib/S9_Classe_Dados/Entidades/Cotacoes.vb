Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Cotacoes.
''' </summary>
Public Class Cotacoes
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

    Private _Cotacao As Decimal
    Public Property Cotacao As Decimal
        Get
            Return _Cotacao
        End Get
        Set(value As Decimal)
            SetProperty(_Cotacao, value)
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

    Private _Ordem_Moeda As Integer
    Public Property Ordem_Moeda As Integer
        Get
            Return _Ordem_Moeda
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Moeda, value)
        End Set
    End Property

End Class
