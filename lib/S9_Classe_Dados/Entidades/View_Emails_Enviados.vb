Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Emails_Enviados: an e-mail the system sent (when, subject, HTML message, recipients, the
''' employee who sent it, the e-mail configuration it went through, whether it was printed).
''' </summary>
Public Class View_Emails_Enviados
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

    Private _Data As Date
    Public Property Data As Date
        Get
            Return _Data
        End Get
        Set(value As Date)
            SetProperty(_Data, value)
        End Set
    End Property

    Private _Assunto As String
    Public Property Assunto As String
        Get
            Return _Assunto
        End Get
        Set(value As String)
            SetProperty(_Assunto, value)
        End Set
    End Property

    Private _Mensagem As String
    Public Property Mensagem As String
        Get
            Return _Mensagem
        End Get
        Set(value As String)
            SetProperty(_Mensagem, value)
        End Set
    End Property

    Private _Destinatarios As String
    Public Property Destinatarios As String
        Get
            Return _Destinatarios
        End Get
        Set(value As String)
            SetProperty(_Destinatarios, value)
        End Set
    End Property

    Private _Nome_Enviador As String
    Public Property Nome_Enviador As String
        Get
            Return _Nome_Enviador
        End Get
        Set(value As String)
            SetProperty(_Nome_Enviador, value)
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

    Private _Ordem_Configuracao_Email As Integer
    Public Property Ordem_Configuracao_Email As Integer
        Get
            Return _Ordem_Configuracao_Email
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Configuracao_Email, value)
        End Set
    End Property

    Private _Impresso As Boolean
    Public Property Impresso As Boolean
        Get
            Return _Impresso
        End Get
        Set(value As Boolean)
            SetProperty(_Impresso, value)
        End Set
    End Property

    ''' <summary>The hour it was sent, for the list.</summary>
    <NotMapped>
    Public ReadOnly Property Hora As String
        Get
            Return Data.ToString("HH:mm")
        End Get
    End Property

End Class
