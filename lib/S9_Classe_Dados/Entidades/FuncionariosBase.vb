Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table FuncionariosBase.
''' </summary>
Public Class FuncionariosBase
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

    ''' <summary>The name the lists that pick employees show the employee by: the nickname.</summary>
    Public ReadOnly Property Nome_Guuid As String
        Get
            Return Apelido
        End Get
    End Property

    ''' <summary>The name the list of employees added from groups shows the employee by: the nickname.</summary>
    Public ReadOnly Property Nome_Curto As String
        Get
            Return Apelido
        End Get
    End Property

    Private _Apelido_Funcionario As String
    Public Property Apelido_Funcionario As String
        Get
            Return _Apelido_Funcionario
        End Get
        Set(value As String)
            SetProperty(_Apelido_Funcionario, value)
        End Set
    End Property

    Private _Foto_Imagem As String
    Public Property Foto_Imagem As String
        Get
            Return _Foto_Imagem
        End Get
        Set(value As String)
            SetProperty(_Foto_Imagem, value)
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

End Class
