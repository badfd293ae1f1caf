Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Checkout: an employee waiting, since Data_Hora, for a movement that
''' another employee holds open (Movimento.Ordem_Funcionario_Checkout).
''' </summary>
Public Class Movimento_Checkout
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

    Private _Ordem_Movimento As Integer
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
        End Set
    End Property

    Private _Data_Hora As Date
    Public Property Data_Hora As Date
        Get
            Return _Data_Hora
        End Get
        Set(value As Date)
            SetProperty(_Data_Hora, value)
        End Set
    End Property

    Private _Usuario As Funcionarios
    ''' <summary>The waiting employee, as the queue shows him.</summary>
    <NotMapped>
    Public Property Usuario As Funcionarios
        Get
            Return _Usuario
        End Get
        Set(value As Funcionarios)
            SetProperty(_Usuario, value)
        End Set
    End Property

End Class
