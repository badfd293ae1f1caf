Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Segurancas.
''' </summary>
Public Class Segurancas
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

    Private _Alterar As Boolean
    Public Property Alterar As Boolean
        Get
            Return _Alterar
        End Get
        Set(value As Boolean)
            SetProperty(_Alterar, value)
        End Set
    End Property

    Private _Apagar As Boolean
    Public Property Apagar As Boolean
        Get
            Return _Apagar
        End Get
        Set(value As Boolean)
            SetProperty(_Apagar, value)
        End Set
    End Property

    Private _Gravar As Boolean
    Public Property Gravar As Boolean
        Get
            Return _Gravar
        End Get
        Set(value As Boolean)
            SetProperty(_Gravar, value)
        End Set
    End Property

    Private _Habilita_Alterar As Boolean
    Public Property Habilita_Alterar As Boolean
        Get
            Return _Habilita_Alterar
        End Get
        Set(value As Boolean)
            SetProperty(_Habilita_Alterar, value)
        End Set
    End Property

    Private _Habilita_Apagar As Boolean
    Public Property Habilita_Apagar As Boolean
        Get
            Return _Habilita_Apagar
        End Get
        Set(value As Boolean)
            SetProperty(_Habilita_Apagar, value)
        End Set
    End Property

    Private _Habilita_Gravar As Boolean
    Public Property Habilita_Gravar As Boolean
        Get
            Return _Habilita_Gravar
        End Get
        Set(value As Boolean)
            SetProperty(_Habilita_Gravar, value)
        End Set
    End Property

    Private _Initialize_Grupo As String
    Public Property Initialize_Grupo As String
        Get
            Return _Initialize_Grupo
        End Get
        Set(value As String)
            SetProperty(_Initialize_Grupo, value)
        End Set
    End Property

    Private _Initialize_Opcao As String
    Public Property Initialize_Opcao As String
        Get
            Return _Initialize_Opcao
        End Get
        Set(value As String)
            SetProperty(_Initialize_Opcao, value)
        End Set
    End Property

    Private _Seta_Funcionario As String
    Public Property Seta_Funcionario As String
        Get
            Return _Seta_Funcionario
        End Get
        Set(value As String)
            SetProperty(_Seta_Funcionario, value)
        End Set
    End Property

End Class
