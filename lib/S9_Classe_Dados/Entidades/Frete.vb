Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Frete: a freight register, a carrier (Tipo_Transporte "T") or the own fleet ("P"),
''' with its prices per state (Frete_Estado).
''' </summary>
Public Class Frete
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

    Private _Frete_Estado As ICollection(Of Frete_Estado) = New ObservableCollection(Of Frete_Estado)
    Public Property Frete_Estado As ICollection(Of Frete_Estado)
        Get
            Return _Frete_Estado
        End Get
        Set(value As ICollection(Of Frete_Estado))
            SetProperty(_Frete_Estado, value)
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

    Private _Nome As String
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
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

End Class
