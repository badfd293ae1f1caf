Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Grupos.
''' </summary>
Public Class Grupos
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

    Private _Inativo As Boolean
    Public Property Inativo As Boolean
        Get
            Return _Inativo
        End Get
        Set(value As Boolean)
            SetProperty(_Inativo, value)
        End Set
    End Property

    Private _View_Funcionarios_Grupos As ICollection(Of View_Funcionarios_Grupos) = New ObservableCollection(Of View_Funcionarios_Grupos)
    Public Property View_Funcionarios_Grupos As ICollection(Of View_Funcionarios_Grupos)
        Get
            Return _View_Funcionarios_Grupos
        End Get
        Set(value As ICollection(Of View_Funcionarios_Grupos))
            SetProperty(_View_Funcionarios_Grupos, value)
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

End Class
