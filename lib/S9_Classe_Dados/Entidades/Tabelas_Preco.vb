Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Tabelas_Preco.
''' </summary>
Public Class Tabelas_Preco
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

    Private _Desconto_Maximo As Decimal
    Public Property Desconto_Maximo As Decimal
        Get
            Return _Desconto_Maximo
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Maximo, value)
        End Set
    End Property

    Private _Desconto_Maximo_Serv As Decimal
    Public Property Desconto_Maximo_Serv As Decimal
        Get
            Return _Desconto_Maximo_Serv
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Maximo_Serv, value)
        End Set
    End Property

    Private _GetBindingExpression As String
    Public Property GetBindingExpression As String
        Get
            Return _GetBindingExpression
        End Get
        Set(value As String)
            SetProperty(_GetBindingExpression, value)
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

End Class
