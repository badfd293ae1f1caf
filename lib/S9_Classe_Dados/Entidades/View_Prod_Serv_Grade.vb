Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Prod_Serv_Grade.
''' </summary>
Public Class View_Prod_Serv_Grade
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

    Private _Codigo_Cor As String
    Public Property Codigo_Cor As String
        Get
            Return _Codigo_Cor
        End Get
        Set(value As String)
            SetProperty(_Codigo_Cor, value)
        End Set
    End Property

    Private _Codigo_Tamanho As String
    Public Property Codigo_Tamanho As String
        Get
            Return _Codigo_Tamanho
        End Get
        Set(value As String)
            SetProperty(_Codigo_Tamanho, value)
        End Set
    End Property

    Private _Nome_Cor As String
    Public Property Nome_Cor As String
        Get
            Return _Nome_Cor
        End Get
        Set(value As String)
            SetProperty(_Nome_Cor, value)
        End Set
    End Property

    Private _Nome_Tamanho As String
    Public Property Nome_Tamanho As String
        Get
            Return _Nome_Tamanho
        End Get
        Set(value As String)
            SetProperty(_Nome_Tamanho, value)
        End Set
    End Property

    Private _Ordem_Cor As Integer
    Public Property Ordem_Cor As Integer
        Get
            Return _Ordem_Cor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cor, value)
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

    Private _Ordem_Tamanho As Integer
    Public Property Ordem_Tamanho As Integer
        Get
            Return _Ordem_Tamanho
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tamanho, value)
        End Set
    End Property

    ''' <summary>The item's barcode and additional codes 1 to 5, typed in the product register's grade.</summary>
    Private _Codigo_Barra As String
    Public Property Codigo_Barra As String
        Get
            Return _Codigo_Barra
        End Get
        Set(value As String)
            SetProperty(_Codigo_Barra, value)
        End Set
    End Property

    Private _Codigo_Adicional1 As String
    Public Property Codigo_Adicional1 As String
        Get
            Return _Codigo_Adicional1
        End Get
        Set(value As String)
            SetProperty(_Codigo_Adicional1, value)
        End Set
    End Property

    Private _Codigo_Adicional2 As String
    Public Property Codigo_Adicional2 As String
        Get
            Return _Codigo_Adicional2
        End Get
        Set(value As String)
            SetProperty(_Codigo_Adicional2, value)
        End Set
    End Property

    Private _Codigo_Adicional3 As String
    Public Property Codigo_Adicional3 As String
        Get
            Return _Codigo_Adicional3
        End Get
        Set(value As String)
            SetProperty(_Codigo_Adicional3, value)
        End Set
    End Property

    Private _Codigo_Adicional4 As String
    Public Property Codigo_Adicional4 As String
        Get
            Return _Codigo_Adicional4
        End Get
        Set(value As String)
            SetProperty(_Codigo_Adicional4, value)
        End Set
    End Property

    Private _Codigo_Adicional5 As String
    Public Property Codigo_Adicional5 As String
        Get
            Return _Codigo_Adicional5
        End Get
        Set(value As String)
            SetProperty(_Codigo_Adicional5, value)
        End Set
    End Property

    ''' <summary>The item's stock at the current branch, as the product register's grade lists it (not stored).</summary>
    <NotMapped>
    Public Property Estoque_Atual As Decimal

End Class
