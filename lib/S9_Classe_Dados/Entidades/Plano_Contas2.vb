Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Plano_Contas2.
''' </summary>
Public Class Plano_Contas2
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

    Private _Fixo As Boolean
    Public Property Fixo As Boolean
        Get
            Return _Fixo
        End Get
        Set(value As Boolean)
            SetProperty(_Fixo, value)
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

    Private _Ordem_Plano_Contas1 As Integer
    Public Property Ordem_Plano_Contas1 As Integer
        Get
            Return _Ordem_Plano_Contas1
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Plano_Contas1, value)
        End Set
    End Property

    ''' <summary>The code and name of the level 1 account, as the register's list shows them (not stored).</summary>
    Private _Codigo_Plano_Contas1 As String
    <NotMapped>
    Public Property Codigo_Plano_Contas1 As String
        Get
            Return _Codigo_Plano_Contas1
        End Get
        Set(value As String)
            SetProperty(_Codigo_Plano_Contas1, value)
        End Set
    End Property

    Private _Nome_Plano_Contas1 As String
    <NotMapped>
    Public Property Nome_Plano_Contas1 As String
        Get
            Return _Nome_Plano_Contas1
        End Get
        Set(value As String)
            SetProperty(_Nome_Plano_Contas1, value)
        End Set
    End Property

End Class
