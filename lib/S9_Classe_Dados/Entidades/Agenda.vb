Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Agenda: an entry of the contacts agenda (a person or company: address, phone, e-mail, birth
''' date, group, area) of the employee who wrote it, seen by him and by the employees of its permissions
''' (View_Agenda_Funcionarios); its people to talk to are Agenda_Contatos.
''' </summary>
Public Class Agenda
    Inherits Agenda_Detalhes

    Private _Endereco As String
    Public Property Endereco As String
        Get
            Return _Endereco
        End Get
        Set(value As String)
            SetProperty(_Endereco, value)
        End Set
    End Property

    Private _Bairro As String
    Public Property Bairro As String
        Get
            Return _Bairro
        End Get
        Set(value As String)
            SetProperty(_Bairro, value)
        End Set
    End Property

    Private _CEP As String
    Public Property CEP As String
        Get
            Return _CEP
        End Get
        Set(value As String)
            SetProperty(_CEP, value)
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

    Private _Internet As String
    Public Property Internet As String
        Get
            Return _Internet
        End Get
        Set(value As String)
            SetProperty(_Internet, value)
        End Set
    End Property

    Private _Obs As String
    Public Property Obs As String
        Get
            Return _Obs
        End Get
        Set(value As String)
            SetProperty(_Obs, value)
        End Set
    End Property

    Private _Grupo As String
    Public Property Grupo As String
        Get
            Return _Grupo
        End Get
        Set(value As String)
            SetProperty(_Grupo, value)
        End Set
    End Property

    Private _Data_Cadastro As Date
    Public Property Data_Cadastro As Date
        Get
            Return _Data_Cadastro
        End Get
        Set(value As Date)
            SetProperty(_Data_Cadastro, value)
        End Set
    End Property

End Class
