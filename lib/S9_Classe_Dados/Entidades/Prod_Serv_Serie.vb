Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv_Serie.
''' </summary>
Public Class Prod_Serv_Serie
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

    Private _Ordem_Prod_Serv As Integer?
    Public Property Ordem_Prod_Serv As Integer?
        Get
            Return _Ordem_Prod_Serv
        End Get
        Set(value As Integer?)
            SetProperty(_Ordem_Prod_Serv, value)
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

    Private _Disponivel As Boolean = True
    Public Property Disponivel As Boolean
        Get
            Return _Disponivel
        End Get
        Set(value As Boolean)
            SetProperty(_Disponivel, value)
        End Set
    End Property

End Class
