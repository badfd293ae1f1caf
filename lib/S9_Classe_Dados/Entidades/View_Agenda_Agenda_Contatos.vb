Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Agenda_Agenda_Contatos: an entry of the agenda (Ordem: the Agenda's). The agenda's birthdays
''' panel lists the entries as these rows, with their name, birth date and phone read from the agenda (not stored).
''' </summary>
Public Class View_Agenda_Agenda_Contatos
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

    <NotMapped>
    Public Property Nome As String
    <NotMapped>
    Public Property Nascimento As Date?
    <NotMapped>
    Public Property Telefone As String

End Class
