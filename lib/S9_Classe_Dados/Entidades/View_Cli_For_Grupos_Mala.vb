Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Cli_For_Grupos_Mala.
''' </summary>
Public Class View_Cli_For_Grupos_Mala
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

    Private _Ordem_Grupo_Mala As Integer
    Public Property Ordem_Grupo_Mala As Integer
        Get
            Return _Ordem_Grupo_Mala
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Grupo_Mala, value)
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
