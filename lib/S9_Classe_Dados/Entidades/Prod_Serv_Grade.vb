Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv_Grade.
''' </summary>
Public Class Prod_Serv_Grade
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

    Private _Bloqueado_Movimento As Boolean
    Public Property Bloqueado_Movimento As Boolean
        Get
            Return _Bloqueado_Movimento
        End Get
        Set(value As Boolean)
            SetProperty(_Bloqueado_Movimento, value)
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

    ''' <summary>The names of the size and colour and the stock of the item, as the grade list shows them (not stored).</summary>
    <NotMapped>
    Public Property Nome_Tamanho As String
    <NotMapped>
    Public Property Nome_Cor As String
    <NotMapped>
    Public Property Estoque As Decimal

End Class
