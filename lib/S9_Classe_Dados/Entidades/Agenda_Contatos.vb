Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Agenda_Contatos: a person to talk to at an agenda entry (Ordem_Agenda).
''' </summary>
Public Class Agenda_Contatos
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

    Private _Ordem_Agenda As Integer
    Public Property Ordem_Agenda As Integer
        Get
            Return _Ordem_Agenda
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Agenda, value)
        End Set
    End Property

    Private _Nome_Contato As String
    Public Property Nome_Contato As String
        Get
            Return _Nome_Contato
        End Get
        Set(value As String)
            SetProperty(_Nome_Contato, value)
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

    Private _Email As String
    Public Property Email As String
        Get
            Return _Email
        End Get
        Set(value As String)
            SetProperty(_Email, value)
        End Set
    End Property

    Private _Internet As String
    Public Property Internet As String
        Get
            Return _Internet
        End Get
        Set(value As String)
            SetProperty(_Internet, value)
        End Set
    End Property

    Private _Nascimento As Date?
    Public Property Nascimento As Date?
        Get
            Return _Nascimento
        End Get
        Set(value As Date?)
            SetProperty(_Nascimento, value)
        End Set
    End Property

End Class
