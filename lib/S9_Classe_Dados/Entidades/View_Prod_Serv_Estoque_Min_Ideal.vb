Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Prod_Serv_Estoque_Min_Ideal.
''' </summary>
Public Class View_Prod_Serv_Estoque_Min_Ideal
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

    Private _Estoque_Ideal As Decimal
    Public Property Estoque_Ideal As Decimal
        Get
            Return _Estoque_Ideal
        End Get
        Set(value As Decimal)
            SetProperty(_Estoque_Ideal, value)
        End Set
    End Property

    Private _Estoque_Minimo As Decimal
    Public Property Estoque_Minimo As Decimal
        Get
            Return _Estoque_Minimo
        End Get
        Set(value As Decimal)
            SetProperty(_Estoque_Minimo, value)
        End Set
    End Property

    Private _Ordem_Prod_Serv As Integer
    Public Property Ordem_Prod_Serv As Integer
        Get
            Return _Ordem_Prod_Serv
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Prod_Serv, value)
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

    Private _Data_Estoque_Min_Ideal As Date?
    Public Property Data_Estoque_Min_Ideal As Date?
        Get
            Return _Data_Estoque_Min_Ideal
        End Get
        Set(value As Date?)
            SetProperty(_Data_Estoque_Min_Ideal, value)
        End Set
    End Property

    Private _Codigo_Filial As String
    ''' <summary>Read with the row from its branch (not stored).</summary>
    <NotMapped>
    Public Property Codigo_Filial As String
        Get
            Return _Codigo_Filial
        End Get
        Set(value As String)
            SetProperty(_Codigo_Filial, value)
        End Set
    End Property

    Private _Nome_Filial As String
    ''' <summary>Read with the row from its branch (not stored).</summary>
    <NotMapped>
    Public Property Nome_Filial As String
        Get
            Return _Nome_Filial
        End Get
        Set(value As String)
            SetProperty(_Nome_Filial, value)
        End Set
    End Property

End Class
