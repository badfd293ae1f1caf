Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Cli_For_Contatos.
''' </summary>
Public Class Cli_For_Contatos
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

    Private _Email As String
    Public Property Email As String
        Get
            Return _Email
        End Get
        Set(value As String)
            SetProperty(_Email, value)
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

    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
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

    Private _Ramal As String
    Public Property Ramal As String
        Get
            Return _Ramal
        End Get
        Set(value As String)
            SetProperty(_Ramal, value)
        End Set
    End Property

    Private _Cargo As String
    Public Property Cargo As String
        Get
            Return _Cargo
        End Get
        Set(value As String)
            SetProperty(_Cargo, value)
        End Set
    End Property

    Private _Tipo_Email As String
    Public Property Tipo_Email As String
        Get
            Return _Tipo_Email
        End Get
        Set(value As String)
            SetProperty(_Tipo_Email, value)
        End Set
    End Property

    Private _Dia_Aniv As Short
    Public Property Dia_Aniv As Short
        Get
            Return _Dia_Aniv
        End Get
        Set(value As Short)
            SetProperty(_Dia_Aniv, value)
        End Set
    End Property

    Private _Mes_Aniv As Short
    Public Property Mes_Aniv As Short
        Get
            Return _Mes_Aniv
        End Get
        Set(value As Short)
            SetProperty(_Mes_Aniv, value)
        End Set
    End Property

    Private _Ano_Aniv As Short
    Public Property Ano_Aniv As Short
        Get
            Return _Ano_Aniv
        End Get
        Set(value As Short)
            SetProperty(_Ano_Aniv, value)
        End Set
    End Property

    ''' <summary>The contact as a list shows it: the name and, in angle brackets, the e-mail.</summary>
    <NotMapped>
    Public ReadOnly Property Contato As String
        Get
            Dim Endereco = If(Email, "").Trim()
            Return (If(Nome, "").Trim() & If(Endereco = "", "", " <" & Endereco & ">")).Trim()
        End Get
    End Property

End Class
