Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Frete_Estado: the prices of a freight (Frete) in one state (Estado): how they are
''' reckoned (Tipo_Calculo: "I" per item, "E" per parcel, "P" by weight range, Frete_Peso) and the values
''' for the capital and the interior.
''' </summary>
Public Class Frete_Estado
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

    Private _Estado As String
    Public Property Estado As String
        Get
            Return _Estado
        End Get
        Set(value As String)
            SetProperty(_Estado, value)
        End Set
    End Property

    Private _Capital As String
    Public Property Capital As String
        Get
            Return _Capital
        End Get
        Set(value As String)
            SetProperty(_Capital, value)
        End Set
    End Property

    Private _Tipo_Calculo As String
    Public Property Tipo_Calculo As String
        Get
            Return _Tipo_Calculo
        End Get
        Set(value As String)
            SetProperty(_Tipo_Calculo, value)
        End Set
    End Property

    Private _Capital_Item_Primeiro As Decimal
    Public Property Capital_Item_Primeiro As Decimal
        Get
            Return _Capital_Item_Primeiro
        End Get
        Set(value As Decimal)
            SetProperty(_Capital_Item_Primeiro, value)
        End Set
    End Property

    Private _Capital_Item_Adicional As Decimal
    Public Property Capital_Item_Adicional As Decimal
        Get
            Return _Capital_Item_Adicional
        End Get
        Set(value As Decimal)
            SetProperty(_Capital_Item_Adicional, value)
        End Set
    End Property

    Private _Interior_Item_Primeiro As Decimal
    Public Property Interior_Item_Primeiro As Decimal
        Get
            Return _Interior_Item_Primeiro
        End Get
        Set(value As Decimal)
            SetProperty(_Interior_Item_Primeiro, value)
        End Set
    End Property

    Private _Interior_Item_Adicional As Decimal
    Public Property Interior_Item_Adicional As Decimal
        Get
            Return _Interior_Item_Adicional
        End Get
        Set(value As Decimal)
            SetProperty(_Interior_Item_Adicional, value)
        End Set
    End Property

    Private _Capital_Encomenda As Decimal
    Public Property Capital_Encomenda As Decimal
        Get
            Return _Capital_Encomenda
        End Get
        Set(value As Decimal)
            SetProperty(_Capital_Encomenda, value)
        End Set
    End Property

    Private _Interior_Encomenda As Decimal
    Public Property Interior_Encomenda As Decimal
        Get
            Return _Interior_Encomenda
        End Get
        Set(value As Decimal)
            SetProperty(_Interior_Encomenda, value)
        End Set
    End Property

    Private _Frete_Peso As ICollection(Of Frete_Peso) = New ObservableCollection(Of Frete_Peso)
    Public Property Frete_Peso As ICollection(Of Frete_Peso)
        Get
            Return _Frete_Peso
        End Get
        Set(value As ICollection(Of Frete_Peso))
            SetProperty(_Frete_Peso, value)
        End Set
    End Property

End Class
