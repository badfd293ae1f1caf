Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Etiquetas_Pendentes.
''' </summary>
Public Class Etiquetas_Pendentes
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

    Private _Cli_For_Codigo As String
    Public Property Cli_For_Codigo As String
        Get
            Return _Cli_For_Codigo
        End Get
        Set(value As String)
            SetProperty(_Cli_For_Codigo, value)
        End Set
    End Property

    Private _Cli_For_Nome As String
    Public Property Cli_For_Nome As String
        Get
            Return _Cli_For_Nome
        End Get
        Set(value As String)
            SetProperty(_Cli_For_Nome, value)
        End Set
    End Property

    Private _Cor_Codigo As String
    Public Property Cor_Codigo As String
        Get
            Return _Cor_Codigo
        End Get
        Set(value As String)
            SetProperty(_Cor_Codigo, value)
        End Set
    End Property

    Private _Cor_Nome As String
    Public Property Cor_Nome As String
        Get
            Return _Cor_Nome
        End Get
        Set(value As String)
            SetProperty(_Cor_Nome, value)
        End Set
    End Property

    Private _Filial_Codigo As String
    Public Property Filial_Codigo As String
        Get
            Return _Filial_Codigo
        End Get
        Set(value As String)
            SetProperty(_Filial_Codigo, value)
        End Set
    End Property

    Private _Filial_Nome As String
    Public Property Filial_Nome As String
        Get
            Return _Filial_Nome
        End Get
        Set(value As String)
            SetProperty(_Filial_Nome, value)
        End Set
    End Property

    Private _Prod_Serv_Codigo As String
    Public Property Prod_Serv_Codigo As String
        Get
            Return _Prod_Serv_Codigo
        End Get
        Set(value As String)
            SetProperty(_Prod_Serv_Codigo, value)
        End Set
    End Property

    Private _Prod_Serv_Nome As String
    Public Property Prod_Serv_Nome As String
        Get
            Return _Prod_Serv_Nome
        End Get
        Set(value As String)
            SetProperty(_Prod_Serv_Nome, value)
        End Set
    End Property

    Private _Tamanho_Codigo As String
    Public Property Tamanho_Codigo As String
        Get
            Return _Tamanho_Codigo
        End Get
        Set(value As String)
            SetProperty(_Tamanho_Codigo, value)
        End Set
    End Property

    Private _Tamanho_Nome As String
    Public Property Tamanho_Nome As String
        Get
            Return _Tamanho_Nome
        End Get
        Set(value As String)
            SetProperty(_Tamanho_Nome, value)
        End Set
    End Property

End Class
