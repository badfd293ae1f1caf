Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Administradoras_Cartao.
''' </summary>
Public Class Administradoras_Cartao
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

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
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

    Private _Dias_Recebimento As Integer
    Public Property Dias_Recebimento As Integer
        Get
            Return _Dias_Recebimento
        End Get
        Set(value As Integer)
            SetProperty(_Dias_Recebimento, value)
        End Set
    End Property

    Private _Ordem_Bandeira As Integer
    Public Property Ordem_Bandeira As Integer
        Get
            Return _Ordem_Bandeira
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Bandeira, value)
        End Set
    End Property

    Private _Tipo As String
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

    Private _Inativo As Boolean
    Public Property Inativo As Boolean
        Get
            Return _Inativo
        End Get
        Set(value As Boolean)
            SetProperty(_Inativo, value)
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

End Class
