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

End Class
