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

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _Ordem_Prod_Serv As Integer
    Public Property Ordem_Prod_Serv As Integer
        Get
            Return _Ordem_Prod_Serv
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Prod_Serv, value)
        End Set
    End Property

    Private _Ordem_Cor As Integer
    Public Property Ordem_Cor As Integer
        Get
            Return _Ordem_Cor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cor, value)
        End Set
    End Property

    Private _Ordem_Tamanho As Integer
    Public Property Ordem_Tamanho As Integer
        Get
            Return _Ordem_Tamanho
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tamanho, value)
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

    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
        End Set
    End Property

    Private _Quantidade As Decimal
    Public Property Quantidade As Decimal
        Get
            Return _Quantidade
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade, value)
        End Set
    End Property

    Private _Lote As String
    Public Property Lote As String
        Get
            Return _Lote
        End Get
        Set(value As String)
            SetProperty(_Lote, value)
        End Set
    End Property

    Private _Data_Validade_Lote As Date?
    Public Property Data_Validade_Lote As Date?
        Get
            Return _Data_Validade_Lote
        End Get
        Set(value As Date?)
            SetProperty(_Data_Validade_Lote, value)
        End Set
    End Property

End Class
