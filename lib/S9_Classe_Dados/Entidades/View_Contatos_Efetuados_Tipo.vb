Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Contatos_Efetuados_Tipo.
''' </summary>
Public Class View_Contatos_Efetuados_Tipo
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

    Private _Falou_Com As String
    Public Property Falou_Com As String
        Get
            Return _Falou_Com
        End Get
        Set(value As String)
            SetProperty(_Falou_Com, value)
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

    Private _Data As Date?
    Public Property Data As Date?
        Get
            Return _Data
        End Get
        Set(value As Date?)
            SetProperty(_Data, value)
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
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

    Private _Codigo_Funcionario As String
    Public Property Codigo_Funcionario As String
        Get
            Return _Codigo_Funcionario
        End Get
        Set(value As String)
            SetProperty(_Codigo_Funcionario, value)
        End Set
    End Property

    Private _Nome_Funcionario As String
    Public Property Nome_Funcionario As String
        Get
            Return _Nome_Funcionario
        End Get
        Set(value As String)
            SetProperty(_Nome_Funcionario, value)
        End Set
    End Property

    Private _Ordem_Tipo_Contato As Integer
    Public Property Ordem_Tipo_Contato As Integer
        Get
            Return _Ordem_Tipo_Contato
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tipo_Contato, value)
        End Set
    End Property

    Private _Codigo_Tipo_Contato As String
    Public Property Codigo_Tipo_Contato As String
        Get
            Return _Codigo_Tipo_Contato
        End Get
        Set(value As String)
            SetProperty(_Codigo_Tipo_Contato, value)
        End Set
    End Property

End Class
