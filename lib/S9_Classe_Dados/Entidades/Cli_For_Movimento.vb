Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Cli_For_Movimento.
''' </summary>
Public Class Cli_For_Movimento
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

    Private _Apelido As String
    Public Property Apelido As String
        Get
            Return _Apelido
        End Get
        Set(value As String)
            SetProperty(_Apelido, value)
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

    Private _Estado As String
    Public Property Estado As String
        Get
            Return _Estado
        End Get
        Set(value As String)
            SetProperty(_Estado, value)
        End Set
    End Property

    Private _Fone_1 As String
    Public Property Fone_1 As String
        Get
            Return _Fone_1
        End Get
        Set(value As String)
            SetProperty(_Fone_1, value)
        End Set
    End Property

    Private _Fone_2 As String
    Public Property Fone_2 As String
        Get
            Return _Fone_2
        End Get
        Set(value As String)
            SetProperty(_Fone_2, value)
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
