Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Funcionarios_Pastas_Mensagens: a message folder of an employee, by name (the copies of the messages
''' keep the name of their folder).
''' </summary>
Public Class Funcionarios_Pastas_Mensagens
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

    Private _Ordem_Funcionario As Integer
    ''' <summary>The employee whose folder it is.</summary>
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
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

    Private _Pasta_Mae As Funcionarios_Pastas_Mensagens
    <NotMapped>
    Public Property Pasta_Mae As Funcionarios_Pastas_Mensagens
        Get
            Return _Pasta_Mae
        End Get
        Set(value As Funcionarios_Pastas_Mensagens)
            SetProperty(_Pasta_Mae, value)
        End Set
    End Property

    Private _Sub_Pastas As ObservableCollection(Of Funcionarios_Pastas_Mensagens)
    <NotMapped>
    Public Property Sub_Pastas As ObservableCollection(Of Funcionarios_Pastas_Mensagens)
        Get
            Return _Sub_Pastas
        End Get
        Set(value As ObservableCollection(Of Funcionarios_Pastas_Mensagens))
            SetProperty(_Sub_Pastas, value)
        End Set
    End Property

    Private _Total As Integer
    <NotMapped>
    Public Property Total As Integer
        Get
            Return _Total
        End Get
        Set(value As Integer)
            SetProperty(_Total, value)
        End Set
    End Property

End Class
