Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Ultimos_Acessos_Funcionarios.
''' </summary>
Public Class Ultimos_Acessos_Funcionarios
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

    Private _Codigo_Inteiro As Integer
    Public Property Codigo_Inteiro As Integer
        Get
            Return _Codigo_Inteiro
        End Get
        Set(value As Integer)
            SetProperty(_Codigo_Inteiro, value)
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

End Class
