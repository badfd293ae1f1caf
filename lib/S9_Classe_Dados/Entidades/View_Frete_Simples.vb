Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Frete_Simples.
''' </summary>
Public Class View_Frete_Simples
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

    Private _Codigo_Frete As String
    Public Property Codigo_Frete As String
        Get
            Return _Codigo_Frete
        End Get
        Set(value As String)
            SetProperty(_Codigo_Frete, value)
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

    Private _Ordem_Frete As Integer
    Public Property Ordem_Frete As Integer
        Get
            Return _Ordem_Frete
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Frete, value)
        End Set
    End Property

    Private _Tipo_Transporte As String
    Public Property Tipo_Transporte As String
        Get
            Return _Tipo_Transporte
        End Get
        Set(value As String)
            SetProperty(_Tipo_Transporte, value)
        End Set
    End Property

    Private _Valor_Frete As Decimal
    Public Property Valor_Frete As Decimal
        Get
            Return _Valor_Frete
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Frete, value)
        End Set
    End Property

End Class
