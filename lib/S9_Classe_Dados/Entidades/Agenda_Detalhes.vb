Imports JaltaRio_Classe_Dados

''' <summary>
''' An agenda entry as the agenda search lists it (the columns of Agenda that the list shows); Agenda adds the rest.
''' Ordem_Funcionario: who wrote it.
''' </summary>
Public Class Agenda_Detalhes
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

    Private _Nome As String
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
        End Set
    End Property

    Private _Telefone As String
    Public Property Telefone As String
        Get
            Return _Telefone
        End Get
        Set(value As String)
            SetProperty(_Telefone, value)
        End Set
    End Property

    Private _Cidade As String
    Public Property Cidade As String
        Get
            Return _Cidade
        End Get
        Set(value As String)
            SetProperty(_Cidade, value)
        End Set
    End Property

    Private _UF As String
    Public Property UF As String
        Get
            Return _UF
        End Get
        Set(value As String)
            SetProperty(_UF, value)
        End Set
    End Property

    Private _Email As String
    Public Property Email As String
        Get
            Return _Email
        End Get
        Set(value As String)
            SetProperty(_Email, value)
        End Set
    End Property

    Private _Ordem_Area As Integer
    Public Property Ordem_Area As Integer
        Get
            Return _Ordem_Area
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Area, value)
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

End Class
