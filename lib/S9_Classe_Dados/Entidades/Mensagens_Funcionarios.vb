Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Mensagens_Funcionarios.
''' </summary>
Public Class Mensagens_Funcionarios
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

    Private _Cargo As String
    Public Property Cargo As String
        Get
            Return _Cargo
        End Get
        Set(value As String)
            SetProperty(_Cargo, value)
        End Set
    End Property

    Private _Foto As Integer
    Public Property Foto As Integer
        Get
            Return _Foto
        End Get
        Set(value As Integer)
            SetProperty(_Foto, value)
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

    Private _Ordem_Mensagem As Integer
    Public Property Ordem_Mensagem As Integer
        Get
            Return _Ordem_Mensagem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Mensagem, value)
        End Set
    End Property

End Class
