Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Mensagens_Funcionarios.
''' </summary>
Public Class View_Mensagens_Funcionarios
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

    Private _Apelido_Funcionario As String
    Public Property Apelido_Funcionario As String
        Get
            Return _Apelido_Funcionario
        End Get
        Set(value As String)
            SetProperty(_Apelido_Funcionario, value)
        End Set
    End Property

    Private _Foto_Funcionario As String
    Public Property Foto_Funcionario As String
        Get
            Return _Foto_Funcionario
        End Get
        Set(value As String)
            SetProperty(_Foto_Funcionario, value)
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

    Private _Lida As Boolean
    Public Property Lida As Boolean
        Get
            Return _Lida
        End Get
        Set(value As Boolean)
            SetProperty(_Lida, value)
        End Set
    End Property

    Private _Marcada As Boolean
    Public Property Marcada As Boolean
        Get
            Return _Marcada
        End Get
        Set(value As Boolean)
            SetProperty(_Marcada, value)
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

    Private _Pasta As String
    Public Property Pasta As String
        Get
            Return _Pasta
        End Get
        Set(value As String)
            SetProperty(_Pasta, value)
        End Set
    End Property

    Private _Ultimo As String
    Public Property Ultimo As String
        Get
            Return _Ultimo
        End Get
        Set(value As String)
            SetProperty(_Ultimo, value)
        End Set
    End Property

End Class
