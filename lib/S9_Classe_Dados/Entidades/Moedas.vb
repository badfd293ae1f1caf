Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Moedas.
''' </summary>
Public Class Moedas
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

    Private _Codigo As Integer
    Public Property Codigo As Integer
        Get
            Return _Codigo
        End Get
        Set(value As Integer)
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

    Private _Simbolo As String
    Public Property Simbolo As String
        Get
            Return _Simbolo
        End Get
        Set(value As String)
            SetProperty(_Simbolo, value)
        End Set
    End Property

End Class
