Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Prod_Serv.
''' </summary>
Public Class Movimento_Prod_Serv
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

    Private _Ordem_Movimento As Integer
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    Private _Ordem_Vendedor As Integer
    Public Property Ordem_Vendedor As Integer
        Get
            Return _Ordem_Vendedor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Vendedor, value)
        End Set
    End Property

End Class
